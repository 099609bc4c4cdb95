' Shows a foreign-key value as its parent row's display string. It can also link to that parent:
' GetNavigateUrl picks no link, the default foreign-key path, or a path built from a custom
' NavigateUrl.
Imports System.ComponentModel.DataAnnotations
Imports System.Web.DynamicData

Partial Public Class ForeignKeyField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Public Sub New()
        ' Navigation is on unless the markup turns it off.
        _allowNavigation = True
    End Sub

    Private _navigateUrl As String

    Public Property NavigateUrl() As String
        Get
            Return _navigateUrl
        End Get
        Set(value As String)
            _navigateUrl = value
        End Set
    End Property
    Private _allowNavigation As Boolean

    Public Property AllowNavigation() As Boolean
        Get
            Return _allowNavigation
        End Get
        Set(value As Boolean)
            _allowNavigation = value
        End Set
    End Property

    Public Overrides ReadOnly Property DataControl() As System.Web.UI.Control
        Get
            Return Literal1
        End Get
    End Property

    Protected Function GetDisplayString() As String
        ' Looks up the parent table's display text for the stored key, then applies the column's
        ' formatting.
        Return FormatFieldValue(ForeignKeyColumn.ParentTable.GetDisplayString(FieldValue))
    End Function

    Protected Function GetNavigateUrl() As String
        ' Nothing here means the link is left without a target.
        If Not AllowNavigation Then
            Return Nothing
        End If
        ' An unset or empty NavigateUrl falls back to the default path.
        If String.IsNullOrEmpty(Me.NavigateUrl) Then
            Return ForeignKeyPath
        End If
        Return BuildForeignKeyPath(Me.NavigateUrl)
    End Function

End Class
