' Filters an integer column by a range: tbMin holds the lower bound and tbMax the upper, each
' passed as raw text without parsing, and Type reports the column's type code.
Imports Catalyst.Web.DynamicData

Public Class Integer_Range
    Inherits RangeFilterUserControlBase

    Protected WithEvents tbMin As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tbMax As Global.System.Web.UI.WebControls.TextBox

    Public Overrides Property MaxValue() As String
        Get
            Return tbMax.Text
        End Get
        Set(ByVal value As String)
            tbMax.Text = value
        End Set
    End Property

    Public Overrides Property MinValue() As String
        Get
            Return tbMin.Text
        End Get
        Set(ByVal value As String)
            Me.tbMin.Text = value
        End Set
    End Property

    Public Overrides ReadOnly Property Type() As TypeCode
        Get
            Return Me.Column.TypeCode
        End Get
    End Property

End Class
