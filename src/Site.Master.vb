' Master page that, on every load, fills the footer year and home links, blocks pages the
' signed-in user has no permission for, then builds the menu from that user's permissions.
' VerificarAcesso runs before CarregarMenu, and each one loads the user's details separately by
' identity name. Access is decided by turning the requested path into a canonical list page and
' looking for it inside the URLs of the user's permissions. The footer of the menu repeater gets
' the change-password link, and EfetuarLogout ends the forms-authentication session.
Imports VOL.EvimailContext
Imports System.Web.Security
Imports System.Security.Principal
Imports System.Configuration
Imports System.Web.UI.WebControls
Imports BLL
Imports VOL
Imports Marlin.Text

Partial Public Class Site
    Inherits System.Web.UI.MasterPage
    ''' <summary>
    ''' Logger named "LogInFile"; CarregarMenu writes its failures here.
    ''' </summary>
    Protected objLog As log4net.ILog = log4net.LogManager.GetLogger("LogInFile")
    ''' <summary>
    ''' Instance kept only to call the shared Aviso for menu-loading errors.
    ''' </summary>
    Dim util As New util()

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Year comes from the server clock, not the browser's.
        ltlAno.Text = Year(Now)
        lnkEvimail.NavigateUrl = ConfigurationManager.AppSettings("UrlSiteManutencao") & "default.aspx"
        lnkPrincipal.NavigateUrl = ConfigurationManager.AppSettings("UrlSiteManutencao") & "default.aspx"

        ' A denied request is redirected here, and the single-argument Response.Redirect ends the
        ' response, so CarregarMenu never runs for it.
        VerificarAcesso()
        CarregarMenu()
    End Sub

    ''' <summary>
    ''' Only the footer template holds the change-password link, so header and item rows are
    ''' ignored.
    ''' </summary>
    Private Sub rptMenu_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptMenu.ItemDataBound
        If e.Item.ItemType = ListItemType.Footer Then
            Dim lnkAlterarSenha As HyperLink = e.Item.FindControl("lnkAlterarSenha")
            lnkAlterarSenha.NavigateUrl = "/UsuarioManutencaos/AlterarSenha.aspx"
        End If
    End Sub

    ''' <summary>
    ''' Binds the repeater to the user's permissions sorted by maintenance name. Any exception is
    ''' logged and shown as a browser alert instead of breaking the page, leaving the menu empty.
    ''' </summary>
    Private Sub CarregarMenu()

        Dim bll As New BllUsuarioManutencao()
        Dim usuario As New UsuarioManutencao

        Try
            usuario = bll.ObterDetalhesUsuario(System.Web.HttpContext.Current.User.Identity.Name)
            Dim permissao As New List(Of Permissao)
            For i As Integer = 0 To usuario.Permissaos.Count - 1
                ' A permission whose maintenance name contains "planilha" (any case) is listed
                ' only when /xls/comentarios.xls exists on disk. Every other permission is always
                ' listed.
                If usuario.Permissaos(i).Manutencao.NomeManutencao.ToLower.Contains("planilha") Then

                    Dim manager As Marlin.Text.Controller = New Marlin.Text.Controller()
                    If manager.FileExists(Server.MapPath("/xls/") & "comentarios.xls") Then
                        permissao.Add(usuario.Permissaos(i))
                    End If

                Else
                    permissao.Add(usuario.Permissaos(i))
                End If

            Next

            rptMenu.DataSource = (From obj In permissao Order By obj.Manutencao.NomeManutencao).ToList()
            rptMenu.DataBind()

        Catch ex As Exception
            objLog.Error("Site.master.vb(CarregarMenu): " & ex.Message)
            util.Aviso("Erro ao carregar menu", Me.Page)
        End Try

    End Sub


    Sub EfetuarLogout(ByVal sender As Object, ByVal e As EventArgs)
        'Executa o logout
        FormsAuthentication.SignOut()
        Response.Redirect("/login.aspx")
    End Sub

    ''' <summary>
    ''' Home, random and change-password pages skip the check, so every user can reach them.
    ''' </summary>
    Sub VerificarAcesso()

        Dim usuario As New UsuarioManutencao
        Dim acesso As Boolean = False

        Dim bllUsuario As New BllUsuarioManutencao()
        usuario = bllUsuario.ObterDetalhesUsuario(System.Web.HttpContext.Current.User.Identity.Name)

        Dim url As String = Request.ServerVariables("Script_Name")

        If Not url.ToLower.Contains("default.aspx") _
          And Not url.ToLower.Contains("aleatorios.aspx") _
          And Not url.ToLower.Contains("alterarsenha.aspx") Then

            ' Detail, insert, edit, list-details and full-list pages map onto the list page of the same folder,
            ' e.g. /pedidos/edit.aspx becomes /pedidos/list.aspx, so one permission covers the
            ' whole area.
            url = url.ToLower.Replace("listdetails.aspx", "list.aspx")
            ' listdetails.aspx must be replaced before details.aspx, otherwise it would become
            ' listlist.aspx and match no permission.
            url = url.ToLower.Replace("details.aspx", "list.aspx")
            url = url.ToLower.Replace("insert.aspx", "list.aspx")
            url = url.ToLower.Replace("edit.aspx", "list.aspx")
            url = url.ToLower.Replace("listacompleta.aspx", "list.aspx")

            ' Child folders are folded into their parent area, e.g. /pedidoitens/edit.aspx becomes
            ' /pedidoitens/list.aspx and then /pedidos/list.aspx.
            url = url.ToLower.Replace("enderecosusuarios", "usuarios")
            url = url.ToLower.Replace("telefonesusuarios", "usuarios")
            url = url.ToLower.Replace("usuarioemails", "usuarios")
            url = url.ToLower.Replace("emails", "usuarios")
            url = url.ToLower.Replace("emailanexos", "usuarios")
            url = url.ToLower.Replace("emaildestinatarios", "usuarios")
            url = url.ToLower.Replace("usuarioemails", "usuarios")
            url = url.ToLower.Replace("pedidoitens", "pedidos")
            url = url.ToLower.Replace("pedidopagamentos", "pedidos")
            url = url.ToLower.Replace("permissaos", "usuariomanutencaos")


            For i As Integer = 0 To usuario.Permissaos.Count - 1
                ' Substring match on lowercase text: access is granted when the mapped path
                ' appears anywhere inside a permission's UrlManutencao.
                If InStr(usuario.Permissaos(i).Manutencao.UrlManutencao.ToLower, url.ToLower) > 0 Then
                    acesso = True

                    Exit For
                End If
            Next
            If Not acesso Then
                Response.Redirect("/Default.aspx")
            End If

        End If

    End Sub

End Class
