<%@ Control Language="C#" Inherits="Manutencao.ForeignKey_EditField" %>
<asp:DropDownList ID="DropDownList1" runat="server" />
