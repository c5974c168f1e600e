Option Strict On
Option Explicit On


Partial Public Class PrdConfig

    '''<summary>
    '''GLH control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GLH As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''DG1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DG1 As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''DRGLH control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DRGLH As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''DRIRD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DRIRD As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''btnxml control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnxml As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ExceImportFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ExceImportFile As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''excImport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents excImport As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ExcelImport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ExcelImport As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''HyperLink1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HyperLink1 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''OpnType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OpnType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DRSR control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DRSR As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''TTDSREffDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDSREffDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SRName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SRName As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''SRDevType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SRDevType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''SRDevPercen control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SRDevPercen As Global.TTtext.FRW.TTtext

    '''<summary>
    '''DDLSRDevType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLSRDevType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''IrDetExcel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IrDetExcel As Global.System.Web.UI.HtmlControls.HtmlInputFile

    '''<summary>
    '''CHKIsFixedAmt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKIsFixedAmt As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLChrgId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLChrgId As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKChrgNew control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKChrgNew As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''GIchkval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GIchkval As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''IRDchkval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IRDchkval As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''SPRchkval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SPRchkval As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CHRchkval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHRchkval As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLcalculnField control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLcalculnField As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLApplAccts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLApplAccts As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLCrgMth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLCrgMth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLClnMth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLClnMth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDlBName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDlBName As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDlBnkName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDlBnkName As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DRCD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DRCD As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''LBLCmpName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LBLCmpName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Xml1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Xml1 As Global.System.Web.UI.WebControls.Xml

    '''<summary>
    '''LTXTPC control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTXTPC As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Xml2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Xml2 As Global.System.Web.UI.WebControls.Xml

    '''<summary>
    '''sbProcess control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sbProcess As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''msgvalue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label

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
    '''BtnClose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''BtnParent control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnParent As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''tdBusDt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tdBusDt As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''txtGetIt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''btnGetIt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnGetIt As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''sbModifiedBy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sbModifiedBy As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''sbModifiedDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sbModifiedDate As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''sbRecStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sbRecStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''sbRecModifiedStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sbRecModifiedStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''sbOprTag control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sbOprTag As Global.System.Web.UI.HtmlControls.HtmlTableCell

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
    '''HdnScrType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnMenuID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnMenuID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnErrMsgTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnErrMsgTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnScreenID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnScreenID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ToolTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PrevToolTxt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PrevToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnErrMsgvalue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnErrMsgvalue As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnStrTag control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnStrTag As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Hdnxml control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Hdnxml As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdndt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdndt As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDN_HDU_PK_ID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDN_HDU_PK_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnDynTlBrChange control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnDynTlBrChange As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDN_URL control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDN_URL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNDisableAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNDisableAll As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnPageQryStrVal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNCommon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNCommon As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btnChildMnu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnChildMnu As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnToolHidden control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnToolHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnHdnErrMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnHdnErrMsg As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''TTPrdName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPrdName As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTPrdSDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPrdSDesc As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTPrdDesc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPrdDesc As Global.TTtext.FRW.TTtext

    '''<summary>
    '''GLHead control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GLHead As Global.TTtext.FRW.TTtext

    '''<summary>
    '''GLHeadName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GLHeadName As Global.TTtext.FRW.TTtext

    '''<summary>
    '''DDLPrdCat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLPrdCat As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TTPrdId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPrdId As Global.TTtext.FRW.TTtext

    '''<summary>
    '''DDLPrdCurn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLPrdCurn As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLTxnSeq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLTxnSeq As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKIcr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKIcr As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CHKIdr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKIdr As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TTMinIntSpread control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMinIntSpread As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTMaxIntSpread control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMaxIntSpread As Global.TTtext.FRW.TTtext

    '''<summary>
    '''CHKMinIntReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKMinIntReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TTMinIntDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMinIntDay As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTLodid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTLodid As Global.TTtext.FRW.TTtext

    '''<summary>
    '''DDLIntRt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLIntRt As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKIntRtOvrRide control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKIntRtOvrRide As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLIntCalType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLIntCalType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKIntCalTypeOvrRide control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKIntCalTypeOvrRide As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CHKDisRate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKDisRate As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLCompFeq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLCompFeq As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKComFeqOvrRide control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKComFeqOvrRide As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLCompFeqType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLCompFeqType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKCompFeqTypeOvrRide control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKCompFeqTypeOvrRide As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLIntPayFeq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLIntPayFeq As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKIntPayFeqOvrRide control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKIntPayFeqOvrRide As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLIntPqyFeqType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLIntPqyFeqType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKIntPayFeqTypeOvrRide control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKIntPayFeqTypeOvrRide As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLIntPrdType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLIntPrdType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLIntAppMed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLIntAppMed As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLRePayMed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLRePayMed As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLIntAccFeq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLIntAccFeq As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TTDefTenDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDefTenDays As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTDefTenMon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDefTenMon As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTDefTenYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDefTenYear As Global.TTtext.FRW.TTtext

    '''<summary>
    '''CHKAccLvlChag control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKAccLvlChag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TTMinPerDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMinPerDay As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTMinPerMon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMinPerMon As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTMinPerYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMinPerYear As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTMaxPerDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMaxPerDay As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTMaxPerMon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMaxPerMon As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTMaxPerYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMaxPerYear As Global.TTtext.FRW.TTtext

    '''<summary>
    '''CHKOvrDrfAlo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKOvrDrfAlo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TTNoOfWithdra control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTNoOfWithdra As Global.TTtext.FRW.TTtext

    '''<summary>
    '''CHKMinBalReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKMinBalReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TTMinBalAmt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMinBalAmt As Global.TTtext.FRW.TTtext

    '''<summary>
    '''CHKMonBalReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKMonBalReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TTStartMonDays control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTStartMonDays As Global.TTtext.FRW.TTtext

    '''<summary>
    '''CHKOvrDGrcPerd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKOvrDGrcPerd As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CHKDepRepReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKDepRepReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TTPreCloseDev control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPreCloseDev As Global.TTtext.FRW.TTtext

    '''<summary>
    '''CHKReNewReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKReNewReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TTNoOfRenew control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTNoOfRenew As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTOvrDueIntAlwPerd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTOvrDueIntAlwPerd As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTDepPrdId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDepPrdId As Global.TTtext.FRW.TTtext

    '''<summary>
    '''DDLIntTyp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLIntTyp As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKDurSlbReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKDurSlbReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLSlbTyp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLSlbTyp As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKAmtSlbReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKAmtSlbReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLAmtSlbTyp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLAmtSlbTyp As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TTROI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTROI As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTPenalROI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPenalROI As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTPenalty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPenalty As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTExpROI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTExpROI As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTPreClosROI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPreClosROI As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTForeClosROI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTForeClosROI As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTIntDurSlabUpDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTIntDurSlabUpDay As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTIntDurSlabUpMon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTIntDurSlabUpMon As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTIntDurSlabUpYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTIntDurSlabUpYear As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTIntDurSlabLowDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTIntDurSlabLowDay As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTIntDurSlabLowMon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTIntDurSlabLowMon As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgId As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgName As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTFixAmt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTFixAmt As Global.TTtext.FRW.TTtext

    '''<summary>
    '''CHKDurSlabReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKDurSlabReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLDurSlabType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLDurSlabType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKAmtSlabReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKAmtSlabReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLAmtSlabType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLAmtSlabType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKPercSlabReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKPercSlabReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLPerSlabType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLPerSlabType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CHKAccLevWaivAlo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKAccLevWaivAlo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TTMinChrgAmt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTMinChrgAmt As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTIntDurSlabLowYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTIntDurSlabLowYear As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTIntAmtSlabUp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTIntAmtSlabUp As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTIntAmtSlabLow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTIntAmtSlabLow As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgDurSlabUpDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgDurSlabUpDay As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgDurSlabUpMon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgDurSlabUpMon As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgDurSlabUpYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgDurSlabUpYear As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgDurSlabLowDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgDurSlabLowDay As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgDurSlabLowMon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgDurSlabLowMon As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgDurSlabLowYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgDurSlabLowYear As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgAmtSlabUp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgAmtSlabUp As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgAmtSlabLow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgAmtSlabLow As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTPerSlabUp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPerSlabUp As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTPerSlabLow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTPerSlabLow As Global.TTtext.FRW.TTtext

    '''<summary>
    '''DDLChrgType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLChrgType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TTChrgAmt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgAmt As Global.TTtext.FRW.TTtext

    '''<summary>
    '''TTChrgPer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTChrgPer As Global.TTtext.FRW.TTtext

    '''<summary>
    '''CHKAutoColReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CHKAutoColReq As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DDLOprName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DDLOprName As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TTDChrgEffDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDChrgEffDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TTDIntEffDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDIntEffDate As Global.System.Web.UI.WebControls.TextBox
End Class
