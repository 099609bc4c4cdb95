' Filters a date column by one day picked on Calendar1; Value carries the selected date as text,
' and ValueType follows the column's own type code rather than a fixed one.
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Catalyst.Web.DynamicData

Public Class DateTime
    Inherits EqualsFilterUserControlBase

    Protected WithEvents Calendar1 As Global.System.Web.UI.WebControls.Calendar

    Public Overrides Property Value() As String
        Get
            ' With no day picked, the Calendar reports DateTime.MinValue: the value is empty and
            ' filters nothing.
            If Calendar1.SelectedDate = System.DateTime.MinValue Then Return ""
            Return Calendar1.SelectedDate.ToString()
        End Get
        Set(ByVal value As String)
            Dim selectedDate As System.DateTime
            ' Text that fails DateTime.TryParse leaves the current selection as it was, so setting
            ' an empty value does not clear a picked day.
            If System.DateTime.TryParse(value, selectedDate) Then
                Calendar1.SelectedDate = selectedDate
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property ValueType() As TypeCode
        Get
            Return Me.Column.TypeCode
        End Get
    End Property

End Class
