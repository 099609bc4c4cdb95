' Stands in for Dynamic Data's built-in LINQ to SQL model provider (System.Web.DynamicData.ModelProviders.
' DLinqDataModelProvider): Mono's fills only names (singular table names, no primary keys, column types,
' foreign-key or children columns). This one reads the LINQ to SQL attribute mapping. Registered in
' Global.asax.vb: model.RegisterContext(New DynamicDataMono.LinqToSqlDataModelProvider(GetType(...)), config).
' Mono's MetaForeignKeyColumn never sets ParentTable, ForeignKeyNames nor IsPrimaryKeyInThisTable, and Mono
' scaffolds the columns of a foreign key: CompleteForeignKeys fills them from the association and turns
' those columns' Scaffold off (run by DynamicDataMono.FieldTemplateFactory).
Imports System.Collections.ObjectModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Web.DynamicData.ModelProviders

Namespace DynamicDataMono

    Public Class LinqToSqlDataModelProvider
        Inherits DataModelProvider

        Private ReadOnly _tables As ReadOnlyCollection(Of TableProvider)

        Public Sub New(contextType As Type)
            Me.ContextType = contextType
            Dim model = New AttributeMappingSource().GetModel(contextType)
            Dim list As New List(Of LinqTableProvider)
            For Each pi In contextType.GetProperties()
                If Not pi.PropertyType.IsGenericType OrElse pi.PropertyType.GetGenericTypeDefinition() IsNot GetType(Table(Of )) Then Continue For
                list.Add(New LinqTableProvider(Me, pi.Name, model.GetMetaType(pi.PropertyType.GetGenericArguments()(0))))
            Next
            For Each t In list
                t.LinkAssociations(list)
            Next
            _tables = New ReadOnlyCollection(Of TableProvider)(list.Cast(Of TableProvider)().ToList())
        End Sub

        Public Overrides ReadOnly Property Tables As ReadOnlyCollection(Of TableProvider)
            Get
                Return _tables
            End Get
        End Property

        ''' <summary>
        ''' Unlike Dynamic Data's own LINQ to SQL provider, which creates each context through the
        ''' factory handed to it, this one builds each context from the stored type with
        ''' Activator.CreateInstance, so the context type needs a public parameterless constructor.
        ''' </summary>
        Public Overrides Function CreateContext() As Object
            Return Activator.CreateInstance(ContextType)
        End Function

        Friend Shared Sub CompleteForeignKeys(model As System.Web.DynamicData.MetaModel)
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
            For Each t In model.Tables
                For Each fk In t.Columns.OfType(Of System.Web.DynamicData.MetaForeignKeyColumn)()
                    Dim a = fk.Provider.Association
                    If a Is Nothing OrElse fk.ParentTable IsNot Nothing Then Continue For
                    Dim ty = GetType(System.Web.DynamicData.MetaForeignKeyColumn)
                    ty.GetProperty("ParentTable", flags).SetValue(fk, model.GetTable(a.ToTable.Name), Nothing)
                    ty.GetProperty("ForeignKeyNames", flags).SetValue(fk, a.ForeignKeyNames, Nothing)
                    ty.GetProperty("IsPrimaryKeyInThisTable", flags).SetValue(fk, a.IsPrimaryKeyInThisTable, Nothing)
                Next
                ' A column of a foreign key is shown through its association, unless a hint or attribute says otherwise.
                For Each c In t.Columns
                    If c.IsForeignKeyComponent AndAlso Not FieldGenerator.ModelScaffold(c) Then c.Scaffold = False
                Next
            Next
        End Sub
    End Class

    Public Class LinqTableProvider
        Inherits TableProvider

        Friend ReadOnly MetaType As MetaType
        Private ReadOnly _columns As New List(Of LinqColumnProvider)

        Public Sub New(model As DataModelProvider, name As String, mt As MetaType)
            MyBase.New(model)
            Me.Name = name
            Me.EntityType = mt.Type
            MetaType = mt
            Dim fkMembers As New HashSet(Of String)
            For Each a In mt.Associations
                If a.IsForeignKey Then
                    For Each k In a.ThisKey
                        fkMembers.Add(k.Name)
                    Next
                End If
            Next
            For Each dm In mt.DataMembers
                If dm.IsPersistent OrElse dm.IsAssociation Then _columns.Add(New LinqColumnProvider(Me, dm, fkMembers.Contains(dm.Name)))
            Next
        End Sub

        Friend Sub LinkAssociations(tables As List(Of LinqTableProvider))
            For Each c In _columns
                If c.Member.IsAssociation Then c.Link(tables)
            Next
        End Sub

        Friend Function Column(name As String) As LinqColumnProvider
            Return _columns.FirstOrDefault(Function(c) c.Name = name)
        End Function

        Public Overrides ReadOnly Property Columns As ReadOnlyCollection(Of ColumnProvider)
            Get
                Return New ReadOnlyCollection(Of ColumnProvider)(_columns.Cast(Of ColumnProvider)().ToList())
            End Get
        End Property

        Public Overrides Function GetQuery(context As Object) As IQueryable
            Return DirectCast(context, DataContext).GetTable(EntityType)
        End Function
    End Class

    Public Class LinqColumnProvider
        Inherits ColumnProvider

        Friend ReadOnly Member As MetaDataMember

        Public Sub New(table As LinqTableProvider, dm As MetaDataMember, fkComponent As Boolean)
            MyBase.New(table)
            Member = dm
            Name = dm.Name
            ColumnType = If(System.Nullable.GetUnderlyingType(dm.Type), dm.Type)
            EntityTypeProperty = TryCast(dm.Member, Reflection.PropertyInfo)
            IsPrimaryKey = dm.IsPrimaryKey
            IsGenerated = dm.IsDbGenerated
            IsForeignKeyComponent = fkComponent
            IsSortable = Not dm.IsAssociation
            Nullable = dm.CanBeNull
            ' "NVarChar(50) NOT NULL" -> 50
            Dim m = Text.RegularExpressions.Regex.Match(If(dm.DbType, ""), "char\((\d+)\)", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If m.Success Then MaxLength = CInt(m.Groups(1).Value)
        End Sub

        Friend Sub Link(tables As List(Of LinqTableProvider))
            Dim a = Member.Association
            Dim other = tables.FirstOrDefault(Function(t) t.EntityType Is a.OtherType.Type)
            If other Is Nothing Then Return
            Association = New LinqAssociationProvider(Me, other, a)
        End Sub
    End Class

    Public Class LinqAssociationProvider
        Inherits AssociationProvider

        Public Sub New(fromCol As LinqColumnProvider, other As LinqTableProvider, a As MetaAssociation)
            FromColumn = fromCol
            ToTable = other
            If a.OtherMember IsNot Nothing Then ToColumn = other.Column(a.OtherMember.Name)
            If a.IsMany Then
                Direction = AssociationDirection.OneToMany
            ElseIf a.IsForeignKey Then
                Direction = AssociationDirection.ManyToOne
            Else
                Direction = AssociationDirection.OneToOne
            End If
            ForeignKeyNames = New ReadOnlyCollection(Of String)(If(a.IsForeignKey, a.ThisKey, a.OtherKey).Select(Function(k) k.Name).ToList())
            IsPrimaryKeyInThisTable = a.ThisKeyIsPrimaryKey
        End Sub

        Public Overrides Function GetSortExpression(sortColumn As ColumnProvider) As String
            Return FromColumn.Name & "." & sortColumn.Name
        End Function
    End Class

End Namespace
