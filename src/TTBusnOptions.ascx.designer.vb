Partial Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl

    '''<summary>
    '''VTXTJVNop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VTXTJVNop As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''trJVNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trJVNo As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''btnAddToGrdTrans control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAddToGrdTrans As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''hdnHdrUnqID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnHdrUnqID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnHdrKeyCtrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnHdrKeyCtrl As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''trGridBtn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trGridBtn As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''hdnUnqID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnUnqID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''CBONewTxn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBONewTxn As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''hdnFrstKeyFld control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnFrstKeyFld As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''LCBONewTxn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBONewTxn As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hdnInsGrpSlNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnInsGrpSlNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnInitSlNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnInitSlNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnGenUnqID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnGenUnqID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnNewTxn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnNewTxn As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''trCtrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trCtrl As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''TXTTxnAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TXTTxnAmount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LTXTTrnACNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTXTTrnACNo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''VTXTTrnBranch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VTXTTrnBranch As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TTDCHQDt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TTDCHQDt As Global.TTDateWeb.TTControl.TTDateWeb

    '''<summary>
    '''hdnIsDescr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnIsDescr As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnFindBtn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnFindBtn As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''LBLAOprtnID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LBLAOprtnID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TXTAOprtnID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TXTAOprtnID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DTXTAOprtnID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DTXTAOprtnID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''VTXTAOprtnID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VTXTAOprtnID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''trACTrf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trACTrf As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''BTXTAOprtnID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BTXTAOprtnID As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''HDNIsIDH control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNIsIDH As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''BTXTIDHFetch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BTXTIDHFetch As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''HDNIDHPK control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNIDHPK As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnAcctID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnAcctID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnEntryAllowed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnEntryAllowed As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnPendingApp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPendingApp As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnTxnAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnTxnAmount As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNKeyFlds control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNKeyFlds As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''BTNShowPen control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BTNShowPen As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''TrPendApp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TrPendApp As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''TrPenBtn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TrPenBtn As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''HdnActualApp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnActualApp As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnPrdID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnPrdID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnShowPending control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnShowPending As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''BTXTDrwBnk control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BTXTDrwBnk As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''LBLDraweeBnk control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LBLDraweeBnk As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LBLDraweeBrn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LBLDraweeBrn As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hdnGridCtrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnGridCtrl As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''Td2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Td2 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Td1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Td1 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''btnHdnTTSel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnHdnTTSel As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''trCshDet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trCshDet As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Td5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Td5 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Td3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Td3 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Td4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Td4 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''BtnNewTxn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnNewTxn As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''hdnNewClk control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnNewClk As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''LTXTTokenNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTXTTokenNo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TXTTokenNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TXTTokenNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''trTokenNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trTokenNo As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''hdnBalnType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnBalnType As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnCurrency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnCurrency As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnMnuID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnMnuID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnDisplayFlds control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnDisplayFlds As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnTmpVch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnTmpVch As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''LTXTMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTXTMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''BTNInDetl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BTNInDetl As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''trGrdTxn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trGrdTxn As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''hdnTxnPrdID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnTxnPrdID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''TDDetail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDDetail As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TDBaln control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDBaln As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TDAddTxn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDAddTxn As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''TDNewTxn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDNewTxn As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''CtrlVal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CtrlVal As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TDIDHFetch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TDIDHFetch As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''trSetlmnt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trSetlmnt As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''hdnIsDenomReq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnIsDenomReq As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
