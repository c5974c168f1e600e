<%@ Control Language="vb" AutoEventWireup="false" CodeBehind="GRID.ascx.vb" Inherits="WELNONO.Grid" %>
<table id="ColTable" runat="server"></table>
<div id="GridDiv" runat="server" style="OVERFLOW: auto">
    <table id="GridTable" runat="server"><tr><td></td></tr></table>
</div>
<table id="TotTable" runat="server"><tr id="trTotal" runat="server"><td></td></tr></table>
<table id="FooterTable" runat="server">
    <tr>
        <td>
            <input id="btnUpdate" type="button" value="Update" runat="server" disabled="disabled" />
            <input id="btnDelete" type="button" value="Delete" runat="server" disabled="disabled" />
            <input id="btnCancel" type="button" value="Cancel" runat="server" disabled="disabled" />
            <input id="BtnPrevious" type="button" value="Previous" runat="server" />
            <input id="BtnNext" type="button" value="Next" runat="server" />
            <asp:Label id="lblRecordCount" runat="server" />
        </td>
    </tr>
</table>
<input id="hdnXmlString" type="hidden" runat="server" />
<input id="hdnSelected" type="hidden" runat="server" />
<input id="hdnUniqueKey" type="hidden" runat="server" />
<input id="hdnHiddenCols" type="hidden" runat="server" />
<input id="hdnXmlId" type="hidden" runat="server" />
<input id="hdnRecNo" type="hidden" runat="server" />
<input id="hdnTotalColumns" type="hidden" runat="server" />
<input id="hdnDisplayFld" type="hidden" runat="server" />
<input id="hdnTotXML" type="hidden" runat="server" />
<input id="hdnBtnStatus" type="hidden" runat="server" />
<input id="hdnDelRec" type="hidden" runat="server" />
<input id="hdnIsStatReq" type="hidden" runat="server" />
<input id="hdnKeyFlds" type="hidden" runat="server" />
<input id="Hidden1" type="hidden" runat="server" />
<input id="hdnUniClmn" type="hidden" runat="server" />
<input id="hdnRecordCount" type="hidden" runat="server" />
<input id="hdnNavCnt" type="hidden" runat="server" />
<input id="hdnCompositeKey" type="hidden" runat="server" />
<input id="hdnColumns" type="hidden" runat="server" />
