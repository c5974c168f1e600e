<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="DsTTSelector.aspx.vb" Inherits="WELNONO.UI_DsTTSelector" %>
<%@ Register TagPrefix="sel" Namespace="TTSelector" Assembly="WELNONO" %>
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
        <sel:TTSelector id="TTSelector1" runat="server" />
        <asp:Button id="Button1" runat="server" Text="Close" OnClientClick="window.close(); return false;" />
        <input id="but" type="button" value="Cancel" runat="server" onclick="window.close()" />
        <input id="HdnPstBck" type="hidden" runat="server" />
        <input id="HdnHide" type="hidden" runat="server" />
        <input id="HdnBtnName" type="hidden" runat="server" />
        <input id="HdnErrMsgvalue" type="hidden" runat="server" />
        <input id="btnHdnErrMsg" type="button" runat="server" style="display:none" />
        <input id="HdnSelRow" type="hidden" runat="server" />
        <input id="HdnScrName" type="hidden" runat="server" />

    </form>
    <script type="text/javascript">
        // No rows: the page says so.
        if (document.getElementById('HdnErrMsgvalue').value == '1') document.getElementById('NoRows').style.display = '';
    </script>
</body>
</html>
