' Lists rows of the maintenance-user table in a filterable grid, applying query-string values as
' data-source filters and carrying them on to the insert link. Page_Init must register the grid
' before Page_Load fills the shared table field, which the row-binding handler and
' CarregarSessions then read. On the first request only, the query string becomes both WHERE
' parameters and a rebuilt query for the insert page. Each bound row gets a link to that user's
' permissions list.
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData

Partial Class ListUsuarioManutencaos
    Inherits System.Web.UI.Page

    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        ' Passing True lets the grid's selected row follow a primary key given in the URL.
        DynamicDataManager1.RegisterControl(GridView1, True)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        table = GridDataSource.GetTable()
        Title = table.DisplayName
        InsertHyperLink.NavigateUrl = table.GetActionPath(PageAction.Insert)

        Dim Url As String = ""
        Dim Amper As String = ""


        ' In a single-line If, both colon-separated statements depend on the condition, so
        ' read-only tables lose both the first column and the insert link.
        If table.IsReadOnly Then GridView1.Columns(0).Visible = False : InsertHyperLink.Visible = False

        If Not Page.IsPostBack Then
            Dim qs As System.Collections.Specialized.NameValueCollection
            qs = Page.Request.QueryString


            ' Separate the QueryString content and put in string
            Dim parameters As String() = qs.AllKeys
            ' Example: ?CodContrato=5&Nome=a b gives Url "CodContrato=5&Nome=a+b"; the value is
            ' URL-encoded but the key is not.
            For Each parameter As String In parameters

                ' Loop each QueryString to set parameter
                If qs(parameter) <> "I" And parameter <> "CodSucesso" Then  'Necessario somente nas tabelas de relação ( uma para muitos e a Tabela secundaria entra no modo de insert sozinha)
                    ' Every other key that names a column of this table filters by it, typed by
                    ' GetColumn.
                    If parameter IsNot Nothing AndAlso table.TryGetColumn(parameter, Nothing) Then GridDataSource.WhereParameters.Add(parameter, table.GetColumn(parameter).TypeCode, qs(parameter))
                    Url = Url + Amper + parameter + "=" + HttpUtility.UrlEncode(qs(parameter))
                    Amper = "&"
                End If
            Next

            ' Needs table, which Page_Load has already set above.
            CarregarSessions()
            ' "?" is appended even when Url is empty.
            InsertHyperLink.NavigateUrl = InsertHyperLink.NavigateUrl & "?" & Url

            Dim listaFiltros As List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters()
            ' Hides the filter area when the table has no filterable columns.
            If listaFiltros.Count = 0 Then
                DynamicFilterRepeater1.Visible = False
            Else
                DynamicFilterRepeater1.Visible = True
            End If
        End If

    End Sub

    Protected Sub OnFilterSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Returns to the first page so a narrower filter is not shown on a page index beyond its
        ' results.
        GridView1.PageIndex = 0
    End Sub

 
    Private Sub CarregarSessions()
        If table.Name.ToLower() = "resposta_perguntachaves" Then
            ' Request() reads the value from the query string, form, cookies or server variables,
            ' whichever has it.
            Session("CodPerguntaChave") = Request("CodPerguntaChave")
        End If
    End Sub

    Private Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        ' Any error while formatting a row is swallowed, so binding carries on with the row
        ' unformatted.
        Try

            Dim tableName As String = table.EntityType.Name.ToLower()

            Select Case tableName
                Case "usuariomanutencao" : FormatarGridUsuarioManutencao(sender, e)
            End Select

        Catch ex As Exception
        End Try
    End Sub

    Private Sub FormatarGridUsuarioManutencao(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs)
        If e.Row.RowType = DataControlRowType.DataRow OrElse e.Row.RowType = DataControlRowType.Header Then
            Dim CodUsuarioManutencao As Integer

            Dim objUsuario As VOL.EvimailContext.UsuarioManutencao
            Dim PermissoesLink As System.Web.UI.WebControls.HyperLink
            If e.Row.RowType = DataControlRowType.DataRow Then
                objUsuario = e.Row.DataItem
                CodUsuarioManutencao = objUsuario.CodUsuarioManutencao
                PermissoesLink = DirectCast(e.Row.FindControl("PermissoesLink"), System.Web.UI.WebControls.HyperLink)
                ' Example: CodUsuarioManutencao 7 gives
                ' "/Permissaos/List.aspx?codusuariomanutencao=7".
                PermissoesLink.NavigateUrl = "/Permissaos/List.aspx?codusuariomanutencao=" & CodUsuarioManutencao
            End If

            ' Runs for header and data rows alike, so the first column keeps one width.
            e.Row.Cells(0).Width = 150
        End If
    End Sub
End Class
