<%@ Page Language="vb" AutoEventWireup="false" ValidateRequest="false" CodeBehind="UL_QuerySelPage_View.aspx.vb" Inherits="WELNONO.UL_QuerySelPage_View" %>
<%@ Register TagPrefix="sel" Namespace="TTSelector" Assembly="WELNONO" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Query View</title>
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
        <h3><asp:Label id="LTXTPGCaption" runat="server" /> <span id="spAcronym"></span></h3>
        <div id="divKeyF" runat="server">
            <asp:Label id="LTXTCboBr" runat="server" Text="Branch" />
            <tt:TTtext id="TXTCboBr" runat="server" />
            <input id="TTFTXTCboBr" type="button" value="..." runat="server" onclick="FnQryVwPick('SAM_sSelBranch:', 'TXTCboBr')" />
            <asp:TextBox id="DTXTCboBr" runat="server" ReadOnly="true" />
            <asp:Label id="VTXTCboBr" runat="server" />
            <asp:Label id="VTXTBrId" runat="server" />
            <br />
            <asp:Label id="LTXTCboSel" runat="server" />
            <tt:TTtext id="TXTCboSel" runat="server" />
            <input id="TTFTXTCboSel" type="button" value="..." runat="server" onclick="FnQryVwPick('SAM_sSelQryVw', 'TXTCboSel'); return false;" />
            <asp:TextBox id="DTXTCboSel" runat="server" ReadOnly="true" />
            <asp:Label id="VTXTCboSel" runat="server" />
        </div>
        <div id="divDet" runat="server">
            <sel:TTSelector id="TTSFieldDtls" runat="server" />
            <asp:CheckBoxList id="cblColumnNames" runat="server" />
        </div>
        <asp:Label id="msgvalue" runat="server" />
        <asp:Label id="sbProcess" runat="server" />
        <asp:Label id="lblRecStatus" runat="server" />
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
        <input id="btnGHUHidden" type="button" runat="server" style="display:none" />
        <input id="btnHdnErrMsg" type="button" runat="server" style="display:none" />
        <input id="btnHdnView" type="button" runat="server" style="display:none" />
        <input id="btnQryVwPick" type="button" style="display:none" onclick="FnQryVwPicked()" />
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
        <input id="hdnLstDets" type="hidden" runat="server" />
        <input id="HdnInpTyp" type="hidden" runat="server" />
        <input id="HdnQry" type="hidden" runat="server" />
        <input id="HdnSelRow" type="hidden" runat="server" />
        <input id="HdnRslt" type="hidden" runat="server" />
        <input id="HdnDesc" type="hidden" runat="server" />
        <input id="HdnRsltSchma" type="hidden" runat="server" />
        <input id="HdnErrCnt" type="hidden" runat="server" />
        <input id="HdnPstBck" type="hidden" runat="server" />
        <input id="HDNOprBrID" type="hidden" runat="server" />
        <input id="HdnOperationId" type="hidden" runat="server" />
        <input id="HdnBusinessDate" type="hidden" runat="server" />
        <input id="HdnBranchId" type="hidden" runat="server" />
        <input id="HDNQryVUAcronym" type="hidden" runat="server" />
    </form>
    <script type="text/javascript">
        objTB.Build(document.getElementById('HdnScrType').value);
        document.getElementById('spAcronym').textContent = '(' + document.getElementById('HDNQryVUAcronym').value + ')';
    </script>
</body>
</html>
