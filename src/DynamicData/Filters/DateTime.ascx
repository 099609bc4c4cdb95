<%@ Control Language="C#" Inherits="Manutencao.DateTime" %>
<asp:Calendar ID="Calendar1" runat="server" />
