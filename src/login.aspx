<%@ Page Language="C#" AutoEventWireup="false" Inherits="Manutencao.login" %>
<%@ Register TagPrefix="mb" Namespace="MessageBox" Assembly="Stubs" %>
<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>Manutenção - Login</title>
    <script type="text/javascript" src="js/login.js"></script>
</head>
<body>
    <form id="form1" runat="server">
        <h1>Manutenção</h1>
        <p>
            <label for="txtUsuario">E-mail:</label>
            <asp:TextBox ID="txtUsuario" runat="server" MaxLength="100" />
            <asp:RequiredFieldValidator ID="rfvUsuario" runat="server" ControlToValidate="txtUsuario" Display="Dynamic" ErrorMessage="Informe o e-mail." />
        </p>
        <p>
            <label for="txtSenha">Senha:</label>
            <asp:TextBox ID="txtSenha" runat="server" TextMode="Password" MaxLength="50" />
            <asp:RequiredFieldValidator ID="rfvSenha" runat="server" ControlToValidate="txtSenha" Display="Dynamic" ErrorMessage="Informe a senha." />
        </p>
        <p>
            <asp:LinkButton ID="btnLogar" runat="server" Text="Entrar" />
            <a href="lembra-senha.aspx">Esqueci minha senha</a>
        </p>
        <mb:MessageBox ID="MessageBox1" runat="server" />
    </form>
</body>
</html>
