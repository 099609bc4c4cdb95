' Shows a Boolean column read-only by setting CheckBox1 from the bound field value during data
' binding.
Imports System.ComponentModel.DataAnnotations
Imports System.Web.DynamicData

Partial Public Class BooleanField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Public Overrides ReadOnly Property DataControl() As System.Web.UI.Control
        Get
            Return CheckBox1
        End Get
    End Property

    Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
        MyBase.OnDataBinding(e)

        Dim currentValue = FieldValue

        ' A Nothing value leaves the checkbox as declared in markup.
        If (currentValue IsNot Nothing) Then
            CheckBox1.Checked = CType(currentValue, Boolean)
        End If
    End Sub

End Class
