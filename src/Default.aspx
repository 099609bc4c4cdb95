<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao._Default" Title="Manutenção" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <h2>Bem-vindo à Manutenção</h2>
    <p>Escolha no menu a área que deseja manter.</p>
    <asp:GridView ID="Menu1" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:HyperLinkField HeaderText="Tabela" DataTextField="DisplayName" DataNavigateUrlFields="ListActionPath" />
        </Columns>
    </asp:GridView>
</asp:Content>
