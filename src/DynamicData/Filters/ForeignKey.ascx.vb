' Filters a foreign-key column by one parent row picked from DropDownList1. The list goes to
' PopulateListControl at Init, before any Value set looks up an item, and GetWhereParameters turns
' the selected value into one equality parameter typed by the parent table's first primary-key
' column.
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Catalyst.Web.DynamicData

Public Class ForeignKey
    Inherits EqualsFilterUserControlBase

    Protected WithEvents DropDownList1 As Global.System.Web.UI.WebControls.DropDownList

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        PopulateListControl(DropDownList1)
    End Sub

    Public Overrides Property Value() As String
        Get
            Return DropDownList1.SelectedValue
        End Get
        Set(ByVal value As String)
            ' Clearing first means a value not found in the list leaves nothing selected rather
            ' than the previous choice.
            DropDownList1.SelectedIndex = -1

            Dim item As New ListItem()
            item = DropDownList1.Items.FindByValue(value)
            If item IsNot Nothing Then
                item.Selected = True
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property ValueType() As System.TypeCode
        Get
            Return Me.ForeignKeyColumn.ParentTable.PrimaryKeyColumns(0).TypeCode
        End Get
    End Property

    Public Overrides Function GetWhereParameters(ByVal dataSource As System.Web.DynamicData.IDynamicDataSource) As System.Collections.Generic.IEnumerable(Of System.Web.UI.WebControls.Parameter)
        Dim parameter As New EqualsExpressionParameter()
        With parameter
            ' Column and parent key are joined with a dot, e.g. "Author.Id".
            .Name = String.Format("{0}.{1}", Me.Column.Name, Me.ForeignKeyColumn.ParentTable.PrimaryKeyColumns(0).Name)
            .ValueType = Me.ValueType
            .Value = Me.Value
        End With
        Return New Parameter() {parameter}
    End Function

End Class
