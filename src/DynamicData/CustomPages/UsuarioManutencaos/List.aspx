<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao.ListUsuarioManutencaos" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Corrija os erros abaixo:" />
            <asp:DynamicValidator ID="GridViewValidator" runat="server" ControlToValidate="GridView1" Display="None" />
            <catalyst:DynamicFilterRepeater ID="DynamicFilterRepeater1" runat="server" OnFilterSelectedIndexChanged="OnFilterSelectedIndexChanged" />
            <asp:GridView ID="GridView1" runat="server" DataSourceID="GridDataSource" DataKeyNames="CodUsuarioManutencao" AutoGenerateColumns="false" AllowPaging="True" AllowSorting="True" CssClass="gridview">
                <Columns>
                    <asp:TemplateField>
                        <ItemTemplate>
                            <asp:HyperLink ID="EditHyperLink" runat="server" NavigateUrl='<%# Eval("CodUsuarioManutencao", "~/UsuarioManutencaos/Insert.aspx?CodUsuario={0}") %>' Text="Editar" />
                            <asp:HyperLink ID="PermissoesLink" runat="server" Text="Permissões" />
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:DynamicField DataField="NomeUsuario" HeaderText="Nome" />
                    <asp:DynamicField DataField="EmailUsuario" HeaderText="E-mail" />
                    <asp:DynamicField DataField="IndAtivo" HeaderText="Ativo" />
                </Columns>
                <EmptyDataTemplate>Nenhum registro encontrado.</EmptyDataTemplate>
            </asp:GridView>
            <catalyst:DynamicLinqDataSource ID="GridDataSource" runat="server" ContextTypeName="VOL.EvimailDataContext" TableName="UsuarioManutencaos" />
            <div class="bottomhyperlink">
                <asp:HyperLink ID="InsertHyperLink" runat="server"><img id="Img1" runat="server" visible="false" alt="" />Inserir novo usuário</asp:HyperLink>
            </div>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
