Imports VOL.EvimailContext

Partial Public Class Usuario
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The logger is named LogInFile; each catch below writes the method name and the exception
    ''' message to it.
    ''' </summary>
    Protected objLog As log4net.ILog = log4net.LogManager.GetLogger("LogInFile")

    ''' <summary>
    ''' PreencherObjeto uses this to decide whether the key comes from the URL and whether a blank
    ''' password is encrypted.
    ''' </summary>
    Private Enum acao
        cadastrar
        atualizar
    End Enum

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            ' lblAcao holds the mode across postbacks. It is set only on the first request and
            ' read again by lnkEnviar_Click.
            If Request("CodUsuario") <> "" Then
                lblAcao.Text = "A" 'A: administrar,  I: inserir
                ' A non-numeric CodUsuario makes CInt throw here, before CarregarUsuario's own
                ' Try.
                CarregarUsuario(CInt(Request("CodUsuario")))
                ' This is evaluated after CarregarUsuario. A code with no matching row resets
                ' lblAcao to "I" and gets "Incluir"; every other case keeps "A" and gets
                ' "Atualizar".
                lnkEnviar.Text = IIf(lblAcao.Text = "A", "Atualizar", "Incluir")
                Page.Title = "Evimail - Atualizar Usuarios"
            Else
                lblAcao.Text = "I" 'A: administrar,  I: inserir
                lnkEnviar.Text = "Incluir"
                Page.Title = "Evimail - Incluir Usuarios"
            End If
        End If
    End Sub


    Private Sub lnkEnviar_Click(sender As Object, e As EventArgs) Handles lnkEnviar.Click
        ' Dispatches on the mode stored in lblAcao; any other value does nothing.
        If lblAcao.Text = "I" Then
            IncluirUsuario()
        ElseIf lblAcao.Text = "A" Then
            AtualizarUsuario()
        End If
    End Sub

    '=============================================================================
    ' Carregar Usuario
    '=============================================================================
    Private Sub CarregarUsuario(ByVal CodUsuario As Integer)
        Dim objBLL As New BLL.BllUsuarioManutencao
        Dim objUsuario As New UsuarioManutencao

        Try
            ' A Nothing result means no row has this code. The error text is shown and the page
            ' switches to insert mode, so the next submit inserts instead.
            objUsuario = objBLL.ObterDetalhesUsuario(CodUsuario)
            If Not IsNothing(objUsuario) Then
                CarregarFormulario(objUsuario)
            Else
                lblErro.Text = "Nenhum usuário encontrado com o código informado!"
                lblAcao.Text = "I"
            End If
        Catch ex As Exception
            ' On an exception the error is logged and a generic message is shown, and lblAcao
            ' stays "A".
            objLog.Error("Usuario.aspx(CarregarUsuario): " & ex.Message)
            lblErro.Text = "Erro ao carregar usuário"
        End Try
    End Sub

    '=============================================================================
    ' Preeche Formulário Para Atualização
    '=============================================================================
    Private Sub CarregarFormulario(ByVal objUsuario As UsuarioManutencao)
        txtNomeEdit.Text = objUsuario.NomeUsuario
        txtEmailEdit.Text = objUsuario.EmailUsuario
        ' The stored password is not sent to the page: left empty, the update keeps it.
        RequiredFieldValidator4.Enabled = False
        RequiredFieldValidator5.Enabled = False

        Session("indAtivo") = objUsuario.IndAtivo
        chkAtivo.Checked = objUsuario.IndAtivo

    End Sub

    Private Sub LimparFormulario()
        txtNomeEdit.Text = ""
        txtEmailEdit.Text = ""
        txtSenhaEdit.Attributes.Add("value", "")
        txtConfirmaSenhaEdit.Attributes.Add("value", "")
    End Sub

    '=============================================================================
    ' Preeche Objeto Com Valores Do Formulario
    '=============================================================================
    Private Sub PreencherObjeto(ByRef objUsuario As UsuarioManutencao, ByVal acao As acao)
        ' Encrypt is called with Nothing for both extra arguments, in the same way as on the
        ' password-change page.
        Dim objDES As New Marlin.Criptografia.Marlin.DESCrypt

        If acao = acao.atualizar Then
            ' On update the key comes from the same CodUsuario in the URL that Page_Load used to
            ' fill the form.
            objUsuario.CodUsuarioManutencao = CInt(Request("CodUsuario"))
        End If

        objUsuario.IndAtivo = chkAtivo.Checked
        objUsuario.NomeUsuario = txtNomeEdit.Text
        ' Or evaluates both sides. Every insert sets the password, even a blank one. An update
        ' sets it only when one was typed; otherwise Senha is left as a new UsuarioManutencao has
        ' it.
        If acao = acao.cadastrar Or txtSenhaEdit.Text <> "" Then objUsuario.Senha = objDES.Encrypt(txtSenhaEdit.Text, Nothing, Nothing)
        objUsuario.EmailUsuario = txtEmailEdit.Text
    End Sub

    '=============================================================================
    ' INCLUIR USUARIO
    '=============================================================================
    Private Sub IncluirUsuario()
        Dim objBLL As New BLL.BllUsuarioManutencao
        Dim objUsuario As New UsuarioManutencao
        Dim erro As String
        Try
            PreencherObjeto(objUsuario, acao.cadastrar)
            ' InserirUsuario reports problems as a message string, where "" means success. The
            ' message is shown in either case, so a rejected insert stays on the page with its
            ' reason.
            erro = objBLL.InserirUsuario(objUsuario)
            lblErro.Text = erro

            If erro = "" Then 'Executou com sucesso 
                Response.Redirect("List.aspx?CodSucesso=I", False)
                Exit Sub
            End If
        Catch ex As Exception
            objLog.Error("usuario.aspx(IncluirUsuario): " & ex.Message)
            lblErro.Text = "Erro ao incluir usuário!"
        End Try
    End Sub

    '=============================================================================
    ' ATUALIZA USUARIO
    '=============================================================================
    Private Sub AtualizarUsuario()
        Dim objBLL As New BLL.BllUsuarioManutencao
        Dim objUsuario As New UsuarioManutencao
        Dim erro As String
        Try
            PreencherObjeto(objUsuario, acao.atualizar)
            ' This follows the same flow as insert, with AlterarUsuario instead and CodSucesso=A
            ' on success.
            erro = objBLL.AlterarUsuario(objUsuario)
            lblErro.Text = erro

            If erro = "" Then 'Executou com sucesso
                Response.Redirect("List.aspx?CodSucesso=A", False)
                Exit Sub
            End If

        Catch ex As Exception
            objLog.Error("usuario.aspx(AtualizarUsuario): " & ex.Message)
            lblErro.Text = "Erro ao atualizar usuário!"
        End Try
    End Sub
End Class
