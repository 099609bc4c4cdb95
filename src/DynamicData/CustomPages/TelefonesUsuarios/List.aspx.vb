Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TelefonesUsuarioList
    Inherits System.Web.UI.Page

    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        DynamicDataManager1.RegisterControl(GridView1, True)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)

        ' Set on every request, postbacks included, because the row-bound handler reads it.
        table = GridDataSource.GetTable()
        Title = table.DisplayName

        'Coloco as colunas que eu quero
        GridView1.ColumnsGenerator = New ListDataSource(table)


        InsertHyperLink.NavigateUrl = table.GetActionPath(PageAction.Insert)


        'Carregando colunas na URL
        Dim parametros As String = ""
        Dim separador As String = ""


        If (table.IsReadOnly) Then
            GridView1.Columns(0).Visible = False
        End If


        ' The insert link is always hidden, though its URL is still built below.
        InsertHyperLink.Visible = False


        ' Where parameters and the insert URL are set only on first load, so postbacks do not add
        ' them again.
        If Not (Me.Page.IsPostBack) Then
            Dim queryString As System.Collections.Specialized.NameValueCollection = Me.Page.Request.QueryString

            For Each key As String In queryString.AllKeys
                ' A key that names a column becomes a where parameter typed by that column's
                ' TypeCode. Other keys only pass on to the insert link. A query item without "="
                ' gives a Nothing key, which is skipped here.
                If key IsNot Nothing AndAlso table.TryGetColumn(key, Nothing) Then GridDataSource.WhereParameters.Add(key, table.GetColumn(key).TypeCode, queryString(key))
                parametros = parametros & separador & key & "=" & HttpUtility.UrlEncode(queryString(key))
                separador = "&"
            Next
            'Carregando variáveis na session
            CarregarSessions()

            'Carregando coluna nas rotas do banco os parâmetros para inserção
            InsertHyperLink.NavigateUrl = InsertHyperLink.NavigateUrl & "?" & parametros


            ' The filter repeater shows only when the table has filter columns.
            Dim filters As List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters()
            If filters.Count = 0 Then
                DynamicFilterRepeater1.Visible = False
            Else
                DynamicFilterRepeater1.Visible = True
            End If
        End If

    End Sub

    Protected Sub OnFilterSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Resets to page one, since a narrower filter can leave fewer pages than the current
        ' index.
        GridView1.PageIndex = 0
    End Sub

    Private Sub CarregarSessions()

        Select Case table.Name.ToLower
            Case "resposta_perguntachaves"
                ' Request looks in the query string, form, cookies and server variables. A missing
                ' key stores Nothing in session.
                Session("CodPerguntaChave") = Request("CodPerguntaChave")

            Case Else
        End Select
    End Sub

    Private Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' If a data row has no DeleteLinkButton, FindControl gives Nothing and the next use
            ' throws.
            Dim deleteLinkButton As LinkButton = e.Row.FindControl("DeleteLinkButton")

            ' RowIndex counts within the current page, so the first row of each page loses its
            ' delete link. With 10 rows a page, list rows 0 and 10 both lose it.
            If e.Row.RowIndex > 0 Then
                'Os valores a partir de 1, recebem delete habilitado
                deleteLinkButton.Visible = True

            Else
                'Os valores na linha zero, recebem delete desabilitado
                deleteLinkButton.Visible = False
            End If

        End If

    End Sub

End Class
