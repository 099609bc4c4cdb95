<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="Manutencao.AlterarSenha" Title="Alterar senha" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2>Alterar senha</h2>
    <asp:ValidationSummary ID="sumario" runat="server" />
    <table>
        <tr>
            <td>Nova senha:</td>
            <td>
                <asp:TextBox ID="txtSenha" runat="server" TextMode="Password" MaxLength="50" />
                <asp:RequiredFieldValidator ID="rqfSenha" runat="server" ControlToValidate="txtSenha" Display="None" ErrorMessage="Informe a nova senha." />
            </td>
        </tr>
        <tr>
            <td>Confirme a nova senha:</td>
            <td>
                <asp:TextBox ID="txtNovaSenha" runat="server" TextMode="Password" MaxLength="50" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtNovaSenha" Display="None" ErrorMessage="Confirme a nova senha." />
                <asp:CompareValidator ID="cmpSenha" runat="server" ControlToValidate="txtNovaSenha" ControlToCompare="txtSenha" Display="None" ErrorMessage="As senhas não conferem." />
            </td>
        </tr>
    </table>
    <asp:Button ID="btnAlterarSenha" runat="server" Text="Alterar senha" />
</asp:Content>
