<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao.ListEmailAnexos" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Corrija os erros abaixo:" />
            <asp:DynamicValidator ID="GridViewValidator" runat="server" ControlToValidate="GridView1" Display="None" />
            <catalyst:DynamicFilterRepeater ID="DynamicFilterRepeater1" runat="server" OnFilterSelectedIndexChanged="OnFilterSelectedIndexChanged" />
            <asp:GridView ID="GridView1" runat="server" DataSourceID="GridDataSource" AllowPaging="True" AllowSorting="True" CssClass="gridview">
                <Columns>
                    <asp:TemplateField>
                        <ItemTemplate>
                            <asp:HyperLink ID="EditHyperLink" runat="server" NavigateUrl='<%# Eval("CodEmailAnexo", "~/EmailAnexos/Edit.aspx?CodEmailAnexo={0}") %>' Text="Editar" />
                            <asp:LinkButton ID="DeleteLinkButton" runat="server" CommandName="Delete" CausesValidation="false" Text="Excluir" OnClientClick="return confirm('Confirma a exclusão deste item?');" />
                            <asp:HyperLink ID="DetailsHyperLink" runat="server" NavigateUrl='<%# Eval("CodEmailAnexo", "~/EmailAnexos/Details.aspx?CodEmailAnexo={0}") %>' Text="Detalhes" />
                        </ItemTemplate>
                    </asp:TemplateField>
                </Columns>
                <EmptyDataTemplate>Nenhum registro encontrado.</EmptyDataTemplate>
            </asp:GridView>
            <catalyst:DynamicLinqDataSource ID="GridDataSource" runat="server" ContextTypeName="VOL.EvimailDataContext" TableName="EmailAnexos" EnableDelete="true" />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
