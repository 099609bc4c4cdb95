<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="Manutencao.UsuarioRecurso" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Corrija os erros abaixo:" />
            <p><asp:Label ID="lblErro" runat="server" CssClass="erro" /></p>
            <asp:DynamicValidator ID="DetailsViewValidator" runat="server" ControlToValidate="DetailsView1" Display="None" />
            <asp:DetailsView ID="DetailsView1" runat="server" DataSourceID="DetailsDataSource" DataKeyNames="CodUsuarioManutencao" AutoGenerateRows="false" CssClass="detailstable" FieldHeaderStyle-CssClass="bold">
                <Fields>
                    <asp:BoundField DataField="NomeUsuario" HeaderText="Nome" />
                    <asp:BoundField DataField="EmailUsuario" HeaderText="E-mail" />
                    <asp:CheckBoxField DataField="IndAtivo" HeaderText="Ativo" />
                </Fields>
            </asp:DetailsView>
            <asp:LinqDataSource ID="DetailsDataSource" runat="server" ContextTypeName="VOL.EvimailDataContext" TableName="UsuarioManutencaos">
                <WhereParameters>
                    <asp:QueryStringParameter Name="CodUsuarioManutencao" QueryStringField="CodUsuarioManutencao" Type="Int32" />
                </WhereParameters>
            </asp:LinqDataSource>
            <h3>Permissões de <asp:Label ID="lblUsuarioPermissao" runat="server" /></h3>
            <table>
                <tr>
                    <td>Disponíveis<br /><asp:ListBox ID="lstRecursos" runat="server" SelectionMode="Multiple" Rows="12" /></td>
                    <td>
                        <asp:LinkButton ID="lnkBtnIncluirTodos" runat="server" CausesValidation="false" Text="Incluir &gt;&gt;" /><br />
                        <asp:LinkButton ID="lnkBtnExcluirTodos" runat="server" CausesValidation="false" Text="&lt;&lt; Excluir" />
                    </td>
                    <td>Do usuário<br /><asp:ListBox ID="lstRecursosUsuario" runat="server" SelectionMode="Multiple" Rows="12" /></td>
                </tr>
            </table>
            <asp:Label ID="lblCodUsuario" runat="server" Visible="false" />
            <p><a href="/UsuarioManutencaos/List.aspx">Voltar</a></p>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
