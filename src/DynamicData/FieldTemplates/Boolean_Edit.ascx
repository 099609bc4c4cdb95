<%@ Control Language="C#" Inherits="Manutencao.Boolean_EditField" %>
<asp:CheckBox ID="CheckBox1" runat="server" />
