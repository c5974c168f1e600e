<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ExitConfirm.aspx.vb" Inherits="WELNONO.UI_ExitConfirm" %>
<!DOCTYPE html>
<html>
<head><title>WELNONO - Exit</title></head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="LblShowmsg" runat="server" Text="Do you want to exit WELNONO?" />
    </form>
</body>
</html>
