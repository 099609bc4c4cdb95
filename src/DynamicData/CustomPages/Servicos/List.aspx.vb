' Lists the rows of a Dynamic Data table in a GridView, sorted newest first by DataAlteracao. On
' the first load, each query-string key that names a table column becomes a filter on the grid's
' data source. The whole query is also carried over to the insert link. Delete buttons are hidden
' row by row as the grid binds.
Imports System
Imports System.Collections.Specialized
Imports System.Data
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData
Imports System.Web.Routing
Imports System.Web.Security
Partial Public Class Servico
    Inherits System.Web.UI.Page

    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        DynamicDataManager1.RegisterControl(GridView1, True)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        table = GridDataSource.GetTable()
        ' Column index 6 is excluded from scaffolding on every load, so it is never generated as a
        ' grid column.
        table.Columns(6).Scaffold = False
        Title = table.DisplayName

        InsertHyperLink.NavigateUrl = table.GetActionPath(PageAction.Insert)

        If table.IsReadOnly Then
            ' Column 0 holds the row action links, so a read-only table shows none.
            GridView1.Columns(0).Visible = False
        End If

        ' The link is hidden on every request, even though its URL is still built below.
        InsertHyperLink.Visible = False

        If Not Page.IsPostBack Then
            'Definir ordenação inicial do gridview
            GridView1.Sort("DataAlteracao", SortDirection.Descending)
            Dim Parametros As NameValueCollection = Page.Request.QueryString

            Dim filtro As String = ""
            Dim separador As String = ""

            For Each param As String In Parametros.AllKeys
                ' TryGetColumn skips keys that are not columns, and the IsNot Nothing test skips
                ' keyless items. The value is typed by the column's TypeCode, so ?CodContrato=5
                ' filters to rows whose CodContrato equals 5.
                If param IsNot Nothing AndAlso table.TryGetColumn(param, Nothing) Then GridDataSource.WhereParameters.Add(param, table.GetColumn(param).TypeCode, Parametros.Item(param))

                ' Unlike the filter above, every key is copied here, including keys that are not
                ' columns.
                filtro = filtro + separador + param + "=" + HttpUtility.UrlEncode(Parametros.Item(param))
                separador = "&"
            Next


            CarregarSessions()

            ' With an empty query, filtro is "", so the URL ends in a bare "?".
            InsertHyperLink.NavigateUrl += "?" + filtro

            Dim filters As List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters()

            If filters.Count = 0 Then
                DynamicFilterRepeater1.Visible = False
            Else
                DynamicFilterRepeater1.Visible = True
            End If
        End If
    End Sub

    Protected Sub OnFilterSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Returning to the first page keeps a smaller filtered result from leaving the grid on a
        ' page past its end.
        GridView1.PageIndex = 0
    End Sub

    Private Sub CarregarSessions()

        If table.Name.ToLower = "resposta_perguntachaves" Then
            ' Request(...) looks up the key across the query string, form, cookies and server
            ' variables, and the value is kept in Session for later requests.
            Session("CodPerguntaChave") = Request("CodPerguntaChave")
        End If
    End Sub

    Private Sub GridView1_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Each data row's template is expected to contain a LinkButton with this ID.
            Dim deleteLinkButton As LinkButton = DirectCast(e.Row.FindControl("DeleteLinkButton"), LinkButton)
            deleteLinkButton.Visible = False
        End If
    End Sub
End Class
