' Independent helper routines shared by pages: user lookup through the business layer, date and
' CPF text formatting, browser alert scripts, HTML e-mail through the configured SMTP server,
' display names for entity folders, and text file writing. The members keep no state between
' calls.
Imports Microsoft.VisualBasic
Imports System.Text
Imports System.IO
Imports System.Web.UI

Public Class util

    Public Shared Function ObterDadosUsuarioLogado(Identificacao As String) As VOL.EvimailContext.UsuarioManutencao

        Dim bll As New BLL.BllUsuarioManutencao()
        Return bll.ObterDetalhesUsuario(Identificacao)

    End Function

    ''' <summary>
    ''' Keeps only the date part and cuts the year to two digits, e.g. "29/11/1998 12:00:00 AM"
    ''' gives "29/11/98". The text before the first space needs at least two slashes, or the
    ''' indexing fails.
    ''' </summary>
    Public Function FormatarData(DataHora As String) As String

        ' Exemplo: 29/11/1998 12:00:00 AM

        Dim Dado() As String
        Dim Dados() As String
        Dim DataFormatada As String
        Dado = Split(DataHora, " ")
        Dados = Split(Dado(0), "/")

        DataFormatada = Dados(0) & "/" & Dados(1) & "/" & Right(Dados(2), 2)

        Return DataFormatada

    End Function

    ''' <summary>
    ''' The key "Aviso" lets only the first alert per page and request be registered; later calls
    ''' with the same key are ignored.
    ''' </summary>
    Public Shared Sub Aviso(ByVal mensagem As String, ByVal pagina As System.Web.UI.Page)
        Dim myScript As [String] = "<script type='text/javascript'>alert('" & mensagem & "')</script>"
        pagina.ClientScript.RegisterStartupScript(pagina.GetType, "Aviso", myScript)
    End Sub

    ''' <summary>
    ''' Uses the AJAX ScriptManager, so the alert also runs after partial postbacks. The script tags
    ''' are added by the call.
    ''' </summary>
    Public Shared Sub ExibeAlert(strMensagem As String, Page As System.Web.UI.Page, Type As Type)
        Dim strScript As String = String.Format("alert('{0}');", strMensagem)
        ScriptManager.RegisterStartupScript(Page, Page.GetType(), "scriptAjax", strScript, True)
    End Sub

    Public Shared Function FormataCPF(ByVal strInscricao As String) As String

        Dim sTexto As String
        sTexto = strInscricao

        ' retirando a pontuação padrão do CPF
        sTexto = Replace(sTexto, ".", "")
        sTexto = Replace(sTexto, "-", "")

        ' exibição dos 11 dígitos no formato padrão (xxx.xxx.xxx-xx), com zeros não-significativos, se preciso
        sTexto = Right("00000000000" + sTexto, 11)

        ' Example: "1234567890" is padded to "01234567890" and shown as "012.345.678-90". Input
        ' longer than 11 digits keeps only its last 11.
        sTexto = Mid(sTexto, 1, 3) + "." + Mid(sTexto, 4, 3) + "." + Mid(sTexto, 7, 3) + "-" + Mid(sTexto, 10, 2)

        FormataCPF = sTexto

    End Function

    ' Envia um e-mail usando o servidor SMTP
    ' definido no web.config

    Public Sub EnviarEmail( _
    ByVal De As String, _
    ByVal para As String, _
    ByVal NomeDe As String, _
    ByVal Assunto As String, _
    ByVal corpo As String _
    )
        Dim email As New EnvioDeEmail.Email

        email.To(0) = para
        email.From = De
        email.FromName = NomeDe
        email.Subject = Assunto
        ' The body is sent as HTML, so callers pass markup.
        email.IsHtml = True
        email.Body = corpo
        email.SMTPServer = System.Configuration.ConfigurationManager.AppSettings("SmtpServer")

        email.SendMail()

    End Sub

    Public Function FormatarNome(ByVal valor As String) As String

        ' Comparison is case-insensitive, and any unmatched name returns an empty string.
        Select Case valor.ToLower

            Case "doacaos"
                Return "Doações"
            Case "comentario"
                Return "Comentários"
            Case "usuariomanutencaos"
                Return "Usuário da Manutenção"
            Case "usuario"
                Return "Usuário do Site"
            Case "clubes"
                Return "Clubes"

            Case Else
                Return ""

        End Select

    End Function

    Public Sub GerarArquivo(ByVal CaminhoArquivo As String, ByVal ConteudoArquivo As String)

        ' Append is False, so an existing file is overwritten. Text is written in the system's
        ' default encoding.
        Dim sw As New StreamWriter(CaminhoArquivo, False, System.Text.Encoding.[Default])
        sw.Write(ConteudoArquivo)
        'Fechar o arquivo para liberar os recursos
        sw.Close()

    End Sub

End Class
