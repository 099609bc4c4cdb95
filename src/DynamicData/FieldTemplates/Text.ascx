<%@ Control Language="C#" Inherits="Manutencao.TextField" %>
<asp:Literal ID="Literal1" runat="server" />
