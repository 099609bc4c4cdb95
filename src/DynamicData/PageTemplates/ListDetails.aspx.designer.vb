Option Strict On
Option Explicit On

Partial Public Class ListDetails

    '''<summary>
    '''Content1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected Content1 As Global.System.Web.UI.WebControls.Content

    '''<summary>
    '''DynamicDataManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected DynamicDataManager1 As Global.System.Web.DynamicData.DynamicDataManager

    '''<summary>
    '''ScriptManagerProxy1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ScriptManagerProxy1 As Global.System.Web.UI.ScriptManagerProxy

    '''<summary>
    '''UpdatePanel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected UpdatePanel1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

    '''<summary>
    '''GridViewValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected GridViewValidator As Global.System.Web.DynamicData.DynamicValidator

    '''<summary>
    '''DetailsViewValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected DetailsViewValidator As Global.System.Web.DynamicData.DynamicValidator

    '''<summary>
    '''FilterRepeater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected FilterRepeater As Global.System.Web.DynamicData.FilterRepeater

    '''<summary>
    '''DynamicFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected DynamicFilter As Global.System.Web.DynamicData.FilterUserControlBase

    '''<summary>
    '''GridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected GridView1 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''GridDataSource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected GridDataSource As Global.System.Web.UI.WebControls.LinqDataSource

    '''<summary>
    '''DetailsPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected DetailsPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''DetailsView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected DetailsView1 As Global.System.Web.UI.WebControls.DetailsView

    '''<summary>
    '''DetailsDataSource control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected DetailsDataSource As Global.System.Web.UI.WebControls.LinqDataSource
End Class
