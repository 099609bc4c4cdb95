<%@ Control Language="C#" Inherits="Manutencao._Boolean" %>
<asp:CheckBox ID="CheckBox1" runat="server" AutoPostBack="true" />
