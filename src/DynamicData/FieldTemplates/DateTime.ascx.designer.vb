Option Strict On
Option Explicit On


Partial Class DateTimeField

    '''<summary>
    '''Literal1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected Literal1 As Global.System.Web.UI.WebControls.Literal
End Class
