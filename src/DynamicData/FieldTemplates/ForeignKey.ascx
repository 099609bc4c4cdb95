<%@ Control Language="C#" Inherits="Manutencao.ForeignKeyField" %>
<asp:HyperLink ID="HyperLink1" runat="server"><asp:Literal ID="Literal1" runat="server" /></asp:HyperLink>
