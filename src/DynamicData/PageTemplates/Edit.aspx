<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao.Edit" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Lista de erros de validação" />
    <asp:DynamicValidator ID="DetailsViewValidator" runat="server" ControlToValidate="DetailsView1" Display="None" EnableClientScript="false" />
    <asp:DetailsView ID="DetailsView1" runat="server" DataSourceID="DetailsDataSource" DefaultMode="Edit" AutoGenerateEditButton="true"
        OnItemCommand="DetailsView1_ItemCommand" OnItemUpdated="DetailsView1_ItemUpdated">
        <EmptyDataTemplate>O item não foi encontrado.</EmptyDataTemplate>
    </asp:DetailsView>
    <asp:LinqDataSource ID="DetailsDataSource" runat="server" EnableUpdate="true">
        <WhereParameters>
            <asp:DynamicQueryStringParameter />
        </WhereParameters>
    </asp:LinqDataSource>
</asp:Content>
