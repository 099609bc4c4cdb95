<%@ Control Language="C#" Inherits="Manutencao.ChildrenField" %>
<asp:HyperLink ID="HyperLink1" runat="server" />
