<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao.Insert" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Lista de erros de validação" />
    <asp:DynamicValidator ID="DetailsViewValidator" runat="server" ControlToValidate="DetailsView1" Display="None" EnableClientScript="false" />
    <asp:DetailsView ID="DetailsView1" runat="server" DataSourceID="DetailsDataSource" DefaultMode="Insert" AutoGenerateInsertButton="true"
        OnItemCommand="DetailsView1_ItemCommand" OnItemInserted="DetailsView1_ItemInserted" />
    <asp:LinqDataSource ID="DetailsDataSource" runat="server" EnableInsert="true" />
</asp:Content>
