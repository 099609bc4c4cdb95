' Lists the rows of the table bound to GridDataSource with Dynamic Data. Page_Load reads the table
' on each request to set the title and insert path. On the first request it stores a session value
' for one table and hides the filter repeater when there are no filters. Row binding hides the
' delete button of every data row.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData
Imports System.Collections.Generic


Partial Public Class ParametroList
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Assigned in Page_Load before CarregarSessions reads its name.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)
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
            CarregarSessions()


            Dim filters As List(Of MetaColumn) = DynamicFilterRepeater1.GetFilters()
            If filters.Count = 0 Then
                DynamicFilterRepeater1.Visible = False
            Else
                DynamicFilterRepeater1.Visible = True
            End If
        End If


    End Sub

    Protected Sub OnFilterSelectedIndexChanged(sender As Object, e As EventArgs)
        ' Back to page one, so a narrower filter does not leave the grid beyond its last page.
        GridView1.PageIndex = 0
    End Sub

    Private Sub CarregarSessions()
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
