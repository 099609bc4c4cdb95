<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="Manutencao.ParametroEdit" Title="Parâmetros" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2><asp:Label ID="Label1" runat="server" Text="Parâmetro" /></h2>
    <p><asp:Label ID="lblErro" runat="server" CssClass="erro" /></p>
    <table>
        <tr>
            <td>Nome:</td>
            <td>
                <asp:TextBox ID="txtNomeParametro" runat="server" MaxLength="100" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtNomeParametro" Display="Dynamic" ErrorMessage="Informe o nome do parâmetro." />
            </td>
        </tr>
        <tr>
            <td>Valor:</td>
            <td>
                <asp:TextBox ID="txtValorParametro" runat="server" MaxLength="500" />
                <asp:RequiredFieldValidator ID="rqfValorParametro" runat="server" ControlToValidate="txtValorParametro" Display="Dynamic" ErrorMessage="Informe o valor do parâmetro." />
            </td>
        </tr>
    </table>
    <asp:LinkButton ID="lnkEnviar" runat="server" Text="Incluir" />
    <asp:HyperLink ID="lnkCancelar" runat="server" NavigateUrl="/Parametros/List.aspx" Text="Cancelar" />
    <asp:Label ID="lblAcao" runat="server" Visible="false" />
</asp:Content>
