<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manutencao.lembra_senha" %>
<%@ Register TagPrefix="mb" Namespace="MessageBox" Assembly="Stubs" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>Manutenção - Lembrar senha</title>
</head>
<body>
    <form id="form1" runat="server">
        <h1>Esqueci minha senha</h1>
        <p>
            <label for="txtLogin">E-mail:</label>
            <asp:TextBox ID="txtLogin" runat="server" MaxLength="100" />
            <asp:ImageButton ID="btnOk" runat="server" AlternateText="Enviar" />
            <asp:RequiredFieldValidator ID="rfvUsuario" runat="server" ControlToValidate="txtLogin" Display="Dynamic" ErrorMessage="Informe o e-mail." />
            <asp:RequiredFieldValidator ID="rfvUsuario2" runat="server" ControlToValidate="txtLogin" InitialValue="Digite seu email" Display="Dynamic" ErrorMessage="Informe o e-mail." />
        </p>
        <p><a href="login.aspx">Voltar ao login</a></p>
        <mb:MessageBox ID="MessageBox1" runat="server" />
    </form>
</body>
</html>
