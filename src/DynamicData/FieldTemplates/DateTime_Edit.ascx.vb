' Edits a date/time column in TextBox1. Page_Load wires the tooltip and three validators, and
' ExtractValues hands the edited text back keyed by column name.
Imports System.ComponentModel.DataAnnotations
Imports System.Web.DynamicData

Partial Public Class DateTime_EditField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Public Overrides ReadOnly Property DataControl() As System.Web.UI.Control
        Get
            Return TextBox1
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The column's description becomes the hover hint.
        TextBox1.ToolTip = Column.Description

        SetUpValidator(RequiredFieldValidator1)
        SetUpValidator(RegularExpressionValidator1)
        SetUpValidator(DynamicValidator1)
    End Sub

    Protected Overrides Sub ExtractValues(ByVal dictionary As System.Collections.Specialized.IOrderedDictionary)
        ' The raw text goes through ConvertEditedValue instead of being stored as typed.
        dictionary(Column.Name) = ConvertEditedValue(TextBox1.Text)
    End Sub

End Class
