<%@ Control Language="C#" Inherits="Manutencao.Integer_Range" %>
de <asp:TextBox ID="tbMin" runat="server" AutoPostBack="true" Columns="10" />
até <asp:TextBox ID="tbMax" runat="server" AutoPostBack="true" Columns="10" />
