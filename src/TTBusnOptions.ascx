<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="TTBusnOptions.ascx.vb" Inherits="WELNONO.TTBusnOptions" %>
<%@ Register TagPrefix="dt" Namespace="TTDateWeb.TTControl" Assembly="WELNONO" %>
<%@ Register TagPrefix="uc1" TagName="GRID" Src="~/GRID.ascx" %>
<div id="BusnsOprtn" runat="server" style="display:none"></div>
<asp:Label id="LTXTMsg" runat="server" CssClass="message" />
<asp:Label id="LBLValidate" runat="server" />
<table id="MainTable" runat="server">
    <tr id="trSetlmnt" runat="server">
        <td><asp:Label id="LTXTOption" runat="server" Text="Settlement Option" /></td>
        <td><asp:TextBox id="TXTOption" runat="server" AutoPostBack="true" MaxLength="10" />
            <input id="BTXTOption" type="button" runat="server" class="find" value="..." onclick="FnBOOptionSel(this)" />
            <asp:TextBox id="TXTOptionName" runat="server" ReadOnly="true" />
            <asp:Label id="VTXTOption" runat="server" /></td>
    </tr>
    <tr id="trOpr" runat="server">
        <td><asp:Label id="LTXTTrnAmount" runat="server" Text="Amount" /></td>
        <td><asp:Label id="VTXTTrnAmount" runat="server" /></td>
    </tr>
    <tr id="trCtrl" runat="server">
        <td><asp:Label id="LTXTTxnAmount" runat="server" Text="Txn. Amount" /></td>
        <td><asp:TextBox id="TXTTxnAmount" runat="server" AutoPostBack="true" />
            <asp:Label id="VTXTTxnAmount" runat="server" /></td>
    </tr>
    <tr id="trACTrf" runat="server">
        <td><asp:Label id="LBLAOprtnID" runat="server" Text="Contra Operation" /></td>
        <td><asp:TextBox id="TXTAOprtnID" runat="server" />
            <input id="BTXTAOprtnID" type="button" runat="server" class="find" value="..." />
            <asp:TextBox id="DTXTAOprtnID" runat="server" ReadOnly="true" />
            <asp:Label id="VTXTAOprtnID" runat="server" /></td>
    </tr>
    <tr id="trBrn" runat="server">
        <td><asp:Label id="LTXTTrnBranch" runat="server" Text="Branch" /></td>
        <td><asp:TextBox id="TXTTrnBranch" runat="server" />
            <input id="BTXTTrnBranch" type="button" runat="server" class="find" value="..." />
            <asp:TextBox id="DLTXTTrnBranchName" runat="server" ReadOnly="true" />
            <asp:Label id="VTXTTrnBranch" runat="server" /></td>
    </tr>
    <tr id="trPrdID" runat="server">
        <td><asp:Label id="LTXTTrnProduct" runat="server" Text="Product" /></td>
        <td><asp:TextBox id="TXTTrnProduct" runat="server" />
            <input id="BTXTTrnProduct" type="button" runat="server" class="find" value="..." />
            <asp:TextBox id="DLTXTTrnProduct" runat="server" ReadOnly="true" />
            <asp:Label id="VTXTTrnProduct" runat="server" /></td>
    </tr>
    <tr id="trACTRN" runat="server">
        <td><asp:Label id="LTXTTrnACNo" runat="server" Text="Account No." /></td>
        <td><asp:TextBox id="TXTTrnACNo" runat="server" />
            <input id="BTXTTrnACNo" type="button" runat="server" class="find" value="..." />
            <asp:TextBox id="DLTXTTrnACNo" runat="server" ReadOnly="true" />
            <asp:Label id="VTXTTrnACNo" runat="server" />
            <asp:TextBox id="TXTLSASRefNo" runat="server" /></td>
    </tr>
    <tr id="trCash" runat="server">
        <td colspan="2"></td>
    </tr>
    <tr id="trTokenNo" runat="server">
        <td><asp:Label id="LTXTTokenNo" runat="server" Text="Token No." /></td>
        <td><asp:TextBox id="TXTTokenNo" runat="server" /></td>
    </tr>
    <tr id="trBRSID" runat="server">
        <td><asp:Label id="LTXTBRSID" runat="server" Text="BRS ID" /></td>
        <td><asp:TextBox id="TXTBRSID" runat="server" />
            <input id="BTXTBrsId" type="button" runat="server" class="find" value="..." />
            <asp:Label id="VTXTBRSID" runat="server" /></td>
    </tr>
    <tr id="trCQEDRF" runat="server">
        <td><asp:Label id="LTXTCHQSlNo" runat="server" Text="Cheque Sl. No." />
            <asp:Label id="LTXTCHQNo" runat="server" Text="Cheque No." />
            <asp:Label id="LTTDChqDt" runat="server" Text="Cheque Date" /></td>
        <td><asp:TextBox id="TXTCHQSlNo" runat="server" />
            <input id="BTXTCHQSlNo" type="button" runat="server" class="find" value="..." />
            <asp:Label id="VTXTCHQSlNo" runat="server" />
            <asp:TextBox id="TXTCHQNo" runat="server" /><asp:Label id="VTXTCHQNo" runat="server" />
            <dt:TTDateWeb id="TTDCHQDt" runat="server" /><asp:Label id="VTTDCHQDt_TEXT" runat="server" />
            <asp:Label id="LCBOChequeType" runat="server" Text="Cheque Type" />
            <asp:DropDownList id="CBOChequeType" runat="server" /><asp:Label id="VCBOChequeType" runat="server" />
            <asp:Label id="LTXTMICRNO" runat="server" Text="MICR No." />
            <asp:TextBox id="TXTMICRNO" runat="server" /><asp:Label id="VTXTMICRNO" runat="server" /></td>
    </tr>
    <tr id="trDraweeBnk" runat="server">
        <td><asp:Label id="LTXTDraweeBnk" runat="server" Text="Drawee Bank" /></td>
        <td><asp:TextBox id="TXTDraweeBnk" runat="server" />
            <input id="BTXTDrwBnk" type="button" runat="server" class="find" value="..." />
            <asp:Label id="LBLDraweeBnk" runat="server" /><asp:Label id="VTXTDraweeBnk" runat="server" /></td>
    </tr>
    <tr id="trDraweeBrn" runat="server">
        <td><asp:Label id="LTXTDraweeBrn" runat="server" Text="Drawee Branch" />
            <asp:Label id="LTXTInFavour" runat="server" Text="In Favour Of" /></td>
        <td><asp:TextBox id="TXTDraweeBrn" runat="server" />
            <asp:Label id="LBLDraweeBrn" runat="server" /><asp:Label id="VTXTDraweeBrn" runat="server" />
            <asp:TextBox id="TXTInFavour" runat="server" /><asp:Label id="VTXTInFavour" runat="server" /></td>
    </tr>
    <tr id="trDate" runat="server">
        <td><asp:Label id="LTXTValueDt" runat="server" Text="Value Date" />
            <asp:Label id="LTXTAvailDt" runat="server" Text="Available Date" /></td>
        <td><dt:TTDateWeb id="TTDValueDt" runat="server" /><asp:Label id="VTTDValueDt_TEXT" runat="server" />
            <dt:TTDateWeb id="TTDAvailDt" runat="server" /><asp:Label id="VTTDAvailDt_TEXT" runat="server" /></td>
    </tr>
    <tr id="trJVNo" runat="server">
        <td><asp:Label id="LTXTJVNo" runat="server" Text="JV No." /></td>
        <td><asp:TextBox id="TXTJVNo" runat="server" />
            <asp:Label id="VTXTJVNo" runat="server" /><asp:Label id="VTXTJVNop" runat="server" /></td>
    </tr>
    <tr id="trAutoCr" runat="server">
        <td><asp:Label id="LTXTDetail" runat="server" Text="Narration" /></td>
        <td><asp:TextBox id="TXTNarration" runat="server" /></td>
    </tr>
    <tr id="trCshDet" runat="server">
        <td id="Td3" runat="server">Amount Details</td>
        <td id="Td4" runat="server">Other Details</td>
    </tr>
