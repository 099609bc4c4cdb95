Imports System.Configuration
Imports System.Data.Common
Imports System.Data.Linq
Imports VOL.EvimailContext

Namespace Global.VOL

    ''' <summary>
    ''' LINQ to SQL context of the site's tables. The parameterless constructor takes web.config's
    ''' "EvimailConnectionString" and asks that string's provider (DbProviderFactories) for the connection.
    ''' </summary>
    Public Class EvimailDataContext
        Inherits DataContext

        ''' <summary>
        ''' Used whenever a context is made from its type alone, such as Activator.CreateInstance in
        ''' LinqToSqlDataModelProvider.CreateContext. Each new context builds its own connection
        ''' from configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New(CriarConexao())
        End Sub

        ''' <summary>
        ''' Configuration is not read here. The given connection is used as it is, whether or not it
        ''' is already open.
        ''' </summary>
        Public Sub New(ByVal connection As IDbConnection)
            MyBase.New(connection)
        End Sub

        ''' <summary>
        ''' Shared because it runs inside the MyBase.New argument, before the instance exists. If
        ''' the "EvimailConnectionString" entry is missing, settings is Nothing and the next line
        ''' throws.
        ''' </summary>
        Private Shared Function CriarConexao() As IDbConnection
            Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("EvimailConnectionString")
            ' The entry's providerName picks the ADO.NET factory, so the database provider is set
            ' in configuration, not in this code. A providerName that no factory is registered
            ' under makes GetFactory throw.
            Dim connection As DbConnection = DbProviderFactories.GetFactory(settings.ProviderName).CreateConnection()
            ' The connection is only configured here, not opened. DataContext opens it when a
            ' query or SubmitChanges needs it.
            connection.ConnectionString = settings.ConnectionString
            Return connection
        End Function

        ''' <summary>
        ''' LinqToSqlDataModelProvider turns every public Table(Of T) property into a Dynamic Data
        ''' table and uses the property name as the table's name. Renaming or adding a property here
        ''' therefore changes the model. GetTable returns the same Table object for a given entity
        ''' type within one context.
        ''' </summary>
        Public ReadOnly Property UsuarioManutencaos As Table(Of UsuarioManutencao)
            Get
                Return GetTable(Of UsuarioManutencao)()
            End Get
        End Property

        Public ReadOnly Property Manutencaos As Table(Of EvimailContext.Manutencao)  ' "Manutencao" alone names the site's root namespace
            Get
                Return GetTable(Of EvimailContext.Manutencao)()
            End Get
        End Property

        Public ReadOnly Property Permissaos As Table(Of Permissao)
            Get
                Return GetTable(Of Permissao)()
            End Get
        End Property

        Public ReadOnly Property Parametros As Table(Of Parametro)
            Get
                Return GetTable(Of Parametro)()
            End Get
        End Property

        ''' <summary>
        ''' The filters for this table's list come from ServicoMetadata in Metadata.vb, which sets a
        ''' text-contains filter on NomeServico and a decimal filter on ValorServico.
        ''' </summary>
        Public ReadOnly Property Servicos As Table(Of Servico)
            Get
                Return GetTable(Of Servico)()
            End Get
        End Property

        Public ReadOnly Property Usuarios As Table(Of Usuario)
            Get
                Return GetTable(Of Usuario)()
            End Get
        End Property

        Public ReadOnly Property TelefonesUsuarios As Table(Of TelefonesUsuario)
            Get
                Return GetTable(Of TelefonesUsuario)()
            End Get
        End Property

        Public ReadOnly Property EnderecosUsuarios As Table(Of EnderecosUsuario)
            Get
                Return GetTable(Of EnderecosUsuario)()
            End Get
        End Property

        Public ReadOnly Property UsuarioEmails As Table(Of UsuarioEmail)
            Get
                Return GetTable(Of UsuarioEmail)()
            End Get
        End Property

        ''' <summary>
        ''' Email.Corpo is edited through the MultilineText field template, as set by
        ''' EmailMetadata's UIHint.
        ''' </summary>
        Public ReadOnly Property Emails As Table(Of Email)
            Get
                Return GetTable(Of Email)()
            End Get
        End Property

        Public ReadOnly Property EmailAnexos As Table(Of EmailAnexo)
            Get
                Return GetTable(Of EmailAnexo)()
            End Get
        End Property

        Public ReadOnly Property EmailDestinatarios As Table(Of EmailDestinatario)
            Get
                Return GetTable(Of EmailDestinatario)()
            End Get
        End Property

        ''' <summary>
        ''' PedidoMetadata gives this table range filters on DataPedido and ValorTotal and a
        ''' multi-select filter on its Usuario association.
        ''' </summary>
        Public ReadOnly Property Pedidos As Table(Of Pedido)
            Get
                Return GetTable(Of Pedido)()
            End Get
        End Property

        Public ReadOnly Property PedidoItens As Table(Of PedidoItem)
            Get
                Return GetTable(Of PedidoItem)()
            End Get
        End Property

        Public ReadOnly Property PedidoPagamentos As Table(Of PedidoPagamento)
            Get
                Return GetTable(Of PedidoPagamento)()
            End Get
        End Property
    End Class

End Namespace
