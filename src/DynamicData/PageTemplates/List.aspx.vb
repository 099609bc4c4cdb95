Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData
Imports System.Collections.Generic
Imports System.Collections.Specialized

Partial Public Class List
    Inherits System.Web.UI.Page

    Protected table As MetaTable

    Protected Sub Page_Init(sender As Object, e As EventArgs)
        DynamicDataManager1.RegisterControl(GridView1, True)
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs)
        table = GridDataSource.GetTable()
        Title = table.DisplayName

        InsertHyperLink.NavigateUrl = table.GetActionPath(PageAction.Insert)

        Dim separador As String
        Dim filtro As String = ""
        separador = ""

        ' Disable various options if the table is readonly
        If table.IsReadOnly Then
            GridView1.Columns(0).Visible = False
            InsertHyperLink.Visible = False
        End If

        If Not Page.IsPostBack Then
            ' Filter the grid by the query string values and pass them on to the insert page
            Dim queryString As NameValueCollection = Page.Request.QueryString
            For Each chave As String In queryString.AllKeys
                If chave IsNot Nothing AndAlso table.TryGetColumn(chave, Nothing) Then GridDataSource.WhereParameters.Add(chave, table.GetColumn(chave).TypeCode, queryString(chave))
                filtro = filtro & separador & chave & "=" & HttpUtility.UrlEncode(queryString(chave))
                separador = "&"
            Next

            CarregarSessions()

            InsertHyperLink.NavigateUrl = InsertHyperLink.NavigateUrl & "?" & filtro

            ' Get the list of filters
            Dim filterList As System.Collections.Generic.List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters()

            ' Hide the filter UI if there are no filters for this table
            If filterList.Count = 0 Then
                DynamicFilterRepeater1.Visible = False
            Else
                DynamicFilterRepeater1.Visible = True
            End If
        End If

    End Sub

    Protected Sub OnFilterSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' When a filter is changed, reset the page
        GridView1.PageIndex = 0
    End Sub

    Private Sub CarregarSessions()
        If table.Name.ToLower() = "resposta_perguntachaves" Then
            Session("CodPerguntaChave") = Request("CodPerguntaChave")
        End If
    End Sub

End Class
