' Edits a Boolean column through CheckBox1: data binding loads the stored value, and ExtractValues
' writes the checked state back under the column name.
Imports System.ComponentModel.DataAnnotations
Imports System.Web.DynamicData

Partial Public Class Boolean_EditField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Public Overrides ReadOnly Property DataControl() As System.Web.UI.Control
        Get
            Return CheckBox1
        End Get
    End Property

    Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
        MyBase.OnDataBinding(e)

        Dim currentValue = FieldValue

        ' Nothing, meaning a database null, leaves the markup default.
        If (currentValue IsNot Nothing) Then
            CheckBox1.Checked = CType(currentValue, Boolean)
        End If
    End Sub

    Protected Overrides Sub ExtractValues(ByVal dictionary As System.Collections.Specialized.IOrderedDictionary)
        ' Always stores True or False, so a null value read in becomes False once saved.
        dictionary(Column.Name) = CheckBox1.Checked
    End Sub


End Class
