Option Strict On
Option Explicit On


Partial Public Class UI_AutoLogin_bug

    '''<summary>
    '''f_fendetec_User_Id control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents f_fendetec_User_Id As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''company control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents company As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
