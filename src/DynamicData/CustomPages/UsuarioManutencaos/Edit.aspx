<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao.UsuarioManutencaoEdit" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Corrija os erros abaixo:" />
    <asp:DynamicValidator ID="DetailsViewValidator" runat="server" ControlToValidate="DetailsView1" Display="None" />
    <asp:DetailsView ID="DetailsView1" runat="server" DataSourceID="DetailsDataSource" DataKeyNames="CodUsuarioManutencao" AutoGenerateRows="false" DefaultMode="Edit" AutoGenerateEditButton="True" OnItemCommand="DetailsView1_ItemCommand" OnItemUpdated="DetailsView1_ItemUpdated" CssClass="detailstable" FieldHeaderStyle-CssClass="bold">
        <Fields>
            <asp:DynamicField DataField="NomeUsuario" HeaderText="Nome" />
            <asp:DynamicField DataField="EmailUsuario" HeaderText="E-mail" />
            <asp:DynamicField DataField="IndAtivo" HeaderText="Ativo" />
        </Fields>
    </asp:DetailsView>
    <asp:LinqDataSource ID="DetailsDataSource" runat="server" ContextTypeName="VOL.EvimailDataContext" TableName="UsuarioManutencaos" EnableUpdate="true">
        <WhereParameters>
            <asp:DynamicQueryStringParameter />
        </WhereParameters>
    </asp:LinqDataSource>
</asp:Content>
