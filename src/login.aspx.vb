Imports BLL
Imports VOL
Imports Marlin.Login
Imports System.Web.Security
Imports RemoveInjections
Imports System.Configuration
Imports log4net

Partial Public Class login
    Inherits System.Web.UI.Page

    Private objLog As log4net.ILog = log4net.LogManager.GetLogger("LogInFile")
    ''' <summary>
    ''' Everything here runs on first load only, so the messages and attributes are not reapplied on
    ''' postbacks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' Senha=1 is set by lembra-senha.aspx after the password has been emailed.
            If (Request("Senha") = "1") Then
                MessageBox1.ShowMessage("Sua senha foi enviada com sucesso!")
            End If

            ' The rendered value attribute of the password box is preset to a placeholder on first
            ' load.
            txtSenha.Attributes.Add("value", "xxxxxx")
            ' Pressing a key in the password box calls the page's DefaultButtonKeyPress script
            ' with btnLogar's client id, so Enter can submit through the login button.
            txtSenha.Attributes.Add("onkeydown", "DefaultButtonKeyPress(event, '" & btnLogar.ClientID & "')")

            ' These codes come from ValidarEmail in lembra-senha.aspx: 1 is empty input, 2 is a
            ' bad format, 3 is an address not found.
            If (Request("msg") = "1") Then
                MessageBox1.ShowMessage("O preenchimento do email é obrigatório.")
            ElseIf (Request("msg") = "2") Then
                MessageBox1.ShowMessage("Email inválido.")
            ElseIf (Request("msg") = "3") Then
                MessageBox1.ShowMessage("Não foi possível recuperar a senha com o email enviado.")
            End If
        End If
    End Sub
    Public Sub btnLogar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogar.Click
        ' Login is attempted only when every validator on the page passes.
        If Page.IsValid Then
            EfetuarLogin()
        End If
    End Sub
    ''' <summary>
    ''' Checks the sanitized credentials through Usuario, which is set up with the same table and
    ''' columns as the recovery page. A valid and active user is signed in; an inactive one has the
    ''' session abandoned; all other outcomes show a message without redirecting.
    ''' </summary>
    Private Sub EfetuarLogin()
        Dim objUsuario As Marlin.Login.Usuario = New Marlin.Login.Usuario
        Dim objRetiraInjection As RemoveSqlInjection = New RemoveSqlInjection
        Dim objUsuarioManutencao As VOL.EvimailContext.UsuarioManutencao = New VOL.EvimailContext.UsuarioManutencao
        Try
            objUsuario.CampoLogin = "EmailUsuario"
            objUsuario.CampoSenha = "Senha"
            objUsuario.Tabela = "UsuarioManutencao"
            objUsuario.StringConexao = ConfigurationManager.AppSettings("ConexaoBanco")

            objUsuario.Login(objRetiraInjection.RetiraSQLInjection(txtUsuario.Text), objRetiraInjection.RetiraSQLInjection(txtSenha.Text))

            If objUsuario.ReturnCode = 0 Then
                If objUsuario.IsValid Then

                    objUsuarioManutencao = CarregarUsuario(txtUsuario.Text)

                    ' An IndAtivo of False blocks sign-in even when the password matched; if
                    ' CarregarUsuario returns Nothing, the exception is caught below as a generic
                    ' error.
                    If objUsuarioManutencao.IndAtivo Then
                        ' Issues a non-persistent forms authentication cookie under the typed user
                        ' name and redirects to the return URL or the default page.
                        FormsAuthentication.RedirectFromLoginPage(txtUsuario.Text, False)
                    Else
                        Session.Abandon()
                        MessageBox1.ShowMessage("Usuário desativado!")
                    End If
                Else
                    MessageBox1.ShowMessage("Login e/ou senha inválidos!")
                End If
            Else
                MessageBox1.ShowMessage("Erro ao efetuar login!")
                objLog.Error("login.aspx(EfetuarLogin): " & objUsuario.Mensagem)
            End If

        Catch ex As Exception
            MessageBox1.ShowMessage("Erro ao efetuar login!")
            objLog.Error("login.aspx(EfetuarLogin): " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The instance created here is discarded; the caller gets whatever
    ''' util.ObterDadosUsuarioLogado returns for the typed identifier, including Nothing.
    ''' </summary>
    Private Function CarregarUsuario(ByVal Identificacao As String) As VOL.EvimailContext.UsuarioManutencao
        Dim objUsuarioManutencao As VOL.EvimailContext.UsuarioManutencao = New VOL.EvimailContext.UsuarioManutencao
        objUsuarioManutencao = util.ObterDadosUsuarioLogado(Identificacao)


        Return objUsuarioManutencao
    End Function
End Class
