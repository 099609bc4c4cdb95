<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="Manutencao.Usuario" Title="Usuários da manutenção" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2><asp:Label ID="Label1" runat="server" Text="Usuário da manutenção" /></h2>
    <p><asp:Label ID="lblErro" runat="server" CssClass="erro" /></p>
    <table>
        <tr>
            <td>Nome:</td>
            <td>
                <asp:TextBox ID="txtNomeEdit" runat="server" MaxLength="100" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtNomeEdit" Display="Dynamic" ErrorMessage="Informe o nome." />
            </td>
        </tr>
        <tr>
            <td>E-mail:</td>
            <td>
                <asp:TextBox ID="txtEmailEdit" runat="server" MaxLength="100" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="txtEmailEdit" Display="Dynamic" ErrorMessage="Informe o e-mail." />
                <asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="txtEmailEdit" Display="Dynamic" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" ErrorMessage="E-mail inválido." />
            </td>
        </tr>
        <tr>
            <td>Senha:</td>
            <td>
                <asp:TextBox ID="txtSenhaEdit" runat="server" TextMode="Password" MaxLength="20" />
                <asp:RegularExpressionValidator ID="larguradasenha1" runat="server" ControlToValidate="txtSenhaEdit" Display="Dynamic" ValidationExpression=".{6,20}" ErrorMessage="A senha deve ter de 6 a 20 caracteres." />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator4" runat="server" ControlToValidate="txtSenhaEdit" Display="Dynamic" ErrorMessage="Informe a senha." />
            </td>
        </tr>
        <tr>
            <td>Confirme a senha:</td>
            <td>
                <asp:TextBox ID="txtConfirmaSenhaEdit" runat="server" TextMode="Password" MaxLength="20" />
                <asp:RegularExpressionValidator ID="RegularExpressionValidator2" runat="server" ControlToValidate="txtConfirmaSenhaEdit" Display="Dynamic" ValidationExpression=".{6,20}" ErrorMessage="A senha deve ter de 6 a 20 caracteres." />
                <asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="txtConfirmaSenhaEdit" ControlToCompare="txtSenhaEdit" Display="Dynamic" ErrorMessage="As senhas não conferem." />
                <asp:CompareValidator ID="CompareValidator2" runat="server" ControlToValidate="txtSenhaEdit" ControlToCompare="txtConfirmaSenhaEdit" Display="Dynamic" ErrorMessage="As senhas não conferem." />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator5" runat="server" ControlToValidate="txtConfirmaSenhaEdit" Display="Dynamic" ErrorMessage="Confirme a senha." />
            </td>
        </tr>
        <tr>
            <td>Ativo:</td>
            <td><asp:CheckBox ID="chkAtivo" runat="server" Checked="true" /></td>
        </tr>
    </table>
    <asp:LinkButton ID="lnkEnviar" runat="server" Text="Incluir" />
    <asp:HyperLink ID="lnkCancelar" runat="server" NavigateUrl="/UsuarioManutencaos/List.aspx" Text="Cancelar" />
    <asp:Label ID="lblAcao" runat="server" Visible="false" />
</asp:Content>
