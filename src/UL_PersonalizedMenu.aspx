<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UL_PersonalizedMenu.aspx.vb" Inherits="WELNONO.UL_PersonalizedMenu" %>
<!DOCTYPE html>
<html>
<head><title>WELNONO - Menu Name</title></head>
<body>
    <form id="Form1" method="post" runat="server">
        <table>
            <tr><td><asp:Label id="lblMenu" runat="server" Text="Menu" /></td><td><asp:Label id="lblMenuID" runat="server" /></td></tr>
            <tr><td><asp:Label id="lblMenuNameCaption" runat="server" Text="Menu Name" /></td><td><asp:Label id="lblMenuName" runat="server" /></td></tr>
            <tr><td><asp:Label id="lblUserMenu" runat="server" Text="Your Name" /></td><td><asp:TextBox id="txtDet" runat="server" /></td></tr>
        </table>
        <input id="BtnOk" type="button" value="OK" runat="server" />
        <input id="BtnDelete" type="button" value="Delete" runat="server" />
    </form>
</body>
</html>
