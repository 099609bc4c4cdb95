<%@ Control Language="C#" Inherits="Manutencao.Text" %>
<asp:TextBox ID="TextBox1" runat="server" AutoPostBack="true" />
