' Stands in for Catalyst.Web.DynamicData.DynamicLinqDataSource (outside library, not available): the
' LinqDataSource of the list pages, which also applies the where parameters of its DynamicFilterRepeater's
' filters (those the user has changed) on top of its own WhereParameters.
Imports System.Linq.Expressions
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Catalyst.Web.DynamicData

    Public Class DynamicLinqDataSource
        Inherits DynamicDataMono.LinqDataSource

        Friend Repeater As DynamicFilterRepeater
        Private _view As FilterView

        Protected Overrides Function CreateView() As LinqDataSourceView
            _view = New FilterView(Me)
            Return _view
        End Function

        ''' <summary>Tells the bound controls to select again.</summary>
        Friend Sub FiltersChanged()
            ' Mono hands the old rows' view state to the rows of the new binding (hiding those that were
            ' the pager and footer): the bound controls drop it first.
            Dim clear = GetType(Control).GetMethod("ClearChildViewState", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each c In Bound(NamingContainer)
                clear.Invoke(c, Nothing)
            Next
            If _view IsNot Nothing Then _view.Changed()
        End Sub

        Private Iterator Function Bound(parent As Control) As IEnumerable(Of Control)
            For Each c As Control In parent.Controls
                If TypeOf c Is DataBoundControl AndAlso DirectCast(c, DataBoundControl).DataSourceID = ID Then Yield c
                For Each d In Bound(c)
                    Yield d
                Next
            Next
        End Function

        Protected Friend Overrides Function FilterQuery(query As IQueryable) As IQueryable
            query = MyBase.FilterQuery(query)
            If Repeater Is Nothing Then Return query
            Dim row = Expression.Parameter(query.ElementType, "r")
            For Each f In Repeater.Filters.Where(Function(x) x.Active)
                For Each p In f.GetWhereParameters(Me).OfType(Of ExpressionParameter)()
                    Dim cond = p.ToExpression(row)
                    If cond IsNot Nothing Then query = WhereLambda(query, Expression.Lambda(cond, row))
                Next
            Next
            Return query
        End Function

        Private Class FilterView
            Inherits DynamicDataMono.LinqDataSourceFixView

            Public Sub New(owner As DynamicLinqDataSource)
                MyBase.New(owner)
            End Sub

            Friend Sub Changed()
                OnDataSourceViewChanged(EventArgs.Empty)
            End Sub
        End Class
    End Class

End Namespace
