' Form page that creates and edits one Parametro record through BLL.BllParametro. On the first
' request, Page_Load picks the mode from CodParametro and records it in lblAcao as "A" (update) or
' "I" (insert). That label survives postbacks, and lnkEnviar_Click reads it to call the matching
' save routine. Both save routines fill the object with PreencherObjeto, show the business layer's
' returned message in lblErro, and go back to List.aspx when that message is empty. Exceptions are
' logged through log4net and replaced by a fixed error text.
Imports log4net
Imports Microsoft.VisualBasic

Partial Public Class ParametroEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Logger named LogInFile, created for each page instance in the constructor.
    ''' </summary>
    Protected objLog As ILog

    Public Sub New()
        objLog = LogManager.GetLogger("LogInFile")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then
            ' Se tiver qs (edição) carrega as informações cadastrais
            If Request("CodParametro") <> "" Then
                ' The mode letter lives in a label so it is kept across the postback that the
                ' submit link causes.
                lblAcao.Text = "A"
                CarregarParametro(Request("CodParametro"))
                Me.lnkEnviar.Text = "Atualizar"
                Page.Title = "Evimail - Atualizar Usuarios"
            Else
                lblAcao.Text = "I"
                Me.lnkEnviar.Text = "Incluir"
                Page.Title = "Evimail - Incluir Usuarios"
            End If
        End If
    End Sub

    Private Sub lnkEnviar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEnviar.Click
        If lblAcao.Text = "I" Then
            IncluirParametro()
        ElseIf lblAcao.Text = "A" Then
            AtualizarParametro(Request("CodParametro"))
        End If
    End Sub

#Region "Metodos Auxiliares"
    Private Sub CarregarParametro(ByVal CodParametro As Integer)
        Dim oBllParametro As New BLL.BllParametro
        Dim oParametro As New VOL.EvimailContext.Parametro
        Try
            oParametro = oBllParametro.ObterDetalhesParametro(CodParametro)
            If Not IsNothing(oParametro) Then
                CarregarFormulario(oParametro)
            Else
                lblErro.Text = "Nenhum parâmetro encontrado com o código informado!"
                ' Switching to "I" makes the next click insert a new record instead of updating
                ' one that was not found.
                lblAcao.Text = "I"
            End If
        Catch ex As Exception
            objLog.[Error]("/Parametros/Insert.aspx(CarregarParametro): " & ex.Message)
            lblErro.Text = "Erro ao carregar parãmetro!"
        End Try
    End Sub

    Private Sub CarregarFormulario(ByVal oParametro As VOL.EvimailContext.Parametro)
        txtNomeParametro.Text = oParametro.NomeParametro
        txtValorParametro.Text = oParametro.ValorParametro

    End Sub

    Private Sub LimparFormulario()
        txtValorParametro.Text = ""
    End Sub

    Private Enum acao
        cadastrar = 0
        atualizar = 1
    End Enum

    ''' <summary>
    ''' The value and the change time are written, and the name on insert. Every other field keeps
    ''' what the object already held, which for an update is the stored record.
    ''' </summary>
    Private Sub PreencherObjeto(ByRef oParametro As VOL.EvimailContext.Parametro, ByVal acao As acao)
        If acao = acao.cadastrar Then oParametro.NomeParametro = txtNomeParametro.Text
        oParametro.ValorParametro = txtValorParametro.Text
        oParametro.DataAlteracao = DateTime.Now
    End Sub

    Private Sub IncluirParametro()

        Dim oRes As [String]
        Dim oBllParametro As New BLL.BllParametro
        Dim oParametro As New VOL.EvimailContext.Parametro

        Try

            PreencherObjeto(oParametro, acao.cadastrar)

            oRes = oBllParametro.InserirParametro(oParametro)

            lblErro.Text = oRes

            If oRes = "" Then
                ' False keeps the current request running instead of ending it at once, so the
                ' Catch below does not receive a thread abort.
                Response.Redirect("List.aspx?CodSucesso=I", False)
            End If

        Catch ex As Exception
            objLog.[Error]("/Parametros/Insert.aspx(IncluirParametro): " & ex.Message)
            lblErro.Text = "Erro ao incluir parâmetro!"
        End Try

    End Sub

    Private Sub AtualizarParametro(ByVal pCodParametro As Integer)

        Dim oRes As [String]
        Dim oBllParametro As New BLL.BllParametro
        ' The stored record is loaded first, so fields that PreencherObjeto does not touch keep
        ' their saved values; a second BllParametro instance is used only for the save.
        Dim oParametro As VOL.EvimailContext.Parametro = New BLL.BllParametro().ObterDetalhesParametro(pCodParametro)

        Try

            PreencherObjeto(oParametro, acao.atualizar)



            oRes = oBllParametro.AlterarParametro(oParametro)

            lblErro.Text = oRes

            ' An empty or Nothing result means success; any other text stays in lblErro for the
            ' user.
            If String.IsNullOrEmpty(oRes) = True Then
                Response.Redirect("List.aspx?CodSucesso=A", False)
            End If
        Catch ex As Exception

            objLog.[Error]("/Parametros/Insert.aspx(AtualizarUsuario): " & ex.Message)
            lblErro.Text = "Erro ao atualizar parâmetro!"
        End Try

    End Sub

#End Region

End Class
