<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UL_IRTool_Add.aspx.vb" Inherits="WELNONO.UL_IRTool_Add" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<%@ Register TagPrefix="dt" Namespace="TTDateWeb.TTControl" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Interest Rate Tool</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <table>
            <tr><td><asp:Label id="LTTCPrnAmt" runat="server" Text="Principal" /></td><td><tt:TTtext id="TTCPrnAmt" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTTNROI" runat="server" Text="Rate of interest" /></td><td><tt:TTtext id="TTNROI" runat="server" /> <asp:Label id="VTTNROI" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTTDFromDate_TEXT" runat="server" Text="From" /></td><td><dt:TTDateWeb id="TTDFromDate" runat="server" /> <asp:Label id="VTTDFrmDate_TEXT" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTTDToDate_TEXT" runat="server" Text="To" /></td><td><dt:TTDateWeb id="TTDToDate" runat="server" /> <asp:Label id="VTTDToDate_TEXT" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTTRBLPeriod" runat="server" Text="Period" /></td><td><asp:DropDownList id="CBOIntrPeriod" runat="server" /></td></tr>
            <tr><td><asp:Label id="LBTNInterest" runat="server" Text="Interest" /></td><td><asp:Label id="LTTCAmount" runat="server" Text="Amount" /> <tt:TTtext id="TTCAmount" runat="server" /> <asp:Label id="VTTCAmount" runat="server" /></td></tr>
        </table>
        <input id="HDNSimple" type="hidden" runat="server" />
        <input id="HDNTotalSI" type="hidden" runat="server" />
        <input id="HDNCompound" type="hidden" runat="server" />
        <input id="HDNPeriod" type="hidden" runat="server" />
        <input id="HDNFrmDt" type="hidden" runat="server" />
        <input id="HDNToDt" type="hidden" runat="server" />
        <input id="hdnGrdRecStatus" type="hidden" runat="server" />
        <input id="hdndt" type="hidden" runat="server" />
    </form>
</body>
</html>
