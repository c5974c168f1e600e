<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="TTMultiControl.ascx.vb" Inherits="WELNONO.TTMultiControl" %>
<table id="CtrlTable" runat="server" width="100%"></table>
<input id="HdnMultiCtrlXmlString" type="hidden" runat="server" />
