<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UI_ChangePassword.aspx.vb" Inherits="WELNONO.UI_ChangePassword" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Change Password</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="Label1" runat="server" Text="Change Password" />
        <table>
            <tr><td><asp:Label id="UsrCaption" runat="server" /><asp:Label id="LtxtUsrName" runat="server" Text="User Name" /></td><td><tt:TTtext id="txtUsrName" runat="server" /><asp:Label id="UserName" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTXTOldPwd" runat="server" Text="Old Password" /></td><td><tt:TTtext id="TXTOldPwd" runat="server" TextMode="Password" /></td></tr>
            <tr><td><asp:Label id="LTXTNewPwd" runat="server" Text="New Password" /></td><td><tt:TTtext id="TXTNewPwd" runat="server" TextMode="Password" /></td></tr>
            <tr><td><asp:Label id="LTXTCnfPwd" runat="server" Text="Confirm Password" /></td><td><tt:TTtext id="TXTCnfPwd" runat="server" TextMode="Password" /></td></tr>
            <tr><td colspan="2"><asp:Label id="lblErrorMsg" runat="server" /></td></tr>
            <tr><td colspan="2"><input id="BtnSubmit" type="button" value="Submit" runat="server" /></td></tr>
        </table>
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
        <input id="HDN_HDU_PK_ID" type="hidden" runat="server" />
    </form>
</body>
</html>
