' Stands in for parts of System.Web.DynamicData that Mono leaves unimplemented around field templates:
' - FieldTemplateUserControl: Mono never sets FieldValue and throws from ConvertEditedValue,
'   FormatFieldValue, SetUpValidator, ExtractForeignKey, PopulateListControl and ForeignKeyPath. Each
'   field template's code-behind Inherits DynamicDataMono.FieldTemplateUserControl.
' - FieldTemplateFactory: insert mode falls back to the _Edit template, edit mode to the read-only one
'   (set on the model in Global.asax.vb);
'   it also completes the model's foreign-key columns (see DataModelProvider.vb).
' - DynamicField: Mono's renders empty cells and throws in ExtractValuesFromCell (tag-mapped).
' - DynamicValidator: Mono's reports invalid inside templates and never hears of the data source's
'   exceptions (tag-mapped); this one shows its column's conversion error, on the server only.
' - DynamicHyperLink (markup prefix "ddm"; Mono has none): a link to a page action for the row it is in.
Imports System.Collections
Imports System.Collections.Specialized
Imports System.ComponentModel.DataAnnotations
Imports System.Web
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace DynamicDataMono

    Public Class FieldTemplateUserControl
        Inherits System.Web.DynamicData.FieldTemplateUserControl

        ' The data item of the row (GridViewRow) or of the DetailsView holding the template.
        Public Overrides ReadOnly Property Row As Object
            Get
                Dim c As Control = Parent
                While c IsNot Nothing
                    Dim container = TryCast(c, IDataItemContainer)
                    If container IsNot Nothing Then Return container.DataItem
                    c = c.Parent
                End While
                Return Nothing
            End Get
        End Property

        Protected Overrides Function GetColumnValue(column As MetaColumn) As Object
            Dim r = Row
            If r Is Nothing OrElse column Is Nothing Then Return Nothing
            Return DataBinder.Eval(r, column.Name)
        End Function

        Public Overrides ReadOnly Property FieldValueString As String
            Get
                Return FormatFieldValue(FieldValue)
            End Get
        End Property

        Public Overrides ReadOnly Property FieldValueEditString As String
            Get
                If FieldValue Is Nothing Then Return ""
                If Column.ApplyFormatInEditMode Then Return FormatFieldValue(FieldValue)
                Return Convert.ToString(FieldValue, System.Globalization.CultureInfo.CurrentCulture)
            End Get
        End Property

        Protected Overrides Sub OnDataBinding(e As EventArgs)
            If Row IsNot Nothing Then FieldValue = GetColumnValue(Column)
            MyBase.OnDataBinding(e)
            Dim tc = TryCast(DataControl, ITextControl)
            If tc Is Nothing OrElse TypeOf tc Is ListControl Then Return
            If Mode = DataBoundControlMode.ReadOnly Then
                Dim text = FieldValueString
                ' ForeignKey's own GetDisplayString/GetNavigateUrl (protected, for its markup) give text and link.
                Dim fd = Me.GetType().GetMethod("GetDisplayString", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                If fd IsNot Nothing AndAlso TypeOf Column Is MetaForeignKeyColumn Then
                    text = If(FieldValue Is Nothing, "", CStr(fd.Invoke(Me, Nothing)))
                    Dim link = TryCast(DirectCast(DataControl, Control).Parent, HyperLink)
                    Dim fu = Me.GetType().GetMethod("GetNavigateUrl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    If link IsNot Nothing AndAlso fu IsNot Nothing AndAlso FieldValue IsNot Nothing Then link.NavigateUrl = CStr(fu.Invoke(Me, Nothing))
                End If
                tc.Text = If(TypeOf tc Is Literal AndAlso Column.HtmlEncode, HttpUtility.HtmlEncode(text), text)
            Else
                tc.Text = FieldValueEditString
            End If
        End Sub

        ''' <summary>
        ''' Formats with the column's DataFormatString and NullDisplayText only, so a DynamicField's
        ''' own format settings passed in as the host's FormattingOptions are not used, and it never
        ''' HTML-encodes. The .NET method formats through the host's FormattingOptions and encodes
        ''' when HtmlEncode is set.
        ''' </summary>
        Public Overrides Function FormatFieldValue(fieldValue As Object) As String
            If fieldValue Is Nothing OrElse TypeOf fieldValue Is DBNull Then Return If(Column?.NullDisplayText, "")
            Dim fmt = Column?.DataFormatString
            If String.IsNullOrEmpty(fmt) Then Return Convert.ToString(fieldValue, System.Globalization.CultureInfo.CurrentCulture)
            Return String.Format(System.Globalization.CultureInfo.CurrentCulture, fmt, fieldValue)
        End Function

        Protected Overrides Function ConvertEditedValue(value As String) As Object
            If String.IsNullOrEmpty(value) Then Return If(Column.ConvertEmptyStringToNull, Nothing, value)
            If value = Column.NullDisplayText Then Return Nothing
            Return value
        End Function

        Protected Overrides Sub SetUpValidator(validator As BaseValidator)
            SetUpValidator(validator, Column)
        End Sub

        Protected Overrides Sub SetUpValidator(validator As BaseValidator, column As MetaColumn)
            If TypeOf validator Is RequiredFieldValidator Then
                validator.Enabled = column.IsRequired
                validator.ErrorMessage = If(String.IsNullOrEmpty(column.RequiredErrorMessage), "O campo " & column.DisplayName & " é obrigatório.", column.RequiredErrorMessage)
            ElseIf TypeOf validator Is RegularExpressionValidator Then
                Dim a = column.Attributes.OfType(Of RegularExpressionAttribute)().FirstOrDefault()
                validator.Enabled = a IsNot Nothing
                If a IsNot Nothing Then
                    DirectCast(validator, RegularExpressionValidator).ValidationExpression = a.Pattern
                    validator.ErrorMessage = a.FormatErrorMessage(column.DisplayName)
                End If
            ElseIf TypeOf validator Is RangeValidator Then
                Dim a = column.Attributes.OfType(Of RangeAttribute)().FirstOrDefault()
                validator.Enabled = a IsNot Nothing
                If a IsNot Nothing Then
                    Dim rv = DirectCast(validator, RangeValidator)
                    rv.MinimumValue = Convert.ToString(a.Minimum, System.Globalization.CultureInfo.CurrentCulture)
                    rv.MaximumValue = Convert.ToString(a.Maximum, System.Globalization.CultureInfo.CurrentCulture)
                    validator.ErrorMessage = a.FormatErrorMessage(column.DisplayName)
                End If
            ElseIf TypeOf validator Is CompareValidator Then
                validator.ErrorMessage = "O campo " & column.DisplayName & " não aceita o valor informado."
            ElseIf TypeOf validator Is System.Web.DynamicData.DynamicValidator Then
                DirectCast(validator, System.Web.DynamicData.DynamicValidator).Column = column
            End If
            If validator.Enabled Then
                validator.ToolTip = validator.ErrorMessage
                If String.IsNullOrEmpty(validator.Text) Then validator.Text = "*"
            End If
        End Sub

        Protected Overrides Sub ExtractForeignKey(dictionary As IDictionary, selectedValue As String)
            Dim names = ForeignKeyColumn.ForeignKeyNames
            Dim values = If(String.IsNullOrEmpty(selectedValue), New String() {}, selectedValue.Split(","c))
            For i = 0 To names.Count - 1
                dictionary(names(i)) = If(i < values.Length, ConvertEditedValue(values(i)), Nothing)
            Next
        End Sub

        ''' <summary>Fills a list with the parent table's rows (text: display string, value: key).</summary>
        Protected Shadows Sub PopulateListControl(listControl As ListControl)
            FillWithParentRows(listControl, ForeignKeyColumn.ParentTable)
        End Sub

        Friend Shared Sub FillWithParentRows(listControl As ListControl, parent As MetaTable)
            Dim ctx = parent.Provider.DataModel.CreateContext()
            Dim items As New List(Of ListItem)
            For Each r In parent.GetQuery(ctx)
                items.Add(New ListItem(parent.GetDisplayString(r), parent.GetPrimaryKeyString(r)))
            Next
            listControl.Items.AddRange(items.OrderBy(Function(i) i.Text).ToArray())
        End Sub

        Protected Shadows ReadOnly Property ForeignKeyPath As String
            Get
                Return BuildForeignKeyPath(ForeignKeyColumn.ParentTable.GetActionPath(PageAction.Details))
            End Get
        End Property

        ''' <summary>path?key=value of the parent row this foreign key points at.</summary>
        Protected Shadows Function BuildForeignKeyPath(path As String) As String
            Dim fk = ForeignKeyColumn
            Dim parent = fk.ParentTable
            If FieldValue Is Nothing Then Return Nothing
            Dim keys = parent.GetPrimaryKeyValues(FieldValue)
            Dim q As New List(Of String)
            For i = 0 To parent.PrimaryKeyColumns.Count - 1
                q.Add(parent.PrimaryKeyColumns(i).Name & "=" & HttpUtility.UrlEncode(Convert.ToString(keys(i))))
            Next
            Return ResolveUrl(path) & "?" & String.Join("&", q)
        End Function

        ' Mono's multi-line TextBox writes a line break and then its text through the indenting writer: with no
        ' indentation the textarea holds exactly its text.
        Protected Overrides Sub Render(writer As HtmlTextWriter)
            Dim indent = writer.Indent
            writer.Indent = 0
            MyBase.Render(writer)
            writer.Indent = indent
        End Sub

        ' Mono's throws; a template that shows a value only (Children in edit mode) gives none.
        Protected Overrides Sub ExtractValues(dictionary As IOrderedDictionary)
        End Sub

        ' Called by DynamicField on update/insert.
        Friend Sub ExtractInto(dictionary As IOrderedDictionary)
            ExtractValues(dictionary)
        End Sub
    End Class

    Public Class FieldTemplateFactory
        Inherits System.Web.DynamicData.FieldTemplateFactory

        Public Sub New(model As MetaModel)
            Initialize(model)
        End Sub

        Public Overrides Sub Initialize(model As MetaModel)
            MyBase.Initialize(model)
            LinqToSqlDataModelProvider.CompleteForeignKeys(model)
        End Sub

        Public Overrides Function GetFieldTemplateVirtualPath(column As MetaColumn, mode As DataBoundControlMode, uiHint As String) As String
            If String.IsNullOrEmpty(uiHint) Then uiHint = column.UIHint ' Mono's factory ignores the column's own hint
            Dim p = MyBase.GetFieldTemplateVirtualPath(column, mode, uiHint)
            If mode = DataBoundControlMode.Insert AndAlso (p Is Nothing OrElse Not p.EndsWith("_Insert.ascx")) Then
                p = MyBase.GetFieldTemplateVirtualPath(column, DataBoundControlMode.Edit, uiHint)
            End If
            ' No edit template (Children): the read-only one.
            If p Is Nothing AndAlso mode <> DataBoundControlMode.ReadOnly Then p = MyBase.GetFieldTemplateVirtualPath(column, DataBoundControlMode.ReadOnly, uiHint)
            Return p
        End Function
    End Class

    Friend Class TemplateHost
        Implements IFieldTemplateHost

        Private ReadOnly _column As MetaColumn, _mode As DataBoundControlMode, _field As IFieldFormattingOptions

        Public Sub New(column As MetaColumn, mode As DataBoundControlMode, field As IFieldFormattingOptions)
            _column = column : _mode = mode : _field = field
        End Sub

        Public ReadOnly Property Column As MetaColumn Implements IFieldTemplateHost.Column
            Get
                Return _column
            End Get
        End Property

        Public ReadOnly Property FormattingOptions As IFieldFormattingOptions Implements IFieldTemplateHost.FormattingOptions
            Get
                Return _field
            End Get
        End Property

        Public ReadOnly Property Mode As DataBoundControlMode Implements IFieldTemplateHost.Mode
            Get
                Return _mode
            End Get
        End Property

        Public ReadOnly Property ValidationGroup As String Implements IFieldTemplateHost.ValidationGroup
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Public Class DynamicField
        Inherits System.Web.DynamicData.DynamicField

        ' Kept in view state: fields added to a control after its view state starts tracking are rebuilt
        ' from it on postback (Mono's keep DataField in a plain field and look the column up for the rest).
        Public Overrides Property DataField As String
            Get
                Return If(CStr(ViewState("DataField")), "")
            End Get
            Set(value As String)
                ViewState("DataField") = value
            End Set
        End Property

        Public Overrides Property HeaderText As String
            Get
                ' When no header text is set, the header is the DataField name itself, such as
                ' "CustomerID". .NET's DynamicField shows the column's DisplayName instead.
                Return If(CStr(ViewState("HeaderText")), DataField)
            End Get
            Set(value As String)
                ViewState("HeaderText") = value
            End Set
        End Property

        ' None of its own: the column's.
        Public Overrides Property SortExpression As String
            Get
                Return If(CStr(ViewState("SortExpression")), If(FindColumn()?.SortExpression, ""))
            End Get
            Set(value As String)
                ViewState("SortExpression") = value
            End Set
        End Property

        Public Overrides Property UIHint As String
            Get
                Return CStr(ViewState("UIHint"))
            End Get
            Set(value As String)
                ViewState("UIHint") = value
            End Set
        End Property

        Private Function FindColumn() As MetaColumn
            Dim dbc = TryCast(Control, DataBoundControl)
            Dim dds = TryCast(dbc?.DataSourceObject, IDynamicDataSource)
            If dds Is Nothing Then Return Nothing
            Dim c As MetaColumn = Nothing
            dds.GetTable().TryGetColumn(DataField, c)
            Return c
        End Function

        Private Shared Function ModeOf(rowState As DataControlRowState) As DataBoundControlMode
            If (rowState And DataControlRowState.Insert) <> 0 Then Return DataBoundControlMode.Insert
            If (rowState And DataControlRowState.Edit) <> 0 Then Return DataBoundControlMode.Edit
            Return DataBoundControlMode.ReadOnly
        End Function

        Public Overrides Sub InitializeCell(cell As DataControlFieldCell, cellType As DataControlCellType, rowState As DataControlRowState, rowIndex As Integer)
            If cellType <> DataControlCellType.DataCell Then
                MyBase.InitializeCell(cell, cellType, rowState, rowIndex)
                Return
            End If
            Dim column = FindColumn()
            If column Is Nothing Then Return
            Dim mode = ModeOf(rowState)
            If mode = DataBoundControlMode.Insert AndAlso TypeOf column Is MetaChildrenColumn Then Return
            Dim factory = TryCast(column.Model.FieldTemplateFactory, System.Web.DynamicData.FieldTemplateFactory)
            Dim path = factory?.GetFieldTemplateVirtualPath(column, mode, UIHint)
            If path Is Nothing Then Return
            Dim t = Control.Page.LoadControl(path)
            t.ID = "__" & column.Name
            DirectCast(t, IFieldTemplate).SetHost(New TemplateHost(column, mode, Me))
            cell.Controls.Add(t)
        End Sub

        Public Overrides Sub ExtractValuesFromCell(dictionary As IOrderedDictionary, cell As DataControlFieldCell, rowState As DataControlRowState, includeReadOnly As Boolean)
            ' The template's own mode: Mono's DetailsView gives alternating rows a state without Insert/Edit.
            For Each c As Control In cell.Controls
                Dim t = TryCast(c, FieldTemplateUserControl)
                If t IsNot Nothing AndAlso t.Mode <> DataBoundControlMode.ReadOnly Then t.ExtractInto(dictionary)
            Next
        End Sub
    End Class

    Public Class DynamicValidator
        Inherits System.Web.DynamicData.DynamicValidator

        Protected Overrides Function ControlPropertiesValid() As Boolean
            ' Always True, so the ControlToValidate check never runs and the validator needs no
            ' control to validate. BaseValidator's version throws when ControlToValidate is empty
            ' or names no control.
            Return True
        End Function

        ' Only an exception recorded for the column makes it invalid.
        Protected Overrides Function EvaluateIsValid() As Boolean
            ' Unlike the .NET validator, this one never checks the control's value against the
            ' column's validation attributes.
            Return ValidationException Is Nothing
        End Function

        ' Checked on the server only: Mono's validation script calls an evaluationfunction this one has not.
        Protected Overrides Function DetermineRenderUplevel() As Boolean
            ' BaseValidator's version returns True when EnableClientScript is set and the browser
            ' supports client script. Here it is fixed at False, so no client-side validation
            ' script is rendered.
            Return False
        End Function

        ' The data control holding the field template (Mono's looks for the data source from the validator itself).
        Private Function DataControl() As DataBoundControl
            Dim c As Control = Parent
            While c IsNot Nothing AndAlso Not TypeOf c Is DataBoundControl
                c = c.Parent
            End While
            Return DirectCast(c, DataBoundControl)
        End Function

        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            Dim dds = TryCast(DataControl()?.DataSourceObject, IDynamicDataSource)
            If dds IsNot Nothing Then AddHandler dds.Exception, Sub(s, a) ValidateException(a.Exception)
        End Sub

        ' Takes the data source's conversion error of its column; the row keeps its input and the page its
        ' messages, and the exception counts as handled.
        Protected Overrides Sub ValidateException(exception As Exception)
            Dim errors = TryCast(exception, LinqDataSourceValidationException)?.InnerExceptions
            Dim found As Exception = Nothing
            If Column Is Nothing OrElse errors Is Nothing OrElse Not errors.TryGetValue(Column.Name, found) Then Return
            ValidationException = found
            ErrorMessage = HttpUtility.HtmlEncode(found.Message)
            Text = ErrorMessage
            Validate()
            Dim host = DataControl()
            Dim dv = TryCast(host, DetailsView), gv = TryCast(host, GridView)
            If dv IsNot Nothing Then
                AddHandler dv.ItemUpdated, Sub(s, a)
                                               a.ExceptionHandled = True : a.KeepInEditMode = True
                                           End Sub
                AddHandler dv.ItemInserted, Sub(s, a)
                                                a.ExceptionHandled = True : a.KeepInInsertMode = True
                                            End Sub
            ElseIf gv IsNot Nothing Then
                AddHandler gv.RowUpdated, Sub(s, a)
                                              a.ExceptionHandled = True : a.KeepInEditMode = True
                                          End Sub
            End If
        End Sub
    End Class

    Public Class DynamicHyperLink
        Inherits HyperLink

        ''' <summary>Page action (List, Details, Edit, Insert).</summary>
        Public Property Action As String = PageAction.List

        Protected Overrides Sub OnDataBinding(e As EventArgs)
            MyBase.OnDataBinding(e)
            Dim c As Control = Parent
            Dim row As Object = Nothing
            Dim table As MetaTable = Nothing
            While c IsNot Nothing AndAlso table Is Nothing
                If row Is Nothing AndAlso TypeOf c Is IDataItemContainer Then row = DirectCast(c, IDataItemContainer).DataItem
                Dim dbc = TryCast(c, DataBoundControl)
                If dbc IsNot Nothing AndAlso TypeOf dbc.DataSourceObject Is IDynamicDataSource Then table = DirectCast(dbc.DataSourceObject, IDynamicDataSource).GetTable()
                c = c.Parent
            End While
            If table Is Nothing OrElse row Is Nothing Then Return
            Dim keys = table.GetPrimaryKeyValues(row)
            Dim q As New List(Of String)
            For i = 0 To table.PrimaryKeyColumns.Count - 1
                q.Add(table.PrimaryKeyColumns(i).Name & "=" & HttpUtility.UrlEncode(Convert.ToString(keys(i), System.Globalization.CultureInfo.InvariantCulture)))
            Next
            NavigateUrl = table.GetActionPath(Action) & "?" & String.Join("&", q)
        End Sub
    End Class

End Namespace
