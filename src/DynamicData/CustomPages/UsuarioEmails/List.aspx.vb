Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ListUsuarioEmails
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set on every Page_Load from the grid's data source, so it is Nothing during Page_Init and
    ''' must not be read there.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        ' Registration happens in Init, before Page_Load asks the grid's data source for its
        ' table.
        DynamicDataManager1.RegisterControl(GridView1, True)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        table = GridDataSource.GetTable()
        Title = table.DisplayName

        If (table.IsReadOnly) Then
            ' For read-only tables the first grid column is hidden; this assumes the grid has at
            ' least one column.
            GridView1.Columns(0).Visible = False
        End If

        If Not (Me.Page.IsPostBack) Then
            Dim queryString As System.Collections.Specialized.NameValueCollection = Me.Page.Request.QueryString

            For Each key As String In queryString.AllKeys
                ' Each query-string key that names a column of this table becomes a where
                ' parameter typed by that column, and other keys are skipped. Example: ?Email=x
                ' adds an Email filter with value "x" only if Email is a column.
                If key IsNot Nothing AndAlso table.TryGetColumn(key, Nothing) Then GridDataSource.WhereParameters.Add(key, table.GetColumn(key).TypeCode, queryString(key))
            Next


            Dim filters As List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters()
            If filters.Count = 0 Then
                DynamicFilterRepeater1.Visible = False
            Else
                DynamicFilterRepeater1.Visible = True
            End If
        End If

    End Sub

    Protected Sub OnFilterSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Going back to page 0 keeps the grid from showing a page index past the end of the newly
        ' filtered rows.
        GridView1.PageIndex = 0
    End Sub
End Class
