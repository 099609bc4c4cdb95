<%@ Control Language="C#" Inherits="Manutencao.Integer_EditField" %>
<asp:TextBox ID="TextBox1" runat="server" Columns="10" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" Enabled="false" />
<asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" Operator="DataTypeCheck" Type="Integer" Text="*" ErrorMessage="Valor inválido." />
<asp:RegularExpressionValidator ID="RegularExpressionValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" Enabled="false" />
<asp:RangeValidator ID="RangeValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" Type="Integer" MinimumValue="-2147483648" MaximumValue="2147483647" Enabled="false" />
<asp:DynamicValidator ID="DynamicValidator1" runat="server" ControlToValidate="TextBox1" Display="Dynamic" EnableClientScript="false" />
