<%@ Control Language="C#" Inherits="Manutencao.DateTime_Range" %>
de <asp:TextBox ID="DataIni" runat="server" AutoPostBack="true" Columns="10" />
<asp:Calendar ID="cMin" runat="server" Visible="false" />
até <asp:TextBox ID="DataFim" runat="server" AutoPostBack="true" Columns="10" />
<asp:Calendar ID="cMax" runat="server" Visible="false" />
