<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao.UsuarioEdit" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Corrija os erros abaixo:" />
    <asp:DynamicValidator ID="DetailsViewValidator" runat="server" ControlToValidate="DetailsView1" Display="None" />
    <asp:DetailsView ID="DetailsView1" runat="server" DataSourceID="DetailsDataSource" DefaultMode="Edit" AutoGenerateEditButton="True" OnItemCommand="DetailsView1_ItemCommand" OnItemUpdated="DetailsView1_ItemUpdated" CssClass="detailstable" FieldHeaderStyle-CssClass="bold">
    </asp:DetailsView>
    <asp:LinqDataSource ID="DetailsDataSource" runat="server" ContextTypeName="VOL.EvimailDataContext" TableName="Usuarios" EnableUpdate="true">
        <WhereParameters>
            <asp:DynamicQueryStringParameter />
        </WhereParameters>
    </asp:LinqDataSource>
</asp:Content>
