Option Strict On
Option Explicit On

Partial Public Class UL_HomePage

    '''<summary>
    '''lblXMLFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblXMLFile As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lbl_currlan control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_currlan As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LBLMarquee control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LBLMarquee As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''dspcurrlang control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dspcurrlang As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LangID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LangID As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdBankName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdBankName As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdPrdDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdPrdDesc As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tdMenuPath control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdMenuPath As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''HdnScreenID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnScreenID As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btn1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn1 As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''tdBusDt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdBusDt As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''LTXTPGCaption control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTXTLstLgn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTXTLstLgn As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''HdnPageQryStrVal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''LblPWD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LblPWD As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CMBRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CMBRoles As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''BtnLogin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnLogin As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''BtnChgPassword control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnChgPassword As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''lbl_Roles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbl_Roles As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LNSel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LNSel As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Submit3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Submit3 As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''BtnLogout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnLogout As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''BtnExit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnExit As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''BtnHelp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnHelp As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnGetIt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnGetIt As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''LblUp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LblUp As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''msgvalue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''sbUsrPnl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sbUsrPnl As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''sbDatePnl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sbDatePnl As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''sbTimePnl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sbTimePnl As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''hdnMenuXML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnMenuXML As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnMenuID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnMenuID As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''LBLCmpName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LBLCmpName As Global.System.Web.UI.WebControls.Label
End Class
