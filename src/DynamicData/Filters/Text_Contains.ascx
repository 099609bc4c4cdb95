<%@ Control Language="C#" Inherits="Manutencao.Text_Contains" %>
<asp:TextBox ID="TextBox1" runat="server" AutoPostBack="true" />
