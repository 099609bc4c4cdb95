' Displays a date/time column through Literal1, which serves as the template's data control.
Imports System.ComponentModel.DataAnnotations
Imports System.Web.DynamicData

Partial Public Class DateTimeField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Public Overrides ReadOnly Property DataControl() As System.Web.UI.Control
        Get
            Return Literal1
        End Get
    End Property

End Class
