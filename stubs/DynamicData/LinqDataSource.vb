' Stands in for System.Web.UI.WebControls.LinqDataSource and LinqDataSourceView (System.Web.Extensions):
' Mono's view ignores WhereParameters, OrderBy, the sort expression and paging, and throws on update and
' delete. Tag-mapped over asp:LinqDataSource in web.config.
' Class: DynamicDataMono.LinqDataSource (view: DynamicDataMono.LinqDataSourceFixView).
' Hook for subclasses: Protected Friend Overridable Function FilterQuery(query As IQueryable) As IQueryable,
' called after the equality filter of the WhereParameters and before sort, count and paging; the Shared
' helpers WhereEqual, WhereLambda, MemberPath and ConvertTo build on it.
Imports System.Collections
Imports System.Collections.Specialized
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Linq.Expressions
Imports System.Web
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace DynamicDataMono

    Public Class LinqDataSource
        Inherits System.Web.UI.WebControls.LinqDataSource

        ''' <summary>
        ''' The view made here runs select, insert, update and delete itself. Of the public
        ''' control's query settings it reads only WhereParameters and OrderBy, so Where, Select,
        ''' GroupBy and OrderGroupsBy have no effect. It also filters on the WhereParameters whether
        ''' or not AutoGenerateWhereClause is set.
        ''' </summary>
        Protected Overrides Function CreateView() As LinqDataSourceView
            Return New LinqDataSourceFixView(Me)
        End Function

        ' Tables reached through a route have no TableName in the markup: take the route's table.
        Protected Overrides Sub OnInit(e As EventArgs)
            MyBase.OnInit(e)
            ResolveTable()
            AddHandler Page.LoadComplete, AddressOf CheckWhereChanged
        End Sub

        Friend Sub ResolveTable()
            Dim dds As IDynamicDataSource = Me
            If String.IsNullOrEmpty(TableName) Then
                Dim t As System.Web.DynamicData.MetaTable = DynamicDataMono.DynamicDataRouteHandler.RequestTable(Context)
                If t IsNot Nothing Then
                    TableName = t.Name
                    If String.IsNullOrEmpty(ContextTypeName) Then dds.ContextType = t.DataContextType
                End If
            End If
            If Not String.IsNullOrEmpty(ContextTypeName) Then
                Dim ct As Type = FindType(ContextTypeName)
                If ct IsNot Nothing Then dds.ContextType = ct
            End If
        End Sub

        ' Where-values that changed since the last request (a filter, a selected row) rebind the controls.
        Private Sub CheckWhereChanged(sender As Object, e As EventArgs)
            Dim view = DirectCast(GetView("DefaultView"), LinqDataSourceFixView)
            Dim sig = view.WhereSignature()
            If Page.IsPostBack AndAlso sig <> CStr(ViewState("where")) Then view.RaiseChanged()
            ViewState("where") = sig
        End Sub

        Friend Shared Function FindType(name As String) As Type
            For Each a In AppDomain.CurrentDomain.GetAssemblies()
                Dim t As Type = Nothing
                Try
                    t = a.GetType(name, False)
                Catch
                End Try
                If t IsNot Nothing Then Return t
            Next
            Return Nothing
        End Function

        ''' <summary>Extra where-conditions of subclasses (query's ElementType is the row type).</summary>
        Protected Friend Overridable Function FilterQuery(query As IQueryable) As IQueryable
            Return query
        End Function

        ''' <summary>query.Where(Function(r) r.member = value); a dotted member walks associations.</summary>
        Public Shared Function WhereEqual(query As IQueryable, member As String, value As Object) As IQueryable
            Dim p = Expression.Parameter(query.ElementType, "r")
            Dim m As Expression = MemberPath(p, member)
            Dim v = ConvertTo(value, m.Type)
            Return WhereLambda(query, Expression.Lambda(Expression.Equal(m, Expression.Constant(v, m.Type)), p))
        End Function

        Public Shared Function WhereLambda(query As IQueryable, predicate As LambdaExpression) As IQueryable
            Return query.Provider.CreateQuery(Expression.Call(GetType(Queryable), "Where", New Type() {query.ElementType}, query.Expression, Expression.Quote(predicate)))
        End Function

        Public Shared Function MemberPath(p As Expression, path As String) As Expression
            Dim e As Expression = p
            For Each part In path.Split("."c)
                Dim pi = e.Type.GetProperty(part.Trim(), Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                If pi Is Nothing Then Return Nothing
                e = Expression.Property(e, pi)
            Next
            Return e
        End Function

        ''' <summary>Converts a form or query-string value to a property type (Nullable unwrapped; "" -> Nothing).</summary>
        Public Shared Function ConvertTo(value As Object, t As Type) As Object
            Dim u = If(Nullable.GetUnderlyingType(t), t)
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Nothing
            If u.IsInstanceOfType(value) Then Return value
            If TypeOf value Is String AndAlso CStr(value) = "" AndAlso u IsNot GetType(String) Then Return Nothing
            Return Convert.ChangeType(value, u, System.Globalization.CultureInfo.CurrentCulture)
        End Function
    End Class

    Public Class LinqDataSourceFixView
        Inherits LinqDataSourceView

        Private ReadOnly _owner As LinqDataSource

        Public Sub New(owner As LinqDataSource)
            MyBase.New(owner, "DefaultView", HttpContext.Current)
            _owner = owner
        End Sub

        Protected Overrides ReadOnly Property ContextType As Type
            Get
                Return DirectCast(_owner, IDynamicDataSource).ContextType
            End Get
        End Property

        ' Mono's LoadViewState reads the lazily made parameter collections directly: make them first.
        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim made As Object() = {WhereParameters, OrderByParameters, GroupByParameters, OrderGroupsByParameters, SelectNewParameters, InsertParameters, UpdateParameters, DeleteParameters}
            MyBase.LoadViewState(savedState)
        End Sub

        Private _context As DataContext

        ''' <summary>
        ''' One DataContext serves every select and change of this view until Failed clears it. The
        ''' public view instead creates a context for each operation and disposes it after a select.
        ''' </summary>
        Private Function GetContext() As DataContext
            If _context Is Nothing Then _context = DirectCast(CreateContext(ContextType), DataContext)
            Return _context
        End Function

        Private Function RowType(dc As DataContext) As Type
            Dim pi = dc.GetType().GetProperty(TableName)
            If pi IsNot Nothing Then Return pi.PropertyType.GetGenericArguments()(0)
            For Each mt In dc.Mapping.GetTables()
                If mt.TableName = TableName OrElse mt.RowType.Name = TableName Then Return mt.RowType.Type
            Next
            Throw New InvalidOperationException("Table '" & TableName & "' was not found on the data context '" & dc.GetType().FullName & "'")
        End Function

        ' WhereParameters, expanding the Dynamic Data providers (query-string key, filter controls).
        Private Function WhereValues() As IOrderedDictionary
            Dim pc As New ParameterCollection()
            For Each p As Parameter In WhereParameters
                Dim prov = TryCast(p, IWhereParametersProvider)
                If prov IsNot Nothing Then
                    For Each q In prov.GetWhereParameters(_owner)
                        pc.Add(q)
                    Next
                Else
                    pc.Add(p)
                End If
            Next
            Return pc.GetValues(HttpContext.Current, _owner)
        End Function

        Friend Function WhereSignature() As String
            Dim parts As New List(Of String)
            For Each de As DictionaryEntry In WhereValues()
                parts.Add(de.Key & "=" & Convert.ToString(de.Value, System.Globalization.CultureInfo.InvariantCulture))
            Next
            Return String.Join("&", parts)
        End Function

        Friend Sub RaiseChanged()
            OnDataSourceViewChanged(EventArgs.Empty)
        End Sub

        Private Function Query(dc As DataContext) As IQueryable
            Dim q As IQueryable = dc.GetTable(RowType(dc))
            ' Equality on each WhereParameter with a value (as AutoGenerateWhereClause does).
            For Each de As DictionaryEntry In WhereValues()
                If de.Value Is Nothing OrElse (TypeOf de.Value Is String AndAlso CStr(de.Value) = "") Then Continue For
                If LinqDataSource.MemberPath(Expression.Parameter(q.ElementType, "r"), CStr(de.Key)) Is Nothing Then Continue For
                q = LinqDataSource.WhereEqual(q, CStr(de.Key), de.Value)
            Next
            Return _owner.FilterQuery(q)
        End Function

        ''' <summary>
        ''' A name that matches no property is skipped here, where the public view's parsed sort
        ''' expression fails. For example, "Name desc, Id" gives OrderByDescending on Name, then
        ''' ThenBy on Id, and any second word not starting with "desc" sorts ascending.
        ''' </summary>
        Private Shared Function Sort(q As IQueryable, expr As String) As IQueryable
            Dim first = True
            For Each part In expr.Split(","c)
                Dim words = part.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                If words.Length = 0 Then Continue For
                Dim desc = words.Length > 1 AndAlso words(1).ToLower().StartsWith("desc")
                Dim p = Expression.Parameter(q.ElementType, "r")
                Dim m = LinqDataSource.MemberPath(p, words(0))
                If m Is Nothing Then Continue For
                Dim name = If(first, "OrderBy", "ThenBy") & If(desc, "Descending", "")
                q = q.Provider.CreateQuery(Expression.Call(GetType(Queryable), name, New Type() {q.ElementType, m.Type}, q.Expression, Expression.Quote(Expression.Lambda(m, p))))
                first = False
            Next
            Return q
        End Function

        ''' <summary>
        ''' Unlike the public view, no Selecting or ContextCreating event is raised, so handlers
        ''' cannot replace the result or the context. Selected receives the rows already read into a
        ''' list, with the total count.
        ''' </summary>
        Protected Overrides Function ExecuteSelect(arguments As DataSourceSelectArguments) As IEnumerable
            Dim q = Query(GetContext())
            If Not String.IsNullOrEmpty(arguments.SortExpression) Then
                q = Sort(q, arguments.SortExpression)
            ElseIf Not String.IsNullOrEmpty(OrderBy) Then
                q = Sort(q, OrderBy)
            End If
            If arguments.RetrieveTotalRowCount Then
                arguments.TotalRowCount = CInt(q.Provider.Execute(Expression.Call(GetType(Queryable), "Count", New Type() {q.ElementType}, q.Expression)))
            End If
            If arguments.StartRowIndex > 0 Then
                q = q.Provider.CreateQuery(Expression.Call(GetType(Queryable), "Skip", New Type() {q.ElementType}, q.Expression, Expression.Constant(arguments.StartRowIndex)))
            End If
            If arguments.MaximumRows > 0 Then
                q = q.Provider.CreateQuery(Expression.Call(GetType(Queryable), "Take", New Type() {q.ElementType}, q.Expression, Expression.Constant(arguments.MaximumRows)))
            End If
            Dim rows As New ArrayList()
            For Each r In q
                rows.Add(r)
            Next
            OnSelected(New LinqDataSourceStatusEventArgs(rows, arguments.TotalRowCount))
            Return rows
        End Function

        ' A value its column's type can't take is not set: all such are thrown together, by column, for the
        ' columns' DynamicValidators.
        Private Shared Sub SetValues(entity As Object, mt As MetaType, values As IDictionary, skipKeys As Boolean, Optional oldValues As IDictionary = Nothing)
            If values Is Nothing Then Return
            Dim errors As New Dictionary(Of String, Exception)
            For Each de As DictionaryEntry In values
                ' A value the form shows unchanged stays as stored (a date's milliseconds are not in its box).
                If oldValues IsNot Nothing AndAlso oldValues.Contains(de.Key) AndAlso Equals(Convert.ToString(oldValues(de.Key)), Convert.ToString(de.Value)) Then Continue For
                For Each dm In mt.PersistentDataMembers
                    If dm.IsAssociation OrElse Not String.Equals(dm.Name, CStr(de.Key), StringComparison.OrdinalIgnoreCase) Then Continue For
                    If skipKeys AndAlso dm.IsPrimaryKey Then Exit For
                    If dm.IsDbGenerated AndAlso Not skipKeys Then Exit For
                    Dim pi = TryCast(dm.Member, Reflection.PropertyInfo)
                    If pi Is Nothing OrElse Not pi.CanWrite Then Exit For
                    Dim v As Object
                    Try
                        v = LinqDataSource.ConvertTo(de.Value, pi.PropertyType)
                    Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                        errors(dm.Name) = New FormatException("O campo " & dm.Name & " não aceita o valor informado.", ex)
                        Exit For
                    End Try
                    ' No value for a non-nullable value column (a disabled box posts nothing): left as it is.
                    If v Is Nothing AndAlso pi.PropertyType.IsValueType AndAlso System.Nullable.GetUnderlyingType(pi.PropertyType) Is Nothing Then Exit For
                    If Not Equals(pi.GetValue(entity, Nothing), v) Then pi.SetValue(entity, v, Nothing)
                    Exit For
                Next
            Next
            If errors.Count > 0 Then Throw New LinqDataSourceValidationException(errors.Values.First().Message, errors)
        End Sub

        ''' <summary>
        ''' The row is read back from the database by its identity members, taken from keys or, when
        ''' keys is empty, from oldValues. The public view instead attaches an object rebuilt from
        ''' the old values. A key found in neither is compared with Nothing.
        ''' </summary>
        Private Function FindByKey(dc As DataContext, keys As IDictionary, oldValues As IDictionary) As Object
            Dim q As IQueryable = dc.GetTable(RowType(dc))
            Dim mt = dc.Mapping.GetMetaType(q.ElementType)
            For Each km In mt.IdentityMembers
                Dim v As Object = Nothing
                For Each de As DictionaryEntry In If(keys IsNot Nothing AndAlso keys.Count > 0, keys, oldValues)
                    If String.Equals(CStr(de.Key), km.Name, StringComparison.OrdinalIgnoreCase) Then v = de.Value
                Next
                q = LinqDataSource.WhereEqual(q, km.Name, v)
            Next
            For Each r In q
                Return r
            Next
            Throw New InvalidOperationException("Row not found.")
        End Function

        Protected Overrides Function ExecuteInsert(values As IDictionary) As Integer
            Dim dc = GetContext()
            Dim entity As Object = Nothing
            Try
                Dim t = RowType(dc)
                entity = Activator.CreateInstance(t)
                SetValues(entity, dc.Mapping.GetMetaType(t), values, False)
                Dim e As New LinqDataSourceInsertEventArgs(entity)
                OnInserting(e)
                If e.Cancel Then Return 0
                dc.GetTable(t).InsertOnSubmit(e.NewObject)
                dc.SubmitChanges()
                entity = e.NewObject
            Catch ex As Exception
                Return Failed(ex, AddressOf OnInserted, DynamicDataSourceOperation.Insert)
            End Try
            OnInserted(New LinqDataSourceStatusEventArgs(entity))
            Return 1
        End Function

        Protected Overrides Function ExecuteUpdate(keys As IDictionary, values As IDictionary, oldValues As IDictionary) As Integer
            Dim dc = GetContext()
            Dim entity As Object = Nothing
            Try
                entity = FindByKey(dc, keys, oldValues)
                SetValues(entity, dc.Mapping.GetMetaType(entity.GetType()), values, True, oldValues)
                ' The original and new objects are the same loaded instance here, where the public
                ' view's update arguments carry a separate object built from the old values.
                Dim e As New LinqDataSourceUpdateEventArgs(entity, entity)
                OnUpdating(e)
                If e.Cancel Then Return 0
                dc.SubmitChanges()
            Catch ex As Exception
                Return Failed(ex, AddressOf OnUpdated, DynamicDataSourceOperation.Update)
            End Try
            OnUpdated(New LinqDataSourceStatusEventArgs(entity))
            Return 1
        End Function

        Protected Overrides Function ExecuteDelete(keys As IDictionary, oldValues As IDictionary) As Integer
            Dim dc = GetContext()
            Dim entity As Object = Nothing
            Try
                entity = FindByKey(dc, keys, oldValues)
                Dim e As New LinqDataSourceDeleteEventArgs(entity)
                OnDeleting(e)
                If e.Cancel Then Return 0
                dc.GetTable(entity.GetType()).DeleteOnSubmit(entity)
                dc.SubmitChanges()
            Catch ex As Exception
                Return Failed(ex, AddressOf OnDeleted, DynamicDataSourceOperation.Delete)
            End Try
            OnDeleted(New LinqDataSourceStatusEventArgs(entity))
            Return 1
        End Function

        ' Raises the Exception event (the DynamicValidators') and the -ed event with the exception; unhandled,
        ' it goes on to the data-bound control's callback.
        Private Function Failed(ex As Exception, raise As Action(Of LinqDataSourceStatusEventArgs), op As DynamicDataSourceOperation) As Integer
            _context = Nothing
            OnException(New DynamicValidatorEventArgs(ex, op))
            Dim e As New LinqDataSourceStatusEventArgs(ex)
            raise(e)
            If Not e.ExceptionHandled Then Throw ex
            Return 0
        End Function
    End Class

End Namespace
