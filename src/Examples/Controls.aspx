<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Controls.aspx.vb" Inherits="WELNONO.Examples.Controls" ValidateRequest="false" %>
<%@ Register TagPrefix="uc1" TagName="CyDenom" Src="~/CyDenom.ascx" %>
<%@ Register TagPrefix="uc1" TagName="TTBusnOptions" Src="~/TTBusnOptions.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Example of the user controls</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <!-- Hosts the user controls that no page of the program hosts, each with a little data. -->
    <form id="Form1" method="post" runat="server">
        <h3>Currency-wise denominations (CyDenom)</h3>
        <uc1:CyDenom id="CyDenom1" runat="server" />
        Result: <asp:Label id="LblCyDenomResult" runat="server" />

        <h3>Settlement option, charges and legs (TTBusnOptions)</h3>
        <input id="HdnBOHostRef" type="hidden" runat="server" value="EXAMPLE" />
        <uc1:TTBusnOptions id="TTBusnOptions1" runat="server" />

        <p><input id="BtnPost" type="submit" value="Post back" /></p>
    </form>
</body>
</html>
