' Renders a column filter as a drop-down list whose current selection is the filter value, filling
' the list only on the first request.
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData


Partial Public Class FilterUserControl
    Inherits DynamicDataMono.FilterUserControlBase

    Public Overrides ReadOnly Property SelectedValue() As String
        Get
            Return DropDownList1.SelectedValue
        End Get
    End Property

    Public Event SelectedIndexChanged As EventHandler

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Page.IsPostBack Then
            PopulateListControl(Me.DropDownList1)
            ' InitialValue is applied only when non-empty; otherwise the list keeps the selection
            ' it had after being filled.
            If Not String.IsNullOrEmpty(Me.InitialValue) Then
                Me.DropDownList1.SelectedValue = Me.InitialValue
            End If
        End If
    End Sub

End Class
