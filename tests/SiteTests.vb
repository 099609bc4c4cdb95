Imports System.IO
Imports System.Text.RegularExpressions
Imports BLL
Imports VOL.EvimailContext
Imports Marlin.Criptografia.Marlin

''' <summary>On the running site: sign-in, password recovery, sign-out, menu and access, home,
''' own password, maintenance users, permissions, parameters.</summary>
Public Class SiteTests
    Implements IClassFixture(Of Banco)

    ''' <summary>
    ''' Prefix of the control names inside the master page's content area; joined to a button's id,
    ''' it gives the name the form posts.
    ''' </summary>
    Private Const P = "ctl00$ContentPlaceHolder1$"
    ''' <summary>
    ''' Folder where the site's mail is expected as .eml files, the same one the library tests read.
    ''' </summary>
    Private Const Pasta = "/tmp/manutencao-mail"

    ' A maintenance user of the test's own (password "senha123", no permissions), removed by Apagar.
    Private Shared Function NovoUsuario() As UsuarioManutencao
        ' A GUID e-mail keeps each run's user apart from the seeded accounts and from other runs.
        Dim u As New UsuarioManutencao With {.NomeUsuario = "Teste Site", .EmailUsuario = Guid.NewGuid().ToString("N") & "@teste.example",
            .Senha = New DESCrypt().Encrypt("senha123", Nothing, Nothing), .IndAtivo = True}
        ' InserirUsuario is expected to return an empty string on success; the user is then read
        ' back by e-mail to get the code the database gave it.
        Assert.Equal("", New BllUsuarioManutencao().InserirUsuario(u))
        Return New BllUsuarioManutencao().ObterDadosPorEmail(u.EmailUsuario)
    End Function

    ''' <summary>
    ''' Removes every user with this e-mail and, before them, the permission rows that point at each
    ''' one's code, all in one SubmitChanges; no match means nothing is deleted.
    ''' </summary>
    Private Shared Sub Apagar(email As String)
        Using db As New VOL.EvimailDataContext()
            Dim us = db.UsuarioManutencaos.Where(Function(x) x.EmailUsuario = email).ToList()
            For Each u In us
                db.Permissaos.DeleteAllOnSubmit(db.Permissaos.Where(Function(p) p.CodUsuarioManutencao = u.CodUsuarioManutencao))
            Next
            db.UsuarioManutencaos.DeleteAllOnSubmit(us)
            db.SubmitChanges()
        End Using
    End Sub

    Private Shared Function Alerta(c As SiteClient) As String
        ' Takes the text of the first alert('...') in the page, or an empty string when there is
        ' none; a message holding an apostrophe would be cut at it.
        Return Regex.Match(c.Html, "alert\('([^']*)'\)").Groups(1).Value
    End Function

    Private Shared Function Opcoes(c As SiteClient, lista As String) As List(Of String)
        ' The name must end with lista right before its closing quote, so "lstRecursos" does not
        ' match the lstRecursosUsuario list. The lazy body stops at that select's own closing tag,
        ' and a missing select gives an empty list.
        Dim sel = Regex.Match(c.Html, "<select[^>]*name=""[^""]*" & lista & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' Option texts are HTML-decoded so accented names compare as plain text.
        Return Regex.Matches(sel, "<option[^>]*>([^<]*)</option>").Cast(Of Match).Select(Function(m) Net.WebUtility.HtmlDecode(m.Groups(1).Value)).ToList()
    End Function

    ' ---------- sign in ----------
    <Fact> Public Sub Login_EntersOrSaysWhyNot()
        Dim c = SiteClient.Admin()
        Assert.EndsWith("/Default.aspx", c.Url)
        Assert.Contains("lnkLogout", c.Html)

        ' A fresh client with no session; both failed attempts reuse it and must leave it on the
        ' login page.
        c = New SiteClient()
        c.SignIn("admin@manutencao.example", "errada1")
        Assert.Equal("Login e/ou senha inválidos!", Alerta(c))
        c.SignIn("inativo@manutencao.example", "inativo123")
        Assert.Equal("Usuário desativado!", Alerta(c))
        Assert.Contains("login.aspx", c.Url)
    End Sub

    <Fact> Public Sub Login_EmptyFieldIsStoppedByItsValidator()
        Dim c As New SiteClient()
        ' The login page is loaded first so the post goes back to its form.
        c.GetPage("/login.aspx")
        c.Post(New Dictionary(Of String, String) From {{"txtUsuario", ""}, {"txtSenha", "admin123"}}, button:="btnLogar")
        Assert.Contains("login.aspx", c.Url)
        Assert.Equal("", Alerta(c))
        ' The validator's span must be present without display:none, and no alert may appear.
        Assert.Matches("<span id=""rfvUsuario""(?![^>]*display:none)[^>]*>Informe o e-mail.</span>", c.Html)
    End Sub

    <Fact> Public Sub Anonimo_IsSentToLogin()
        Dim c As New SiteClient()
        c.GetPage("/Parametros/List.aspx")
        ' The protected page must send an anonymous client to the login page, carrying where it
        ' came from in ReturnUrl.
        Assert.Contains("/login.aspx?ReturnUrl=", c.Url)
    End Sub

    ' ---------- recover the password ----------
    Private Shared Function Lembrar(email As String) As SiteClient
        ' Each call uses a new client with no session, since password recovery is done signed out.
        Dim c As New SiteClient()
        c.GetPage("/lembra-senha.aspx")
        c.Post(New Dictionary(Of String, String) From {{"txtLogin", email}}, button:="btnOk")
        Return c
    End Function

    ' The text of a .eml body, decoding base64 or quoted-printable.
    Private Shared Function Corpo(eml As String) As String
        ' Headers end at the first blank line, with CRLF or LF endings. Splitting into at most two
        ' parts keeps later blank lines inside the body, and a text with no blank line is taken
        ' whole. Only the top-level Content-Transfer-Encoding header is looked at.
        Dim partes = eml.Split({vbCrLf & vbCrLf, vbLf & vbLf}, 2, StringSplitOptions.None)
        Dim corpoTxt = If(partes.Length > 1, partes(1), eml)
        If Regex.IsMatch(partes(0), "Content-Transfer-Encoding:\s*base64", RegexOptions.IgnoreCase) Then
            ' Base64 bodies are wrapped over lines, so all whitespace is removed before decoding;
            ' the bytes are then read as UTF-8.
            Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(Regex.Replace(corpoTxt, "\s", "")))
        End If
        If Regex.IsMatch(partes(0), "Content-Transfer-Encoding:\s*quoted-printable", RegexOptions.IgnoreCase) Then
            ' Soft line breaks (an = at a line's end) are removed first. The loop then turns each
            ' =XX into one byte and each other character into its UTF-8 bytes: =C3=A7 gives the
            ' bytes C3 and A7, which decode together as ç.
            Dim bytes = Regex.Replace(corpoTxt, "=\r?\n", "")
            Dim saida As New List(Of Byte)
            Dim i = 0
            While i < bytes.Length
                ' An = with fewer than two characters after it is kept as a literal character.
                If bytes(i) = "="c AndAlso i + 2 < bytes.Length Then
                    saida.Add(Convert.ToByte(bytes.Substring(i + 1, 2), 16)) : i += 3
                Else
                    saida.AddRange(Text.Encoding.UTF8.GetBytes(bytes(i))) : i += 1
                End If
            End While
            Return Text.Encoding.UTF8.GetString(saida.ToArray())
        End If
        Return corpoTxt
    End Function

    <Fact> Public Sub LembraSenha_MailsThePasswordOrSendsBackWithTheReason()
        Directory.CreateDirectory(Pasta)
        ' Files already in the folder are noted, so only mail from this request is counted.
        Dim antes = Directory.GetFiles(Pasta, "*.eml").ToList()
        Dim c = Lembrar("operador@manutencao.example")
        Assert.Contains("login.aspx?Senha=1", c.Url)
        Assert.Equal("Sua senha foi enviada com sucesso!", Alerta(c))
        ' The new files are narrowed to those naming the recipient, in case other tests send mail
        ' at the same time.
        Dim novos = Directory.GetFiles(Pasta, "*.eml").Except(antes).Select(Function(f) File.ReadAllText(f)).
            Where(Function(t) t.Contains("operador@manutencao.example")).ToList()
        Assert.Single(novos)
        Assert.Contains("operador123", Corpo(novos(0)))

        ' Each failure redirects back to the login page with its own msg code and alert: 1 for an
        ' empty e-mail, 2 for a malformed one, 3 for an address with no user.
        c = Lembrar("")
        Assert.Contains("login.aspx?msg=1", c.Url)
        Assert.Equal("O preenchimento do email é obrigatório.", Alerta(c))
        c = Lembrar("sem-arroba")
        Assert.Contains("login.aspx?msg=2", c.Url)
        Assert.Equal("Email inválido.", Alerta(c))
        c = Lembrar("ninguem@manutencao.example")
        Assert.Contains("login.aspx?msg=3", c.Url)
        Assert.Equal("Não foi possível recuperar a senha com o email enviado.", Alerta(c))
    End Sub

    ' ---------- sign out ----------
    <Fact> Public Sub Logout_EndsTheSession()
        Dim c = SiteClient.Admin()
        ' Posting back with the logout link as event target is what clicking it does; afterwards
        ' the home page must redirect to login, so the session is gone.
        c.Post(eventTarget:="ctl00$lnkLogout")
        Assert.EndsWith("/login.aspx", c.Url)
        c.GetPage("/Default.aspx")
        Assert.Contains("/login.aspx?ReturnUrl=", c.Url)
    End Sub

    ' ---------- menu and access ----------
    <Fact> Public Sub Menu_ListsTheUsersPermissionsByNameAndChecksAccess()
        ' Banco.Pasta is trimmed of its trailing slash so GetParent gives its parent folder rather
        ' than the folder itself; the spreadsheet sits in xls under that parent.
        Dim xls = Path.Combine(Directory.GetParent(Banco.Pasta.TrimEnd("/"c)).FullName, "xls", "comentarios.xls")
        Dim existia = File.Exists(xls)
        ' Any existing spreadsheet is kept in memory and deleted, so the menu is first seen
        ' without it; Finally writes it back, or deletes the one this test made.
        Dim guardado = If(existia, File.ReadAllBytes(xls), Nothing)
        Try
            If existia Then File.Delete(xls)
            Dim c = SiteClient.SignedIn("operador@manutencao.example", "operador123")
            ' Each match captures a menu link's href and its text.
            Dim itens = Regex.Matches(c.Html, "<a id=""ctl00_rptMenu_ctl\d+_lnkManutencao\w*"" href=""([^""]*)"">([^<]*)</a>").Cast(Of Match).ToList()
            Dim links = itens.Select(Function(m) m.Groups(1).Value).ToList()
            Assert.Contains("/Parametros/List.aspx", links)
            Assert.Contains("/Servicos/List.aspx", links)
            ' The operator has rights to parameters and services but not to users, and the
            ' spreadsheet gets no menu link.
            Assert.DoesNotContain("/UsuarioManutencaos/List.aspx", links)
            Assert.DoesNotContain("/xls/comentarios.xls", links)
            Dim nomes = itens.Select(Function(m) m.Groups(2).Value).ToList()
            ' The names must already be in current-culture order, so the menu is sorted by name.
            Assert.Equal(nomes.OrderBy(Function(n) n, StringComparer.CurrentCulture).ToList(), nomes)
            Assert.Matches("<a id=""ctl00_rptMenu_ctl\d+_lnkAlterarSenha"" href=""/UsuarioManutencaos/AlterarSenha.aspx"">", c.Html)

            Directory.CreateDirectory(Path.GetDirectoryName(xls))
            File.WriteAllText(xls, "planilha")
            ' Once the file exists, an allowed page shows a link to it.
            c.GetPage("/Parametros/Insert.aspx")
            Assert.EndsWith("/Parametros/Insert.aspx", c.Url)
            Assert.Contains("href=""/xls/comentarios.xls""", c.Html)

            ' Pages the operator has no right to, including a permissions page by code, redirect
            ' to the home page.
            c.GetPage("/UsuarioManutencaos/List.aspx")
            Assert.EndsWith("/Default.aspx", c.Url)
            c.GetPage("/Permissaos/List.aspx?codusuariomanutencao=1")
            Assert.EndsWith("/Default.aspx", c.Url)
        Finally
            If existia Then File.WriteAllBytes(xls, guardado) Else File.Delete(xls)
        End Try
    End Sub

    ' ---------- home ----------
    <Fact> Public Sub Default_ShowsInsideTheMasterPage()
        Dim c = SiteClient.Admin()
        c.GetPage("/Default.aspx")
        Assert.Equal(Net.HttpStatusCode.OK, c.Status)
        Assert.Contains("Bem-vindo", c.Html)
        Assert.Contains("ctl00_rptMenu", c.Html)
        ' The footer shows the current year.
        Assert.Contains("&copy; " & Now.Year, c.Html)
        ' The grid of the visible tables, each linking to its list.
        Assert.Contains("href=""/Pedidos/List.aspx"">Pedidos</a>", Regex.Match(c.Html, "id=""ctl00_ContentPlaceHolder1_Menu1"".*?</table>", RegexOptions.Singleline).Value)
    End Sub

    ' ---------- change own password ----------
    <Fact> Public Sub AlterarSenha_TheNextSignInNeedsTheNewPassword()
        ' A throwaway user, so changing its password does not touch the seeded accounts.
        Dim u = NovoUsuario()
        Try
            Dim c = SiteClient.SignedIn(u.EmailUsuario, "senha123")
            c.GetPage("/UsuarioManutencaos/AlterarSenha.aspx")
            Assert.EndsWith("/UsuarioManutencaos/AlterarSenha.aspx", c.Url)
            ' Both fields carry the same new password.
            c.Post(New Dictionary(Of String, String) From {{"txtSenha", "nova456"}, {"txtNovaSenha", "nova456"}}, button:="btnAlterarSenha")
            Assert.Equal("Senha salva com sucesso", Alerta(c))
            ' The stored value must decrypt to the new password, and signing in must then work
            ' with it but no longer with the old one.
            Assert.Equal("nova456", New DESCrypt().Decrypt(New BllUsuarioManutencao().ObterDadosPorEmail(u.EmailUsuario).Senha, Nothing, Nothing))
            Assert.EndsWith("/Default.aspx", SiteClient.SignedIn(u.EmailUsuario, "nova456").Url)
            Assert.Contains("login.aspx", SiteClient.SignedIn(u.EmailUsuario, "senha123").Url)
        Finally
            Apagar(u.EmailUsuario)
        End Try
    End Sub

    ' ---------- maintenance users ----------
    <Fact> Public Sub UsuarioManutencao_InsertUpdateAndBllError()
        ' A GUID e-mail, so Finally removes only this test's user even if a step fails midway.
        Dim email = Guid.NewGuid().ToString("N") & "@teste.example"
        Try
            Dim c = SiteClient.Admin()
            c.GetPage("/UsuarioManutencaos/List.aspx")
            ' The list links each user to its permissions page by code.
            Assert.Matches("href=""/Permissaos/List.aspx\?codusuariomanutencao=\d+""", c.Html)
            c.GetPage("/UsuarioManutencaos/Insert.aspx")
            Dim campos As New Dictionary(Of String, String) From {{"txtNomeEdit", "Novo"}, {"txtEmailEdit", email},
                {"txtSenhaEdit", "abc12345"}, {"txtConfirmaSenhaEdit", "abc12345"}, {"chkAtivo", "on"}}
            c.Post(campos, button:=P & "lnkEnviar")
            Assert.Contains("/UsuarioManutencaos/List.aspx?CodSucesso=I", c.Url)
            Dim u = New BllUsuarioManutencao().ObterDadosPorEmail(email)
            Assert.Equal("abc12345", New DESCrypt().Decrypt(u.Senha, Nothing, Nothing))
            Assert.True(u.IndAtivo)

            ' Loading the form with CodUsuario opens that user for editing, prefilled with its
            ' e-mail.
            c.GetPage("/UsuarioManutencaos/Insert.aspx?CodUsuario=" & u.CodUsuarioManutencao)
            Assert.Contains("value=""" & email & """", c.Html)
            campos("txtNomeEdit") = "Alterado" : campos("txtSenhaEdit") = "xyz98765" : campos("txtConfirmaSenhaEdit") = "xyz98765"
            c.Post(campos, button:=P & "lnkEnviar")
            Assert.Contains("CodSucesso=A", c.Url)
            Assert.Contains("_PermissoesLink", c.Html)
            u = New BllUsuarioManutencao().ObterDadosPorEmail(email)
            Assert.Equal("Alterado", u.NomeUsuario)
            Assert.Equal("xyz98765", New DESCrypt().Decrypt(u.Senha, Nothing, Nothing))
            ' The stored password is not sent to the page; an update that leaves it empty keeps it.
            c.GetPage("/UsuarioManutencaos/Insert.aspx?CodUsuario=" & u.CodUsuarioManutencao)
            Assert.DoesNotContain("xyz98765", c.Html)
            ' Posting with no fields set sends the password empty, which must keep the stored one.
            c.Post(button:=P & "lnkEnviar")
            Assert.Contains("CodSucesso=A", c.Url)
            Assert.Equal("xyz98765", New DESCrypt().Decrypt(New BllUsuarioManutencao().ObterDadosPorEmail(email).Senha, Nothing, Nothing))

            c.GetPage("/UsuarioManutencaos/Edit.aspx?CodUsuarioManutencao=" & u.CodUsuarioManutencao)
            ' The Edit page's Update link calls __doPostBack with HTML-encoded quotes; its first
            ' argument is the control to post back as event target.
            Dim atualizar = Regex.Match(c.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Update").Groups(1).Value
            c.Post(New Dictionary(Of String, String) From {{"__NomeUsuario$TextBox1", "Editado"}}, eventTarget:=atualizar)
            Assert.EndsWith("/UsuarioManutencaos/List.aspx", c.Url)
            Assert.Equal("Editado", New BllUsuarioManutencao().ObterDadosPorEmail(email).NomeUsuario)

            c.GetPage("/UsuarioManutencaos/Insert.aspx")
            ' Inserting with an e-mail that already exists must keep the form open and show the
            ' error, with no redirect.
            campos("txtEmailEdit") = "admin@manutencao.example"
            c.Post(campos, button:=P & "lnkEnviar")
            Assert.EndsWith("/UsuarioManutencaos/Insert.aspx", c.Url)
            Assert.Contains("Já existe um usuário com este e-mail!", c.Html)
        Finally
            Apagar(email)
        End Try
    End Sub

    ' ---------- permissions ----------
    <Fact> Public Sub Permissao_GrantThenRevoke()
        Dim u = NovoUsuario()
        Try
            Dim c = SiteClient.Admin()
            ' The permissions page for a new user shows its e-mail and an empty list of granted
            ' resources.
            c.GetPage("/Permissaos/List.aspx?codusuariomanutencao=" & u.CodUsuarioManutencao)
            Assert.Contains(u.EmailUsuario, c.Html)
            Assert.Empty(Opcoes(c, "lstRecursosUsuario"))
            ' The value of the first resource whose name starts with Par; the test needs at least
            ' one.
            Dim parametros = Regex.Match(c.Html, "<option value=""(\d+)"">Par[^<]*</option>").Groups(1).Value
            Assert.NotEqual("", parametros)
            ' Selecting it in the available list and posting the include link grants it; the
            ' user's list and the stored permissions must then hold exactly that code.
            c.Post(New Dictionary(Of String, String) From {{"lstRecursos", parametros}}, eventTarget:=P & "lnkBtnIncluirTodos")
            Assert.Contains("Dados atualizados com sucesso!", c.Html)
            Assert.Single(Opcoes(c, "lstRecursosUsuario"))
            Assert.Equal({CInt(parametros)}, New BllUsuarioManutencao().ObterDetalhesUsuario(u.CodUsuarioManutencao).Permissaos.Select(Function(x) x.CodManutencao))

            ' Selecting it in the granted list and posting the exclude link revokes it, leaving
            ' both the page's list and the stored permissions empty.
            c.Post(New Dictionary(Of String, String) From {{"lstRecursosUsuario", parametros}}, eventTarget:=P & "lnkBtnExcluirTodos")
            Assert.Empty(Opcoes(c, "lstRecursosUsuario"))
            Assert.Empty(New BllUsuarioManutencao().ObterDetalhesUsuario(u.CodUsuarioManutencao).Permissaos)
        Finally
            Apagar(u.EmailUsuario)
        End Try
    End Sub

    ' ---------- parameters ----------
    <Fact> Public Sub Parametro_ListSortsByAHeaderBothWays()
        Dim c = SiteClient.Admin()
        c.GetPage("/Parametros/List.aspx")
        ' The expected order comes from the database names, sorted with ordinal comparison after
        ' loading.
        Dim nomes = New VOL.EvimailDataContext().Parametros.Select(Function(x) x.NomeParametro).ToList().OrderBy(Function(n) n, StringComparer.Ordinal).ToList()
        ' The first click on the header sorts ascending and the second descending, so the loop
        ' checks both.
        For Each ordem In {nomes, Enumerable.Reverse(nomes).ToList()}
            ' The page is decoded so the postback quotes appear as plain apostrophes; the link is
            ' looked up again on each pass because every postback renders it anew.
            Dim link = Regex.Match(Net.WebUtility.HtmlDecode(c.Html), "__doPostBack\('([^']*)','(Sort\$[^']*)'\)"">Nome</a>")
            Assert.True(link.Success, "sort link")
            c.Post(eventTarget:=link.Groups(1).Value, eventArgument:=link.Groups(2).Value)
            ' In each row the first cell after the edit link holds the name; only the first ten
            ' names are compared, since the grid is expected to show ten rows per page.
            Dim grade = Regex.Matches(c.Html, "Insert\.aspx\?CodParametro=\d+"".*?<td>([^<]*)</td>", RegexOptions.Singleline).Cast(Of Match).Select(Function(m) m.Groups(1).Value.Trim()).ToList()
            Assert.Equal(ordem.Take(10), grade)
        Next
    End Sub

    <Fact> Public Sub Parametro_InsertThenUpdate()
        ' Eight hex characters of a GUID give a name this test can find with Single and delete
        ' afterwards.
        Dim nome = "Teste" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Try
            Dim c = SiteClient.Admin()
            c.GetPage("/Parametros/Insert.aspx")
            c.Post(New Dictionary(Of String, String) From {{"txtNomeParametro", nome}, {"txtValorParametro", "um"}}, button:=P & "lnkEnviar")
            Assert.Contains("/Parametros/List.aspx?CodSucesso=I", c.Url)
            Dim cod = New VOL.EvimailDataContext().Parametros.Single(Function(x) x.NomeParametro = nome).CodParametro

            c.GetPage("/Parametros/Insert.aspx?CodParametro=" & cod)
            Assert.Contains("value=""um""", c.Html)
            ' Only the value is posted on update; the stored name must stay the same.
            c.Post(New Dictionary(Of String, String) From {{"txtValorParametro", "dois"}}, button:=P & "lnkEnviar")
            Assert.Contains("/Parametros/List.aspx?CodSucesso=A", c.Url)
            Assert.Contains("_EditHyperLink", c.Html)
            Dim par = New BllParametro().ObterDetalhesParametro(cod)
            Assert.Equal({nome, "dois"}, {par.NomeParametro, par.ValorParametro})
        Finally
            ' Deletes by name, so cleanup also works when the insert failed and there is nothing
            ' to delete.
            Using db As New VOL.EvimailDataContext()
                db.Parametros.DeleteAllOnSubmit(db.Parametros.Where(Function(x) x.NomeParametro = nome))
                db.SubmitChanges()
            End Using
        End Try
    End Sub
End Class
