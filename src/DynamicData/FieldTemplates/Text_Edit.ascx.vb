' Edits a text column in TextBox1, which DataControl also returns. Page_Load sizes the box from
' the column's maximum length, makes it multiline when the lowered table name contains "video" and
' the column name "descricao", sets the tooltip, and passes the three validators to
' SetUpValidator; ExtractValues later stores the converted text under the column's name.
Imports System.Collections.Specialized
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Text_EditField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Protected TextBox1 As Global.System.Web.UI.WebControls.TextBox
    Protected RequiredFieldValidator1 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected RegularExpressionValidator1 As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected DynamicValidator1 As Global.System.Web.DynamicData.DynamicValidator

    Public Overrides ReadOnly Property DataControl() As Control
        Get
            Return TextBox1
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        TextBox1.MaxLength = Column.MaxLength
        ' A limit of 12 gives 12 visible columns, while a limit of 20 or more keeps the box's
        ' default width.
        If Column.MaxLength < 20 Then
            TextBox1.Columns = Column.MaxLength
        End If

        If Table.Name.ToLower.Contains("video") And _
           Column.Name.ToLower.Contains("descricao") Then
            TextBox1.TextMode = TextBoxMode.MultiLine
        End If
        TextBox1.ToolTip = Column.Description

        SetUpValidator(RequiredFieldValidator1)
        SetUpValidator(RegularExpressionValidator1)
        SetUpValidator(DynamicValidator1)
    End Sub

    Protected Overrides Sub ExtractValues(ByVal dictionary As IOrderedDictionary)
        dictionary(Column.Name) = ConvertEditedValue(TextBox1.Text)
    End Sub
End Class
