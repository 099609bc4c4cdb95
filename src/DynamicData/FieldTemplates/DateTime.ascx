<%@ Control Language="C#" Inherits="Manutencao.DateTimeField" %>
<asp:Literal ID="Literal1" runat="server" />
