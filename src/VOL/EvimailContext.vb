Imports System.Data.Linq
Imports System.Data.Linq.Mapping

' Entities of EvimailDataContext, attribute-mapped. Property order is column order (Dynamic Data's), which
' the pages index by position. Key columns of a parent's association come before the association.

Namespace Global.VOL.EvimailContext

    <Table(Name:="dbo.UsuarioManutencao")>
    Partial Public Class UsuarioManutencao
        ''' <summary>
        ''' IsDbGenerated with IDENTITY means the database assigns the key on insert, and LINQ to
        ''' SQL reads it back into this property after SubmitChanges. Before that, a new object
        ''' holds the Integer default 0.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodUsuarioManutencao As Integer
        ''' <summary>
        ''' The database rejects a row whose value here is Nothing, because the column is NOT NULL.
        ''' The 100 in NVarChar(100) is the character limit the database enforces.
        ''' </summary>
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property NomeUsuario As String
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property EmailUsuario As String
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property Senha As String
        ''' <summary>
        ''' A Bit NOT NULL column maps to Boolean, so a new object starts as False until it is set.
        ''' </summary>
        <Column(DbType:="Bit NOT NULL", CanBeNull:=False)> Public Property IndAtivo As Boolean

        ''' <summary>
        ''' Created with the object, so Permissaos is never Nothing, even for an unsaved user. For a
        ''' loaded user, its rows are fetched on first enumeration when deferred loading is on.
        ''' </summary>
        Private _Permissaos As New EntitySet(Of Permissao)
        ''' <summary>
        ''' Holds the Permissao rows whose CodUsuarioManutencao equals this user's. The Name is the
        ''' same as on Permissao.UsuarioManutencao, which makes the two properties ends of one
        ''' relation.
        ''' </summary>
        <Association(Name:="UsuarioManutencao_Permissao", Storage:="_Permissaos", ThisKey:="CodUsuarioManutencao", OtherKey:="CodUsuarioManutencao")>
        Public Property Permissaos As EntitySet(Of Permissao)
            Get
                Return _Permissaos
            End Get
            Set(ByVal value As EntitySet(Of Permissao))
                ' Assign replaces the items of the existing set instead of swapping the field, so
                ' the Storage field stays the same instance. Assigning a list of two Permissao
                ' leaves exactly those two in the set.
                _Permissaos.Assign(value)
            End Set
        End Property
    End Class

    <Table(Name:="dbo.Manutencao")>
    Partial Public Class Manutencao
        ''' <summary>
        ''' Permissao.CodManutencao refers to this key. Manutencao declares no collection of
        ''' Permissao, so navigation runs only from Permissao to Manutencao.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodManutencao As Integer
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property NomeManutencao As String
        ''' <summary>
        ''' UrlManutencao allows 200 characters, twice the limit of NomeManutencao.
        ''' </summary>
        <Column(DbType:="NVarChar(200) NOT NULL", CanBeNull:=False)> Public Property UrlManutencao As String
    End Class

    <Table(Name:="dbo.Permissao")>
    Partial Public Class Permissao
        ''' <summary>
        ''' Both properties are IsPrimaryKey and neither is generated, so the key is the pair and
        ''' both values must be set before insert. User 3 with maintenance 5 gives key (3, 5), and
        ''' adding that pair a second time is rejected as a duplicate key.
        ''' </summary>
        <Column(IsPrimaryKey:=True, DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodUsuarioManutencao As Integer
        <Column(IsPrimaryKey:=True, DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodManutencao As Integer

        ''' <summary>
        ''' EntityRef is a structure, so the field needs no New. Its Entity is Nothing on a new
        ''' object; on a loaded one, the Manutencao row is fetched by CodManutencao on first read.
        ''' </summary>
        Private _Manutencao As EntityRef(Of Manutencao)
        <Association(Name:="Manutencao_Permissao", Storage:="_Manutencao", ThisKey:="CodManutencao", OtherKey:="CodManutencao", IsForeignKey:=True)>
        Public Property Manutencao As Manutencao
            Get
                Return _Manutencao.Entity
            End Get
            Set(ByVal value As Manutencao)
                _Manutencao.Entity = value
                ' Copying the key keeps the CodManutencao column in step with the assigned object,
                ' so an insert carries the right value. Assigning Nothing clears only the
                ' reference and keeps the previous key.
                If value IsNot Nothing Then CodManutencao = value.CodManutencao
            End Set
        End Property

        Private _UsuarioManutencao As EntityRef(Of UsuarioManutencao)
        <Association(Name:="UsuarioManutencao_Permissao", Storage:="_UsuarioManutencao", ThisKey:="CodUsuarioManutencao", OtherKey:="CodUsuarioManutencao", IsForeignKey:=True)>
        Public Property UsuarioManutencao As UsuarioManutencao
            Get
                Return _UsuarioManutencao.Entity
            End Get
            Set(ByVal value As UsuarioManutencao)
                _UsuarioManutencao.Entity = value
                ' This setter sets only this side. The parent's Permissaos set is not changed
                ' here.
                If value IsNot Nothing Then CodUsuarioManutencao = value.CodUsuarioManutencao
            End Set
        End Property
    End Class

    <Table(Name:="dbo.Parametros")>
    Partial Public Class Parametro
        ''' <summary>
        ''' This key is generated like the other IDENTITY keys, so it is 0 until the row is
        ''' inserted.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodParametro As Integer
        ''' <summary>
        ''' With no NOT NULL in DbType and CanBeNull left at its default of True, NomeParametro is
        ''' the only column of this table that may be NULL.
        ''' </summary>
        <Column(DbType:="NVarChar(100)")> Public Property NomeParametro As String
        <Column(DbType:="NVarChar(500) NOT NULL", CanBeNull:=False)> Public Property ValorParametro As String
        ''' <summary>
        ''' A plain DateTime left unset holds DateTime.MinValue, in year 1. That is below the SQL
        ''' Server datetime range, which starts in 1753, so the value must be assigned before
        ''' insert.
        ''' </summary>
        <Column(DbType:="DateTime NOT NULL", CanBeNull:=False)> Public Property DataAlteracao As DateTime
    End Class

    <Table(Name:="dbo.Servicos")>
    Partial Public Class Servico
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodServico As Integer
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property NomeServico As String
        <Column(DbType:="NVarChar(500)")> Public Property DescricaoServico As String
        ''' <summary>
        ''' Decimal(10,2) allows ten digits with two after the point, so the largest value is
        ''' 99999999.99. For example, 150.5 is stored as 150.50.
        ''' </summary>
        <Column(DbType:="Decimal(10,2) NOT NULL", CanBeNull:=False)> Public Property ValorServico As Decimal
        <Column(DbType:="Bit NOT NULL", CanBeNull:=False)> Public Property IndAtivo As Boolean
        ''' <summary>
        ''' Both dates are NOT NULL DateTime, so the 1753 lower bound described for Parametro
        ''' applies to each.
        ''' </summary>
        <Column(DbType:="DateTime NOT NULL", CanBeNull:=False)> Public Property DataInclusao As DateTime
        <Column(DbType:="DateTime NOT NULL", CanBeNull:=False)> Public Property DataAlteracao As DateTime
    End Class

    <Table(Name:="dbo.Usuarios")>
    Partial Public Class Usuario
        ''' <summary>
        ''' This is dbo.Usuarios, the table whose unique index IX_Usuarios the Edit page looks for
        ''' in duplicate-key messages. That index lives in the database; this mapping does not
        ''' declare it.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodUsuario As Integer
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property NomeUsuario As String
        ''' <summary>
        ''' Login is limited to 50 characters, half of NomeUsuario's limit.
        ''' </summary>
        <Column(DbType:="NVarChar(50) NOT NULL", CanBeNull:=False)> Public Property Login As String
        ''' <summary>
        ''' DateTime? matches a DateTime column without NOT NULL: an unset value is stored as NULL,
        ''' not as MinValue.
        ''' </summary>
        <Column(DbType:="DateTime")> Public Property DataNascimento As DateTime?
        <Column(DbType:="DateTime")> Public Property DataAlteracao As DateTime?
        ''' <summary>
        ''' Cpf is optional text of at most 14 characters; the mapping does not check its format.
        ''' </summary>
        <Column(DbType:="NVarChar(14)")> Public Property Cpf As String
        <Column(DbType:="Bit NOT NULL", CanBeNull:=False)> Public Property IndAtivo As Boolean

        ''' <summary>
        ''' Each of the four child sets is created with the object, and each child class repeats the
        ''' association Name and holds CodUsuario as its foreign key.
        ''' </summary>
        Private _TelefonesUsuarios As New EntitySet(Of TelefonesUsuario)
        <Association(Name:="Usuario_TelefonesUsuario", Storage:="_TelefonesUsuarios", ThisKey:="CodUsuario", OtherKey:="CodUsuario")>
        Public Property TelefonesUsuarios As EntitySet(Of TelefonesUsuario)
            Get
                Return _TelefonesUsuarios
            End Get
            Set(ByVal value As EntitySet(Of TelefonesUsuario))
                _TelefonesUsuarios.Assign(value)
            End Set
        End Property

        Private _EnderecosUsuarios As New EntitySet(Of EnderecosUsuario)
        <Association(Name:="Usuario_EnderecosUsuario", Storage:="_EnderecosUsuarios", ThisKey:="CodUsuario", OtherKey:="CodUsuario")>
        Public Property EnderecosUsuarios As EntitySet(Of EnderecosUsuario)
            Get
                Return _EnderecosUsuarios
            End Get
            Set(ByVal value As EntitySet(Of EnderecosUsuario))
                _EnderecosUsuarios.Assign(value)
            End Set
        End Property

        Private _UsuarioEmails As New EntitySet(Of UsuarioEmail)
        <Association(Name:="Usuario_UsuarioEmail", Storage:="_UsuarioEmails", ThisKey:="CodUsuario", OtherKey:="CodUsuario")>
        Public Property UsuarioEmails As EntitySet(Of UsuarioEmail)
            Get
                Return _UsuarioEmails
            End Get
            Set(ByVal value As EntitySet(Of UsuarioEmail))
                _UsuarioEmails.Assign(value)
            End Set
        End Property

        ''' <summary>
        ''' Pedidos links users to orders. Each Pedido in turn owns PedidoItens and
        ''' PedidoPagamentos, giving the chain Usuario to Pedido to its items and payments.
        ''' </summary>
        Private _Pedidos As New EntitySet(Of Pedido)
        <Association(Name:="Usuario_Pedido", Storage:="_Pedidos", ThisKey:="CodUsuario", OtherKey:="CodUsuario")>
        Public Property Pedidos As EntitySet(Of Pedido)
            Get
                Return _Pedidos
            End Get
            Set(ByVal value As EntitySet(Of Pedido))
                _Pedidos.Assign(value)
            End Set
        End Property
    End Class

    <Table(Name:="dbo.TelefonesUsuarios")>
    Partial Public Class TelefonesUsuario
        ''' <summary>
        ''' Key of a phone row, assigned by the database on insert.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodTelefoneUsuario As Integer
        ''' <summary>
        ''' DDD and Telefone are strings, so leading zeros and any separators are kept as typed,
        ''' within 3 and 10 characters.
        ''' </summary>
        <Column(DbType:="NVarChar(3) NOT NULL", CanBeNull:=False)> Public Property DDD As String
        <Column(DbType:="NVarChar(10) NOT NULL", CanBeNull:=False)> Public Property Telefone As String
        <Column(DbType:="DateTime NOT NULL", CanBeNull:=False)> Public Property DataInclusao As DateTime
        <Column(DbType:="DateTime NOT NULL", CanBeNull:=False)> Public Property DataAlteracao As DateTime
        ''' <summary>
        ''' TipoTelefone is optional; NULL is allowed.
        ''' </summary>
        <Column(DbType:="NVarChar(20)")> Public Property TipoTelefone As String
        ''' <summary>
        ''' IndPrincipal is a plain flag. Nothing in this mapping limits a user to one phone marked
        ''' True.
        ''' </summary>
        <Column(DbType:="Bit NOT NULL", CanBeNull:=False)> Public Property IndPrincipal As Boolean
        ''' <summary>
        ''' CodUsuario must match an existing Usuario.CodUsuario. It can be set directly or through
        ''' the Usuario setter below.
        ''' </summary>
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodUsuario As Integer

        Private _Usuario As EntityRef(Of Usuario)
        <Association(Name:="Usuario_TelefonesUsuario", Storage:="_Usuario", ThisKey:="CodUsuario", OtherKey:="CodUsuario", IsForeignKey:=True)>
        Public Property Usuario As Usuario
            Get
                Return _Usuario.Entity
            End Get
            Set(ByVal value As Usuario)
                _Usuario.Entity = value
                ' As in the other child setters, the key is copied only for a non-null value.
                ' Assigning Nothing leaves CodUsuario unchanged.
                If value IsNot Nothing Then CodUsuario = value.CodUsuario
            End Set
        End Property
    End Class

    <Table(Name:="dbo.EnderecosUsuarios")>
    Partial Public Class EnderecosUsuario
        ''' <summary>
        ''' Key of an address row, assigned by the database on insert.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodEnderecoUsuario As Integer
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property Logradouro As String
        <Column(DbType:="NVarChar(10) NOT NULL", CanBeNull:=False)> Public Property Numero As String
        <Column(DbType:="NVarChar(50)")> Public Property Complemento As String
        <Column(DbType:="NVarChar(60) NOT NULL", CanBeNull:=False)> Public Property Bairro As String
        <Column(DbType:="NVarChar(60) NOT NULL", CanBeNull:=False)> Public Property Cidade As String
        ''' <summary>
        ''' UF allows 2 characters and CEP allows 9, enforced only by the column length.
        ''' </summary>
        <Column(DbType:="NVarChar(2) NOT NULL", CanBeNull:=False)> Public Property UF As String
        <Column(DbType:="NVarChar(9) NOT NULL", CanBeNull:=False)> Public Property CEP As String
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodUsuario As Integer

        Private _Usuario As EntityRef(Of Usuario)
        <Association(Name:="Usuario_EnderecosUsuario", Storage:="_Usuario", ThisKey:="CodUsuario", OtherKey:="CodUsuario", IsForeignKey:=True)>
        Public Property Usuario As Usuario
            Get
                Return _Usuario.Entity
            End Get
            Set(ByVal value As Usuario)
                _Usuario.Entity = value
                If value IsNot Nothing Then CodUsuario = value.CodUsuario
            End Set
        End Property
    End Class

    <Table(Name:="dbo.UsuarioEmails")>
    Partial Public Class UsuarioEmail
        ''' <summary>
        ''' Key of a user e-mail row, assigned by the database on insert.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodUsuarioEmail As Integer
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property EnderecoEmail As String
        ''' <summary>
        ''' As with phones, more than one e-mail per user may have IndPrincipal set to True.
        ''' </summary>
        <Column(DbType:="Bit NOT NULL", CanBeNull:=False)> Public Property IndPrincipal As Boolean
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodUsuario As Integer

        Private _Usuario As EntityRef(Of Usuario)
        <Association(Name:="Usuario_UsuarioEmail", Storage:="_Usuario", ThisKey:="CodUsuario", OtherKey:="CodUsuario", IsForeignKey:=True)>
        Public Property Usuario As Usuario
            Get
                Return _Usuario.Entity
            End Get
            Set(ByVal value As Usuario)
                _Usuario.Entity = value
                If value IsNot Nothing Then CodUsuario = value.CodUsuario
            End Set
        End Property
    End Class

    <Table(Name:="dbo.Emails")>
    Partial Public Class Email
        ''' <summary>
        ''' Email is the parent of two child sets, attachments and recipients, both keyed by
        ''' CodEmail.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodEmail As Integer
        <Column(DbType:="NVarChar(200) NOT NULL", CanBeNull:=False)> Public Property Assunto As String
        ''' <summary>
        ''' Corpo is optional. NVarChar(4000) is the largest fixed nvarchar length in SQL Server, so
        ''' longer text is rejected by the database.
        ''' </summary>
        <Column(DbType:="NVarChar(4000)")> Public Property Corpo As String
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property Remetente As String
        ''' <summary>
        ''' DataEnvio is NOT NULL while IndEnviado is a separate flag, so a date is required even
        ''' for a row whose flag is False.
        ''' </summary>
        <Column(DbType:="DateTime NOT NULL", CanBeNull:=False)> Public Property DataEnvio As DateTime
        <Column(DbType:="Bit NOT NULL", CanBeNull:=False)> Public Property IndEnviado As Boolean

        ''' <summary>
        ''' The attachments set is created with the object and follows the same Assign rule as
        ''' Permissaos.
        ''' </summary>
        Private _EmailAnexos As New EntitySet(Of EmailAnexo)
        <Association(Name:="Email_EmailAnexo", Storage:="_EmailAnexos", ThisKey:="CodEmail", OtherKey:="CodEmail")>
        Public Property EmailAnexos As EntitySet(Of EmailAnexo)
            Get
                Return _EmailAnexos
            End Get
            Set(ByVal value As EntitySet(Of EmailAnexo))
                _EmailAnexos.Assign(value)
            End Set
        End Property

        ''' <summary>
        ''' The recipients set is created with the object and follows the same Assign rule as
        ''' Permissaos.
        ''' </summary>
        Private _EmailDestinatarios As New EntitySet(Of EmailDestinatario)
        <Association(Name:="Email_EmailDestinatario", Storage:="_EmailDestinatarios", ThisKey:="CodEmail", OtherKey:="CodEmail")>
        Public Property EmailDestinatarios As EntitySet(Of EmailDestinatario)
            Get
                Return _EmailDestinatarios
            End Get
            Set(ByVal value As EntitySet(Of EmailDestinatario))
                _EmailDestinatarios.Assign(value)
            End Set
        End Property
    End Class

    <Table(Name:="dbo.EmailAnexos")>
    Partial Public Class EmailAnexo
        ''' <summary>
        ''' Key of an attachment row, assigned by the database on insert.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodEmailAnexo As Integer
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property NomeArquivo As String
        ''' <summary>
        ''' TamanhoBytes is an Int, so its largest value is 2,147,483,647 bytes, about 2 GiB.
        ''' </summary>
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property TamanhoBytes As Integer
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodEmail As Integer

        Private _Email As EntityRef(Of Email)
        <Association(Name:="Email_EmailAnexo", Storage:="_Email", ThisKey:="CodEmail", OtherKey:="CodEmail", IsForeignKey:=True)>
        Public Property Email As Email
            Get
                Return _Email.Entity
            End Get
            Set(ByVal value As Email)
                _Email.Entity = value
                ' The key is copied from the assigned Email, so an attachment created through this
                ' setter is inserted with its parent's CodEmail.
                If value IsNot Nothing Then CodEmail = value.CodEmail
            End Set
        End Property
    End Class

    <Table(Name:="dbo.EmailDestinatarios")>
    Partial Public Class EmailDestinatario
        ''' <summary>
        ''' Key of a recipient row, assigned by the database on insert.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodEmailDestinatario As Integer
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property NomeDestinatario As String
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property EnderecoEmail As String
        ''' <summary>
        ''' IndLido is stored per recipient row, so each recipient of one Email has its own flag.
        ''' </summary>
        <Column(DbType:="Bit NOT NULL", CanBeNull:=False)> Public Property IndLido As Boolean
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodEmail As Integer

        Private _Email As EntityRef(Of Email)
        <Association(Name:="Email_EmailDestinatario", Storage:="_Email", ThisKey:="CodEmail", OtherKey:="CodEmail", IsForeignKey:=True)>
        Public Property Email As Email
            Get
                Return _Email.Entity
            End Get
            Set(ByVal value As Email)
                _Email.Entity = value
                If value IsNot Nothing Then CodEmail = value.CodEmail
            End Set
        End Property
    End Class

    <Table(Name:="dbo.Pedidos")>
    Partial Public Class Pedido
        ''' <summary>
        ''' Key of an order, assigned by the database on insert. Items and payments refer to it
        ''' through CodPedido.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodPedido As Integer
        <Column(DbType:="DateTime NOT NULL", CanBeNull:=False)> Public Property DataPedido As DateTime
        ''' <summary>
        ''' QuantidadeItens is stored, not derived; the mapping does not compute it from
        ''' PedidoItens.
        ''' </summary>
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property QuantidadeItens As Integer
        ''' <summary>
        ''' ValorTotal is stored, not derived. It uses the same Decimal(10,2) range, with a largest
        ''' value of 99999999.99.
        ''' </summary>
        <Column(DbType:="Decimal(10,2) NOT NULL", CanBeNull:=False)> Public Property ValorTotal As Decimal
        ''' <summary>
        ''' Situacao is required free text of at most 20 characters. The mapping defines no fixed
        ''' set of values.
        ''' </summary>
        <Column(DbType:="NVarChar(20) NOT NULL", CanBeNull:=False)> Public Property Situacao As String
        <Column(DbType:="Bit NOT NULL", CanBeNull:=False)> Public Property IndPago As Boolean
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodUsuario As Integer

        Private _Usuario As EntityRef(Of Usuario)
        ''' <summary>
        ''' This is the child end of Usuario_Pedido, matching the Usuario.Pedidos association by
        ''' Name.
        ''' </summary>
        <Association(Name:="Usuario_Pedido", Storage:="_Usuario", ThisKey:="CodUsuario", OtherKey:="CodUsuario", IsForeignKey:=True)>
        Public Property Usuario As Usuario
            Get
                Return _Usuario.Entity
            End Get
            Set(ByVal value As Usuario)
                _Usuario.Entity = value
                If value IsNot Nothing Then CodUsuario = value.CodUsuario
            End Set
        End Property

        ''' <summary>
        ''' The items set is created with the object; see the Assign rule on Permissaos.
        ''' </summary>
        Private _PedidoItens As New EntitySet(Of PedidoItem)
        <Association(Name:="Pedido_PedidoItem", Storage:="_PedidoItens", ThisKey:="CodPedido", OtherKey:="CodPedido")>
        Public Property PedidoItens As EntitySet(Of PedidoItem)
            Get
                Return _PedidoItens
            End Get
            Set(ByVal value As EntitySet(Of PedidoItem))
                _PedidoItens.Assign(value)
            End Set
        End Property

        ''' <summary>
        ''' The payments set is created with the object; see the Assign rule on Permissaos.
        ''' </summary>
        Private _PedidoPagamentos As New EntitySet(Of PedidoPagamento)
        <Association(Name:="Pedido_PedidoPagamento", Storage:="_PedidoPagamentos", ThisKey:="CodPedido", OtherKey:="CodPedido")>
        Public Property PedidoPagamentos As EntitySet(Of PedidoPagamento)
            Get
                Return _PedidoPagamentos
            End Get
            Set(ByVal value As EntitySet(Of PedidoPagamento))
                _PedidoPagamentos.Assign(value)
            End Set
        End Property
    End Class

    <Table(Name:="dbo.PedidoItens")>
    Partial Public Class PedidoItem
        ''' <summary>
        ''' Key of an order item, assigned by the database on insert.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodPedidoItem As Integer
        <Column(DbType:="NVarChar(100) NOT NULL", CanBeNull:=False)> Public Property Descricao As String
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property Quantidade As Integer
        ''' <summary>
        ''' ValorUnitario holds at most two decimal places. Any line total is left to the code that
        ''' uses it.
        ''' </summary>
        <Column(DbType:="Decimal(10,2) NOT NULL", CanBeNull:=False)> Public Property ValorUnitario As Decimal
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodPedido As Integer

        Private _Pedido As EntityRef(Of Pedido)
        <Association(Name:="Pedido_PedidoItem", Storage:="_Pedido", ThisKey:="CodPedido", OtherKey:="CodPedido", IsForeignKey:=True)>
        Public Property Pedido As Pedido
            Get
                Return _Pedido.Entity
            End Get
            Set(ByVal value As Pedido)
                _Pedido.Entity = value
                If value IsNot Nothing Then CodPedido = value.CodPedido
            End Set
        End Property
    End Class

    <Table(Name:="dbo.PedidoPagamentos")>
    Partial Public Class PedidoPagamento
        ''' <summary>
        ''' Key of a payment row, assigned by the database on insert.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True, DbType:="Int NOT NULL IDENTITY", CanBeNull:=False)> Public Property CodPedidoPagamento As Integer
        <Column(DbType:="NVarChar(30) NOT NULL", CanBeNull:=False)> Public Property FormaPagamento As String
        ''' <summary>
        ''' Valor is a Decimal(10,2) per payment, so one order may have several payments.
        ''' </summary>
        <Column(DbType:="Decimal(10,2) NOT NULL", CanBeNull:=False)> Public Property Valor As Decimal
        <Column(DbType:="DateTime NOT NULL", CanBeNull:=False)> Public Property DataPagamento As DateTime
        <Column(DbType:="Int NOT NULL", CanBeNull:=False)> Public Property CodPedido As Integer

        Private _Pedido As EntityRef(Of Pedido)
        <Association(Name:="Pedido_PedidoPagamento", Storage:="_Pedido", ThisKey:="CodPedido", OtherKey:="CodPedido", IsForeignKey:=True)>
        Public Property Pedido As Pedido
            Get
                Return _Pedido.Entity
            End Get
            Set(ByVal value As Pedido)
                _Pedido.Entity = value
                ' Assigning a Pedido copies its CodPedido. For an order not yet inserted, that key
                ' is still 0 at this point.
                If value IsNot Nothing Then CodPedido = value.CodPedido
            End Set
        End Property
    End Class

End Namespace
