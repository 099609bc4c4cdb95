' Code-behind for the order list page, built on the Dynamic Data list page. On every request it
' hides the grid's first column and the insert link. On the first request it sorts by CodPedido
' descending. It turns query-string keys that name columns into where parameters and copies every
' query-string pair onto the insert link.
Imports System
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.DynamicData

Partial Public Class ListPedidos
    Inherits System.Web.UI.Page

    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        DynamicDataManager1.RegisterControl(GridView1, True)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        table = GridDataSource.GetTable()
        Title = table.DisplayName

        ' This sets the base path of the table's insert action; the query string is appended below
        ' on the first request only.
        InsertHyperLink.NavigateUrl = table.GetActionPath(PageAction.Insert)
        Dim parametros As String = ""
        Dim separador As String = ""

        ' These are hidden on every request, whatever the table's read-only flag says.
        GridView1.Columns(0).Visible = False
        InsertHyperLink.Visible = False

        If Not Page.IsPostBack Then

            ' The sort is set on the first request only, so later postbacks keep whatever sort the
            ' grid then holds.
            GridView1.Sort("CodPedido", SortDirection.Descending)
            With Page.Request.QueryString
                For Each key As String In .AllKeys
                    ' A query-string key that names a column of this table filters by it, typed by
                    ' that column's type code; any other is skipped.
                    If key IsNot Nothing AndAlso table.TryGetColumn(key, Nothing) Then GridDataSource.WhereParameters.Add(key, table.GetColumn(key).TypeCode, .Item(key))
                    ' Every key is appended, whether or not it names a column; only the value is
                    ' URL-encoded.
                    parametros += key & "=" & HttpUtility.UrlEncode(.Item(key)) & separador
                    separador = "&"
                Next
            End With
            ' This reads the table field, so it must run after the GetTable call above.
            CarregarSessions()
            Me.InsertHyperLink.NavigateUrl &= "?" & parametros
            Dim filters As List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters()
            If filters.Count = 0 Then
                DynamicFilterRepeater1.Visible = False
            Else
                DynamicFilterRepeater1.Visible = True
            End If

        End If
    End Sub

    Protected Sub OnFilterSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' A changed filter sends the grid back to its first page of results.
        GridView1.PageIndex = 0
    End Sub

    Private Sub CarregarSessions()
        ' The table name is lower-cased before comparing, so any letter case in the name matches.
        If table.Name.ToLower = "resposta_perguntachaves" Then
            Session("CodPerguntaChave") = Request("CodPerguntaChave")
        End If
    End Sub

End Class
