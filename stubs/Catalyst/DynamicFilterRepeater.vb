' Stands in for Catalyst.Web.DynamicData.DynamicFilterRepeater (outside library, not available): for the
' table of its DynamicLinqDataSource, one filter template from ~/DynamicData/Filters per filterable column
' (the template the column's FilterUIHint names, else ForeignKey or Boolean by its kind), each after the
' column's display name. A filter applies once the user changes it; a change re-filters the data source
' and raises FilterSelectedIndexChanged.
Imports System.ComponentModel.DataAnnotations
Imports System.Web
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Catalyst.Web.DynamicData

    Public Class DynamicFilterRepeater
        Inherits Panel
        Implements INamingContainer

        ''' <summary>ID of the DynamicLinqDataSource; empty takes the first one in the naming container.</summary>
        Public Property DataSourceID As String

        Public Event FilterSelectedIndexChanged As EventHandler

        Friend ReadOnly Filters As New List(Of DynamicFilterBase)

        Private ReadOnly Property DataSource As DynamicLinqDataSource
            Get
                If Not String.IsNullOrEmpty(DataSourceID) Then Return DirectCast(NamingContainer.FindControl(DataSourceID), DynamicLinqDataSource)
                Return Find(NamingContainer)
            End Get
        End Property

        Private Shared Function Find(c As Control) As DynamicLinqDataSource
            ' Data-bound controls are not searched: reading their Controls before view state loads loses their rows.
            For Each ch As Control In c.Controls
                Dim d = If(TryCast(ch, DynamicLinqDataSource), If(TypeOf ch Is DataBoundControl, Nothing, Find(ch)))
                If d IsNot Nothing Then Return d
            Next
            Return Nothing
        End Function

        Private Shared Function TemplateName(c As MetaColumn) As String
            Dim hint = c.Attributes.OfType(Of FilterUIHintAttribute)().FirstOrDefault()
            If hint IsNot Nothing Then Return hint.FilterUIHint
            If Not c.Scaffold Then Return Nothing
            If TypeOf c Is MetaForeignKeyColumn Then Return "ForeignKey"
            If c.ColumnType Is GetType(Boolean) Then Return "Boolean"
            Return Nothing
        End Function

        Public Function GetFilters() As List(Of MetaColumn)
            Return DataSource.GetTable().Columns.Where(Function(c) TemplateName(c) IsNot Nothing).ToList()
        End Function

        ' Built once every control (the data source too) has its Init, before view state and form data load.
        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            AddHandler Page.InitComplete, AddressOf Build
        End Sub

        Private Sub Build(sender As Object, e As EventArgs)
            Dim ds = DataSource
            ds.Repeater = Me
            For Each c In GetFilters()
                Dim f = DirectCast(Page.LoadControl("~/DynamicData/Filters/" & TemplateName(c) & ".ascx"), DynamicFilterBase)
                f.ID = c.Name
                f.Column = c
                Controls.Add(New LiteralControl("<span class=""filtro"">" & HttpUtility.HtmlEncode(c.DisplayName) & "</span> "))
                Controls.Add(f)
                Filters.Add(f)
                Hook(f, f)
            Next
            If Filters.Count = 0 Then Visible = False
        End Sub

        Private Sub Hook(f As DynamicFilterBase, c As Control)
            Dim changed As EventHandler = Sub(s, e) OnFilterChanged(f)
            For Each ch As Control In c.Controls
                If TypeOf ch Is ListControl Then AddHandler DirectCast(ch, ListControl).SelectedIndexChanged, changed
                If TypeOf ch Is CheckBox Then AddHandler DirectCast(ch, CheckBox).CheckedChanged, changed
                If TypeOf ch Is TextBox Then AddHandler DirectCast(ch, TextBox).TextChanged, changed
                If TypeOf ch Is Calendar Then AddHandler DirectCast(ch, Calendar).SelectionChanged, changed
                Hook(f, ch)
            Next
        End Sub

        Private Sub OnFilterChanged(f As DynamicFilterBase)
            f.Active = True
            DataSource.FiltersChanged()
            RaiseEvent FilterSelectedIndexChanged(f, EventArgs.Empty)
        End Sub
    End Class

End Namespace
