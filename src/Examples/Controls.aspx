<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="Controls.aspx.vb" Inherits="WELNONO.Examples.Controls" ValidateRequest="false" %>
<%@ Register TagPrefix="uc1" TagName="CyDenom" Src="~/CyDenom.ascx" %>
<%@ Register TagPrefix="uc1" TagName="Grid" Src="~/GRID.ascx" %>
<%@ Register TagPrefix="uc1" TagName="TTAssignValue" Src="~/TTAssignValue.ascx" %>
<%@ Register TagPrefix="uc1" TagName="TTMultiControl" Src="~/TTMultiControl.ascx" %>
<%@ Register TagPrefix="uc1" TagName="TTTreeView" Src="~/TTTreeView.ascx" %>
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
        <p style="margin-top: 40px">Result: <asp:Label id="LblCyDenomResult" runat="server" /></p>

        <h3>Grid (GRID)</h3>
        <script type="text/xml" id="xmlGrid"><Rows><Row><ACCTID>SB0001</ACCTID><NAME>Asha Rao</NAME><BAL>1500.00</BAL></Row><Row><ACCTID>SB0002</ACCTID><NAME>Ravi Kumar</NAME><BAL>250.50</BAL></Row><Row><ACCTID>CA0001</ACCTID><NAME>Mehta Traders</NAME><BAL>9000.00</BAL></Row></Rows></script>
        <uc1:Grid id="Grid1" runat="server" />
        Grid XML: <asp:Label id="LblGridXml" runat="server" /><br />
        Deleted rows: <asp:Label id="LblGridDeleted" runat="server" />

        <h3>Assign values (TTAssignValue)</h3>
        <uc1:TTAssignValue id="AssignValue1" runat="server" />
        Applicable: <asp:Label id="LblApplicable" runat="server" /><br />
        Available: <asp:Label id="LblAvailable" runat="server" />

        <h3>Controls built from XML (TTMultiControl)</h3>
        <uc1:TTMultiControl id="MultiCtrl1" runat="server" />
        Values: <asp:Label id="LblMultiValues" runat="server" />

        <h3>Tree (TTTreeView)</h3>
        <uc1:TTTreeView id="Tree1" runat="server" />
        Selected: <asp:Label id="LblTreeSelected" runat="server" />

        <h3>Settlement option, charges and legs (TTBusnOptions)</h3>
        <input id="HdnBOHostRef" type="hidden" runat="server" value="EXAMPLE" />
        <uc1:TTBusnOptions id="TTBusnOptions1" runat="server" />

        <p><input id="BtnPost" type="submit" value="Post back" /></p>
    </form>
</body>
</html>
