' Inserts one record through a Dynamic Data DetailsView and then returns the user to the table's
' list page. Page_Load stores the MetaTable in `table`, which the later DetailsView handlers rely
' on, so they must run after it. For the "servico" entity, positions 4 and 5 are stamped with the
' current time before the insert and the matching rows are hidden after binding. Cancel and a
' successful insert both redirect to the list page and carry the incoming query string along.
' Render then swaps the English link captions for Portuguese ones.
Imports System
Imports System.IO
Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData
Imports System.Web.Routing
Imports System.Web.Security
Partial Public Class ServicoInsert
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load and read by the command, insert, bind and redirect handlers; it is Nothing
    ''' until Page_Load has run.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        ' Registration lets the DynamicDataManager link the DetailsView to its data source and
        ' metadata before loading starts.
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        table = DetailsDataSource.GetTable()
        Title = table.DisplayName
    End Sub

    Protected Sub DetailsView1_ItemCommand(ByVal sender As Object, ByVal e As DetailsViewCommandEventArgs)

        ' Only Cancel is handled here; Insert and other commands fall through to the DetailsView's
        ' own processing.
        If e.CommandName = DataControlCommands.CancelCommandName Then
            Dim Parametros As String
            Parametros = ObterParametros()
            If Parametros <> "" Then
                Response.Redirect(table.ListActionPath + "?" + Parametros)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub

    Private Sub DetailsView1_ItemInserting(ByVal sender As Object, ByVal e As DetailsViewInsertEventArgs) Handles DetailsView1.ItemInserting
        ' Setting e.Cancel stops the data source insert, so ItemInserted never fires and no
        ' redirect happens.
        If Not ValidarDataCriacao(table.EntityType.Name, e) Then
            e.Cancel = True
        End If
    End Sub

    Private Function ValidarDataCriacao(ByVal NomeTabela As String, ByVal e As DetailsViewInsertEventArgs) As Boolean
        'Tratamento feito para não dar erro de cast ao atualizar a modal quando o valor é convertido para DateTime
        Select Case NomeTabela.ToLower
            ' The entity type name is lowercased, so "Servico" and "SERVICO" both match.
            Case "servico"
                Return ValidarData(e)
            Case Else
                Return True
        End Select
    End Function

    Private Sub DetailsView1_DataBound(sender As Object, e As System.EventArgs) Handles DetailsView1.DataBound
        EsconderColuna(table.EntityType.Name)
    End Sub

    Private Function ValidarData(ByVal e As DetailsViewInsertEventArgs) As Boolean
        'Tratamento feito para não dar erro de cast ao atualizar a modal quando o valor é convertido para DateTime
        e.Values(4) = DateTime.Now
        ' The indexes are positions in e.Values, so they depend on the field order and must stay
        ' in step with the rows hidden in EsconderColuna.
        e.Values(5) = DateTime.Now
        Return True
    End Function

    Public Sub EsconderColuna(ByVal NomeTabela As String)
        Select Case NomeTabela.ToLower
            Case "servico"
                ' These are the two rows whose values ValidarData overwrites, so the user never
                ' edits them.
                DetailsView1.Rows(4).Visible = False
                DetailsView1.Rows(5).Visible = False
            Case Else

        End Select
    End Sub

    Protected Sub DetailsView1_ItemInserted(sender As Object, e As System.Web.UI.WebControls.DetailsViewInsertedEventArgs)
        Dim valor As Integer
        ' valor stays 1 when there was no error or the error was already handled, so only an
        ' unhandled failure skips the redirect.
        If Not (e.Exception Is Nothing) AndAlso Not e.ExceptionHandled Then
            valor = 0
        Else
            valor = 1
        End If
        If valor <> 0 Then
            Dim Parametros As String
            Parametros = ObterParametros()
            If Parametros <> "" Then
                Response.Redirect(table.ListActionPath + "?" + Parametros)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub

    Private Function ObterParametros() As String
        Dim Parametros As NameValueCollection = Page.Request.QueryString

        Dim filtro As String = ""
        Dim separador As String = ""

        ' A query item with no key gives a Nothing key, which concatenates as empty and produces a
        ' pair that starts with "=".
        For Each param As String In Parametros.AllKeys
            ' Values are URL-encoded and the pairs joined. For example, keys a=1 and b=2 give
            ' "a=1&b=2". An empty query gives "", so callers redirect without a "?".
            filtro = filtro + separador + param + "=" + HttpUtility.UrlEncode(Parametros.Item(param))
            separador = "&"
        Next

        Return filtro
    End Function

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' The whole page is rendered into memory first so the finished HTML can be edited as a
        ' single string.
        Using txtWriter As New HtmlTextWriter(New StringWriter())
            MyBase.Render(txtWriter)
            Dim html As String = txtWriter.InnerWriter.ToString()
            ' The replacement matches any anchor whose text ends in "Insert", not only the
            ' DetailsView link.
            html = html.Replace("Insert</a>", "Inserir</a>")
            html = html.Replace("Cancel</a>", "Cancelar</a>")
            ' Trim removes leading and trailing whitespace from the entire page output.
            writer.Write(html.Trim())
        End Using
    End Sub
End Class
