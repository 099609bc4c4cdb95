' Shows the rows of the table bound to GridDataSource in GridView1 and narrows them by
' query-string values that name its columns. Page_Init registers the grid before Page_Load reads
' the table. Only the first, non-postback load sets the sort, adds the filter parameters and
' builds the insert link's query. A "usuarioExistente" session flag equal to "1" shows a notice
' once and is then cleared.
Imports System.Web
Imports System.Web.Security
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.Routing

Partial Class UsuarioList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set on every Page_Load from the data source and read only within that load.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)

        ' The True argument asks the manager to take the grid's selected row from the URL.
        DynamicDataManager1.RegisterControl(GridView1, True)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        table = GridDataSource.GetTable()
        Title = table.DisplayName
        InsertHyperLink.NavigateUrl = table.GetActionPath(PageAction.Insert)
        Dim filtro As String = ""
        Dim separador As String = ""

        ' Read before the flag is cleared below, so a reload after the notice finds Nothing and
        ' shows no notice.
        Dim ExisteUsuario As String = Session("usuarioExistente")

        If table.IsReadOnly Then
            GridView1.Columns(0).Visible = False
        End If

        InsertHyperLink.Visible = False

        ' Postbacks keep the sort, parameters and link from view state, so adding them again would
        ' duplicate the where parameters.
        If (Not Page.IsPostBack) Then
            GridView1.Sort("DataAlteracao", SortDirection.Descending)
            Dim parametros As Specialized.NameValueCollection = Page.Request.QueryString
            For Each key As String In parametros.AllKeys
                ' A query-string key that names a column of this table filters by it, typed by
                ' that column; any other is skipped.
                If key IsNot Nothing AndAlso table.TryGetColumn(key, Nothing) Then GridDataSource.WhereParameters.Add(key, table.GetColumn(key).TypeCode, parametros(key))

                ' Every key is copied to the link, even one that names no column. For example,
                ' "?Perfil=2&Nome=a b" gives "Perfil=2&Nome=a+b".
                filtro &= separador & key & "=" & HttpUtility.UrlEncode(parametros(key))
                separador = "&"
            Next
            ' With an empty query string, the link ends in a bare "?".
            InsertHyperLink.NavigateUrl += "?" & filtro
            Dim filters As Generic.List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters()
            If filters.Count = 0 Then
                Me.DynamicFilterRepeater1.Visible = False
            Else
                Me.DynamicFilterRepeater1.Visible = True
            End If
        End If

        If ExisteUsuario = "1" Then
            util.Aviso("Login já existente", Page)

            Session("usuarioExistente") = Nothing
        End If

    End Sub

    Protected Sub OnFilterSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Returns to the first page so the old page index does not point past the end of the newly
        ' filtered rows.
        GridView1.PageIndex = 0
    End Sub

    Private Sub GridView1_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound

        ' Header, footer and pager rows hold no DeleteLinkButton, so only data rows are searched.
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim DeleteLinkButton As LinkButton = e.Row.FindControl("DeleteLinkButton")
            DeleteLinkButton.Visible = False

        End If
    End Sub

End Class
