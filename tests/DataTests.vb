Imports System.Data.Common
Imports System.Data.Linq
Imports System.IO
Imports VOL
Imports E = VOL.EvimailContext

''' <summary>
''' The queries the pages rest on, through LINQ to SQL on the SQL Server stand-in (web.config's provider),
''' on the site's database. Rows a test writes are its own and are removed again. (E.: the site has page
''' classes named Servico and Usuario.)
''' </summary>
Public Class DataTests
    Implements IClassFixture(Of Banco)

    ''' <summary>
    ''' Saves a service whose name carries a fresh GUID, so no two runs collide. It returns the
    ''' tracked entity, whose CodServico holds the key the database gave it once SubmitChanges has
    ''' run. Callers own the row and must remove it, as Apagar does.
    ''' </summary>
    Private Shared Function NovoServico(db As EvimailDataContext) As E.Servico
        Dim s As New E.Servico With {.NomeServico = "Teste " & Guid.NewGuid().ToString("N"), .ValorServico = 12.5D,
            .IndAtivo = True, .DataInclusao = DateTime.Now, .DataAlteracao = DateTime.Now}
        db.Servicos.InsertOnSubmit(s)
        db.SubmitChanges()
        Return s
    End Function

    ''' <summary>
    ''' Opens its own context and deletes by key. When no row matches, DeleteAllOnSubmit gets an
    ''' empty sequence and SubmitChanges has nothing to send.
    ''' </summary>
    Private Shared Sub Apagar(cod As Integer)
        Using db As New EvimailDataContext()
            db.Servicos.DeleteAllOnSubmit(db.Servicos.Where(Function(x) x.CodServico = cod))
            db.SubmitChanges()
        End Using
    End Sub

    <Fact> Public Sub UserPermissions_LeadToTheirFeatures()
        Using db As New EvimailDataContext()
            ' Single fails the test if the seed holds no user, or more than one, with that e-mail.
            Dim operador = db.UsuarioManutencaos.Single(Function(u) u.EmailUsuario = "OPERADOR@manutencao.example")
            ' urls is lazy. It runs at ToArray on the next line, still inside the Using, where
            ' each permission's Manutencao can be loaded through the open context.
            Dim urls = Enumerable.Range(0, operador.Permissaos.Count).Select(Function(i) operador.Permissaos(i).Manutencao.UrlManutencao)
            ' Sorting makes the check ignore load order; a missing, extra or repeated URL still
            ' fails it.
            Assert.Equal({"/Parametros/List.aspx", "/Servicos/List.aspx", "/xls/comentarios.xls"}, urls.OrderBy(Function(x) x).ToArray())
        End Using
    End Sub

    <Fact> Public Sub Paging_PagesCoverTheCountInOrder()
        Using db As New EvimailDataContext()
            ' The seed's 25 services only, so rows other tests add meanwhile don't move the pages.
            Dim q = db.Servicos.Where(Function(s) s.CodServico <= 25).OrderByDescending(Function(s) s.DataAlteracao).ThenBy(Function(s) s.CodServico)
            Dim total = q.Count()
            Assert.Equal(25, total)
            ' (total + 9) \ 10 rounds the page count up: 25 gives 34 \ 10 = 3 pages, read with
            ' Skip 0, 10 and 20. ThenBy on the key gives rows with equal dates a fixed order, so
            ' Skip and Take never split or repeat a tie.
            Dim pages = Enumerable.Range(0, (total + 9) \ 10).SelectMany(Function(p) q.Skip(p * 10).Take(10).ToList()).ToList()
            ' As many distinct keys as the count means no row was lost or read twice across the
            ' page boundaries.
            Assert.Equal(total, pages.Select(Function(s) s.CodServico).Distinct().Count())
            Assert.Equal(pages.Select(Function(s) s.DataAlteracao).OrderByDescending(Function(d) d), pages.Select(Function(s) s.DataAlteracao))
        End Using
    End Sub

    <Fact> Public Sub Insert_ReturnsItsIdentity()
        Dim s As E.Servico
        Using db As New EvimailDataContext()
            ' The row is read back below through a second context, so the name comes from the
            ' database rather than from the first context's cache.
            s = NovoServico(db)
        End Using
        Try
            ' The seed holds keys 1 to 25, so a newly given identity must be above them.
            Assert.True(s.CodServico > 25)
            Using db As New EvimailDataContext()
                Assert.Equal(s.NomeServico, db.Servicos.Single(Function(x) x.CodServico = s.CodServico).NomeServico)
            End Using
        Finally
            ' Runs even when an assertion fails, so the inserted row never stays behind.
            Apagar(s.CodServico)
        End Try
    End Sub

    ' On a copy of the database: a seed row (dates written by seed.sql) updates, and a second context
    ' holding the old values meets a conflict.
    <Fact> Public Sub Update_IsOptimistic()
        Dim arq = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        ' The conflicting writes go to a throwaway copy, leaving the shared database that other
        ' tests and the site read untouched.
        File.Copy(Path.Combine(Banco.Pasta, "Manutencao.db"), arq)
        Try
            ' Each context tracks its own original values of row 2, so the second still holds the
            ' values read before the first one saves.
            Using primeiro = Contexto(arq), segundo = Contexto(arq)
                Dim a = primeiro.Servicos.Single(Function(x) x.CodServico = 2)
                Dim b = segundo.Servicos.Single(Function(x) x.CodServico = 2)
                a.ValorServico += 1D
                a.DataAlteracao = DateTime.Now
                primeiro.SubmitChanges()
                b.NomeServico = "Outro"
                ' The second context's original values no longer match the stored row, so its
                ' update is refused and SubmitChanges raises ChangeConflictException.
                Assert.Throws(Of ChangeConflictException)(Sub() segundo.SubmitChanges())
            End Using
            Using db = Contexto(arq)
                ' The stored value is the first context's: the seed's value plus 1. The second
                ' context's change is not saved.
                Assert.Equal(66.25D, db.Servicos.Single(Function(x) x.CodServico = 2).ValorServico)
            End Using
        Finally
            File.Delete(arq)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a context an explicit connection to the copied file, unlike the parameterless
    ''' constructor the other tests use.
    ''' </summary>
    Private Shared Function Contexto(arq As String) As EvimailDataContext
        ' GetFactory throws if no provider is registered under that invariant name.
        Dim con = DbProviderFactories.GetFactory("SqlServerStandIn").CreateConnection()
        con.ConnectionString = "Data Source=" & arq
        Return New EvimailDataContext(con)
    End Function

    <Fact> Public Sub Delete_RemovesTheRow()
        Using db As New EvimailDataContext()
            Dim s = NovoServico(db)
            db.Servicos.DeleteOnSubmit(s)
            db.SubmitChanges()
            ' Any is sent to the database, so this checks the stored table, not the context's
            ' tracked objects.
            Assert.False(db.Servicos.Any(Function(x) x.CodServico = s.CodServico))
        End Using
    End Sub

    <Fact> Public Sub DuplicateLogin_ReadsAsSqlServersUniqueIndexMessage()
        Dim login = "teste." & Guid.NewGuid().ToString("N")
        Try
            Using db As New EvimailDataContext()
                db.Usuarios.InsertOnSubmit(New E.Usuario With {.NomeUsuario = "Teste", .Login = login, .IndAtivo = True})
                db.SubmitChanges()
            End Using
            Using db As New EvimailDataContext()
                ' The second login differs from the first only in letter case. The test expects
                ' the unique index to treat the two as the same key.
                db.Usuarios.InsertOnSubmit(New E.Usuario With {.NomeUsuario = "Teste 2", .Login = login.ToUpper(), .IndAtivo = True})
                ' Any exception type passes; only its message is checked. If the message lacked
                ' the index name, IndexOf would give -1, Substring would take the first 10
                ' characters, and the comparison would fail instead of throwing.
                Dim ex = Assert.ThrowsAny(Of Exception)(Sub() db.SubmitChanges())
                ' The comparison the Edit pages make.
                Assert.Equal("Cannot insert duplicate key row in object 'dbo.Usuarios' with unique index 'IX_Usuarios",
                             ex.Message.Substring(0, ex.Message.IndexOf("IX_Usuarios") + "IX_Usuarios".Length))
            End Using
        Finally
            Using db As New EvimailDataContext()
                ' Deletes by the exact login inserted first; the upper-case copy was never stored.
                db.Usuarios.DeleteAllOnSubmit(db.Usuarios.Where(Function(u) u.Login = login))
                db.SubmitChanges()
            End Using
        End Try
    End Sub
End Class
