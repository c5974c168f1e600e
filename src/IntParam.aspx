<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="IntParam.aspx.vb" Inherits="WELNONO.IntParam" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Interest Parameters</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="Label1" runat="server" Text="Interest Parameters" />
        <table>
            <tr><td><asp:Label id="LCBOIRT" runat="server" Text="Rate type" /></td><td><select id="CBOIRT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOICT" runat="server" Text="Calculation type" /></td><td><select id="CBOICT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOICOMPF" runat="server" Text="Compounding frequency" /></td><td><select id="CBOICOMPF" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOCOMPFT" runat="server" Text="Compounding frequency type" /></td><td><select id="CBOCOMPFT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOICF" runat="server" Text="Calculation frequency" /></td><td><select id="CBOICF" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOICFT" runat="server" Text="Calculation frequency type" /></td><td><select id="CBOICFT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOPDCT" runat="server" Text="Product days" /></td><td><select id="CBOPDCT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOIRF" runat="server" Text="Repayment frequency" /></td><td><select id="CBOIRF" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBORFT" runat="server" Text="Repayment frequency type" /></td><td><select id="CBORFT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOIRPT" runat="server" Text="Repayment type" /></td><td><select id="CBOIRPT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOICAPF" runat="server" Text="Capitalisation frequency" /></td><td><select id="CBOICAPF" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOCAPFT" runat="server" Text="Capitalisation frequency type" /></td><td><select id="CBOCAPFT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOIAF" runat="server" Text="Accrual frequency" /></td><td><select id="CBOIAF" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOAFT" runat="server" Text="Accrual frequency type" /></td><td><select id="CBOAFT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOIUT" runat="server" Text="Application method" /></td><td><select id="CBOIUT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBOIDF" runat="server" Text="Demand frequency" /></td><td><select id="CBOIDF" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LCBODFT" runat="server" Text="Demand frequency type" /></td><td><select id="CBODFT" runat="server"></select></td></tr>
            <tr><td><asp:Label id="LTXTPRDDAYS" runat="server" Text="Product days" /></td><td><tt:TTtext id="TXTPRDDAYS" runat="server" /></td></tr>
        </table>
        <asp:Label id="LAllowOverride" runat="server" />
        <asp:Label id="msgvalue" runat="server" />
    </form>
</body>
</html>
