' Filters a foreign-key column by any number of parent rows selected in ListBox1. ValueList
' carries the selection as comma-joined item values, and GetWhereParameters hands it, typed by the
' parent table's first primary-key column, to a single InExpressionParameter. ListBox1 goes to
' PopulateListControl at Init, so its items exist before ValueList is set.
Imports System.Text
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Catalyst.Web.DynamicData

Public Class ForeignKey_MultiSelect
    Inherits InFilterUserControlBase

    Protected WithEvents ListBox1 As Global.System.Web.UI.WebControls.ListBox

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        PopulateListControl(ListBox1)
    End Sub

    Public Overrides Property ValueList() As String
        Get
            Dim sb As New StringBuilder()
            For Each item As ListItem In ListBox1.Items
                If item.Selected Then
                    ' The comma goes before every selected item but the first: selecting values 3
                    ' and 7 gives "3,7", and selecting none gives an empty string.
                    If sb.Length > 0 Then
                        sb.Append(",")
                    End If
                    sb.AppendFormat("{0}", item.Value)
                End If
            Next
            Return sb.ToString()
        End Get
        Set(ByVal value As String)
            ListBox1.SelectedIndex = -1

            ' Each piece is matched exactly, so in "3, 7" the piece " 7" keeps its space and
            ' matches nothing; unknown values are skipped.
            Dim items() As String = value.Split(","c)
            For Each item As String In items
                Dim listItem As ListItem = ListBox1.Items.FindByValue(item)
                If listItem IsNot Nothing Then
                    listItem.Selected = True
                End If
            Next
        End Set
    End Property

    Public Overrides ReadOnly Property ValueType() As System.TypeCode
        Get
            Return Me.ForeignKeyColumn.ParentTable.PrimaryKeyColumns(0).TypeCode
        End Get
    End Property

    Public Overrides Function GetWhereParameters(ByVal dataSource As System.Web.DynamicData.IDynamicDataSource) As System.Collections.Generic.IEnumerable(Of System.Web.UI.WebControls.Parameter)
        Dim parameter As New InExpressionParameter()
        With parameter
            .Name = String.Format("{0}.{1}", Me.Column.Name, Me.ForeignKeyColumn.ParentTable.PrimaryKeyColumns(0).Name)
            .ValueType = Me.ValueType
            .ValueList = Me.ValueList
        End With
        Return New Parameter() {parameter}
    End Function

End Class
