<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Mainlogin.aspx.vb" Inherits="WELNONO.Mainlogin" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Directory Login</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <table>
            <tr><td><asp:Label id="LTXTUserName" runat="server" Text="User Name" /></td><td><tt:TTtext id="TXTUserName" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTXTPassword" runat="server" Text="Password" /></td><td><tt:TTtext id="TXTPassword" runat="server" TextMode="Password" /></td></tr>
            <tr><td colspan="2"><asp:Label id="lblErrorMsg" runat="server" /></td></tr>
            <tr>
                <td colspan="2">
                    <input id="ImgLogin" type="button" value="Login" runat="server" />
                    <asp:ImageButton id="ImageButton2" runat="server" AlternateText="Clear" />
                </td>
            </tr>
        </table>
        <asp:Label id="lblVersion" runat="server" />
        <input id="HdnScrType" type="hidden" runat="server" />
        <input id="btnToolHidden" type="button" runat="server" style="display:none" />
        <input id="HdnMenuID" type="hidden" runat="server" />
        <input id="HdnErrMsgTxt" type="hidden" runat="server" />
        <input id="HdnScreenID" type="hidden" runat="server" />
        <input id="ToolTxt" type="hidden" runat="server" />
        <input id="PrevToolTxt" type="hidden" runat="server" />
        <input id="btnHdnErrMsg" type="button" runat="server" style="display:none" />
        <input id="msgvalue" type="hidden" runat="server" />
        <input id="HdnStrTag" type="hidden" runat="server" />
        <input id="Hdnxml" type="hidden" runat="server" />
        <input id="hdndt" type="hidden" runat="server" />
    </form>
</body>
</html>
