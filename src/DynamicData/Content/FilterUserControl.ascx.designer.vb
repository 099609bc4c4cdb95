Option Strict On
Option Explicit On


Partial Public Class FilterUserControl

    '''<summary>
    '''DropDownList1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected DropDownList1 As Global.System.Web.UI.WebControls.DropDownList
End Class
