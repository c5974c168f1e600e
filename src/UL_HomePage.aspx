<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UI_HomePage.aspx.vb" Inherits="WELNONO.UL_HomePage" EnableEventValidation="false" ValidateRequest="false" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO</title>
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
            </tr>
        </table>
        <asp:Label id="LTXTPGCaption" runat="server" Text="Home" />
        <span id="LblUp" runat="server"></span>
        <table>
            <tr>
                <td><asp:Label id="lbl_Roles" runat="server" Text="Role" /></td>
                <td><asp:DropDownList id="CMBRoles" runat="server" /></td>
                <td><input id="BtnLogin" type="submit" value="Change Role" runat="server" /></td>
                <td><asp:Label id="Label1" runat="server" Text="Language" /></td>
                <td><asp:DropDownList id="LNSel" runat="server" /></td>
                <td><input id="Submit3" type="button" value="Change" runat="server" /></td>
            </tr>
        </table>
        <marquee><asp:Label id="LBLMarquee" runat="server" /></marquee>
        <div id="modules"></div>
        <input id="txtGetIt" name="txtGetIt" type="text" />
        <input id="btnGetIt" type="button" value="Go" runat="server" />
        <input id="BtnChgPassword" type="button" value="Change Password" runat="server" onclick="window.showModalDialog('/UI_ChangePassword.aspx')" />
        <input id="BtnLogout" type="button" value="Logout" runat="server" onclick="window.location.href='/UI_Logout.aspx'" />
        <input id="BtnExit" type="button" value="Exit" runat="server" onclick="window.open('/ExitConfirm.aspx')" />
        <input id="BtnHelp" type="button" value="Help" runat="server" onclick="window.open('/HelpShortcuts.aspx')" />
        <table>
            <tr>
                <td id="sbUsrPnl" runat="server"></td>
                <td id="sbDatePnl" runat="server"></td>
                <td id="sbTimePnl" runat="server"></td>
                <td id="LangID" runat="server"></td>
                <td id="tdMenuPath" runat="server"></td>
            </tr>
        </table>
        Last login: <asp:Label id="LTXTLstLgn" runat="server" />
        <span id="LblPWD" runat="server"></span>
        <asp:Label id="msgvalue" runat="server" />
        <asp:Label id="lblXMLFile" runat="server" />
        <asp:Label id="lbl_currlan" runat="server" />
        <asp:Label id="dspcurrlang" runat="server" />
        <input id="hdnMenuXML" type="hidden" runat="server" />
        <input id="HdnPageQryStrVal" type="hidden" runat="server" />
        <input id="HdnScreenID" type="button" runat="server" style="display:none" />
        <input id="HdnMenuID" type="button" runat="server" style="display:none" />
        <input id="btn1" type="button" runat="server" style="display:none" />
    </form>
    <script type="text/javascript">
        // The modules of the role (hdnMenuXML: menubar/menu rows), each opening its menu page.
        var menus = new DOMParser().parseFromString(document.getElementById('hdnMenuXML').value || '<menubar/>', 'text/xml').getElementsByTagName('menu');
        for (var i = 0; i < menus.length; i++) {
            var link = document.createElement('a');
            link.href = 'UI_MainPage.aspx?MID=' + encodeURIComponent(menus[i].getElementsByTagName('MnuID')[0].textContent);
            link.textContent = menus[i].getElementsByTagName('MnuName')[0].textContent;
            document.getElementById('modules').appendChild(link);
        }
    </script>
</body>
</html>
