' Stands in for Catalyst.Web.DynamicData's expression parameters (outside library, not available): the
' where parameters the filter templates hand to DynamicLinqDataSource, each turned into a LINQ condition.
Imports System.Globalization
Imports System.Linq.Expressions
Imports System.Web.UI.WebControls
Imports LinqDataSource = DynamicDataMono.LinqDataSource

Namespace Catalyst.Web.DynamicData

    ''' <summary>A where parameter that becomes a condition on the row; Nothing when it holds no value.</summary>
    Public MustInherit Class ExpressionParameter
        Inherits Parameter

        Public Property ValueType As TypeCode

        Friend MustOverride Function ToExpression(row As ParameterExpression) As Expression

        ''' <summary>The member named by Name; "Usuario.CodUsuario" walks the association.</summary>
        Protected Function Member(row As ParameterExpression) As Expression
            Return LinqDataSource.MemberPath(row, Name)
        End Function

        ''' <summary>The text read through ValueType (when it names one), then in the member's own type.</summary>
        Protected Function Constant(text As String, m As Expression) As Expression
            Dim v As Object = text
            If ValueType <> TypeCode.Empty AndAlso ValueType <> TypeCode.Object Then v = Convert.ChangeType(text, ValueType, CultureInfo.CurrentCulture)
            Return Expression.Constant(LinqDataSource.ConvertTo(v, m.Type), m.Type)
        End Function
    End Class

    Public Class EqualsExpressionParameter
        Inherits ExpressionParameter

        Public Property Value As String

        Friend Overrides Function ToExpression(row As ParameterExpression) As Expression
            If String.IsNullOrEmpty(Value) Then Return Nothing
            Dim m = Member(row)
            Return Expression.Equal(m, Constant(Value, m))
        End Function
    End Class

    ''' <summary>Member equal to any value of the comma-separated ValueList.</summary>
    Public Class InExpressionParameter
        Inherits ExpressionParameter

        Public Property ValueList As String

        Friend Overrides Function ToExpression(row As ParameterExpression) As Expression
            If String.IsNullOrEmpty(ValueList) Then Return Nothing
            Dim m = Member(row)
            Dim e As Expression = Nothing
            For Each v In ValueList.Split(","c)
                Dim eq = Expression.Equal(m, Constant(v, m))
                e = If(e Is Nothing, eq, Expression.OrElse(e, eq))
            Next
            Return e
        End Function
    End Class

    Public Class LikeExpressionParameter
        Inherits ExpressionParameter

        Public Enum LikeType
            ''' <summary>Anchored at neither end: the text may appear anywhere (LIKE '%text%').</summary>
            None
        End Enum

        Public Property Value As String
        Public Property [Like] As LikeType

        Friend Overrides Function ToExpression(row As ParameterExpression) As Expression
            If String.IsNullOrEmpty(Value) Then Return Nothing
            Return Expression.Call(Member(row), "Contains", Nothing, Expression.Constant(Value))
        End Function
    End Class

    ''' <summary>Member between MinValue and MaxValue, both inclusive; an empty bound is left open.</summary>
    Friend Class RangeExpressionParameter
        Inherits ExpressionParameter

        Public MinValue, MaxValue As String

        Friend Overrides Function ToExpression(row As ParameterExpression) As Expression
            Dim m = Member(row)
            Dim e As Expression = Nothing
            If Not String.IsNullOrWhiteSpace(MinValue) Then e = Expression.GreaterThanOrEqual(m, Constant(MinValue, m))
            If Not String.IsNullOrWhiteSpace(MaxValue) Then
                Dim le = Expression.LessThanOrEqual(m, Constant(MaxValue, m))
                e = If(e Is Nothing, le, Expression.AndAlso(e, le))
            End If
            Return e
        End Function
    End Class

End Namespace
