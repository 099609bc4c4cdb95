<%@ Control Language="C#" Inherits="Manutencao.BooleanField" %>
<asp:CheckBox ID="CheckBox1" runat="server" Enabled="false" />
