Imports System.Web.DynamicData

' Edit template for a foreign key: a list of the parent table's rows.
Partial Public Class ForeignKey_EditField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Protected DropDownList1 As Global.System.Web.UI.WebControls.DropDownList

    Public Overrides ReadOnly Property DataControl() As Control
        Get
            Return DropDownList1
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        ' The list is filled only while empty, so later loads keep the existing items and the
        ' user's selection.
        If DropDownList1.Items.Count = 0 Then
            ' A key that is part of a non-nullable column must be chosen.
            Dim required = Column.IsRequired OrElse ForeignKeyColumn.ForeignKeyNames.Any(Function(n) Not Table.GetColumn(n).Provider.Nullable)
            ' Optional keys get a leading "[Não definido]" item whose empty value becomes the
            ' selected value when it is chosen.
            If Not required Then DropDownList1.Items.Add(New ListItem("[Não definido]", ""))
            PopulateListControl(DropDownList1)
        End If
    End Sub

    Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
        MyBase.OnDataBinding(e)
        If Mode = DataBoundControlMode.Edit AndAlso Row IsNot Nothing Then
            ' Composite keys are joined with commas to match item values. Example: key parts 4 and
            ' 9 are looked up as "4,9".
            Dim values = ForeignKeyColumn.ForeignKeyNames.Select(Function(n) Convert.ToString(DataBinder.Eval(Row, n)))
            Dim item = DropDownList1.Items.FindByValue(String.Join(",", values))
            ' When no item matches, the list keeps its default selection.
            If item IsNot Nothing Then DropDownList1.SelectedValue = item.Value
        End If
    End Sub

    Protected Overrides Sub ExtractValues(ByVal dictionary As System.Collections.Specialized.IOrderedDictionary)
        ' The selected string, possibly empty, is passed to ExtractForeignKey to fill the key
        ' columns.
        ExtractForeignKey(dictionary, DropDownList1.SelectedValue)
    End Sub
End Class
