' Stands in for parts of System.Web.DynamicData that Mono leaves unimplemented around the data controls:
' - DynamicDataManager (tag-mapped): Mono's RegisterControl sets a generator that drops the GridView's /
'   DetailsView's declared columns, makes Mono's empty DynamicFields and sets no DataKeyNames. This one
'   sets the keys and a generator of the declared fields plus a DynamicDataMono.DynamicField per column
'   (per column of the page's own generator, where a page sets one).
' - DynamicQueryStringParameter (tag-mapped): Mono's throws; this one gives a parameter per primary key
'   read from the query string (Details / Edit by key).
' - DynamicControlParameter: Mono's constructor throws, so it cannot be derived from; this one (markup
'   prefix "ddm") gives a GridView's selected keys or a FilterRepeater's filters as where-parameters.
Imports System.Web
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace DynamicDataMono

    Public Class DynamicDataManager
        Inherits System.Web.DynamicData.DynamicDataManager

        ' After the page's Init (RegisterControl runs in Page_Init) Mono's generators give way to one that keeps
        ' the declared fields (templates and all) and adds a DynamicDataMono.DynamicField per column; the
        ' fields are built anew on every request, so none of them has to live in view state.
        ' A page may set a generator of its own in Page_Load (ListDataSource): it is wrapped the same way
        ' once loading completes, before the control binds.
        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            AddHandler Page.InitComplete, Sub(s, a) Visit(Page)
            AddHandler Page.LoadComplete, Sub(s, a) Visit(Page)
        End Sub

        ' Walks the page without opening data controls or repeaters (opening their Controls before their view
        ' state loads loses their rows).
        Private Sub Visit(c As Control)
            For Each child As Control In c.Controls
                Dim gv = TryCast(child, GridView), dv = TryCast(child, DetailsView)
                If gv IsNot Nothing Then
                    If gv.ColumnsGenerator Is Nothing OrElse TypeOf gv.ColumnsGenerator Is FieldGenerator Then Continue For
                    Dim g = FieldGenerator.For(gv, gv.Columns, False, gv.ColumnsGenerator, Me)
                    gv.ColumnsGenerator = g
                    If g IsNot Nothing AndAlso gv.DataKeyNames.Length = 0 Then gv.DataKeyNames = g.Keys
                ElseIf dv IsNot Nothing Then
                    If dv.RowsGenerator Is Nothing OrElse TypeOf dv.RowsGenerator Is FieldGenerator Then Continue For
                    Dim g = FieldGenerator.For(dv, dv.Fields, True, dv.RowsGenerator, Me)
                    dv.RowsGenerator = g
                    If g IsNot Nothing AndAlso dv.DataKeyNames.Length = 0 Then dv.DataKeyNames = g.Keys
                ElseIf Not (TypeOf child Is BaseDataBoundControl OrElse TypeOf child Is Repeater OrElse TypeOf child Is BaseDataList) Then
                    Visit(child)
                End If
            Next
        End Sub

        ' Mono makes a grid's rows from view state before Page_Load, where a page sets its own generator: until
        ' then the columns that generator chose for the page last time, kept here, stand in, so the rows match
        ' their state.
        Friend Property Chosen(controlId As String) As String()
            Get
                Return DirectCast(ViewState("columns:" & controlId), String())
            End Get
            Set(value As String())
                ViewState("columns:" & controlId) = value
            End Set
        End Property
    End Class

    Friend Class FieldGenerator
        Implements IAutoFieldGenerator

        Private ReadOnly _table As MetaTable, _declared As DataControlFieldCollection, _first As Boolean
        Private ReadOnly _inner As IAutoFieldGenerator, _manager As DynamicDataManager

        Private Sub New(table As MetaTable, declared As DataControlFieldCollection, first As Boolean, inner As IAutoFieldGenerator, manager As DynamicDataManager)
            _table = table : _declared = declared : _first = first : _manager = manager
            ' Mono's own generator (RegisterControl) is replaced; a page's generator chooses the columns.
            If inner.GetType().DeclaringType IsNot GetType(System.Web.DynamicData.DynamicDataManager) Then _inner = inner
        End Sub

        Friend Shared Function [For](c As DataBoundControl, declared As DataControlFieldCollection, first As Boolean, inner As IAutoFieldGenerator, manager As DynamicDataManager) As FieldGenerator
            Dim dds = TryCast(c.DataSourceObject, IDynamicDataSource)
            Return If(dds Is Nothing, Nothing, New FieldGenerator(dds.GetTable(), declared, first, inner, manager))
        End Function

        ' The model's own scaffold rule (Mono's, plus: a column of a foreign key is shown through its association).
        Friend Shared Function ModelScaffold(c As MetaColumn) As Boolean
            Dim a = c.Attributes.OfType(Of System.ComponentModel.DataAnnotations.ScaffoldColumnAttribute)().FirstOrDefault()
            If a IsNot Nothing Then Return a.Scaffold
            Return Not String.IsNullOrEmpty(c.UIHint) OrElse Not (c.IsGenerated OrElse c.IsCustomProperty OrElse c.IsForeignKeyComponent)
        End Function

        Friend ReadOnly Property Keys As String()
            Get
                Return _table.PrimaryKeyColumns.Select(Function(k) k.Name).ToArray()
            End Get
        End Property

        Public Function GenerateFields(control As Control) As ICollection Implements IAutoFieldGenerator.GenerateFields
            Dim generated As New List(Of DataControlField)
            ' A details view takes the columns as the model declares them: a list page may switch a column's
            ' Scaffold off on the shared table (Servicos' column 6) for its own grid.
            Dim scaffold As Func(Of MetaColumn, Boolean) = If(_first, AddressOf ModelScaffold, Function(x As MetaColumn) x.Scaffold)
            Dim names As IEnumerable(Of String)
            If _inner IsNot Nothing Then
                names = _inner.GenerateFields(control).OfType(Of System.Web.DynamicData.DynamicField)().Select(Function(f) f.DataField).ToArray()
                _manager.Chosen(control.UniqueID) = names.ToArray()
            Else
                names = If(_manager.Chosen(control.UniqueID), _table.Columns.Where(scaffold).Select(Function(x) x.Name))
            End If
            For Each col In names.Select(Function(n) _table.GetColumn(n))
                generated.Add(New DynamicField() With {.DataField = col.Name, .HeaderText = col.DisplayName,
                    .SortExpression = If(col.IsBinaryData OrElse TypeOf col Is MetaChildrenColumn, "", col.SortExpression)})
            Next
            Dim declared = _declared.Cast(Of DataControlField)().ToList()
            ' The command field the control adds itself when it has no generator.
            Dim gv = TryCast(control, GridView), dv = TryCast(control, DetailsView)
            If gv IsNot Nothing AndAlso (gv.AutoGenerateEditButton OrElse gv.AutoGenerateDeleteButton OrElse gv.AutoGenerateSelectButton) Then
                declared.Insert(0, New CommandField() With {.ShowEditButton = gv.AutoGenerateEditButton, .ShowDeleteButton = gv.AutoGenerateDeleteButton, .ShowSelectButton = gv.AutoGenerateSelectButton})
            ElseIf dv IsNot Nothing AndAlso (dv.AutoGenerateEditButton OrElse dv.AutoGenerateDeleteButton OrElse dv.AutoGenerateInsertButton) Then
                declared.Add(New CommandField() With {.ShowEditButton = dv.AutoGenerateEditButton, .ShowDeleteButton = dv.AutoGenerateDeleteButton, .ShowInsertButton = dv.AutoGenerateInsertButton})
            End If
            Return If(_first, generated.Concat(declared), declared.Concat(generated)).ToList()
        End Function
    End Class

    Public Class DynamicQueryStringParameter
        Inherits System.Web.DynamicData.DynamicQueryStringParameter

        Protected Overrides Function Evaluate(context As HttpContext, control As Control) As Object
            Return Nothing
        End Function

        Public Overrides Function GetWhereParameters(dataSource As IDynamicDataSource) As IEnumerable(Of Parameter)
            Return dataSource.GetTable().PrimaryKeyColumns.Select(Function(c) DirectCast(New QueryStringParameter(c.Name, c.TypeCode, c.Name), Parameter)).ToList()
        End Function
    End Class

    Public Class DynamicControlParameter
        Inherits Parameter
        Implements IWhereParametersProvider

        Public Property ControlId As String

        Public Function GetWhereParameters(dataSource As IDynamicDataSource) As IEnumerable(Of Parameter) Implements IWhereParametersProvider.GetWhereParameters
            Dim result As New List(Of Parameter)
            Dim c = DirectCast(dataSource, Control).NamingContainer.FindControl(ControlId)
            Dim provider = TryCast(c, IWhereParametersProvider)
            If provider IsNot Nothing Then Return provider.GetWhereParameters(dataSource)
            Dim gv = TryCast(c, GridView)
            If gv IsNot Nothing AndAlso gv.SelectedIndex >= 0 AndAlso gv.SelectedIndex < gv.DataKeys.Count Then
                Dim table = dataSource.GetTable()
                For Each keyName In gv.DataKeyNames
                    result.Add(New Parameter(keyName, table.GetColumn(keyName).TypeCode, Convert.ToString(gv.SelectedDataKey(keyName), System.Globalization.CultureInfo.InvariantCulture)))
                Next
            End If
            Return result
        End Function
    End Class

End Namespace
