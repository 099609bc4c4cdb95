<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao.List" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Lista de erros de validação" />
            <asp:DynamicValidator ID="GridViewValidator" runat="server" ControlToValidate="GridView1" Display="None" EnableClientScript="false" />
            <catalyst:DynamicFilterRepeater ID="DynamicFilterRepeater1" runat="server" DataSourceID="GridDataSource" OnFilterSelectedIndexChanged="OnFilterSelectedIndexChanged" />
            <asp:GridView ID="GridView1" runat="server" DataSourceID="GridDataSource" AllowPaging="true" AllowSorting="true" PageSize="10">
                <Columns>
                    <asp:TemplateField>
                        <ItemTemplate>
                            <ddm:DynamicHyperLink ID="EditHyperLink" runat="server" Action="Edit" Text="Editar" />
                            <asp:LinkButton ID="DeleteLinkButton" runat="server" CommandName="Delete" CausesValidation="false" Text="Excluir" OnClientClick="return confirm('Deseja excluir este item?');" />
                            <ddm:DynamicHyperLink ID="DetailsHyperLink" runat="server" Action="Details" Text="Detalhes" />
                        </ItemTemplate>
                    </asp:TemplateField>
                </Columns>
                <EmptyDataTemplate>Não há itens nesta tabela.</EmptyDataTemplate>
            </asp:GridView>
            <catalyst:DynamicLinqDataSource ID="GridDataSource" runat="server" EnableDelete="true" />
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:HyperLink ID="InsertHyperLink" runat="server" Text="Inserir novo item" />
</asp:Content>
