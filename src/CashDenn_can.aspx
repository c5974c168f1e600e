<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="CashDenn_can.aspx.vb" Inherits="WELNONO.CashDenn_can" %>
<%@ Register TagPrefix="uc1" TagName="TTCashDenom" Src="TTCashDenom_can.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Cash Denomination</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="Panel1" runat="server">
            <uc1:TTCashDenom id="CashDenom1" runat="server" />
        </asp:Panel>
        <input id="hdnCD" type="hidden" runat="server" />
        <input id="HdnCyID" type="hidden" runat="server" />
        <input id="HdnAmt" type="hidden" runat="server" />
    </form>
    <script type="text/javascript">
        // The currency and the amount the popup was opened for (CashDenn_can.aspx?Cy=..&Amt=..).
        var query = new URLSearchParams(window.location.search);
        document.getElementById('HdnCyID').value = document.getElementById('LBLCyID').value = query.get('Cy') || '';
        document.getElementById('HdnAmt').value = document.getElementById('txtIPDenom').value = query.get('Amt') || '';
    </script>
</body>
</html>
