Imports System.Net
Imports System.Text.RegularExpressions
Imports VOL

''' <summary>Custom list / insert / edit pages on the running site.</summary>
Public Class CustomPageTests
    Implements IClassFixture(Of Banco)

    ''' <summary>Keys in the order the list shows them, read from its edit (or children) links.</summary>
    Private Shared Function Chaves(html As String, padrao As String) As List(Of Integer)
        Return Regex.Matches(html, padrao).Cast(Of Match).Select(Function(m) CInt(m.Groups(1).Value)).Distinct().ToList()
    End Function

    ''' <summary>Clicks the link (a postback link of a DetailsView / GridView) whose text is given.</summary>
    Private Shared Function Clicar(c As SiteClient, texto As String, Optional campos As Dictionary(Of String, String) = Nothing) As String
        Dim m = Regex.Match(WebUtility.HtmlDecode(c.Html), "__doPostBack\('([^']*)','([^']*)'\)"">" & texto & "</a>")
        Assert.True(m.Success, "link " & texto)
        Return c.Post(campos, eventTarget:=m.Groups(1).Value, eventArgument:=m.Groups(2).Value)
    End Function

    ''' <summary>A phone of user 3, stored.</summary>
    Private Shared Function NovoTelefone(numero As String) As VOL.EvimailContext.TelefonesUsuario
        Dim t As New VOL.EvimailContext.TelefonesUsuario With {.DDD = "31", .Telefone = numero, .DataInclusao = DateTime.Now, .DataAlteracao = DateTime.Now, .CodUsuario = 3}
        Using db As New EvimailDataContext()
            db.TelefonesUsuarios.InsertOnSubmit(t)
            db.SubmitChanges()
        End Using
        Return t
    End Function

    Private Shared Sub Recente(d As DateTime?)
        Assert.InRange(d.Value, DateTime.Now.AddMinutes(-5), DateTime.Now.AddMinutes(1))
    End Sub

    ' Sorted by DataAlteracao (newest first), no delete, column 6 (DataAlteracao) not shown.
    <Fact>
    Public Sub Servicos_ListaOrdenadaSemExcluir()
        Dim c = SiteClient.Admin()
        Dim html = c.GetPage("/Servicos/List.aspx")
        Dim ids = Chaves(html, "Edit\.aspx\?CodServico=(\d+)")
        Assert.NotEmpty(ids)
        Using db As New EvimailDataContext()
            Dim datas = ids.Select(Function(i) db.Servicos.Single(Function(s) s.CodServico = i).DataAlteracao).ToList()
            Assert.Equal(db.Servicos.Max(Function(s) s.DataAlteracao), datas(0))
            Assert.Equal(datas.OrderByDescending(Function(d) d).ToList(), datas)
        End Using
        Assert.DoesNotContain("DeleteLinkButton", html)
        Assert.DoesNotContain("Sort$DataAlteracao", WebUtility.HtmlDecode(html))
    End Sub

    ' Insert stamps both dates, edit stamps DataAlteracao only; both return to the list.
    <Fact>
    Public Sub Servicos_InserirEEditarCarimbamAsDatas()
        Dim c = SiteClient.Admin()
        Dim nome = "Teste " & Guid.NewGuid().ToString("N").Substring(0, 8)
        c.GetPage("/Servicos/Insert.aspx")
        Clicar(c, "Inserir", New Dictionary(Of String, String) From {{"__NomeServico$TextBox1", nome}, {"__ValorServico$TextBox1", "12"}})
        Assert.EndsWith("/Servicos/List.aspx", c.Url)
        Dim s As VOL.EvimailContext.Servico
        Using db As New EvimailDataContext()
            s = db.Servicos.Single(Function(x) x.NomeServico = nome)
        End Using
        Recente(s.DataInclusao) : Recente(s.DataAlteracao)
        Threading.Thread.Sleep(1100)
        c.GetPage("/Servicos/Edit.aspx?CodServico=" & s.CodServico)
        Clicar(c, "Update", New Dictionary(Of String, String) From {{"__DescricaoServico$TextBox1", "alterado"}})
        Assert.EndsWith("/Servicos/List.aspx", c.Url)
        Using db As New EvimailDataContext()
            Dim d = db.Servicos.Single(Function(x) x.CodServico = s.CodServico)
            Assert.Equal("alterado", d.DescricaoServico)
            Assert.Equal(s.DataInclusao, d.DataInclusao)
            Assert.True(d.DataAlteracao > s.DataAlteracao)
            db.Servicos.DeleteOnSubmit(d)
            db.SubmitChanges()
        End Using
    End Sub

    ' Cancel on insert returns to the list with the page's query string.
    <Fact>
    Public Sub Servicos_CancelarMantemAQueryString()
        Dim c = SiteClient.Admin()
        c.GetPage("/Servicos/Insert.aspx?IndAtivo=true")
        Clicar(c, "Cancelar")
        Assert.EndsWith("/Servicos/List.aspx?IndAtivo=true", c.Url)
    End Sub

    ' A login already taken by another user sends the edit back to the list with the notice.
    <Fact>
    Public Sub Usuarios_LoginDuplicadoVoltaParaListaComAviso()
        Dim c = SiteClient.Admin()
        Dim outro As String
        Using db As New EvimailDataContext()
            outro = db.Usuarios.Single(Function(u) u.CodUsuario = 2).Login
        End Using
        c.GetPage("/Usuarios/Edit.aspx?CodUsuario=1")
        Clicar(c, "Update", New Dictionary(Of String, String) From {{"__Login$TextBox1", outro}})
        Assert.EndsWith("/Usuarios/List.aspx", c.Url)
        Assert.Contains("alert('Login já existente')", c.Html)
        ' The notice is shown once only.
        Assert.DoesNotContain("Login já existente", c.GetPage("/Usuarios/List.aspx"))
        Using db As New EvimailDataContext()
            Assert.NotEqual(outro, db.Usuarios.Single(Function(u) u.CodUsuario = 1).Login)
        End Using
    End Sub

    ' A date the column can't take is refused by the field's DynamicValidator: the page stays with the
    ' message and nothing of the row is saved.
    <Fact>
    Public Sub Usuarios_DataInvalidaFicaNaPaginaComAMensagem()
        Dim c = SiteClient.Admin()
        Dim antes As VOL.EvimailContext.Usuario
        Using db As New EvimailDataContext()
            antes = db.Usuarios.Single(Function(u) u.CodUsuario = 2)
        End Using
        c.GetPage("/Usuarios/Edit.aspx?CodUsuario=2")
        Clicar(c, "Update", New Dictionary(Of String, String) From {{"__NomeUsuario$TextBox1", "Outro Nome"}, {"__DataNascimento$TextBox1", "31/31/1985"}})
        Assert.Equal(HttpStatusCode.OK, c.Status)
        Assert.EndsWith("/Usuarios/Edit.aspx?CodUsuario=2", c.Url)
        Dim resumo = Regex.Match(c.Html, "id=""ctl00_ContentPlaceHolder1_ValidationSummary1"".*?</div>", RegexOptions.Singleline).Value
        Assert.Contains("O campo DataNascimento não aceita o valor informado.", WebUtility.HtmlDecode(resumo))
        Assert.Contains("value=""31/31/1985""", c.Html)
        Using db As New EvimailDataContext()
            Dim depois = db.Usuarios.Single(Function(u) u.CodUsuario = 2)
            Assert.Equal({antes.NomeUsuario, CStr(antes.DataNascimento)}, {depois.NomeUsuario, CStr(depois.DataNascimento)})
        End Using
    End Sub

    ' Insert returns to the list and stamps DataAlteracao.
    <Fact>
    Public Sub Usuarios_InserirCarimbaADataDeAlteracao()
        Dim c = SiteClient.Admin()
        Dim login = "teste." & Guid.NewGuid().ToString("N").Substring(0, 8)
        c.GetPage("/Usuarios/Insert.aspx")
        Clicar(c, "Inserir", New Dictionary(Of String, String) From {{"__NomeUsuario$TextBox1", "Teste"}, {"__Login$TextBox1", login}})
        Assert.EndsWith("/Usuarios/List.aspx", c.Url)
        Using db As New EvimailDataContext()
            Dim u = db.Usuarios.Single(Function(x) x.Login = login)
            db.Usuarios.DeleteOnSubmit(u)
            db.SubmitChanges()
            Recente(u.DataAlteracao)
        End Using
    End Sub

    ' In a browser the page's validators all take part in its client validation (each has its
    ' evaluationfunction), so Update posts.
    <Fact>
    Public Sub Usuarios_EdicaoValidadoresDoClienteTemFuncao()
        Dim c As New SiteClient("Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36")
        c.SignIn("admin@manutencao.example", "admin123")
        c.GetPage("/Usuarios/Edit.aspx?CodUsuario=2")
        Dim ids = Regex.Matches(Regex.Match(c.Html, "var Page_Validators = +new Array\((.*?)\);").Groups(1).Value, "getElementById \('([^']+)'\)").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
        Assert.NotEmpty(ids)
        Assert.All(ids, Sub(id) Assert.Contains(id & ".evaluationfunction = ", c.Html))
    End Sub

    ' The user's phones only, without the columns ListDataSource leaves out; delete past the first row only.
    <Fact>
    Public Sub Telefones_ListaDoUsuarioSemAsColunasRetiradas()
        Dim c = SiteClient.Admin()
        Dim html = WebUtility.HtmlDecode(c.GetPage("/TelefonesUsuarios/List.aspx?CodUsuario=1"))
        Using db As New EvimailDataContext()
            Dim esperados = db.TelefonesUsuarios.Where(Function(t) t.CodUsuario = 1).Select(Function(t) t.CodTelefoneUsuario).ToList()
            Dim ids = Chaves(html, "Edit\.aspx\?CodTelefoneUsuario=(\d+)")
            Assert.True(ids.Count >= 2)
            Assert.Equal(esperados.OrderBy(Function(i) i).Take(ids.Count), ids.OrderBy(Function(i) i))
        End Using
        Dim cabecalho = String.Join("", Regex.Matches(html, "<th[^>]*>.*?</th>").Cast(Of Match).Select(Function(m) m.Value))
        Assert.Contains(">Telefone<", cabecalho)
        For Each coluna In {"DataInclusao", "DataAlteracao", "Usuario", "CodUsuario"}
            Assert.DoesNotContain(">" & coluna & "<", cabecalho)
        Next
        Dim linhas = Regex.Split(html, "<tr>").Skip(2).ToList()
        Assert.DoesNotContain("DeleteLinkButton", linhas(0))
        Assert.All(linhas.Skip(1), Sub(l) Assert.Contains("DeleteLinkButton", l))
    End Sub

    ' Insert takes the user from the query string, stamps both dates and returns to that user's list.
    <Fact>
    Public Sub Telefones_InserirDefineUsuarioEDatas()
        Dim c = SiteClient.Admin()
        Dim numero = New Random().Next(10000000, 99999999).ToString()
        c.GetPage("/TelefonesUsuarios/Insert.aspx?CodUsuario=2")
        Clicar(c, "Inserir", New Dictionary(Of String, String) From {{"__DDD$TextBox1", "21"}, {"__Telefone$TextBox1", numero}})
        Assert.EndsWith("/TelefonesUsuarios/List.aspx?CodUsuario=2", c.Url)
        Using db As New EvimailDataContext()
            Dim t = db.TelefonesUsuarios.Single(Function(x) x.Telefone = numero)
            Assert.Equal(2, t.CodUsuario)
            Recente(t.DataInclusao) : Recente(t.DataAlteracao)
            db.TelefonesUsuarios.DeleteOnSubmit(t)
            db.SubmitChanges()
        End Using
    End Sub

    ' An update the database refuses (the phone was deleted meanwhile) stays on the edit page.
    <Fact>
    Public Sub Telefones_EdicaoRecusadaFicaNaPagina()
        Dim t = NovoTelefone("99990001")
        Dim c = SiteClient.Admin()
        c.GetPage("/TelefonesUsuarios/Edit.aspx?CodTelefoneUsuario=" & t.CodTelefoneUsuario)
        Using db As New EvimailDataContext()
            db.TelefonesUsuarios.DeleteAllOnSubmit(db.TelefonesUsuarios.Where(Function(x) x.CodTelefoneUsuario = t.CodTelefoneUsuario))
            db.SubmitChanges()
        End Using
        Clicar(c, "Update", New Dictionary(Of String, String) From {{"__Telefone$TextBox1", "99991111"}})
        Assert.Equal(HttpStatusCode.OK, c.Status)
        Assert.EndsWith("/TelefonesUsuarios/Edit.aspx?CodTelefoneUsuario=" & t.CodTelefoneUsuario, c.Url)
        Assert.Contains("value=""99991111""", c.Html)
    End Sub

    ' A phone past the first row is deleted from its user's list (a postback of a list filtered by the query string).
    <Fact>
    Public Sub Telefones_ExcluiAlemDaPrimeiraLinha()
        Dim t = NovoTelefone("99990000")
        Dim c = SiteClient.Admin()
        Dim html = WebUtility.HtmlDecode(c.GetPage("/TelefonesUsuarios/List.aspx?CodUsuario=3"))
        Dim linha = Regex.Split(html, "<tr>").First(Function(l) l.Contains("CodTelefoneUsuario=" & t.CodTelefoneUsuario & """"))
        Dim m = Regex.Match(linha, "__doPostBack\('([^']*DeleteLinkButton)','([^']*)'\)")
        Assert.True(m.Success, "delete link")
        c.Post(eventTarget:=m.Groups(1).Value, eventArgument:=m.Groups(2).Value)
        Using db As New EvimailDataContext()
            Dim resto = db.TelefonesUsuarios.Where(Function(x) x.CodTelefoneUsuario = t.CodTelefoneUsuario).ToList()
            db.TelefonesUsuarios.DeleteAllOnSubmit(resto)
            db.SubmitChanges()
            Assert.Empty(resto)
        End Using
    End Sub

    ' Each child list shows the rows of the key in its query string, and only those.
    <Theory>
    <InlineData("/EnderecosUsuarios/List.aspx?CodUsuario=1", "CodEnderecoUsuario")>
    <InlineData("/UsuarioEmails/List.aspx?CodUsuario=1", "CodUsuarioEmail")>
    <InlineData("/EmailAnexos/List.aspx?CodEmail=1", "CodEmailAnexo")>
    <InlineData("/EmailDestinatarios/List.aspx?CodEmail=1", "CodEmailDestinatario")>
    <InlineData("/PedidoItens/List.aspx?CodPedido=1", "CodPedidoItem")>
    <InlineData("/PedidoPagamentos/List.aspx?CodPedido=1", "CodPedidoPagamento")>
    Public Sub ListasFilhas_SoOsRegistrosDaChave(url As String, chave As String)
        Dim c = SiteClient.Admin()
        Dim ids = Chaves(c.GetPage(url), "Edit\.aspx\?" & chave & "=(\d+)")
        Dim filtro = url.Split("?"c)(1).Split("="c)
        Dim tabela = url.Split("/"c)(1)
        Using db As New EvimailDataContext()
            Dim sql = String.Format("SELECT {0} FROM {1} WHERE {2} = {{0}}", chave, tabela, filtro(0))
            Dim esperados = db.ExecuteQuery(Of Integer)(sql, CInt(filtro(1))).ToList()
            Assert.NotEmpty(esperados)
            Assert.Equal(esperados.OrderBy(Function(i) i), ids.OrderBy(Function(i) i))
        End Using
    End Sub

    ' Addresses show no delete.
    <Fact>
    Public Sub Enderecos_SemExcluir()
        Dim c = SiteClient.Admin()
        Dim html = c.GetPage("/EnderecosUsuarios/List.aspx?CodUsuario=1")
        Assert.Contains("Edit.aspx?CodEnderecoUsuario=", html)
        Assert.DoesNotContain("DeleteLinkButton", html)
    End Sub

    ' The e-mails list shows the first page of e-mails.
    <Fact>
    Public Sub Emails_Lista()
        Dim c = SiteClient.Admin()
        Dim ids = Chaves(c.GetPage("/Emails/List.aspx"), "Edit\.aspx\?CodEmail=(\d+)")
        Using db As New EvimailDataContext()
            Assert.Equal(Math.Min(10, db.Emails.Count()), ids.Count)
        End Using
    End Sub

    ' Orders newest first, without the edit column; on a Pedidos edit the integer and decimal boxes are disabled.
    <Fact>
    Public Sub Pedidos_MaisRecentesPrimeiroEEdicaoBloqueada()
        Dim c = SiteClient.Admin()
        Dim html = c.GetPage("/Pedidos/List.aspx")
        Assert.DoesNotContain("EditHyperLink", html)
        Dim ids = Chaves(html, "PedidoItens/List\.aspx\?CodPedido=(\d+)")
        Using db As New EvimailDataContext()
            Assert.Equal(db.Pedidos.OrderByDescending(Function(p) p.CodPedido).Select(Function(p) p.CodPedido).Take(ids.Count).ToList(), ids)
        End Using
        html = c.GetPage("/Pedidos/Edit.aspx?CodPedido=1")
        For Each campo In {"QuantidadeItens", "ValorTotal"}
            Assert.Contains("disabled=""disabled""", Regex.Match(html, "<input[^>]*\$__" & campo & "\$TextBox1""[^>]*>").Value)
        Next
    End Sub
End Class
