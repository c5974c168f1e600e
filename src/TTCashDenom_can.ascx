<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="TTCashDenom_can.ascx.vb" Inherits="WELNONO.TTCashDenom_can" %>
<input id="HdnCyID" type="hidden" runat="server" />
