' Edits a decimal column in TextBox1 with five validators. Page_Load also locks the box for the
' "pedidos" table, and ExtractValues returns the converted text under the column name.
Imports System.ComponentModel.DataAnnotations
Imports System.Web.DynamicData

Partial Public Class Decimal_EditField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Public Overrides ReadOnly Property DataControl() As System.Web.UI.Control
        Get
            Return TextBox1
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        TextBox1.ToolTip = Column.Description

        SetUpValidator(RequiredFieldValidator1)
        SetUpValidator(CompareValidator1)
        SetUpValidator(RegularExpressionValidator1)
        SetUpValidator(RangeValidator1)
        SetUpValidator(DynamicValidator1)

        ' The comparison is case-insensitive, so "Pedidos" and "PEDIDOS" both disable editing.
        If Table.Name.ToLower() = "pedidos" Then
            TextBox1.Enabled = False
        End If

    End Sub

    Protected Overrides Sub ExtractValues(ByVal dictionary As System.Collections.Specialized.IOrderedDictionary)
        ' Conversion of the typed text is left to ConvertEditedValue.
        dictionary(Column.Name) = ConvertEditedValue(TextBox1.Text)
    End Sub

End Class
