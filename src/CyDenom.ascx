<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="CyDenom.ascx.vb" Inherits="WELNONO.CyDenom" %>
<div id="divCSH" runat="server"></div>
<input id="HdnCyID" type="hidden" runat="server" />
<input id="HdnGetDenMode" type="hidden" runat="server" />
<input id="HdnDenXml" type="hidden" runat="server" />
<input id="HdnDenTot" type="hidden" runat="server" />
<input id="hdnGetDenomXML" type="hidden" runat="server" />
<input id="HdnDenomDet" type="hidden" runat="server" />
<input id="HdnGetDenTot" type="hidden" runat="server" />
<input id="HdnAmtDen" type="hidden" runat="server" />
<input id="HdnCshEx" type="hidden" runat="server" />
<input id="HdnGetResult" type="hidden" runat="server" />