</table>
<table id="CtrlTable" runat="server"></table>
<div id="CtrlVal" runat="server"></div>
<table id="GrdTable" runat="server">
    <tr id="Tr1" runat="server">
        <td id="Td2" runat="server">Account Transfer Details</td>
        <td id="Td5" runat="server"></td>
    </tr>
    <tr id="trGridBtn" runat="server">
        <td id="TDAddTxn" runat="server">
            <input id="btnAddToGrdTrans" type="button" runat="server" value="Add" /></td>
        <td id="TDNewTxn" runat="server">
            <asp:Label id="LCBONewTxn" runat="server" Text="Txn." />
            <asp:DropDownList id="CBONewTxn" runat="server" />
            <input id="BtnNewTxn" type="button" runat="server" value="New Txn" /></td>
    </tr>
    <tr id="trGrdTxn" runat="server">
        <td colspan="2"><uc1:GRID id="GrdTrans" runat="server" /></td>
    </tr>
    <tr>
        <td id="TDDetail" runat="server" colspan="2"><input id="BTNInDetl" type="button" runat="server" value="Details" /></td>
    </tr>
    <tr id="TrPenBtn" runat="server">
        <td id="TDBaln" runat="server">
            <input id="BTNShowPen" type="button" runat="server" value="Balance" style="visibility:hidden" /></td>
        <td id="TDIDHFetch" runat="server">
            <input id="BTXTIDHFetch" type="button" runat="server" class="find" value="IDH" /></td>
    </tr>
    <tr id="TrPendApp" runat="server">
        <td id="Td1" runat="server" colspan="2"><div id="DivPend" runat="server"></div><div id="Div1" runat="server"></div>
            <asp:Label id="Label1" runat="server" /></td>
    </tr>
