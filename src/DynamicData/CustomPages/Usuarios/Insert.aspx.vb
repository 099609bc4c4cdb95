' Inserts one record through a DetailsView and then returns to the table's list page, passing
' along the query string this page received. The list page builds that query string for its insert
' link, so the list's filters survive the round trip through ObterParametros. For the usuario
' entity, the fourth field is stamped with the current time and its row is hidden on bind. Render
' buffers the page and swaps the English link texts for Portuguese ones. Page_Load must set the
' table field before the handlers run.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData


Partial Class UsuarioInsert
    Inherits System.Web.UI.Page

    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Every handler below reads table, so it must be set here on each request, postbacks
        ' included.
        table = DetailsDataSource.GetTable()
        Title = table.DisplayName
    End Sub

    Protected Sub DetailsView1_ItemCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewCommandEventArgs)
        Dim Param As String

        ' Cancel goes straight back to the list; nothing is saved.
        If e.CommandName = "Cancel" Then
            Param = ObterParametros()
            If Param <> "" Then
                Response.Redirect(table.ListActionPath & "?" & Param)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub

    Private Sub DetailsView1_ItemUpdating(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewUpdateEventArgs) Handles DetailsView1.ItemUpdating

        If Not ValidarDataAlteracao(table.EntityType.Name, e) Then
            e.Cancel = True
        End If
    End Sub

    ' This page only inserts: the insert stamps the change date (the hidden fourth row).
    Private Sub DetailsView1_ItemInserting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewInsertEventArgs) Handles DetailsView1.ItemInserting
        If table.EntityType.Name.ToLower = "usuario" Then e.Values(3) = DateTime.Now
    End Sub

    Private Function ValidarDataAlteracao(ByVal NomeTabela As String, ByVal e As DetailsViewUpdateEventArgs) As Boolean
        Select Case NomeTabela.ToLower
            Case "usuario" : Return ValidarData(e)
            Case Else : Return True
        End Select
    End Function

    Private Sub DetailsView1_DataBound(sender As Object, e As System.EventArgs) Handles DetailsView1.DataBound
        EsconderColuna(table.EntityType.Name)
    End Sub

    Private Function ValidarData(ByVal e As DetailsViewUpdateEventArgs) As Boolean
        e.NewValues(3) = DateTime.Now
        Return True
    End Function

    Public Sub EsconderColuna(ByVal NomeTabela As String)
        Select Case NomeTabela.ToLower
            ' Row index 3 matches the Values(3) slot stamped in DetailsView1_ItemInserting.
            Case "usuario" : DetailsView1.Rows(3).Visible = False
            Case Else
        End Select
    End Sub


    Protected Sub DetailsView1_ItemInserted(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewInsertedEventArgs)
        ' If the insert failed and no handler marked the error handled, no redirect happens and
        ' the error is left to the DetailsView.
        If e.Exception Is Nothing OrElse e.ExceptionHandled Then
            Dim Param As String = ObterParametros()
            If Param <> "" Then
                Response.Redirect(table.ListActionPath & "?" & Param)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub

    Private Function ObterParametros() As String

        ' Url accumulates the pairs, and Amper becomes "&" after the first pair so that separators
        ' go only between pairs.
        Dim Url As String = ""
        Dim Amper As String = ""

        Dim qs As System.Collections.Specialized.NameValueCollection
        qs = Page.Request.QueryString

        ' Separate the QueryString content and put in string
        Dim parameters As String() = qs.AllKeys
        For Each parameter As String In parameters
            ' Unlike the list page, no key is skipped. Example: Insert.aspx?CodContrato=5 rebuilds
            ' "CodContrato=5", and a request with no query string returns "".
            Url = Url + Amper + parameter + "=" + HttpUtility.UrlEncode(qs(parameter))
            Amper = "&"
        Next

        Return Url
    End Function

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Using htmlTW As New System.Web.UI.HtmlTextWriter(New System.IO.StringWriter())
            ' The full page is rendered into a buffer first so its HTML can be rewritten.
            MyBase.Render(htmlTW)
            Dim html As String = htmlTW.InnerWriter.ToString()
            ' Every "Insert</a>" anywhere in the page is replaced, including links outside the
            ' DetailsView.
            html = html.Replace("Insert</a>", "Inserir</a>")
            html = html.Replace("Cancel</a>", "Cancelar</a>")
            writer.Write(html.Trim())
        End Using
    End Sub

End Class
