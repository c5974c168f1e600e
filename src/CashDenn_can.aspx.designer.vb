Option Strict On
Option Explicit On

Partial Public Class CashDenn_can

    '''<summary>
    '''CashDenom1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CashDenom1 As Global.WELNONO.TTCashDenom_can

    '''<summary>
    '''hdnCD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnCD As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnCyID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnCyID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnAmt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnAmt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Panel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
End Class
