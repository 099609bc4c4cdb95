' Stands in for Catalyst.Web.DynamicData's filter user control bases (outside library, not available): the
' bases of the filter templates in ~/DynamicData/Filters, which DynamicFilterRepeater loads per column.
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Catalyst.Web.DynamicData

    Public MustInherit Class DynamicFilterBase
        Inherits UserControl

        ''' <summary>The column filtered (set by DynamicFilterRepeater before the template's Init).</summary>
        Public Property Column As MetaColumn

        ''' <summary>True once the user changed the filter: from then on it filters the list.</summary>
        Friend Property Active As Boolean
            Get
                Return CBool(If(ViewState("Active"), False))
            End Get
            Set(value As Boolean)
                ViewState("Active") = value
            End Set
        End Property

        Public ReadOnly Property ForeignKeyColumn As MetaForeignKeyColumn
            Get
                Dim fk = DirectCast(Column, MetaForeignKeyColumn)
                ' Mono never sets ParentTable: take it from the column's association.
                If fk.ParentTable Is Nothing Then
                    Dim parent = fk.Model.Tables.First(Function(t) t.EntityType Is fk.Provider.Association.ToTable.EntityType)
                    GetType(MetaForeignKeyColumn).GetProperty("ParentTable").SetValue(fk, parent, Nothing)
                End If
                Return fk
            End Get
        End Property

        ''' <summary>One item per row of the parent table: its display text and primary key.</summary>
        Public Sub PopulateListControl(listControl As ListControl)
            Dim parent = ForeignKeyColumn.ParentTable
            For Each row In parent.GetQuery()
                listControl.Items.Add(New ListItem(parent.GetDisplayString(row), parent.GetPrimaryKeyString(row)))
            Next
        End Sub

        Public MustOverride Function GetWhereParameters(dataSource As IDynamicDataSource) As IEnumerable(Of Parameter)
    End Class

    Public MustInherit Class EqualsFilterUserControlBase
        Inherits DynamicFilterBase

        Public MustOverride Property Value As String
        Public MustOverride ReadOnly Property ValueType As TypeCode

        Public Overrides Function GetWhereParameters(dataSource As IDynamicDataSource) As IEnumerable(Of Parameter)
            Return {New EqualsExpressionParameter With {.Name = Column.Name, .ValueType = ValueType, .Value = Value}}
        End Function
    End Class

    Public MustInherit Class RangeFilterUserControlBase
        Inherits DynamicFilterBase

        Public MustOverride Property MinValue As String
        Public MustOverride Property MaxValue As String
        Public MustOverride ReadOnly Property Type As TypeCode

        Public Overrides Function GetWhereParameters(dataSource As IDynamicDataSource) As IEnumerable(Of Parameter)
            Return {New RangeExpressionParameter With {.Name = Column.Name, .ValueType = Type, .MinValue = MinValue, .MaxValue = MaxValue}}
        End Function
    End Class

    Public MustInherit Class InFilterUserControlBase
        Inherits DynamicFilterBase

        Public MustOverride Property ValueList As String
        Public MustOverride ReadOnly Property ValueType As TypeCode

        Public Overrides Function GetWhereParameters(dataSource As IDynamicDataSource) As IEnumerable(Of Parameter)
            Return {New InExpressionParameter With {.Name = Column.Name, .ValueType = ValueType, .ValueList = ValueList}}
        End Function
    End Class

    Public MustInherit Class LikeFilterUserControlBase
        Inherits DynamicFilterBase

        Public MustOverride Property [Like] As LikeExpressionParameter.LikeType
        Public MustOverride Property Value As String

        Public Overrides Function GetWhereParameters(dataSource As IDynamicDataSource) As IEnumerable(Of Parameter)
            Return {New LikeExpressionParameter With {.Name = Column.Name, .Like = [Like], .Value = Value}}
        End Function
    End Class

End Namespace
