' Filters a decimal column by the raw text of TextBox1, passed through unchanged both ways with no
' parsing here; ValueType is the column's type code.
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Catalyst.Web.DynamicData

Public Class _Decimal
    Inherits EqualsFilterUserControlBase

    Protected WithEvents TextBox1 As Global.System.Web.UI.WebControls.TextBox

    Public Overrides Property Value() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property

    Public Overrides ReadOnly Property ValueType() As TypeCode
        Get
            Return Me.Column.TypeCode
        End Get
    End Property

End Class
