<%@ Page Language="vb" AutoEventWireup="false" Inherits="TTErrMsgPage" %>
<!DOCTYPE html>
<html>
<head><title>WELNONO - Error</title></head>
<body>
    <form id="Form1" runat="server">
        <asp:Label id="lblErrMsg" runat="server" />
    </form>
</body>
</html>
