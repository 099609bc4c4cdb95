Imports Catalyst.Web.DynamicData

''' <summary>
''' Date range filter. The start and end dates live in the two text boxes.
''' </summary>
Public Class DateTime_Range
    Inherits RangeFilterUserControlBase

    Protected WithEvents cMin As Global.System.Web.UI.WebControls.Calendar
    Protected WithEvents cMax As Global.System.Web.UI.WebControls.Calendar
    Protected WithEvents DataIni As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents DataFim As Global.System.Web.UI.WebControls.TextBox

    Public Overrides Property MaxValue() As String
        Get
            ' Adding the last second of the day makes the end date inclusive. "10/05/2014" matches
            ' records up to 23:59:59 that day. An empty box leaves the range open.
            If Me.DataFim.Text = "" Then Return ""
            Return Me.DataFim.Text + " 23:59:59"
        End Get
        Set(ByVal value As String)
            Dim parsedDate As System.DateTime
            ' Only text that parses as a date replaces the box, with its day alone (the getter adds
            ' the time). Anything else leaves its previous text.
            If System.DateTime.TryParse(value, parsedDate) Then
                Me.DataFim.Text = CStr(parsedDate.Date)
            End If
        End Set
    End Property

    Public Overrides Property MinValue() As String
        Get
            Return Me.DataIni.Text
        End Get
        Set(ByVal value As String)
            Dim parsedDate As System.DateTime
            If System.DateTime.TryParse(value, parsedDate) Then
                Me.DataIni.Text = CStr(parsedDate)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Type() As TypeCode
        Get
            Return Me.Column.TypeCode
        End Get
    End Property

End Class
