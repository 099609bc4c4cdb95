Imports System.Web.DynamicData

' Display template for a children column: a link to the child table's list filtered by this row.
Partial Public Class ChildrenField
    Inherits DynamicDataMono.FieldTemplateUserControl

    Protected HyperLink1 As Global.System.Web.UI.WebControls.HyperLink

    Public Overrides ReadOnly Property DataControl() As Control
        Get
            Return HyperLink1
        End Get
    End Property

    Protected Overrides Sub OnDataBinding(ByVal e As EventArgs)
        MyBase.OnDataBinding(e)
        ' The caption uses the child table's display name and is set before the Row check, so it
        ' appears even when no row is bound.
        Dim child = ChildrenColumn.ChildTable
        HyperLink1.Text = "Ver " & child.DisplayName
        ' With no bound row, or when the child's matching column is not a foreign key, the link
        ' gets no URL.
        If Row Is Nothing Then Return
        Dim fk = TryCast(ChildrenColumn.ColumnInOtherTable, MetaForeignKeyColumn)
        If fk Is Nothing Then Return
        Dim keys = Table.GetPrimaryKeyValues(Row)
        Dim q As New List(Of String)
        ' Primary key values are paired with foreign key names by position, so both must be in the
        ' same order. Example: key 3 and name CodUsuario give "?CodUsuario=3".
        For i = 0 To fk.ForeignKeyNames.Count - 1
            q.Add(fk.ForeignKeyNames(i) & "=" & HttpUtility.UrlEncode(Convert.ToString(keys(i))))
        Next
        HyperLink1.NavigateUrl = child.GetActionPath(PageAction.List) & "?" & String.Join("&", q)
    End Sub
End Class
