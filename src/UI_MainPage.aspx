<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UI_MainPage.aspx.vb" Inherits="WELNONO.UI_MainPage" %>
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
        <asp:Label id="LTXTPGCaption" runat="server" Text="Main Menu" />
        <asp:Xml id="Xml1" runat="server" TransformSource="Menu.xsl" />
        <input type="button" value="Rename" onclick="window.open('UL_PersonalizedMenu.aspx', 'PersonalMenu', 'width=400,height=240')" />
        <input id="txtGetIt" name="txtGetIt" type="text" />
        <input id="btnGetIt" type="button" value="Go" runat="server" />
        <input id="BtnHome" type="button" value="Home" runat="server" onclick="window.location.href='/UL_HomePage.aspx'" />
        <input id="BtnLogout" type="button" value="Logout" runat="server" onclick="window.location.href='/UI_Logout.aspx'" />
        <input id="BtnExit" type="button" value="Exit" runat="server" onclick="window.open('/ExitConfirm.aspx')" />
        <input id="BtnHelp" type="button" value="Help" runat="server" onclick="window.open('/HelpShortcuts.aspx')" />
        <table>
            <tr>
                <td id="sbUsrPnl" runat="server"></td>
                <td id="sbDatePnl" runat="server"></td>
                <td id="sbTimePnl" runat="server"></td>
                <td id="tdMenuPath" runat="server"></td>
            </tr>
        </table>
        <asp:Label id="msgvalue" runat="server" />
        <input id="hdnMenuXML" type="hidden" runat="server" />
        <input id="hdnNpa" type="hidden" runat="server" />
        <input id="HdnPageQryStrVal" type="hidden" runat="server" />
        <input id="HdnScreenID" type="button" runat="server" style="display:none" />
        <input id="HdnMenuID" type="button" runat="server" style="display:none" />
    </form>
</body>
</html>
