<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TTMultiSelector.aspx.vb" Inherits="WELNONO.UI_TTMultiSelector" %>
<%@ Register TagPrefix="sel" Namespace="TTMultiSelector" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Select</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="lblHeading" runat="server" />
        <span id="NoRows" style="display:none">No records found</span>
        <sel:TTMultiSelector id="TTMultiSelector1" runat="server" />
        <input id="HdnPstBck" type="hidden" runat="server" />
        <input id="HdnHide" type="hidden" runat="server" />
        <input id="HdnBtnName" type="hidden" runat="server" />
        <input id="HdnErrMsgvalue" type="hidden" runat="server" />
        <input id="btnHdnErrMsg" type="button" runat="server" style="display:none" />
        <input id="HdnSelRow" type="hidden" runat="server" />
        <input id="HdnScrName" type="hidden" runat="server" />
        <input id="HdnView" type="hidden" runat="server" />
    </form>
    <script type="text/javascript">
        // No rows: the page says so.
        if (document.getElementById('HdnErrMsgvalue').value == '1') document.getElementById('NoRows').style.display = '';
    </script>
</body>
</html>
