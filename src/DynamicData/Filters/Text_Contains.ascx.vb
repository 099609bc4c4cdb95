Imports System
Imports System.Web
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Catalyst.Web.DynamicData


Partial Public Class Text_Contains
    Inherits Catalyst.Web.DynamicData.LikeFilterUserControlBase

    ''' <summary>
    ''' The match kind is fixed: the getter returns None whatever is assigned, and the setter
    ''' discards its value.
    ''' </summary>
    Public Overrides Property [Like]() As Catalyst.Web.DynamicData.LikeExpressionParameter.LikeType
        Get
            Return LikeExpressionParameter.LikeType.None
        End Get
        Set(ByVal value As Catalyst.Web.DynamicData.LikeExpressionParameter.LikeType)

        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the text box directly, so the filter value is exactly the typed text,
    ''' untrimmed and possibly empty.
    ''' </summary>
    Public Overrides Property Value() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property
End Class
