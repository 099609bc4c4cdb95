' Shows the Dynamic Data table bound to GridDataSource in GridView1, with its display name as the
' page title. The grid is registered with DynamicDataManager1 during Page_Init, before Page_Load
' runs. On the first request only, Page_Load adds a where parameter for each query-string key that
' matches a column of the table, and it hides the filter repeater when the repeater has no
' filters.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Linq
Imports System.Web

Partial Class ListEmailDestinatarios
    Inherits System.Web.UI.Page
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Passing True lets the manager set the grid's selection from primary-key values in the
        ' URL.
        DynamicDataManager1.RegisterControl(GridView1, True)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        table = GridDataSource.GetTable()
        Title = table.DisplayName

        If table.IsReadOnly Then
            GridView1.Columns(0).Visible = False
        End If

        ' Pega as informações da QueryString filtra pelo campo da pesquisa avançada se tiver dados no QueryString
        If Not (Page.IsPostBack) Then
            Dim qs As NameValueCollection = Page.Request.QueryString
            Dim keys As String() = qs.AllKeys

            For i As Integer = 0 To keys.Length - 1
                ' In "?x=1&abc", the bare "abc" is stored under a null key, so AllKeys holds
                ' Nothing, and the null test below skips it.
                Dim key As [String] = keys(i)
                ' A query-string key that is no column name of the table filters nothing.
                If key IsNot Nothing AndAlso table.TryGetColumn(key, Nothing) Then GridDataSource.WhereParameters.Add(key, table.GetColumn(key).TypeCode, qs(key))
            Next

            Dim columns As List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters
            ' A count of zero means no column of the table offers a filter, so the repeater is
            ' hidden.
            If columns.Count = 0 Then
                DynamicFilterRepeater1.Visible = False
            Else
                DynamicFilterRepeater1.Visible = True
            End If

        End If

    End Sub

    Protected Sub OnFilterSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' A filter change can shorten the result, so a page index kept from before could point
        ' past the last page.
        GridView1.PageIndex = 0
    End Sub


End Class
