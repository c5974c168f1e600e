<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="TTCashDenom.ascx.vb" Inherits="WELNONO.TTCashDenom" %>
<input id="HdnCyID" type="hidden" runat="server" />
