Imports BLL
Imports VOL
Imports System.Text
Imports log4net
Imports EnvioDeEmail
Imports System.Web.Security
Imports System.Configuration
Imports System.Text.RegularExpressions

Partial Public Class lembra_senha
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Every failure on this page is written through this logger, with a prefix naming the page and
    ''' method so entries can be traced back.
    ''' </summary>
    Private objLog As log4net.ILog = log4net.LogManager.GetLogger("LogInFile")

    ''' <summary>
    ''' No setup happens on load; the whole recovery flow starts from the image button click.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
    Protected Sub btnOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnOk.Click
        LembrarSenha()
    End Sub
    ''' <summary>
    ''' Validates the typed address, fetches the stored password through Usuario, emails it, and
    ''' then redirects to login.aspx with Senha=1 so that page shows a success message. A validation
    ''' failure instead redirects with msg set to a code, and lookup or send failures stay on this
    ''' page with a message.
    ''' </summary>
    Private Sub LembrarSenha()
        Dim objUsuario As Marlin.Login.Usuario = New Marlin.Login.Usuario
        Dim objRetiraInjection As RemoveInjections.RemoveSqlInjection = New RemoveInjections.RemoveSqlInjection
        Dim mensagemErro As String
        Try
            ' Usuario is told which table and columns to read; login.aspx sets the same three
            ' values, so both pages work against the same credential columns.
            objUsuario.CampoLogin = "EmailUsuario"
            objUsuario.CampoSenha = "Senha"
            objUsuario.Tabela = "UsuarioManutencao"
            objUsuario.StringConexao = ConfigurationManager.AppSettings("ConexaoBanco")

            ' ValidarEmail already confirms the address exists in the database, so GetSenha below
            ' only runs for known addresses.
            mensagemErro = ValidarEmail(txtLogin.Text)

            If mensagemErro = "" Then
                'Se não houver erro de validação, faz o processo para trazer a senha

                objUsuario.GetSenha(objRetiraInjection.RetiraSQLInjection(txtLogin.Text))

                ' A ReturnCode of 0 is treated as a successful lookup; any other value is logged
                ' with the object's Mensagem and shown as a generic error.
                If objUsuario.ReturnCode = 0 Then
                    ' An empty Senha after a successful lookup is reported to the user as an
                    ' invalid login.
                    If (objUsuario.Senha <> "") Then
                        ' The redirect only happens when sending succeeded; on failure
                        ' EnviarSenhaPorEmail has already shown its own message, so nothing more
                        ' is shown here.
                        If EnviarSenhaPorEmail(objUsuario.Senha, txtLogin.Text) Then
                            ' The redirect is done by script written into the response; login.aspx
                            ' reads Senha=1 on its first load.
                            Response.Write("<script>location.href='login.aspx?Senha=1';</script>")
                        End If
                    Else
                        MessageBox1.ShowMessage("Login inválido!")
                    End If
                Else
                    objLog.Error("lembrar-senha.aspx(LembrarSenha): " & objUsuario.Mensagem)
                    MessageBox1.ShowMessage("Erro ao obter senha do usuário!")
                End If
            Else
                ' mensagemErro is "1", "2" or "3" here, and login.aspx maps each code to its own
                ' message, e.g. msg=2 shows "Email inválido.".
                Response.Write("<script>location.href='login.aspx?msg=" & mensagemErro & "';</script>")
            End If

        Catch ex As Exception
            ' Exceptions from validation, lookup or any other step land here and show the same
            ' message as a nonzero ReturnCode.
            objLog.Error("lembrar-senha.aspx(LembrarSenha): " & ex.Message)
            MessageBox1.ShowMessage("Erro ao obter senha do usuário!")
        End Try
    End Sub

    Private Function ValidarEmail(ByVal email As String) As String
        'Cria uma expressão regular 
        Dim objRegex As Regex = New Regex("^\s*\w+([-+.]\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*\s*$")
        ' mensagem only matters for whether it is empty; the address appended to it is never
        ' returned.
        Dim mensagem As String = ""
        Dim FlagEmailPreenchido As Boolean = False
        Dim objUsuarioManutencao As VOL.EvimailContext.UsuarioManutencao = New VOL.EvimailContext.UsuarioManutencao
        Dim objBllUsuarioManutencao As BLL.BllUsuarioManutencao = New BLL.BllUsuarioManutencao

        ' The placeholder text "Digite seu email" counts as empty, so submitting the untouched
        ' field yields "1".
        If email <> "" And email <> "Digite seu email" Then
            ' Caso o email tenha sido preenchido
            FlagEmailPreenchido = True

            'Verifica se o email é válido
            If Not objRegex.IsMatch(email) Then
                mensagem = mensagem & " - " & email & "\n"
            End If
        End If
        'Se nenhum email foi preenchido, envia uma mensagem
        If FlagEmailPreenchido Then
            ' A pattern mismatch returns "2" before any database access is made.
            If mensagem <> "" Then
                Return "2"
            Else
                'Verifica se o email exite na base de dados
                objUsuarioManutencao = objBllUsuarioManutencao.ObterDadosPorEmail(txtLogin.Text.Trim)
                ' The lookup uses the trimmed text box value, because the pattern accepts
                ' surrounding whitespace that would not match a stored address.
                If Not objUsuarioManutencao Is Nothing Then
                    Return ""
                Else
                    Return "3" 'Não encontrou login
                End If
            End If
        Else
            ' Reached for empty or placeholder input, where FlagEmailPreenchido stays False.
            Return "1"
        End If
    End Function
    ''' <summary>
    ''' Looks up the recipient again from the typed login, builds an HTML message using the
    ''' MailFrom, FromName, SmtpServer and SubjectLembrarSenha settings, and returns True only after
    ''' SendMail completes without an exception. It returns False when no address is found or when
    ''' anything throws, and in the error cases it shows its own message.
    ''' </summary>
    Private Function EnviarSenhaPorEmail(ByVal Senha As String, ByVal Identificacao As String) As Boolean
        Try
            Dim Destinatarios As String
            Destinatarios = ObterEmailUsuario(Identificacao)

            ' ObterEmailUsuario returns "" after showing its own error, so in that case nothing is
            ' sent and False is returned.
            If Destinatarios <> "" Then
                Dim objEmail As EnvioDeEmail.Email = New Email()

                ' Only the first slot of To is filled, so the mail goes to a single recipient.
                objEmail.To(0) = Destinatarios

                objEmail.From = ConfigurationManager.AppSettings("MailFrom")
                objEmail.FromName = ConfigurationManager.AppSettings("FromName")
                objEmail.IsHtml = True
                objEmail.SMTPServer = ConfigurationManager.AppSettings("SmtpServer")
                objEmail.Body = ObterCorpoEmailLembrarSenha(Senha, Identificacao)
                objEmail.Subject = ConfigurationManager.AppSettings("SubjectLembrarSenha")
                objEmail.SendMail()
                ' The field is cleared and the success message shown only after SendMail returns,
                ' so a failed send leaves the typed address in place.
                LimparFormulario()
                MessageBox1.ShowMessage("Sua senha foi enviada por e-mail")
                Return True
            End If


        Catch ex As Exception
            objLog.Error("lembra-senha.aspx(EnviarSenhaPorEmail): " & ex.Message)
            MessageBox1.ShowMessage("Erro ao enviar senha por e-mail!")
        End Try
        Return False
    End Function

    Private Sub LimparFormulario()
        txtLogin.Text = ""
    End Sub
    ''' <summary>
    ''' Builds a fixed HTML layout, a 768-pixel table centred inside a 946-pixel outer table; the
    ''' only variable parts are login and senha, which are concatenated into the text cell as given.
    ''' </summary>
    Private Function ObterCorpoEmailLembrarSenha(ByVal senha As String, ByVal login As String) As String
        Dim sb As New StringBuilder
        sb.Append("<table width=""946"" border=""0"" cellpadding=""0"" cellspacing=""0"" align=""center"" bgcolor=""#3b4652"">")
        sb.Append("<tr>")
        sb.Append("<td bgcolor=""#3b4652"">")
        sb.Append("&nbsp;")
        sb.Append("</td>")
        sb.Append("<td width=""768"" bgcolor=""#e8ebed"">")
        sb.Append("<table width=""768"" border=""0"" cellpadding=""0"" cellspacing=""0"">")
        sb.Append("<tr>")
        sb.Append("<td colspan=""7"" width=""303"">")
        sb.Append("<a href=""http://www.portal-avisos.example"" target=""_blank""><img src=""http://www.portal-avisos.example/img/imgEmail/logo.png"" border=""0"" width=""303"" height=""123"" alt=""Vallevik - Confirmação de pedido"" title=""Vallevik - Confirmação de pedido"" style=""display: block;"" /></a>")
        sb.Append("</td>")
        sb.Append("<td width=""419"" valign=""bottom"" align=""center"" style=""font: bold 30px Trebuchet MS;")
        sb.Append("color: #576470;"">")
        sb.Append("&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Esqueci minha senha")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</table>")
        sb.Append("<table width=""768"" border=""0"" cellpadding=""0"" cellspacing=""0"">")
        sb.Append("<tr>")
        sb.Append("<td colspan=""7"">")
        sb.Append("<img src=""http://www.portal-avisos.example/img/imgEmail/topo.jpg"" width=""768"" height=""30"" alt=""Vallevik - Confirmação de Senha""")
        sb.Append("title=""Vallevik - Confirmação de Senha"" style=""display: block;"" />")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append("<td width=""36"" style=""background-color: #e7ebee;"">")
        sb.Append("&nbsp;")
        sb.Append("</td>")
        sb.Append("<td width=""1"" style=""background-color: #d8d8d8;"">")
        sb.Append("</td>")
        sb.Append("<td width=""24"" style=""background-color: #ffffff;"">")
        sb.Append("&nbsp;")
        sb.Append("</td>")
        sb.Append("<td style=""background-color: #ffffff;"" width=""643"">")
        sb.Append("<font face=""Trebuchet MS, Arial, Helvetica, sans-serif"" color=""#576470"">")
        sb.Append("<font size=""4"">Você está recebendo este e-mail pois solicitou a recuperação de senha.</font></p>")
        sb.Append("<p>")
        ' The login shown is the text the user typed, not the address read back from the database.
        sb.Append("<font size=""4"">Seu login é: " & login & "<br />")
        sb.Append("<font size=""4"">Sua senha de acesso à Manutenção do Vallevik é:" & senha & "</span></strong></font>.")
        sb.Append("</p><br />                            ")
        sb.Append("</font>")
        sb.Append("</td>")
        sb.Append("<td width=""24"" style=""background-color: #ffffff;"">")
        sb.Append("&nbsp;")
        sb.Append("</td>")
        sb.Append("<td width=""1"" style=""background-color: #d8d8d8;"">")
        sb.Append("</td>")
        sb.Append("<td width=""39"" style=""background-color: #e7ebee;"">")
        sb.Append("&nbsp;")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("<tr>")
        sb.Append("<td colspan=""7"">")
        sb.Append("<img src=""http://www.portal-avisos.example/img/imgEmail/rodape.jpg"" width=""768"" height=""75"" alt=""Transforme seu email em EVIDÊNCIA - www.portal-avisos.example""")
        sb.Append("<title=""Transforme seu email em EVIDÊNCIA - www.portal-avisos.example"" />")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</table>")
        sb.Append("</td>")
        sb.Append("</tr>")
        sb.Append("</table>")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Returns the stored EmailUsuario for the given login. Any exception, including the one raised
    ''' when ObterDetalhesUsuario returns Nothing and EmailUsuario is read, shows a message, is
    ''' logged and yields "".
    ''' </summary>
    Private Function ObterEmailUsuario(ByVal Identificacao As String) As String
        Dim objBllUsuarioManutencao As BLL.BllUsuarioManutencao = New BLL.BllUsuarioManutencao
        ' This new instance is replaced by the lookup result before it is ever read.
        Dim objUsuarioManutencao As VOL.EvimailContext.UsuarioManutencao = New VOL.EvimailContext.UsuarioManutencao

        Try

            objUsuarioManutencao = objBllUsuarioManutencao.ObterDetalhesUsuario(Identificacao)

            Return objUsuarioManutencao.EmailUsuario

        Catch ex As Exception
            MessageBox1.ShowMessage("Erro ao obter dados do usuário!")
            objLog.Error("lembrar-senha.aspx(ObterEmailUsuario): " & ex.Message)
            Return ""
        End Try
    End Function
    
End Class
