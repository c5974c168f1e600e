<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="PrdIntRateDetail.aspx.vb" Inherits="WELNONO.PrdIntRateDetail" ValidateRequest="false" %>
<%@ Register TagPrefix="uc" TagName="Grid" Src="~/GRID.ascx" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Interest Rate Slabs</title>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <input id="hdnxml" type="hidden" runat="server" />
        <input id="hdndt" type="hidden" runat="server" />
        <div>
            <asp:Label id="Label3" runat="server" Text="Type" /> <asp:DropDownList id="CBOTYPE" runat="server" />
        </div>
        <div id="divSlabs" style="display:none">
            <asp:CheckBox id="chkDur" runat="server" /> <asp:Label id="LblDurSlab" runat="server" Text="Duration slab" />
            <asp:DropDownList id="CBODurType" runat="server" Enabled="false" />
            <tt:TTtext id="TTxtDurLower" runat="server" /> <tt:TTtext id="TTxtDurUpper" runat="server" />
            <br />
            <asp:CheckBox id="chkAmt" runat="server" /> <asp:Label id="LblAmtSlab" runat="server" Text="Amount slab" />
            <asp:DropDownList id="CBOAmtType" runat="server" Enabled="false" />
            <tt:TTtext id="TTxtAmtLower" runat="server" /> <tt:TTtext id="TTxtAmtUpper" runat="server" />
            <br />
            <asp:CheckBox id="chkPer" runat="server" /> <asp:Label id="LblPerSlab" runat="server" Text="Percentage slab" />
            <asp:DropDownList id="CBOPerType" runat="server" Enabled="false" />
            <tt:TTtext id="TTxtPerLower" runat="server" /> <tt:TTtext id="TTxtPerUpper" runat="server" />
        </div>
        <div>
            ROI <tt:TTtext id="TTxtROI" runat="server" />
            Penal ROI <tt:TTtext id="TTxtPenalROI" runat="server" />
            Penalty <tt:TTtext id="TTxtPenalty" runat="server" />
            Expiry ROI <tt:TTtext id="TTxtExpiryROI" runat="server" />
            Pre-closure ROI <tt:TTtext id="TTxtPreClsROI" runat="server" />
        </div>
        <uc:Grid id="GRD" runat="server" />
        <input id="BTNCancel" type="button" value="Close" runat="server" onclick="window.close()" />
    </form>
</body>
</html>
