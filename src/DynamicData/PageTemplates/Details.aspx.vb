Imports System
Imports System.ComponentModel.DataAnnotations
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class Details
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Assigned in Page_Load and read by DetailsView1_ItemDeleted later in the same request.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        ' Registered during Init so the manager knows the DetailsView before Load and binding.
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        table = DetailsDataSource.GetTable()
        Me.Title = table.DisplayName

        ListHyperLink.NavigateUrl = table.ListActionPath
    End Sub

    Protected Sub DetailsView1_ItemDeleted(ByVal sender As Object, ByVal e As DetailsViewDeletedEventArgs)
        ' Redirects also when the exception was already handled; only an unhandled one keeps the
        ' user here.
        If e.Exception IsNot Nothing AndAlso Not e.ExceptionHandled Then
        Else
            ' Navigate back to the list page when deletion succeeds
            Response.Redirect(table.ListActionPath)
        End If

    End Sub
End Class
