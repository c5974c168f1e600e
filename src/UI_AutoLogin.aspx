<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UI_AutoLogin.aspx.vb" Inherits="WELNONO.UI_AutoLogin" %>
<!DOCTYPE html>
<html>
<head><title>WELNONO - Auto Login</title></head>
<body>
    <form id="Form1" method="post" runat="server">
        <input id="f_fendetec_User_Id" type="hidden" runat="server" />
        <input id="brid" type="hidden" runat="server" />
        <input id="HdnMenuId" type="hidden" runat="server" />
        <input id="company" type="hidden" runat="server" />
    </form>
</body>
</html>
