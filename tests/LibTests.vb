Imports System.IO
Imports Marlin.Criptografia.Marlin

''' <summary>The outside libraries' stand-ins the sign-in rests on, and util's helpers.</summary>
Public Class LibTests
    Implements IClassFixture(Of Banco)

    ''' <summary>
    ''' Builds a sign-in object over the maintenance user table, with its e-mail and password
    ''' columns and the ConexaoBanco connection string. Each test builds its own, so changing Tabela
    ''' in one test doesn't reach another.
    ''' </summary>
    Private Shared Function LoginDoSite() As Marlin.Login.Usuario
        Return New Marlin.Login.Usuario With {.CampoLogin = "EmailUsuario", .CampoSenha = "Senha", .Tabela = "UsuarioManutencao",
            .StringConexao = System.Configuration.ConfigurationManager.AppSettings("ConexaoBanco")}
    End Function

    <Fact> Public Sub DESCrypt_DecryptGivesBackTheEncryptedText()
        Dim des As New DESCrypt()
        ' The text has accented characters, so the round trip also checks that non-ASCII text
        ' survives.
        Dim cifrado = des.Encrypt("Senha ção 1", Nothing, Nothing)
        Assert.NotEqual("Senha ção 1", cifrado)
        Assert.Equal("Senha ção 1", des.Decrypt(cifrado, Nothing, Nothing))
    End Sub

    ''' <summary>
    ''' All three cases expect ReturnCode 0: a wrong password or an unknown e-mail is not an error,
    ''' it only leaves IsValid false.
    ''' </summary>
    <Theory>
    <InlineData("admin@manutencao.example", "admin123", True)>
    <InlineData("admin@manutencao.example", "admin124", False)>
    <InlineData("ninguem@manutencao.example", "admin123", False)>
    Public Sub Login_IsValidOnlyForTheStoredPassword(login As String, senha As String, valido As Boolean)
        Dim u = LoginDoSite()
        u.Login(login, senha)
        Assert.Equal(0, u.ReturnCode)
        Assert.Equal(valido, u.IsValid)
    End Sub

    <Fact> Public Sub Login_ReportsAFailedQuery()
        Dim u = LoginDoSite()
        ' A table that does not exist makes the query fail, which must show as a nonzero
        ' ReturnCode, a message and no valid sign-in.
        u.Tabela = "TabelaInexistente"
        u.Login("admin@manutencao.example", "admin123")
        Assert.NotEqual(0, u.ReturnCode)
        Assert.False(u.IsValid)
        Assert.NotEmpty(u.Mensagem)
    End Sub

    <Fact> Public Sub GetSenha_DecryptsTheStoredPasswordOrGivesEmpty()
        Dim u = LoginDoSite()
        u.GetSenha("operador@manutencao.example")
        Assert.Equal("operador123", u.Senha)
        ' An unknown e-mail is no error either: ReturnCode stays 0 and Senha is the empty string.
        u.GetSenha("ninguem@manutencao.example")
        Assert.Equal(0, u.ReturnCode)
        Assert.Equal("", u.Senha)
    End Sub

    <Fact> Public Sub Util_FormatsDateCpfAndName()
        Dim ut As New util()
        Assert.Equal("29/11/98", ut.FormatarData("29/11/1998 12:00:00 AM"))
        ' Ten digits are expected to be padded to eleven with a leading zero: 1234567890 becomes
        ' 01234567890, shown as 012.345.678-90.
        Assert.Equal("012.345.678-90", util.FormataCPF("123.456.789-0"))
        Assert.Equal("Usuário da Manutenção", ut.FormatarNome("UsuarioManutencaos"))
        ' A name with no formatted form is expected to give an empty string.
        Assert.Equal("", ut.FormatarNome("Pedidos"))
    End Sub

    <Fact> Public Sub Util_GerarArquivoOverwritesTheFile()
        Dim arquivo = Path.GetTempFileName()
        Try
            Dim ut As New util()
            ' The first text is longer, so any bytes left from it would show if the second write
            ' did not replace the whole file.
            ut.GerarArquivo(arquivo, "conteúdo antigo e longo")
            ut.GerarArquivo(arquivo, "novo")
            Assert.Equal("novo", File.ReadAllText(arquivo, System.Text.Encoding.Default))
        Finally
            File.Delete(arquivo)
        End Try
    End Sub

    <Fact> Public Sub Util_EnviarEmailDeliversToThePickupDirectory()
        Const pasta = "/tmp/manutencao-mail"
        Directory.CreateDirectory(pasta)
        ' A fresh GUID in the subject picks out this test's message among the files that earlier
        ' runs leave in the shared folder.
        Dim assunto = "Teste " & Guid.NewGuid().ToString("N")
        Call New util().EnviarEmail("manutencao@manutencao.example", "destino@manutencao.example", "Manutencao", assunto, "<p>corpo</p>")
        Dim eml = Directory.GetFiles(pasta, "*.eml").Select(Function(f) File.ReadAllText(f)).Where(Function(t) t.Contains(assunto)).ToList()
        Assert.Single(eml)
        Assert.Contains("To: destino@manutencao.example", eml(0))
        Assert.Contains("<p>corpo</p>", eml(0))
    End Sub
End Class
