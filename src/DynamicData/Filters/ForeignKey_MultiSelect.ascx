<%@ Control Language="C#" Inherits="Manutencao.ForeignKey_MultiSelect" AutoEventWireup="false" %>
<asp:ListBox ID="ListBox1" runat="server" SelectionMode="Multiple" AutoPostBack="true" />
