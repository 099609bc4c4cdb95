<%@ Control Language="C#" Inherits="Manutencao._Decimal" %>
<asp:TextBox ID="TextBox1" runat="server" AutoPostBack="true" Columns="10" />
