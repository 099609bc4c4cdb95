Imports Marlin.Criptografia
Imports System.Web
Imports System.Web.UI

Public Class AlterarSenha
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub btnAlterarSenha_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAlterarSenha.Click
        SalvarSenha()
    End Sub

    Private Sub SalvarSenha()
        Dim des As Marlin.Criptografia.Marlin.DESCrypt
        des = New Marlin.Criptografia.Marlin.DESCrypt

        ' The signed-in user's name selects the row. The text is DES-encrypted with Nothing for
        ' both extra arguments before the BLL stores it, and a False result takes the error
        ' branch.
        If New BLL.BllUsuarioManutencao().AlterarSenha(System.Web.HttpContext.Current.User.Identity.Name, des.Encrypt(Me.txtSenha.Text, Nothing, Nothing)) Then
            util.Aviso("Senha salva com sucesso", Me.Page)
            ' Both boxes are cleared only on success, so a failed attempt leaves the typed input
            ' in place.
            Me.txtSenha.Text = ""
            Me.txtNovaSenha.Text = ""
        Else
            util.Aviso("Erro ao alterar senha", Me.Page)
        End If
    End Sub

End Class
