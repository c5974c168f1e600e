<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="login.aspx.vb" Inherits="WELNONO.login" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Login</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <table>
            <tr><td>Bank</td><td><tt:TTtext id="TXTBank" runat="server" ReadOnly="true" /></td></tr>
            <tr><td><asp:Label id="LTXTUserName" runat="server" Text="User Name" /></td><td><tt:TTtext id="TXTUserName" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTXTPassword" runat="server" Text="Password" /></td><td><tt:TTtext id="TXTPassword" runat="server" TextMode="Password" /></td></tr>
            <tr><td colspan="2"><asp:Label id="lblErrorMsg" runat="server" /></td></tr>
            <tr>
                <td colspan="2">
                    <asp:ImageButton id="ImageButton3" runat="server" AlternateText="Login" />
                    <asp:ImageButton id="ImageButton1" runat="server" AlternateText="Clear" />
                    <asp:ImageButton id="ImageButton2" runat="server" AlternateText="Help" />
                    <input id="ImgLogin" type="button" value="Login" runat="server" style="display:none" />
                </td>
            </tr>
        </table>
        <asp:Label id="lblVersion" runat="server" />
        <input id="HDN_VAL" type="hidden" runat="server" />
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
        <input id="HDNUsrBrwLang" type="hidden" runat="server" />
        <input id="LangHdn" type="hidden" runat="server" />
    </form>
</body>
</html>
