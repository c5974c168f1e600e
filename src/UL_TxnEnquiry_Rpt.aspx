<%@ Page Language="vb" AutoEventWireup="false" ValidateRequest="false" EnableEventValidation="false" CodeBehind="UL_TxnEnquiry_Rpt.aspx.vb" Inherits="WELNONO.UL_TxnEnquiry_Rpt" %>
<%@ Register TagPrefix="sel" Namespace="TTSelector" Assembly="WELNONO" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<%@ Register TagPrefix="td" Namespace="TTDateWeb.TTControl" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Transaction Enquiry</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <table>
            <tr>
                <td id="tdBankName" runat="server"></td>
                <td id="tdPrdDesc" runat="server"></td>
                <td><asp:Label id="LBLCmpName" runat="server" /></td>
                <td id="tdBusDt" runat="server"></td>
                <td id="tdMenuPath" runat="server"></td>
            </tr>
        </table>
        <asp:Xml id="Xml1" runat="server" />
        <asp:Xml id="Xml2" runat="server" />
        <input id="txtGetIt" type="text" runat="server" />
        <input id="btnGetIt" type="button" value="Go" runat="server" />
        <input id="BtnHome" type="button" value="Home" runat="server" onclick="window.location.href='/UL_HomePage.aspx'" />
        <input id="BtnLogout" type="button" value="Logout" runat="server" onclick="window.location.href='/UI_Logout.aspx'" />
        <input id="BtnExit" type="button" value="Exit" runat="server" onclick="window.open('/ExitConfirm.aspx')" />
        <input id="BtnHelp" type="button" value="Help" runat="server" onclick="window.open('/HelpShortcuts.aspx')" />
        <input id="BtnParent" type="button" value="Parent" runat="server" visible="false" />
        <input id="BtnClose" type="button" value="Close" runat="server" visible="false" />
        <input id="btnChildMnu" type="button" value="Child" runat="server" style="display:none" />
        <div id="divToolbar"></div>
        <h3><asp:Label id="LTXTPGCaption" runat="server" /></h3>
        <div id="divKeyF" runat="server">
            <table>
                <tr>
                    <td><asp:Label id="LCHKTdyTxn" runat="server" /></td>
                    <td><asp:CheckBox id="CHKTdyTxn" runat="server" /></td>
                    <td><asp:Label id="LTXTTranId" runat="server" /></td>
                    <td><tt:TTtext id="TXTTranId" runat="server" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LTXTBrId" runat="server" /></td>
                    <td><tt:TTtext id="TXTBrId" runat="server" /><input id="TTFTXTBrId" type="button" value="..." runat="server" />
                        <asp:TextBox id="DTXTBrId" runat="server" ReadOnly="true" /></td>
                    <td><asp:Label id="LTXTPrdId" runat="server" /></td>
                    <td><tt:TTtext id="TXTPrdId" runat="server" /><input id="TTFTXTPrdId" type="button" value="..." runat="server" />
                        <asp:TextBox id="DTXTPrdId" runat="server" ReadOnly="true" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LTXTAcctId" runat="server" /></td>
                    <td><tt:TTtext id="TXTAcctId" runat="server" /></td>
                    <td><asp:Label id="LCBOAccSta" runat="server" /></td>
                    <td><asp:DropDownList id="CBOAccSta" runat="server" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LTXTBO" runat="server" /></td>
                    <td><tt:TTtext id="TXTBO" runat="server" /><input id="TTFTXTBO" type="button" value="..." runat="server" />
                        <asp:TextBox id="DTXTBO" runat="server" ReadOnly="true" /></td>
                    <td><asp:Label id="LTXTSO" runat="server" /></td>
                    <td><tt:TTtext id="TXTSO" runat="server" /><input id="TTFTXTSO" type="button" value="..." runat="server" />
                        <asp:TextBox id="DTXTSO" runat="server" ReadOnly="true" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LCBOCrDr" runat="server" /></td>
                    <td><asp:DropDownList id="CBOCrDr" runat="server" /></td>
                    <td><asp:Label id="LCHKIBT" runat="server" /></td>
                    <td><asp:CheckBox id="CHKIBT" runat="server" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LTTDStrtDt_TEXT" runat="server" /></td>
                    <td><td:TTDateWeb id="TTDStrtDt" runat="server" /><asp:Label id="VTTDStrtDt_TEXT" runat="server" /></td>
                    <td><asp:Label id="LTTDEndDt_TEXT" runat="server" /></td>
                    <td><td:TTDateWeb id="TTDEndDt" runat="server" /><asp:Label id="VTTDEndDt_TEXT" runat="server" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LTTNLowAmt" runat="server" /></td>
                    <td><tt:TTtext id="TTNLowAmt" runat="server" TTTxtType="1" /></td>
                    <td><asp:Label id="LTTNUpAmt" runat="server" /></td>
                    <td><tt:TTtext id="TTNUpAmt" runat="server" TTTxtType="1" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LTXTEntBy" runat="server" /></td>
                    <td><tt:TTtext id="TXTEntBy" runat="server" /><input id="TTFTXTEntBy" type="button" value="..." runat="server" />
                        <asp:TextBox id="DTXTEntBy" runat="server" ReadOnly="true" /></td>
                    <td><asp:Label id="LTXTAuthBy" runat="server" /></td>
                    <td><tt:TTtext id="TXTAuthBy" runat="server" /><input id="TTFTXTAuthBy" type="button" value="..." runat="server" />
                        <asp:TextBox id="DTXTAuthBy" runat="server" ReadOnly="true" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LCHKDelTxns" runat="server" /></td>
                    <td><asp:CheckBox id="CHKDelTxns" runat="server" /></td>
                    <td><asp:Label id="LCHKUnauthTxns" runat="server" /></td>
                    <td><asp:CheckBox id="CHKUnauthTxns" runat="server" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LCBOInstType" runat="server" /></td>
                    <td><asp:DropDownList id="CBOInstType" runat="server" /></td>
                    <td><asp:Label id="LTXTInstId" runat="server" /></td>
                    <td><tt:TTtext id="TXTInstId" runat="server" /></td>
                </tr>
                <tr>
                    <td><asp:Label id="LCBOLedger" runat="server" /></td>
                    <td><asp:DropDownList id="CBOLedger" runat="server" /></td>
                </tr>
            </table>
        </div>
        <div id="divDet" runat="server">
            <asp:Label id="lblQryResHead" runat="server" />
            <sel:TTSelector id="TTSFieldDtls" runat="server" />
        </div>
        <asp:Label id="msgvalue" runat="server" />
        <asp:Label id="sbProcess" runat="server" />
        <table>
            <tr>
                <td id="sbUsrPnl" runat="server"></td>
                <td id="sbDatePnl" runat="server"></td>
                <td id="sbOprTag" runat="server"></td>
                <td id="sbRecStatus" runat="server"></td>
                <td id="sbRecModifiedStatus" runat="server"></td>
                <td id="sbModifiedBy" runat="server"></td>
                <td id="sbModifiedDate" runat="server"></td>
            </tr>
        </table>
        <input id="btnToolHidden" type="button" runat="server" style="display:none" />
        <input id="btnHidden" type="button" runat="server" style="display:none" />
        <input id="btnHdnErrMsg" type="button" runat="server" style="display:none" />
        <input id="ToolTxt" type="hidden" runat="server" />
        <input id="PrevToolTxt" type="hidden" runat="server" />
        <input id="HDNCommon" type="hidden" runat="server" />
        <input id="HdnPageQryStrVal" type="hidden" runat="server" />
        <input id="HdnScrType" type="hidden" runat="server" />
        <input id="HdnErrMsgvalue" type="hidden" runat="server" />
        <input id="HdnErrMsgTxt" type="hidden" runat="server" />
        <input id="HdnMenuID" type="hidden" runat="server" />
        <input id="HdnScreenID" type="hidden" runat="server" />
        <input id="Hdnxml" type="hidden" runat="server" />
        <input id="hdndt" type="hidden" runat="server" />
        <input id="HdnStrTag" type="hidden" runat="server" />
        <input id="HDN_HDU_PK_ID" type="hidden" runat="server" />
        <input id="HdnDynTlBrChange" type="hidden" runat="server" />
        <input id="HDN_URL" type="hidden" runat="server" value="Rpt\TxnEnquiry.aspx" />
        <input id="HDNDisableAll" type="hidden" runat="server" />
        <input id="HdnDSet" type="hidden" runat="server" />
        <input id="Hidden1" type="hidden" runat="server" />
    </form>
    <script type="text/javascript">
        objTB.Build(document.getElementById('HdnScrType').value);
    </script>
</body>
</html>
