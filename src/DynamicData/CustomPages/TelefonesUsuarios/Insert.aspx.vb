Imports System.Web
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

Partial Public Class TelefoneUsuarioInsert
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load on every request, postbacks included, because the command, insert and
    ''' data-bound handlers below all read it.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        table = DetailsDataSource.GetTable()
        Title = table.DisplayName

    End Sub

    Protected Sub DetailsView1_ItemCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewCommandEventArgs)
        ' Cancel goes back to the list with the same query string, so a list opened with, say,
        ' CodUsuario=7 stays filtered.
        If e.CommandName = "Cancel" Then
            Dim parametros As String = ObterParametros()

            If parametros <> "" Then
                Response.Redirect(table.ListActionPath & "?" & parametros)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub

    Private Sub DetailsView1_ItemInserting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewInsertEventArgs) Handles DetailsView1.ItemInserting
        ' A False result cancels the insert before the data source runs it.
        If ValidarDataCriacao(table.EntityType.Name, e) = False Then e.Cancel = True
    End Sub

    Private Function ValidarDataCriacao(ByVal NomeTabela As String, ByVal e As System.Web.UI.WebControls.DetailsViewInsertEventArgs) As Boolean
        Select Case NomeTabela.ToLower
            Case "telefonesusuario"
                Return ValidarData(e)
            Case Else
                Return True
        End Select
    End Function

    Private Sub DetailsView1_DataBound(ByVal sender As Object, ByVal e As EventArgs) Handles DetailsView1.DataBound
        EsconderColuna(table.EntityType.Name)
    End Sub

    ''' <summary>
    ''' Values are set by position: the third and fourth get the current server time, and the
    ''' seventh gets CodUsuario from the query. These match rows 2, 3 and 6 hidden in
    ''' EsconderColuna, so adding or reordering fields changes which values are overwritten. With no
    ''' CodUsuario in the query, the seventh value becomes Nothing.
    ''' </summary>
    Private Function ValidarData(ByVal e As System.Web.UI.WebControls.DetailsViewInsertEventArgs) As Boolean
        e.Values(2) = DateTime.Now
        e.Values(3) = DateTime.Now
        e.Values(6) = Request.QueryString("CodUsuario")

        Return True
    End Function


    ''' <summary>
    ''' Hides the rows whose values ValidarData fills, so the user never types what the insert
    ''' replaces. Other tables keep every row.
    ''' </summary>
    Sub EsconderColuna(ByVal NomeTabela As String)
        Select Case NomeTabela.ToLower
            Case "telefonesusuario"
                DetailsView1.Rows(2).Visible = False
                DetailsView1.Rows(3).Visible = False
                DetailsView1.Rows(6).Visible = False
            Case Else

        End Select
    End Sub

    Protected Sub DetailsView1_ItemInserted(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewInsertedEventArgs)
        ' Success or a handled exception returns to the list with the same query. An unhandled
        ' exception makes no redirect, so the form stays on screen.
        If e.Exception Is Nothing OrElse e.ExceptionHandled Then
            Dim parametros As String = ObterParametros()

            If parametros <> "" Then
                Response.Redirect(table.ListActionPath & "?" & parametros)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub

    Private Function ObterParametros() As String
        Dim queryString As System.Collections.Specialized.NameValueCollection = Me.Page.Request.QueryString
        Dim parametros As String = ""
        Dim separador As String = ""

        ' Only values are URL-encoded; keys go as they are. For example, CodUsuario=7 and x=a b
        ' give "CodUsuario=7&x=a+b". An empty query gives "", so callers redirect without a "?".
        For Each key As String In queryString.AllKeys
            parametros = parametros & separador & key & "=" & HttpUtility.UrlEncode(queryString(key))
            separador = "&"
        Next

        Return parametros
    End Function

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Using htw As New HtmlTextWriter(New StringWriter())
            MyBase.Render(htw)

            Dim html As String = htw.InnerWriter.ToString()
            ' This is plain text replacement on the whole page, so any link text ending in Insert
            ' or Cancel changes.
            html = html.Replace("Insert</a>", "Inserir</a>")
            html = html.Replace("Cancel</a>", "Cancelar</a>")
            writer.Write(html.Trim())
        End Using
    End Sub

End Class
