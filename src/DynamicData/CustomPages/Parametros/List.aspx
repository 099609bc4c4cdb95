<%@ Page Language="C#" MasterPageFile="~/Site.Master" Inherits="Manutencao.ParametroList" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:DynamicDataManager ID="DynamicDataManager1" runat="server" />
    <asp:ScriptManagerProxy ID="ScriptManagerProxy1" runat="server" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <asp:ValidationSummary ID="ValidationSummary1" runat="server" HeaderText="Corrija os erros abaixo:" />
            <asp:DynamicValidator ID="GridViewValidator" runat="server" ControlToValidate="GridView1" Display="None" />
            <catalyst:DynamicFilterRepeater ID="DynamicFilterRepeater1" runat="server" OnFilterSelectedIndexChanged="OnFilterSelectedIndexChanged" />
            <asp:GridView ID="GridView1" runat="server" DataSourceID="GridDataSource" DataKeyNames="CodParametro" AutoGenerateColumns="false" AllowPaging="True" AllowSorting="True" CssClass="gridview">
                <Columns>
                    <asp:TemplateField>
                        <ItemTemplate>
                            <asp:HyperLink ID="EditHyperLink" runat="server" NavigateUrl='<%# Eval("CodParametro", "~/Parametros/Insert.aspx?CodParametro={0}") %>' Text="Editar" />
                            <asp:LinkButton ID="DeleteLinkButton" runat="server" CommandName="Delete" CausesValidation="false" Text="Excluir" OnClientClick="return confirm('Confirma a exclusão deste item?');" />
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:DynamicField DataField="NomeParametro" HeaderText="Nome" />
                    <asp:DynamicField DataField="ValorParametro" HeaderText="Valor" />
                    <asp:DynamicField DataField="DataAlteracao" HeaderText="Alterado em" />
                </Columns>
                <EmptyDataTemplate>Nenhum registro encontrado.</EmptyDataTemplate>
            </asp:GridView>
            <catalyst:DynamicLinqDataSource ID="GridDataSource" runat="server" ContextTypeName="VOL.EvimailDataContext" TableName="Parametros" />
            <div class="bottomhyperlink">
                <asp:HyperLink ID="InsertHyperLink" runat="server">Inserir novo parâmetro</asp:HyperLink>
            </div>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
