Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Class Insert
    Inherits System.Web.UI.Page

    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        ' Registered in Init, before Load reads the table from DetailsDataSource.
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        table = DetailsDataSource.GetTable()
        Me.Title = table.DisplayName
    End Sub

    Protected Sub DetailsView1_ItemCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewCommandEventArgs)
        ' Cancel returns to the list with the same query string this page received, so the list's
        ' filters are kept.
        If e.CommandName = "Cancel" Then
            Dim parametros As String = ObterParametros()

            If parametros <> "" Then
                Response.Redirect(table.ListActionPath & "?" & parametros)
            Else
                Response.Redirect(table.ListActionPath)
            End If

        End If
    End Sub

    Protected Sub DetailsView1_ItemInserted(ByVal sender As Object, ByVal e As DetailsViewInsertedEventArgs)
        ' The empty Then branch is the unhandled-exception case: no redirect happens, and the
        ' insert form stays on screen.
        If e.Exception IsNot Nothing AndAlso Not e.ExceptionHandled Then
        Else
            ' Navigate back to the list page when insertion succeeds
            Dim parametros As String = ObterParametros()

            If parametros <> "" Then
                Response.Redirect(table.ListActionPath & "?" & parametros)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the current query string, URL-encoding values but not keys. For example,
    ''' ?CodUsuario=5&amp;Nome=a b gives "CodUsuario=5&amp;Nome=a+b", and a request with no query
    ''' string gives "".
    ''' </summary>
    Private Function ObterParametros() As String

        Dim queryNV As New System.Collections.Specialized.NameValueCollection
        ' The request's own collection replaces the empty one created above.
        queryNV = Page.Request.QueryString

        Dim key As String
        Dim parametros As String = ""
        Dim conectorParam As String = ""

        For Each key In queryNV.AllKeys
            ' The connector is empty for the first pair and & afterwards, so the result never
            ' starts or ends with &.
            parametros = parametros & conectorParam & key & "=" & HttpUtility.UrlEncode(queryNV(key))
            conectorParam = "&"
        Next

        Return parametros

    End Function

    ''' <summary>
    ''' Uses the same capture-and-replace rendering as Edit, here renaming only the Insert and
    ''' Cancel link captions.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Using html As New HtmlTextWriter(New System.IO.StringWriter())
            MyBase.Render(html)
            Dim htmlText As String = html.InnerWriter.ToString()
            htmlText = htmlText.Replace("Insert</a>", "Inserir</a>")
            htmlText = htmlText.Replace("Cancel</a>", "Cancelar</a>")
            writer.Write(htmlText.Trim())
        End Using
    End Sub
End Class
