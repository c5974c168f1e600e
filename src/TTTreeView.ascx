<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="TTTreeView.ascx.vb" Inherits="WELNONO.TTTreeView" %>
<div id="TreeViewDiv" runat="server"></div>
<asp:Xml id="Xml1" runat="server" />
<div id="scriptDiv" runat="server"></div>
<input id="TreeXMLData" type="hidden" runat="server" />
<input id="SelectedMenuID" type="hidden" runat="server" />