</table>
<input id="btnHdnTTSel" type="button" runat="server" style="display:none" onclick="FnBOTakeOption(this)" />
<input id="hdnOperation" type="hidden" runat="server" />
<input id="hdnBrID" type="hidden" runat="server" />
<input id="hdnMnuID" type="hidden" runat="server" />
<input id="hdnScreenID" type="hidden" runat="server" />
<input id="HDNIDHPK" type="hidden" runat="server" />
<input id="HDNIsIDH" type="hidden" runat="server" />
<input id="hdnPendingApp" type="hidden" runat="server" />
<input id="HdnActualApp" type="hidden" runat="server" />
<input id="hdnTxnAmount" type="hidden" runat="server" />
<input id="hdnAcctID" type="hidden" runat="server" />
<input id="hdnPrdID" type="hidden" runat="server" />
<input id="hdnEntryAllowed" type="hidden" runat="server" />
<input id="hdnGLType" type="hidden" runat="server" />
<input id="hdnGLHead" type="hidden" runat="server" />
<input id="hdnGLHeadGrp" type="hidden" runat="server" />
<input id="hdnGLFXML" type="hidden" runat="server" />
<input id="hdnAutoCr" type="hidden" runat="server" />
<input id="hdnIDHID" type="hidden" runat="server" />
<input id="hdnVchType" type="hidden" runat="server" />
<input id="hdnPKID" type="hidden" runat="server" />
<input id="hdnTxnPrdID" type="hidden" runat="server" />
<input id="hdnTotCtrls" type="hidden" runat="server" />
<input id="hdnDynColumns" type="hidden" runat="server" />
<input id="hdnTotalColumns" type="hidden" runat="server" />
<input id="hdnGrdColumns" type="hidden" runat="server" />
<input id="hdnGridCtrl" type="hidden" runat="server" />
<input id="hdnGrdHdnCtrlList" type="hidden" runat="server" />
<input id="hdnBusnColumns" type="hidden" runat="server" />
<input id="hdnBusnHdnColumns" type="hidden" runat="server" />
<input id="hdnDisplayFlds" type="hidden" runat="server" />
<input id="hdnHideGrid" type="hidden" runat="server" />
<input id="hdnIsDenomReq" type="hidden" runat="server" />
<input id="hdnDenomID" type="hidden" runat="server" />
<input id="hdnChargeID" type="hidden" runat="server" />
<input id="hdnPurpose" type="hidden" runat="server" />
<input id="hdnAutoPost" type="hidden" runat="server" />
<input id="hdnBalnType" type="hidden" runat="server" />
<input id="hdnCurrency" type="hidden" runat="server" />
<input id="hdnCyProp" type="hidden" runat="server" />
<input id="hdnBusnDate" type="hidden" runat="server" />
<input id="hdnOprBrID" type="hidden" runat="server" />
<input id="hdnHdrUnqID" type="hidden" runat="server" value="1" />
<input id="hdnHdrKeyCtrl" type="hidden" runat="server" />
<input id="hdnHdrVal" type="hidden" runat="server" />
<input id="hdnUnqID" type="hidden" runat="server" />
<input id="hdnGenUnqID" type="hidden" runat="server" />
<input id="hdnInitSlNo" type="hidden" runat="server" />
<input id="hdnInsGrpSlNo" type="hidden" runat="server" />
<input id="hdnNewTxn" type="hidden" runat="server" />
<input id="hdnNewClk" type="hidden" runat="server" />
<input id="hdnFrstKeyFld" type="hidden" runat="server" />
<input id="hdnIsDescr" type="hidden" runat="server" />
<input id="hdnFindBtn" type="hidden" runat="server" />
<input id="HDNKeyFlds" type="hidden" runat="server" />
<input id="hdnUniqueKey" type="hidden" runat="server" />
<input id="hdnCompositeKey" type="hidden" runat="server" />
<input id="hdnComposite" type="hidden" runat="server" />
<input id="hdnShowPending" type="hidden" runat="server" />
<input id="hdnTmpVch" type="hidden" runat="server" />
<input id="hdnblnOpt" type="hidden" runat="server" />
<input id="hdnFLG" type="hidden" runat="server" />
<input id="HDNFLGAcct" type="hidden" runat="server" />
<input id="HDNIsCheqDetReq" type="hidden" runat="server" />
<input id="HDNIsDDNoReq" type="hidden" runat="server" />
<input id="hdnHidden" type="hidden" runat="server" />
<input id="hdnXMLString" type="hidden" runat="server" />
