' Stands in for System.Web.DynamicData.FilterRepeater and FilterUserControlBase (the ListDetails page's
' filters): Mono's throw from OnInit, DataBind, item creation, GetWhereParameters, Column, InitialValue and
' PopulateListControl, and Mono's FilterRepeater starts invisible. FilterRepeater is tag-mapped; FilterUserControl's code-behind Inherits
' DynamicDataMono.FilterUserControlBase. A filter is shown for each foreign-key and Boolean column.
Imports System.Web
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace DynamicDataMono

    Public Class FilterRepeater
        Inherits System.Web.DynamicData.FilterRepeater

        Private _table As MetaTable
        Private _visible As Boolean = True

        ' Mono's keeps Visible in a field that starts False.
        Public Overrides Property Visible As Boolean
            Get
                Return _visible AndAlso (Parent Is Nothing OrElse Parent.Visible)
            End Get
            Set(value As Boolean)
                _visible = value
            End Set
        End Property

        Private ReadOnly Property MetaTable As MetaTable
            Get
                If _table Is Nothing Then
                    If Not String.IsNullOrEmpty(TableName) Then
                        _table = MetaModel.Default.GetTable(TableName)
                    Else
                        _table = DynamicDataMono.DynamicDataRouteHandler.RequestTable(Context)
                    End If
                End If
                Return _table
            End Get
        End Property

        Protected Overrides Function GetFilteredColumns() As IEnumerable(Of MetaColumn)
            Return MetaTable.Columns.Where(Function(c) c.Scaffold AndAlso (TypeOf c Is MetaForeignKeyColumn OrElse c.ColumnType Is GetType(Boolean))).ToList()
        End Function

        ' Mono's OnInit throws; the items are bound here on the first request and rebuilt from view state after.
        Protected Overrides Sub OnInit(e As EventArgs)
            If Not Page.IsPostBack Then DataBind()
        End Sub

        Public Overrides Sub DataBind()
            DataSource = GetFilteredColumns()
            OnDataBinding(EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnItemCreated(e As RepeaterItemEventArgs)
            OnFilterItemCreated(e.Item)
        End Sub

        Friend Function ColumnAt(index As Integer) As MetaColumn
            Return GetFilteredColumns()(index)
        End Function

        ' Mono's throws; the filter finds its column itself (FilterUserControlBase.Column).
        Protected Overrides Sub OnFilterItemCreated(item As RepeaterItem)
        End Sub

        Public Overrides Function GetWhereParameters(dataSource As IDynamicDataSource) As IEnumerable(Of Parameter)
            Dim result As New List(Of Parameter)
            For Each item As RepeaterItem In Items
                Dim f = TryCast(item.FindControl(If(DynamicFilterContainerId, "DynamicFilter")), FilterUserControlBase)
                If f Is Nothing OrElse f.Column Is Nothing OrElse String.IsNullOrEmpty(f.SelectedValue) Then Continue For
                Dim fk = TryCast(f.Column, MetaForeignKeyColumn)
                If fk Is Nothing Then
                    result.Add(New Parameter(f.Column.Name, f.Column.TypeCode, f.SelectedValue))
                Else
                    Dim values = f.SelectedValue.Split(","c)
                    For i = 0 To fk.ForeignKeyNames.Count - 1
                        result.Add(New Parameter(fk.ForeignKeyNames(i), TypeCode.Empty, values(i)))
                    Next
                End If
            Next
            Return result
        End Function
    End Class

    Public Class FilterUserControlBase
        Inherits System.Web.DynamicData.FilterUserControlBase

        Private _column As MetaColumn

        ' Mono's Repeater adds an item (running its Init) before OnItemCreated: the column is then found
        ' from the item's index.
        Public Shadows ReadOnly Property Column As MetaColumn
            Get
                If _column Is Nothing Then
                    Dim item = TryCast(NamingContainer, RepeaterItem)
                    Dim rep = TryCast(item?.NamingContainer, FilterRepeater)
                    If rep IsNot Nothing AndAlso item.ItemIndex >= 0 Then SetColumn(rep.ColumnAt(item.ItemIndex))
                End If
                Return _column
            End Get
        End Property

        Friend Sub SetColumn(c As MetaColumn)
            _column = c
            DataField = c.Name
        End Sub

        ''' <summary>The filter's value from the query string (by column or foreign-key name).</summary>
        Public Shadows ReadOnly Property InitialValue As String
            Get
                Dim fk = TryCast(Column, MetaForeignKeyColumn)
                Dim key = If(fk IsNot Nothing, fk.ForeignKeyNames(0), Column.Name)
                Return Request.QueryString(key)
            End Get
        End Property

        Public Shadows Sub PopulateListControl(listControl As ListControl)
            Dim fk = TryCast(Column, MetaForeignKeyColumn)
            If fk IsNot Nothing Then
                FieldTemplateUserControl.FillWithParentRows(listControl, fk.ParentTable)
            ElseIf Column.ColumnType Is GetType(Boolean) Then
                listControl.Items.Add(New ListItem("True", "True"))
                listControl.Items.Add(New ListItem("False", "False"))
            End If
        End Sub

        ' Handler named in FilterUserControl.ascx: raises the code-behind's own SelectedIndexChanged event.
        Protected Sub DropDownList1_SelectedIndexChanged(sender As Object, e As EventArgs)
            Dim t = Me.GetType()
            While t IsNot Nothing
                Dim f = t.GetField("SelectedIndexChangedEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
                If f IsNot Nothing Then
                    DirectCast(f.GetValue(Me), EventHandler)?.Invoke(Me, e)
                    Return
                End If
                t = t.BaseType
            End While
        End Sub
    End Class

End Namespace
