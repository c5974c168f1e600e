<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UI_Logout.aspx.vb" Inherits="WELNONO.UI_Logout" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Logout</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
    </form>
</body>
</html>
