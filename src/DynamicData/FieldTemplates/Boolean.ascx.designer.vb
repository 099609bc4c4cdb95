Option Strict On
Option Explicit On


Partial Class BooleanField

    '''<summary>
    '''CheckBox1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected CheckBox1 As Global.System.Web.UI.WebControls.CheckBox
End Class
