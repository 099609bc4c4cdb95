' Edits long text in TextBox1, limited to the column's maximum length. It wires three validators,
' and ExtractValues returns the converted text keyed by column name.
Imports System.ComponentModel.DataAnnotations
Imports System.Web.DynamicData

Partial Public Class MultilineText_EditField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Public Overrides ReadOnly Property DataControl() As System.Web.UI.Control
        Get
            Return TextBox1
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The column's MaxLength caps the characters a user can enter.
        TextBox1.MaxLength = Column.MaxLength
        TextBox1.ToolTip = Column.Description

        SetUpValidator(RequiredFieldValidator1)
        SetUpValidator(RegularExpressionValidator1)
        SetUpValidator(DynamicValidator1)
    End Sub

    Protected Overrides Sub ExtractValues(ByVal dictionary As System.Collections.Specialized.IOrderedDictionary)
        ' Edited text passes through ConvertEditedValue.
        dictionary(Column.Name) = ConvertEditedValue(TextBox1.Text)
    End Sub

End Class
