<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="PrdConfig.aspx.vb" Inherits="WELNONO.PrdConfig" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head>
    <title>WELNONO - Product Configuration</title>
    <script type="text/javascript" src="/Scripts/jquery.js"></script>
    <script type="text/javascript" src="/Scripts/jquery-ui.js"></script>
    <script type="text/javascript" src="/Scripts/Common.js"></script>
    <script type="text/javascript">$(FnPrdLoad);</script>
</head>
<body>
    <form id="Form1" method="post" enctype="multipart/form-data" runat="server">
        <table>
            <tr>
                <td id="tdBankName" runat="server"></td>
                <td id="tdPrdDesc" runat="server"></td>
                <td><asp:Label id="LBLCmpName" runat="server" /></td>
                <td id="tdBusDt" runat="server"></td>
                <td id="tdMenuPath" runat="server"></td>
            </tr>
        </table>
        <input id="HdnMenuID" type="hidden" runat="server" />
        <input id="HdnScreenID" type="hidden" runat="server" />
        <input id="HdnPageQryStrVal" type="hidden" runat="server" />
        <h3>Product Configuration</h3>
        <div>
            <input id="btnPrdNew" type="button" value="New" onclick="FnPrdNew()" />
            <input id="btnPrdClear" type="button" value="Clear" onclick="FnPrdClear()" />
            <input id="btnPrdSave" type="button" value="Save" onclick="FnPrdSave()" />
            <input id="btnPrdSaved" type="button" value="Saved" onclick="FnPrdList('PrdConfigGetAll', 'caller=Modify')" />
            <input id="btnPrdSend" type="button" value="Send for Approval" onclick="FnPrdSend()" />
            <input id="btnPrdPending" type="button" value="Pending Approval" onclick="FnPrdList('GetPrdXmlFor', 'Purpose=Approve')" />
            <input id="btnPrdApprove" type="button" value="Approve" onclick="FnPrdApprove()" />
            <input id="btnPrdProducts" type="button" value="Products" onclick="FnPrdList('GetPrdXmlFor', 'Purpose=Approved')" />
            <input id="btnPrdApproveMod" type="button" value="Approve Modification" onclick="FnPrdApproveMod()" />
            <input id="btnPrdExport" type="button" value="Export to Excel" onclick="FnPrdExport()" />
        </div>
        <div>
            <input id="ExcelImport" type="file" runat="server" />
            <input id="excImport" type="button" value="Import from Excel" runat="server" />
            <input id="IrDetExcel" type="file" runat="server" />
            <input id="btnImportIR" type="button" value="Import Interest Rates" onclick="FnPrdImportIR()" />
        </div>
        <div id="divPrdList"></div>
        <div id="Excel-dialog-form" title="Import from Excel">The workbook is being imported.</div>
        <fieldset><legend>General</legend>
            <label>Product name <tt:TTtext id="TTPrdName" runat="server" /></label>
            <label>Short description <tt:TTtext id="TTPrdSDesc" runat="server" /></label>
            <label>Description <tt:TTtext id="TTPrdDesc" runat="server" /></label>
            <label>Category <asp:DropDownList id="DDLPrdCat" runat="server" onchange="FnPrdFetchDefault()" /></label>
            <label>Product id <tt:TTtext id="TTPrdId" runat="server" /></label>
            <label>Currency <asp:DropDownList id="DDLPrdCurn" runat="server" /></label>
            <label>Transaction sequence <asp:DropDownList id="DDLTxnSeq" runat="server" /></label>
            <label>Interest calculation required <asp:CheckBox id="CHKIcr" runat="server" /></label>
            <label>Bank <asp:DropDownList id="DDlBnkName" runat="server" /></label>
        </fieldset>
        <fieldset><legend>Interest parameters</legend>
            <input type="button" value="Parameters" onclick="window.open('/IntParam.aspx', 'IntParam')" />
            <label>Interest deviation <asp:CheckBox id="CHKIdr" runat="server" /></label>
            <label>Minimum spread <tt:TTtext id="TTMinIntSpread" runat="server" /></label>
            <label>Maximum spread <tt:TTtext id="TTMaxIntSpread" runat="server" /></label>
            <label>Minimum interest due <asp:CheckBox id="CHKMinIntReq" runat="server" /></label>
            <label>Minimum interest due day <tt:TTtext id="TTMinIntDay" runat="server" /></label>
            <label>Loan on deposit <tt:TTtext id="TTLodid" runat="server" /></label>
            <label>Rate type <asp:DropDownList id="DDLIntRt" runat="server" /></label>
            <label>Override <asp:CheckBox id="CHKIntRtOvrRide" runat="server" /></label>
            <label>Calculation type <asp:DropDownList id="DDLIntCalType" runat="server" /></label>
            <label>Override <asp:CheckBox id="CHKIntCalTypeOvrRide" runat="server" /></label>
            <label>Discounted rate <asp:CheckBox id="CHKDisRate" runat="server" /></label>
            <label>Compounding frequency <asp:DropDownList id="DDLCompFeq" runat="server" /></label>
            <label>Override <asp:CheckBox id="CHKComFeqOvrRide" runat="server" /></label>
            <label>Compounding frequency type <asp:DropDownList id="DDLCompFeqType" runat="server" /></label>
            <label>Override <asp:CheckBox id="CHKCompFeqTypeOvrRide" runat="server" /></label>
            <label>Payment frequency <asp:DropDownList id="DDLIntPayFeq" runat="server" /></label>
            <label>Override <asp:CheckBox id="CHKIntPayFeqOvrRide" runat="server" /></label>
            <label>Payment frequency type <asp:DropDownList id="DDLIntPqyFeqType" runat="server" /></label>
            <label>Override <asp:CheckBox id="CHKIntPayFeqTypeOvrRide" runat="server" /></label>
            <label>Days a year <asp:DropDownList id="DDLIntPrdType" runat="server" /></label>
            <label>Application method <asp:DropDownList id="DDLIntAppMed" runat="server" /></label>
            <label>Repayment method <asp:DropDownList id="DDLRePayMed" runat="server" /></label>
            <label>Accrual frequency <asp:DropDownList id="DDLIntAccFeq" runat="server" /></label>
        </fieldset>
        <fieldset><legend>Tenure</legend>
            <label>Default days <tt:TTtext id="TTDefTenDays" runat="server" /></label>
            <label>Default months <tt:TTtext id="TTDefTenMon" runat="server" /></label>
            <label>Default years <tt:TTtext id="TTDefTenYear" runat="server" /></label>
            <label>Changeable per account <asp:CheckBox id="CHKAccLvlChag" runat="server" /></label>
            <label>Minimum days <tt:TTtext id="TTMinPerDay" runat="server" /></label>
            <label>Minimum months <tt:TTtext id="TTMinPerMon" runat="server" /></label>
            <label>Minimum years <tt:TTtext id="TTMinPerYear" runat="server" /></label>
            <label>Maximum days <tt:TTtext id="TTMaxPerDay" runat="server" /></label>
            <label>Maximum months <tt:TTtext id="TTMaxPerMon" runat="server" /></label>
            <label>Maximum years <tt:TTtext id="TTMaxPerYear" runat="server" /></label>
        </fieldset>
        <fieldset><legend>Special features</legend>
            <label>Overdraft allowed <asp:CheckBox id="CHKOvrDrfAlo" runat="server" /></label>
            <label>Withdrawals <tt:TTtext id="TTNoOfWithdra" runat="server" /></label>
            <label>Minimum balance <asp:CheckBox id="CHKMinBalReq" runat="server" /></label>
            <label>Minimum balance amount <tt:TTtext id="TTMinBalAmt" runat="server" /></label>
            <label>Monthly balance <asp:CheckBox id="CHKMonBalReq" runat="server" /></label>
            <label>Start of month days <tt:TTtext id="TTStartMonDays" runat="server" /></label>
            <label>Overdue grace period <asp:CheckBox id="CHKOvrDGrcPerd" runat="server" /></label>
            <label>Deposit receipt <asp:CheckBox id="CHKDepRepReq" runat="server" /></label>
            <label>Pre-closure deviation <tt:TTtext id="TTPreCloseDev" runat="server" /></label>
            <label>Renewal <asp:CheckBox id="CHKReNewReq" runat="server" /></label>
            <label>Renewals <tt:TTtext id="TTNoOfRenew" runat="server" /></label>
            <label>Overdue interest period <tt:TTtext id="TTOvrDueIntAlwPerd" runat="server" /></label>
            <label>Deposit product for loans <tt:TTtext id="TTDepPrdId" runat="server" /></label>
        </fieldset>
        <fieldset><legend>General ledger link</legend>
            <label>Operation <asp:DropDownList id="OpnType" runat="server" /></label>
            <label>GL head <tt:TTtext id="GLHead" runat="server" /></label>
            <label>GL head name <tt:TTtext id="GLHeadName" runat="server" /></label>
            <input type="button" value="Add" onclick="FnPrdAddRow('GeneralLedgerLink')" />
            <table id="tblGLH">
                <tr><th>OprType</th><th>GLHead</th><th>GLHeadName</th></tr>
                <asp:Repeater id="DRGLH" runat="server"><ItemTemplate><tr><td data-f="OprType"><%# Eval("OprType") %></td><td data-f="GLHead"><%# Eval("GLHead") %></td><td data-f="GLHeadName"><%# Eval("GLHeadName") %></td></tr></ItemTemplate></asp:Repeater>
            </table>
        </fieldset>
        <fieldset><legend>Interest rate details</legend>
            <label>Effective date <asp:TextBox id="TTDIntEffDate" runat="server" /></label>
            <label>Type <asp:DropDownList id="DDLIntTyp" runat="server" /></label>
            <label>Duration slab <asp:DropDownList id="DDLDurSlabType" runat="server" /></label>
            <label>From <tt:TTtext id="TTIntDurSlabLowDay" runat="server" /></label>
            <label>To <tt:TTtext id="TTIntDurSlabUpDay" runat="server" /></label>
            <label>Amount slab <asp:DropDownList id="DDLAmtSlabType" runat="server" /></label>
            <label>From <tt:TTtext id="TTIntAmtSlabLow" runat="server" /></label>
            <label>To <tt:TTtext id="TTIntAmtSlabUp" runat="server" /></label>
            <label>Percent slab <asp:DropDownList id="DDLPerSlabType" runat="server" /></label>
            <label>From <tt:TTtext id="TTPerSlabLow" runat="server" /></label>
            <label>To <tt:TTtext id="TTPerSlabUp" runat="server" /></label>
            <label>ROI <tt:TTtext id="TTROI" runat="server" /></label>
            <label>Penal ROI <tt:TTtext id="TTPenalROI" runat="server" /></label>
            <label>Penalty <tt:TTtext id="TTPenalty" runat="server" /></label>
            <label>Expiry ROI <tt:TTtext id="TTExpROI" runat="server" /></label>
            <label>Pre-closure ROI <tt:TTtext id="TTPreClosROI" runat="server" /></label>
            <input type="button" value="Slabs" onclick="FnPrdSlabs()" />
            <input type="button" value="Add" onclick="FnPrdAddRow('InterestRateDetails')" />
            <table id="tblIRD">
                <tr><th>EffDate</th><th>Type</th><th>DurSlabType</th><th>DurSlabLower</th><th>DurSlabUpper</th><th>AmtSlabType</th><th>AmtSlabLower</th><th>AmtSlabUpper</th><th>AmtPercentSlabType</th><th>AmtPercentSlabLower</th><th>AmtPercentSlabUpper</th><th>ROI</th><th>PenalROI</th><th>Penalty</th><th>ExpiryROI</th><th>PreClsROI</th></tr>
                <asp:Repeater id="DRIRD" runat="server"><ItemTemplate><tr><td data-f="EffDate"><%# Eval("EffDate") %></td><td data-f="Type"><%# Eval("Type") %></td><td data-f="DurSlabType"><%# Eval("DurSlabType") %></td><td data-f="DurSlabLower"><%# Eval("DurSlabLower") %></td><td data-f="DurSlabUpper"><%# Eval("DurSlabUpper") %></td><td data-f="AmtSlabType"><%# Eval("AmtSlabType") %></td><td data-f="AmtSlabLower"><%# Eval("AmtSlabLower") %></td><td data-f="AmtSlabUpper"><%# Eval("AmtSlabUpper") %></td><td data-f="AmtPercentSlabType"><%# Eval("AmtPercentSlabType") %></td><td data-f="AmtPercentSlabLower"><%# Eval("AmtPercentSlabLower") %></td><td data-f="AmtPercentSlabUpper"><%# Eval("AmtPercentSlabUpper") %></td><td data-f="ROI"><%# Eval("ROI") %></td><td data-f="PenalROI"><%# Eval("PenalROI") %></td><td data-f="Penalty"><%# Eval("Penalty") %></td><td data-f="ExpiryROI"><%# Eval("ExpiryROI") %></td><td data-f="PreClsROI"><%# Eval("PreClsROI") %></td></tr></ItemTemplate></asp:Repeater>
            </table>
        </fieldset>
        <fieldset><legend>Charges</legend>
            <label>Operation <asp:DropDownList id="DDLOprName" runat="server" /></label>
            <label>Charge <asp:DropDownList id="DDLChrgId" runat="server" /></label>
            <label>Type <asp:DropDownList id="DDLChrgType" runat="server" /></label>
            <label>Amount <tt:TTtext id="TTChrgAmt" runat="server" /></label>
            <label>Percent <tt:TTtext id="TTChrgPer" runat="server" /></label>
            <label>Effective date <asp:TextBox id="TTDChrgEffDate" runat="server" /></label>
            <asp:DropDownList id="DDLSlbTyp" runat="server" />
            <asp:DropDownList id="DDLAmtSlbTyp" runat="server" />
            <asp:DropDownList id="DDLApplAccts" runat="server" />
            <asp:DropDownList id="DDLcalculnField" runat="server" />
            <asp:DropDownList id="DDLCrgMth" runat="server" />
            <asp:DropDownList id="DDLClnMth" runat="server" />
            <input type="button" value="Add" onclick="FnPrdAddRow('ChargeDetails')" />
            <table id="tblCD">
                <tr><th>OprName</th><th>ChrgId</th><th>ChrgType</th><th>ChrgAmt</th><th>ChrgPer</th><th>EffDate</th></tr>
                <asp:Repeater id="DRCD" runat="server"><ItemTemplate><tr><td data-f="OprName"><%# Eval("OprName") %></td><td data-f="ChrgId"><%# Eval("ChrgId") %></td><td data-f="ChrgType"><%# Eval("ChrgType") %></td><td data-f="ChrgAmt"><%# Eval("ChrgAmt") %></td><td data-f="ChrgPer"><%# Eval("ChrgPer") %></td><td data-f="EffDate"><%# Eval("EffDate") %></td></tr></ItemTemplate></asp:Repeater>
            </table>
        </fieldset>
        <fieldset><legend>Special rates</legend>
            <label>Special rate <asp:DropDownList id="SRName" runat="server" /></label>
            <label>Deviation <asp:DropDownList id="DDLSRDevType" runat="server" /></label>
            <label>Percent <tt:TTtext id="SRDevPercen" runat="server" /></label>
            <label>Effective date <asp:TextBox id="TTDSREffDate" runat="server" /></label>
            <input type="button" value="Add" onclick="FnPrdAddRow('SpecialRate')" />
            <table id="tblSR">
                <tr><th>SRName</th><th>SRDevType</th><th>SRDevPercen</th><th>EffDate</th></tr>
                <asp:Repeater id="DRSR" runat="server"><ItemTemplate><tr><td data-f="SRName"><%# Eval("SRName") %></td><td data-f="SRDevType"><%# Eval("SRDevType") %></td><td data-f="SRDevPercen"><%# Eval("SRDevPercen") %></td><td data-f="EffDate"><%# Eval("EffDate") %></td></tr></ItemTemplate></asp:Repeater>
            </table>
        </fieldset>
        <asp:Label id="msgvalue" runat="server" />
        <table>
            <tr>
                <td id="sbUsrPnl" runat="server"></td>
                <td id="sbDatePnl" runat="server"></td>
            </tr>
        </table>
    </form>
</body>
</html>
