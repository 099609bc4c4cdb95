<%@ Control Language="C#" Inherits="Manutencao.ForeignKey" AutoEventWireup="false" %>
<asp:DropDownList ID="DropDownList1" runat="server" AutoPostBack="true">
    <asp:ListItem Text="Todos" Value="" />
</asp:DropDownList>
