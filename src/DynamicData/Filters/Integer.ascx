<%@ Control Language="C#" Inherits="Manutencao._Integer" %>
<asp:TextBox ID="TextBox1" runat="server" AutoPostBack="true" Columns="10" />
