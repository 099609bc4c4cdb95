<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao.Details" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Lista de erros de validação" />
            <asp:DynamicValidator ID="DetailsViewValidator" runat="server" ControlToValidate="DetailsView1" Display="None" EnableClientScript="false" />
            <asp:DetailsView ID="DetailsView1" runat="server" DataSourceID="DetailsDataSource" OnItemDeleted="DetailsView1_ItemDeleted">
                <Fields>
                    <asp:TemplateField>
                        <ItemTemplate>
                            <ddm:DynamicHyperLink ID="EditHyperLink" runat="server" Action="Edit" Text="Editar" />
                            <asp:LinkButton ID="DeleteLinkButton" runat="server" CommandName="Delete" CausesValidation="false" Text="Excluir" OnClientClick="return confirm('Deseja excluir este item?');" />
                        </ItemTemplate>
                    </asp:TemplateField>
                </Fields>
                <EmptyDataTemplate>O item não foi encontrado.</EmptyDataTemplate>
            </asp:DetailsView>
            <asp:LinqDataSource ID="DetailsDataSource" runat="server" EnableDelete="true">
                <WhereParameters>
                    <asp:DynamicQueryStringParameter />
                </WhereParameters>
            </asp:LinqDataSource>
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:HyperLink ID="ListHyperLink" runat="server" Text="Mostrar todos os itens" />
</asp:Content>
