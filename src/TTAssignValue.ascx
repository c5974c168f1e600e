<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="TTAssignValue.ascx.vb" Inherits="WELNONO.TTAssignValue" %>
<div id="SourceString" runat="server"></div>
