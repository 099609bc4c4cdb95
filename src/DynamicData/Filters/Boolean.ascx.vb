' Filters a boolean column with one check box: Value reports its checked state as "True" or
' "False", and the setter applies only text that Boolean.TryParse accepts.
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Catalyst.Web.DynamicData

Public Class _Boolean
    Inherits EqualsFilterUserControlBase

    Protected WithEvents CheckBox1 As Global.System.Web.UI.WebControls.CheckBox

    Public Overrides Property Value() As String
        Get
            Return CheckBox1.Checked.ToString()
        End Get
        Set(ByVal value As String)
            Dim isChecked As Boolean
            ' Empty or unparsable text keeps the previous checked state.
            If Boolean.TryParse(value, isChecked) Then
                CheckBox1.Checked = isChecked
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property ValueType() As TypeCode
        Get
            Return TypeCode.Boolean
        End Get
    End Property

End Class
