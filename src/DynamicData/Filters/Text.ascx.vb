' Filters a text column by whatever is typed in TextBox1; Value reads and writes the box's text
' unchanged, and ValueType reports the column's type code.
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Catalyst.Web.DynamicData


Public Class Text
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
