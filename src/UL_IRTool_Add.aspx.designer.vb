Option Strict On
Option Explicit On


Partial Public Class UL_IRTool_Add

    '''<summary>
    '''LTTCPrnAmt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTTCPrnAmt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TTCPrnAmt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTCPrnAmt As Global.TTtext.FRW.TTtext

    '''<summary>
    '''LTTNROI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTTNROI As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TTNROI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTNROI As Global.TTtext.FRW.TTtext

    '''<summary>
    '''LTTDFromDate_TEXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTTDFromDate_TEXT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TTDFromDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDFromDate As Global.TTDateWeb.TTControl.TTDateWeb

    '''<summary>
    '''LTTDToDate_TEXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTTDToDate_TEXT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TTDToDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDToDate As Global.TTDateWeb.TTControl.TTDateWeb

    '''<summary>
    '''LBTNInterest control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LBTNInterest As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTTCAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTTCAmount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TTCAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTCAmount As Global.TTtext.FRW.TTtext

    '''<summary>
    '''VTTCAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VTTCAmount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''VTTNROI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VTTNROI As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTTDFrmDate_TEXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTTDFrmDate_TEXT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TTDFrmDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDFrmDate As Global.TTDateWeb.TTControl.TTDateWeb

    '''<summary>
    '''VTTDFrmDate_TEXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VTTDFrmDate_TEXT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''VTTDToDate_TEXT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VTTDToDate_TEXT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LTTRBLPeriod control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTTRBLPeriod As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''CBOIntrPeriod control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOIntrPeriod As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''HDNSimple control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNSimple As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNTotalSI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNTotalSI As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNCompound control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNCompound As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNPeriod control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNPeriod As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNFrmDt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNFrmDt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNToDt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNToDt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnGrdRecStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnGrdRecStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdndt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdndt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
