Option Strict On
Option Explicit On


Partial Public Class TTMultiControl

    '!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
    '!! The following code section must be in all user control page files !!
    '!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
    '''<summary>
    '''TXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TXT As Global.TTtext.FRW.TTtext

    '''<summary>
    '''HdnMultiCtrlXmlString control.
    '''</summary>
    '''<remarks>
    '''Control will automatically be created for the variable if it does not exist.
    '''</remarks>
    Protected WithEvents HdnMultiCtrlXmlString As Global.System.Web.UI.HtmlControls.HtmlInputHidden = New Global.System.Web.UI.HtmlControls.HtmlInputHidden()

    '''<summary>
    '''CtrlTable control.
    '''</summary>
    '''<remarks>
    '''Control will automatically be created for the variable if it does not exist.
    '''</remarks>
    Protected WithEvents CtrlTable As Global.System.Web.UI.HtmlControls.HtmlTable

    Private designerPlaceholderDeclaration As System.Object
End Class
