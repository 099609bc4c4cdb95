Imports BLL
Imports VOL.EvimailContext

''' <summary>The business layer's rules and error paths, on the site's database through the stand-in.</summary>
Public Class BllTests
    Implements IClassFixture(Of Banco)

    ''' <summary>
    ''' One manager instance serves every test in the class. Each call is checked through its return
    ''' value or by reading the row back from the database.
    ''' </summary>
    Private ReadOnly bll As New BllUsuarioManutencao()

    ' Inserts a maintenance user of its own (so the seed users stay as they are) and returns it.
    Private Function NovoUsuario() As UsuarioManutencao
        ' A GUID-based e-mail gives every call its own address, so repeated runs never hit the
        ' duplicate-e-mail refusal that the tests check.
        Dim u As New UsuarioManutencao With {.NomeUsuario = "Teste", .EmailUsuario = Guid.NewGuid().ToString("N") & "@teste.example",
            .Senha = "x", .IndAtivo = True}
        ' An empty string means the insert succeeded. Any other text is the refusal message.
        Assert.Equal("", bll.InserirUsuario(u))
        ' The row is read back by e-mail so the returned object carries the generated
        ' CodUsuarioManutencao that Apagar and the tests use.
        Return bll.ObterDadosPorEmail(u.EmailUsuario)
    End Function

    Private Shared Sub Apagar(u As UsuarioManutencao)
        Using db As New VOL.EvimailDataContext()
            ' The user's permissions are removed along with the user, so grants made by a test do
            ' not outlive it. Both deletions are queued and sent in the one SubmitChanges.
            db.Permissaos.DeleteAllOnSubmit(db.Permissaos.Where(Function(p) p.CodUsuarioManutencao = u.CodUsuarioManutencao))
            db.UsuarioManutencaos.DeleteAllOnSubmit(db.UsuarioManutencaos.Where(Function(x) x.CodUsuarioManutencao = u.CodUsuarioManutencao))
            db.SubmitChanges()
        End Using
    End Sub

    <Fact> Public Sub ObterDetalhesUsuario_GivesPermissionsWithTheirFeaturesOrNothing()
        ' The seeded admin must hold the parameters list feature. Lookup by e-mail and lookup by
        ' code must give the same permission count, and an unknown e-mail or code -1 gives
        ' Nothing.
        Dim admin = bll.ObterDetalhesUsuario("admin@manutencao.example")
        Dim nomes = admin.Permissaos.Select(Function(p) p.Manutencao.UrlManutencao).ToList()
        Assert.Contains("/Parametros/List.aspx", nomes)
        Assert.Equal(admin.Permissaos.Count, bll.ObterDetalhesUsuario(admin.CodUsuarioManutencao).Permissaos.Count)
        Assert.Null(bll.ObterDetalhesUsuario("ninguem@manutencao.example"))
        Assert.Null(bll.ObterDetalhesUsuario(-1))
        Assert.Null(bll.ObterDadosPorEmail("ninguem@manutencao.example"))
    End Sub

    <Fact> Public Sub InserirEAlterarUsuario_RefuseAnEmailInUse()
        Dim u = NovoUsuario()
        Try
            ' This reuses the seeded admin's e-mail, so the insert must come back with a refusal
            ' text.
            Dim dup As New UsuarioManutencao With {.NomeUsuario = "Dup", .EmailUsuario = "admin@manutencao.example", .Senha = "x"}
            Assert.NotEqual("", bll.InserirUsuario(dup))
            Dim alterado As New UsuarioManutencao With {.CodUsuarioManutencao = u.CodUsuarioManutencao, .NomeUsuario = "Outro",
                .EmailUsuario = "admin@manutencao.example", .Senha = "y", .IndAtivo = False}
            Assert.NotEqual("", bll.AlterarUsuario(alterado))
            alterado.EmailUsuario = u.EmailUsuario
            ' Once the user's own e-mail is restored, the update goes through, so that address is
            ' not counted as in use by another user.
            Assert.Equal("", bll.AlterarUsuario(alterado))
            Dim lido = bll.ObterDetalhesUsuario(u.CodUsuarioManutencao)
            Assert.Equal({"Outro", "y"}, {lido.NomeUsuario, lido.Senha})
            Assert.False(lido.IndAtivo)
            ' A code that matches no row is reported as a failure text.
            alterado.CodUsuarioManutencao = -1
            Assert.NotEqual("", bll.AlterarUsuario(alterado))
        Finally
            ' Cleanup runs even when an assertion fails.
            Apagar(u)
        End Try
    End Sub

    <Fact> Public Sub AlterarSenha_StoresTheTextOrFailsForAnUnknownUser()
        Dim u = NovoUsuario()
        Try
            ' True reports success, and the password is read back exactly as given. An unknown
            ' e-mail gives False.
            Assert.True(bll.AlterarSenha(u.EmailUsuario, "nova"))
            Assert.Equal("nova", bll.ObterDadosPorEmail(u.EmailUsuario).Senha)
            Assert.False(bll.AlterarSenha("ninguem@manutencao.example", "nova"))
        Finally
            Apagar(u)
        End Try
    End Sub

    <Fact> Public Sub IncluirEExcluirRecurso_MoveAFeatureBetweenGrantedAndAvailable()
        Dim u = NovoUsuario()
        Try
            Dim disponiveis = New BllRecurso().ListarRecursosDisponiveis(u.CodUsuarioManutencao)
            ' The available features must come ordered by NomeManutencao ignoring case, e.g. "abc"
            ' before "Bcd".
            Assert.Equal(disponiveis.OrderBy(Function(m) m.NomeManutencao, StringComparer.OrdinalIgnoreCase).Select(Function(m) m.CodManutencao), disponiveis.Select(Function(m) m.CodManutencao))
            Dim recurso = disponiveis(0).CodManutencao
            Dim p As New Permissao With {.CodUsuarioManutencao = u.CodUsuarioManutencao, .CodManutencao = recurso}
            bll.IncluirRecurso(p)
            ' The second grant of the same feature must still leave a single permission, as the
            ' next assertion checks.
            bll.IncluirRecurso(p)
            Assert.Equal({recurso}, bll.ObterDetalhesUsuario(u.CodUsuarioManutencao).Permissaos.Select(Function(x) x.Manutencao.CodManutencao))
            Assert.DoesNotContain(recurso, New BllRecurso().ListarRecursosDisponiveis(u.CodUsuarioManutencao).Select(Function(m) m.CodManutencao))
            bll.ExcluirRecurso(p)
            Assert.Empty(bll.ObterDetalhesUsuario(u.CodUsuarioManutencao).Permissaos)
            ' After ExcluirRecurso the available count returns to its starting value.
            Assert.Equal(disponiveis.Count, New BllRecurso().ListarRecursosDisponiveis(u.CodUsuarioManutencao).Count)
        Finally
            Apagar(u)
        End Try
    End Sub

    <Fact> Public Sub Parametro_InsertThenUpdateStoresTheValue()
        Dim bp As New BllParametro()
        ' The GUID suffix keeps the name unique, because the key is then found by name with
        ' Single, which throws on zero or several matches.
        Dim nome = "Teste" & Guid.NewGuid().ToString("N")
        Assert.Equal("", bp.InserirParametro(New Parametro With {.NomeParametro = nome, .ValorParametro = "1", .DataAlteracao = Now}))
        Using db As New VOL.EvimailDataContext()
            Dim cod = db.Parametros.Where(Function(x) x.NomeParametro = nome).Select(Function(x) x.CodParametro).Single()
            Try
                Dim p = bp.ObterDetalhesParametro(cod)
                p.ValorParametro = "3"
                Assert.Equal("", bp.AlterarParametro(p))
                Assert.Equal("3", bp.ObterDetalhesParametro(cod).ValorParametro)
                Assert.Null(bp.ObterDetalhesParametro(-1))
                ' Code -1 matches no parameter, so AlterarParametro must return a message.
                p.CodParametro = -1
                Assert.NotEqual("", bp.AlterarParametro(p))
            Finally
                ' Deleting by name in Finally removes the parameter even when an assertion fails.
                db.Parametros.DeleteAllOnSubmit(db.Parametros.Where(Function(x) x.NomeParametro = nome))
                db.SubmitChanges()
            End Try
        End Using
    End Sub
End Class
