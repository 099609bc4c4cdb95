<%@ Control Language="C#" Inherits="Manutencao.Decimal_EditField" %>
<asp:TextBox ID="TextBox1" runat="server" Columns="10" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" Enabled="false" />
<asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" Operator="DataTypeCheck" Type="Double" Text="*" ErrorMessage="Valor inválido." />
<asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" Enabled="false" />
<asp:RangeValidator ID="RangeValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" Type="Double" MinimumValue="-999999999999" MaximumValue="999999999999" Enabled="false" />
<asp:DynamicValidator ID="DynamicValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" EnableClientScript="false" />
