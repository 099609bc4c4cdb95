' Lists rows of the Dynamic Data table bound to GridDataSource, and lets the query string narrow
' them. Page_Init registers the grid with the Dynamic Data manager. On the first request,
' Page_Load turns each query-string pair that matches a table column into a Where parameter,
' copies all pairs into the insert link, and stores a session value for one table through
' CarregarSessions. The row handler hides the delete button on every data row.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData
Imports System.Collections.Generic
Imports System.Collections.Specialized


Partial Public Class EnderecoUsuarioList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set from GridDataSource on each Page_Load; CarregarSessions reads its name, so it must run
    ''' after that assignment.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)
        ' True lets the grid select the row whose key appears in the URL.
        DynamicDataManager1.RegisterControl(GridView1, True)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        table = GridDataSource.GetTable()
        Title = table.DisplayName
        InsertHyperLink.NavigateUrl = table.GetActionPath(PageAction.Insert)

        ' Disable various options if the table is readonly
        If table.IsReadOnly Then
            GridView1.Columns(0).Visible = False
        End If

        ' Disable insert if table doesn't allow it
        InsertHyperLink.Visible = False

        If Not Page.IsPostBack Then
            Dim oNvc As NameValueCollection = Page.Request.QueryString

            Dim lsKeys As String() = oNvc.AllKeys
            Dim lsRouteParam As String = ""
            Dim lsSeparador As String = ""
            For x As Integer = 0 To lsKeys.Length - 1
                Dim lsColuna As String = lsKeys(x)
                ' Each query-string key that names a column of this table becomes a typed Where
                ' filter; any other is skipped. For example, ?CodUsuario=5 shows only rows with
                ' CodUsuario 5.
                If lsColuna IsNot Nothing AndAlso table.TryGetColumn(lsColuna, Nothing) Then GridDataSource.WhereParameters.Add(lsColuna, table.GetColumn(lsColuna).TypeCode, oNvc(lsColuna))
                ' lsSeparador is empty for the first pair and "&" afterwards, giving a=1&b=2.
                lsRouteParam &= lsSeparador & lsColuna & "=" & HttpUtility.UrlEncode(oNvc(lsColuna))
                lsSeparador = "&"
            Next

            CarregarSessions()

            ' The insert link carries every query-string pair, including keys that matched no
            ' column; with no pairs it ends in a bare "?".
            InsertHyperLink.NavigateUrl &= "?" & lsRouteParam

            Dim filters As List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters()
            If filters.Count = 0 Then
                DynamicFilterRepeater1.Visible = False
            Else
                DynamicFilterRepeater1.Visible = True
            End If
        End If


    End Sub

    Protected Sub OnFilterSelectedIndexChanged(sender As Object, e As EventArgs)
        ' Returning to the first page keeps a narrower filter result from leaving the grid on a
        ' page past its end.
        GridView1.PageIndex = 0
    End Sub

    Private Sub CarregarSessions()
        ' The name is compared in lower case, so any casing of resposta_perguntachaves matches;
        ' Request looks up CodPerguntaChave across the query string, form, cookies and server
        ' variables.
        If table.Name.ToLower() = "resposta_perguntachaves" Then
            Session("CodPerguntaChave") = Request("CodPerguntaChave")
        End If
    End Sub

    Private Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim oLinkButton As LinkButton
            oLinkButton = e.Row.FindControl("DeleteLinkButton")
            oLinkButton.Visible = False
        End If
    End Sub

End Class
