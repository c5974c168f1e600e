<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UL_ReportPrinSch.aspx.vb" Inherits="WELNONO.UL_ReportPrinSch" %>
<%@ Register Assembly="Stubs" Namespace="Microsoft.Reporting.WebForms" TagPrefix="rsweb" %>
<!DOCTYPE html>
<html>
<head><title>WELNONO - Repayment Schedule</title></head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <rsweb:ReportViewer ID="ReportViewer1" runat="server" />
    </form>
</body>
</html>
