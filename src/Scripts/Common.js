// Client functions that the pages' server code calls.

// Sends the whole window (not only a frame) to url.
function FnLinkUp(url) {
    window.top.location.href = url;
}

// Called when the session has timed out.
function FnSessionEnded() {
    alert('Your session has ended. Please log in again.');
    FnLinkUp('/UI_login.aspx');
}

function CloseMe() {
    window.close();
}

// After logout: back to the login page.
function RedirectToIPM() {
    FnLinkUp('/UI_login.aspx');
}

// Opens url in a new window named strName; strPass 'Username' passes the user name typed on this
// page (TXTUserName) to it as UName.
function WinOpen(url, strFeatures, strName, strTitle, strPass) {
    if (strPass == 'Username') {
        url += '?UName=' + encodeURIComponent(document.getElementById('TXTUserName').value);
    }
    window.open(url, strName);
}

// Opens the home page in its own window, or here when the browser blocks the window.
function fnOpenHomePage(url) {
    if (!window.open(url, 'WELNONOHome')) window.location.href = url;
}

function fnHideWindow() {
    window.close();
}

// Browsers no longer have modal dialogs: the page opens in a new window instead.
if (!window.showModalDialog) {
    window.showModalDialog = function (url) {
        return window.open(url, '_blank', 'width=400,height=320');
    };
}

// Opens a screen in a new window with its menu, screen, path and rights.
function FnNewWindow(url, strKeys, strMnuId, strMnuName, strRights, strTitle, strParam, strHelp, strScrId, strMnuPath, strType) {
    window.open(url + '?ACR=' + strRights + '&MID=' + strMnuId + '&SCR=' + strScrId + '&MPT=' + encodeURIComponent(strMnuPath), strMnuId);
}

// Called when a pick list has loaded: the window that opened it stops waiting.
function fnOnOpenerProcessEnd() {
    if (window.opener && !window.opener.closed) window.opener.document.body.style.cursor = 'default';
}

// Returns the clicked row of a pick list (or its only row) to the window that opened it: its
// values, joined by '|', go to the opener's control named in HdnRtnCtrl, and the opener's button
// named in HdnBtnName is clicked.
function Grid_SelText(gridId, evt) {
    var row = evt && evt.target ? evt.target.closest('tr') : null;
    if (!row || row.rowIndex == 0) row = document.getElementById(gridId).rows[1];
    var values = [];
    for (var i = 0; i < row.cells.length; i++) values.push(row.cells[i].textContent);
    FnReturnToOpener(values.join('|'));
}

// Returns the checked rows of a multiple pick list, one value list per row joined by ';'.
function MultiSel_Return(gridId, rtnControl) {
    var rows = document.getElementById(gridId).rows, picked = [];
    for (var r = 1; r < rows.length; r++) {
        if (!rows[r].cells[0].firstChild.checked) continue;
        var values = [];
        for (var i = 1; i < rows[r].cells.length; i++) values.push(rows[r].cells[i].textContent);
        picked.push(values.join('|'));
    }
    document.getElementById('HdnSelRow').value = picked.join(';');
    FnReturnToOpener(picked.join(';'), rtnControl);
}

function FnReturnToOpener(value, rtnControl) {
    window.returnValue = value;
    var rtn = rtnControl || (document.getElementById('HdnRtnCtrl') || {}).value;
    var btn = (document.getElementById('HdnBtnName') || {}).value;
    if (window.opener && !window.opener.closed) {
        if (rtn && window.opener.document.getElementById(rtn)) window.opener.document.getElementById(rtn).value = value;
        if (btn && window.opener.document.getElementById(btn)) window.opener.document.getElementById(btn).click();
    }
    window.close();
}

// Screen framework: the toolbar, the message display and the page hooks the screens' server code
// calls.
// The toolbar: one button per letter of the screen's access rights (HdnStrTag) and Cancel (Z).
// A button puts its letter in ToolTxt and posts back through btnToolHidden.
var objTB = {
    names: { N: 'Add', M: 'Modify', D: 'Delete', V: 'View', A: 'Approve', R: 'Reject', F: 'Draft', G: 'Get Draft',
             U: 'Unauthorised', H: 'History', C: 'Confirm', L: 'Clear', P: 'Print', E: 'Execute', Z: 'Cancel' },
    Build: function (strScrType) {
        var bar = document.getElementById('divToolbar');
        if (!bar) {
            bar = document.createElement('div');
            bar.id = 'divToolbar';
            document.forms[0].insertBefore(bar, document.forms[0].firstChild);
        }
        bar.innerHTML = '';
        var rights = ((document.getElementById('HdnStrTag') || {}).value || '') + 'Z';
        for (var i = 0; i < rights.length; i++) {
            var letter = rights.charAt(i);
            if (!objTB.names[letter] || document.getElementById('tb' + letter)) continue;
            var btn = document.createElement('input');
            btn.type = 'button';
            btn.id = 'tb' + letter;
            btn.value = objTB.names[letter];
            btn.onclick = (function (l) { return function () { FnToolbarClick(l); }; })(letter);
            bar.appendChild(btn);
        }
    },
    fnChangeTBBtn: function (strScrType) {
        objTB.Build(strScrType);
    }
};

function FnToolbarClick(letter) {
    document.getElementById('PrevToolTxt').value = document.getElementById('ToolTxt').value;
    document.getElementById('ToolTxt').value = letter;
    document.getElementById('btnToolHidden').click();
}

// Shows the messages of the ERRMSG XML in the page's msgvalue label (an alert where there is
// none). A yes/no message asks, and posts the answer (HdnErrMsgvalue Y or N) through btnHdnErrMsg.
function FnDispMsg(strXml, a, b, strBtnType, strTitle, blnModal, strDefFocus, strDefEvent) {
    var doc = new DOMParser().parseFromString(strXml, 'text/xml');
    var texts = [];
    var nodes = doc.documentElement ? doc.documentElement.children : [];
    for (var i = 0; i < nodes.length; i++) {
        var value = nodes[i].getElementsByTagName('MSGVALUE')[0];
        if (value && value.textContent) texts.push(value.textContent);
    }
    var text = texts.join('\n');
    if (strBtnType == 'yesno') {
        document.getElementById('HdnErrMsgvalue').value = confirm(text) ? 'Y' : 'N';
        document.getElementById('btnHdnErrMsg').click();
        return;
    }
    var label = document.getElementById('msgvalue');
    if (label) label.textContent = text;
    else if (text) alert(text);
}

// After a toolbar action that ended with a process message: the toolbar again.
function FnAfterTBaction(strScrType) {
    objTB.Build(strScrType);
}

// The server has answered: the page stops waiting.
function fnOnProcessEnd() {
    document.body.style.cursor = 'default';
}

// Screens with transaction approval set it up here; the screens of this program have none.
function FnLoadTxnApprl() {
}

// The screen's tasks and control settings that the OM asks for.
function FnExecuteTasks(strTask) {
}

function FnTaskGroupsProp(strCtlId, strEnable, strVisible, strReadOnly, strRowHide, strClear) {
    var ctl = document.getElementById(strCtlId);
    if (!ctl) return;
    if (strEnable) ctl.disabled = strEnable != 'y';
    if (strVisible) ctl.style.display = strVisible == 'y' ? '' : 'none';
    if (strReadOnly) ctl.readOnly = strReadOnly == 'y';
    if (strClear == 'y') ctl.value = '';
}

// A row of a screen's result list was clicked: its values, joined by '|', go to HdnSelRow.
function FnTTSelRowClick(gridId, evt) {
    var row = evt && evt.target ? evt.target.closest('tr') : null;
    if (!row || row.rowIndex == 0) return;
    var values = [];
    for (var i = 0; i < row.cells.length; i++) values.push(row.cells[i].textContent);
    document.getElementById('HdnSelRow').value = values.join('|');
}

// Query view: picks a branch (SAM_sSelBranch, by the text typed) or a query (SAM_sSelQryVw) from a
// pick list; the picked row comes back through HdnSelRow and btnQryVwPick.
var strQryVwPickCtl;
function FnQryVwPick(strVN, strCtl) {
    strQryVwPickCtl = strCtl;
    if (strVN.charAt(strVN.length - 1) == ':') strVN += document.getElementById(strCtl).value;
    window.open('/TTSelector.aspx?VN=' + encodeURIComponent(strVN) + '&RTN=HdnSelRow&BTN=btnQryVwPick', 'QryVwPick', 'width=500,height=400');
}

function FnQryVwPicked() {
    var values = document.getElementById('HdnSelRow').value.split('|');
    document.getElementById(strQryVwPickCtl).value = values[0];
    document.getElementById('D' + strQryVwPickCtl).value = values[1] || '';
    if (strQryVwPickCtl == 'TXTCboSel') {
        document.getElementById('HdnInpTyp').value = values[2] || '';
        document.getElementById('HdnQry').value = values[3] || '';
    }
}

// Product configuration (PrdConfig.aspx): the fields of each part of the product XML, by attribute,
// and the tables of its lists with their add-row fields.
var PrdSections = {
    General: [['prdName', 'TTPrdName'], ['PrdShrtDesc', 'TTPrdSDesc'], ['PrdDesc', 'TTPrdDesc'], ['PrdCtgy', 'DDLPrdCat'], ['PrdId', 'TTPrdId'], ['PrdCurrency', 'DDLPrdCurn'], ['TranSeq', 'DDLTxnSeq'], ['IntCalReq', 'CHKIcr'], ['BnkName', 'DDlBnkName']],
    InterestParameter: [['IsIntDev', 'CHKIdr'], ['MinIntSpread', 'TTMinIntSpread'], ['MaxIntSpread', 'TTMaxIntSpread'], ['IsReqMinIntDue', 'CHKMinIntReq'], ['MinIntDueDay', 'TTMinIntDay'], ['LoanOnDep', 'TTLodid'], ['IntRateType', 'DDLIntRt'], ['IntRateTypeOvrRide', 'CHKIntRtOvrRide'], ['IntCalType', 'DDLIntCalType'], ['IntCalTypeOvrRide', 'CHKIntCalTypeOvrRide'], ['DisRate', 'CHKDisRate'], ['CompFreq', 'DDLCompFeq'], ['CompFreqOvrRide', 'CHKComFeqOvrRide'], ['CompFreqType', 'DDLCompFeqType'], ['CompFreqTypeOvrRide', 'CHKCompFeqTypeOvrRide'], ['IntPayFreq', 'DDLIntPayFeq'], ['IntPayFreqOvrRide', 'CHKIntPayFeqOvrRide'], ['IntPayFreqType', 'DDLIntPqyFeqType'], ['IntPayFreqTypeOvrRide', 'CHKIntPayFeqTypeOvrRide'], ['IntProdType', 'DDLIntPrdType'], ['IntAppMet', 'DDLIntAppMed'], ['RepayPay', 'DDLRePayMed'], ['IntAccFreq', 'DDLIntAccFeq']],
    TenureInformation: [['DefTenureDays', 'TTDefTenDays'], ['DefTenureMon', 'TTDefTenMon'], ['DefTenYear', 'TTDefTenYear'], ['Accntlevelchangeable', 'CHKAccLvlChag'], ['MinimumPeriodDays', 'TTMinPerDay'], ['MinimumPeriodMonths', 'TTMinPerMon'], ['MinimumPeriodYears', 'TTMinPerYear'], ['MaximumPeriodDays', 'TTMaxPerDay'], ['MaximumPeriodMonths', 'TTMaxPerMon'], ['MaximumPeriodYears', 'TTMaxPerYear']],
    SpecialFeatures: [['IsOverDraftAllowed', 'CHKOvrDrfAlo'], ['NoOfWithDrawl', 'TTNoOfWithdra'], ['IsMinBalMainReq', 'CHKMinBalReq'], ['MinBalAmt', 'TTMinBalAmt'], ['MonBalReq', 'CHKMonBalReq'], ['StartMonDays', 'TTStartMonDays'], ['OverDueGracePer', 'CHKOvrDGrcPerd'], ['DepRecReq', 'CHKDepRepReq'], ['PreClosureDev', 'TTPreCloseDev'], ['RenewalReq', 'CHKReNewReq'], ['NoOfRenewal', 'TTNoOfRenew'], ['OverDueAllowPer', 'TTOvrDueIntAlwPerd'], ['DepPrdIdforLOD', 'TTDepPrdId']]
};
var PrdLists = {
    GeneralLedgerLink: ['tblGLH', [['OprType', 'OpnType'], ['GLHead', 'GLHead'], ['GLHeadName', 'GLHeadName']]],
    InterestRateDetails: ['tblIRD', [['EffDate', 'TTDIntEffDate'], ['Type', 'DDLIntTyp'], ['DurSlabType', 'DDLDurSlabType'], ['DurSlabLower', 'TTIntDurSlabLowDay'], ['DurSlabUpper', 'TTIntDurSlabUpDay'], ['AmtSlabType', 'DDLAmtSlabType'], ['AmtSlabLower', 'TTIntAmtSlabLow'], ['AmtSlabUpper', 'TTIntAmtSlabUp'], ['AmtPercentSlabType', 'DDLPerSlabType'], ['AmtPercentSlabLower', 'TTPerSlabLow'], ['AmtPercentSlabUpper', 'TTPerSlabUp'], ['ROI', 'TTROI'], ['PenalROI', 'TTPenalROI'], ['Penalty', 'TTPenalty'], ['ExpiryROI', 'TTExpROI'], ['PreClsROI', 'TTPreClosROI']]],
    ChargeDetails: ['tblCD', [['OprName', 'DDLOprName'], ['ChrgId', 'DDLChrgId'], ['ChrgType', 'DDLChrgType'], ['ChrgAmt', 'TTChrgAmt'], ['ChrgPer', 'TTChrgPer'], ['EffDate', 'TTDChrgEffDate']]],
    SpecialRate: ['tblSR', [['SRName', 'SRName'], ['SRDevType', 'DDLSRDevType'], ['SRDevPercen', 'SRDevPercen'], ['EffDate', 'TTDSREffDate']]]
};

// The product XML of the page: one element per part, one per row of each list (an empty one when
// the list has none, so that every part is there).
function FnPrdXml() {
    var doc = document.implementation.createDocument('', 'PrdConfig', null);
    var name, i, r, el;
    for (name in PrdSections) {
        el = doc.createElement(name);
        for (i = 0; i < PrdSections[name].length; i++) el.setAttribute(PrdSections[name][i][0], FnPrdValue(PrdSections[name][i][1]));
        doc.documentElement.appendChild(el);
    }
    for (name in PrdLists) {
        var fields = PrdLists[name][1], rows = document.getElementById(PrdLists[name][0]).rows;
        for (r = 1; r < Math.max(rows.length, 2); r++) {
            el = doc.createElement(name);
            for (i = 0; i < fields.length; i++) el.setAttribute(fields[i][0], r < rows.length ? rows[r].cells[i].textContent : '');
            doc.documentElement.appendChild(el);
        }
    }
    return new XMLSerializer().serializeToString(doc);
}

function FnPrdValue(id) {
    var el = document.getElementById(id);
    if (el.type == 'checkbox') return el.checked ? 'True' : 'False';
    return el.value;
}

// Adds a row of the list from its fields.
function FnPrdAddRow(name) {
    var fields = PrdLists[name][1], row = document.getElementById(PrdLists[name][0]).insertRow(-1);
    for (var i = 0; i < fields.length; i++) {
        var cell = row.insertCell(-1);
        cell.setAttribute('data-f', fields[i][0]);
        cell.textContent = FnPrdValue(fields[i][1]);
    }
}

// Calls a method of WSPrdConfig.asmx with form fields and hands its text to done.
function FnPrdCall(method, fields, done) {
    var xhr = new XMLHttpRequest();
    xhr.open('POST', '/WSPrdConfig.asmx/' + method);
    xhr.setRequestHeader('Content-Type', 'application/x-www-form-urlencoded');
    xhr.onload = function () {
        var text = xhr.responseXML && xhr.responseXML.documentElement ? xhr.responseXML.documentElement.textContent : xhr.responseText;
        done(xhr.status == 200 ? text : 'Error: ' + xhr.status);
    };
    var body = [];
    for (var key in fields) body.push(key + '=' + encodeURIComponent(fields[key]));
    xhr.send(body.join('&'));
}

function FnPrdUser() {
    return document.getElementById('sbUsrPnl').textContent.split('[')[0];
}

function FnPrdMsg(text) {
    document.getElementById('msgvalue').textContent = text;
}

// The configuration picked from a list (id:caller:created by:created on), kept over the postback.
function FnPrdPick() {
    return (sessionStorage.getItem('prdPick') || '').split(':');
}

// Runs when the page is ready, before the page's own startup scripts.
function FnPrdLoad() {
    $('#Excel-dialog-form').dialog({ autoOpen: false, modal: true });
    var post = __doPostBack;
    __doPostBack = function (target, arg) {
        if (target == 'Radio1') sessionStorage.setItem('prdPick', arg);
        if (target == 'excImportOK') sessionStorage.setItem('prdPick', arg + ':Modify');
        if (target == 'clearFields') sessionStorage.removeItem('prdPick');
        post(target, arg);
    };
    var pick = FnPrdPick();
    if (pick[0]) FnPrdMsg('Configuration ' + pick[0] + (pick[1] ? ' (' + pick[1] + ')' : ''));
}

function FnPrdNew() {
    sessionStorage.removeItem('prdPick');
    FnPrdCall('GetPrdID', { purpose: 'PRDID' }, function (id) { document.getElementById('TTPrdId').value = id; });
}

function FnPrdClear() {
    __doPostBack('clearFields', '');
}

function FnPrdFetchDefault() {
    sessionStorage.removeItem('prdPick');
    __doPostBack('FetchDefault', document.getElementById('DDLPrdCat').value);
}

// Saves a new configuration, or the one picked to modify.
function FnPrdSave() {
    var pick = FnPrdPick();
    if (pick[1] == 'Modify') {
        FnPrdCall('PrdConfigModSave', { strXML: FnPrdXml(), user: FnPrdUser(), id: pick[0] }, function (r) { FnPrdMsg(r ? 'Configuration ' + r + ' saved' : 'Not saved'); });
    } else {
        FnPrdCall('PrdConfigSave', { strXML: FnPrdXml(), user: FnPrdUser() }, function (r) { FnPrdMsg(r || 'Configuration saved'); });
    }
}

function FnPrdSend() {
    var pick = FnPrdPick();
    FnPrdCall('SndForAprov', { strXML: FnPrdXml(), user: FnPrdUser(), id: pick[1] == 'Modify' ? pick[0] : '', Purpose: 'PRDID' }, function (r) {
        FnPrdMsg(r || 'Sent for approval');
        sessionStorage.removeItem('prdPick');
    });
}

function FnPrdList(method, arg) {
    var fields = {};
    fields[arg.split('=')[0]] = arg.split('=')[1];
    FnPrdCall(method, fields, function (r) { document.getElementById('divPrdList').innerHTML = r; });
}

function FnPrdToday() {
    var d = new Date();
    return ('0' + d.getDate()).slice(-2) + '/' + ('0' + (d.getMonth() + 1)).slice(-2) + '/' + d.getFullYear();
}

// Approves the configuration picked from those pending approval: its product is created.
function FnPrdApprove() {
    var pick = FnPrdPick();
    if (pick[1] != 'Approve') { FnPrdMsg('Pick a configuration pending approval'); return; }
    FnPrdCall('ApprovePrdConfig', { strXML: FnPrdXml(), CrtdBy: pick[2], CrtdDt: pick[3], ApprvdBy: FnPrdUser(), ApprvdDt: FnPrdToday(), id: pick[0] }, function (r) {
        FnPrdMsg(r.indexOf('Error') == 0 ? r : 'Product ' + r + ' created');
        sessionStorage.removeItem('prdPick');
    });
}

// Approves the modification of a product picked from the products.
function FnPrdApproveMod() {
    var pick = FnPrdPick();
    if (pick[1] != 'Approved') { FnPrdMsg('Pick a product'); return; }
    FnPrdCall('ProductApprove', { strXML: FnPrdXml(), user: FnPrdUser(), id: pick[0] }, function (r) { FnPrdMsg(r ? 'Product modified' : 'Not modified'); });
}

// Downloads the configuration as a workbook.
function FnPrdExport() {
    FnPrdPost('/PrdConfigExcel.ashx', 'fileName', FnPrdXml(), '');
}

// Opens the interest-rate slab popup with the screen's interest-rate rows (none: "").
function FnPrdSlabs() {
    var xml = '';
    if (document.getElementById('tblIRD').rows.length > 1) {
        var rows = new DOMParser().parseFromString(FnPrdXml(), 'text/xml').getElementsByTagName('InterestRateDetails');
        for (var i = 0; i < rows.length; i++) xml += new XMLSerializer().serializeToString(rows[i]);
        xml = '<NewDataSet>' + xml + '</NewDataSet>';
    }
    FnPrdPost('/PrdIntRateDetail.aspx', 'sendxml', xml, 'PrdIntRateDetail');
}

// Posts one field to a page, into the window named target (none: this one).
function FnPrdPost(action, name, value, target) {
    var form = document.createElement('form');
    form.method = 'post';
    form.action = action;
    form.target = target;
    var field = document.createElement('input');
    field.type = 'hidden';
    field.name = name;
    field.value = value;
    form.appendChild(field);
    document.body.appendChild(form);
    form.submit();
    document.body.removeChild(form);
}

function FnPrdImportIR() {
    __doPostBack('btnImportIRDetl', encodeURIComponent(FnPrdXml()));
}

// Interest-rate slab popup (PrdIntRateDetail.aspx): with no slab yet, shows the slab choices.
function fnshow() {
    document.getElementById('divSlabs').style.display = '';
}

// Interest parameter popup (IntParam.aspx): puts the cursor on the first list.
function FnLoad() {
    document.getElementById('CBOIRT').focus();
}

// Cash denominations (CashDenn.aspx, CashDenn_can.aspx and the CyDenom control).

// A denomination box: on focus its text is selected and a 0 is cleared; left empty it is 0 again.
function fnDnOnFocus(ctl, evt) {
    ctl.select();
}

function fnIfoClear(ctl, evt) {
    if (ctl.value == '0') ctl.value = '';
}

function fnDnOnLostFocus(ctl, evt) {
    if (ctl.value == '') ctl.value = '0';
}

// Only digits go into a denomination box.
function funcDnkeypress(row, count, evt) {
    if (!/[0-9]/.test(String.fromCharCode(evt.which || evt.keyCode))) evt.preventDefault();
}

// Enter moves on to the next box, as Tab does.
function funcDnkeydown(ctl, count, evt) {
    if (evt.keyCode != 13) return;
    evt.preventDefault();
    var boxes = document.querySelectorAll('#DenomTableN input[type=text]');
    for (var i = 0; i < boxes.length; i++) {
        if (boxes[i].tabIndex == ctl.tabIndex + 1) boxes[i].focus();
    }
}

// Amount of each row (count x value) and the totals; Den. Amt is received less issued, or issued
// less received for a debit (hdnCD 'D').
function CalcDnTotal(evt) {
    var rows = document.getElementById('DenomTableN').rows, tot = { R: [0, 0], I: [0, 0] };
    for (var i = 0; i < rows.length; i++) {
        var value = parseFloat(rows[i].cells[0].getAttribute('value'));
        [['R', 'DR', 'R'], ['I', 'DI', 'T']].forEach(function (c) {
            var box = document.getElementById(c[1] + i);
            if (!box) return;
            var count = parseInt(box.value, 10) || 0;
            document.getElementById(c[2] + i).textContent = count * value;
            tot[c[0]][0] += count;
            tot[c[0]][1] += count * value;
        });
    }
    document.getElementById('txtTotRCnt').textContent = tot.R[0];
    document.getElementById('txtTotRAmt').textContent = tot.R[1];
    document.getElementById('txtTotICnt').textContent = tot.I[0];
    document.getElementById('txtTotIAmt').textContent = tot.I[1];
    var debit = (document.getElementById('hdnCD') || {}).value == 'D';
    document.getElementById('txtTotAmt').value = Math.round((debit ? tot.I[1] - tot.R[1] : tot.R[1] - tot.I[1]) * 100) / 100;
}

// OK: the counts as XML (one ITEM a denomination with a count) and Den. Amt go back to the
// window that opened the popup (fnDenomReturn), and the popup closes.
function BuildDnXMLString() {
    var rows = document.getElementById('DenomTableN').rows, xml = '<Denomination>';
    for (var i = 0; i < rows.length; i++) {
        var issued = document.getElementById('DI' + i);
        var r = parseInt(document.getElementById('DR' + i).value, 10) || 0, n = issued ? parseInt(issued.value, 10) || 0 : 0;
        if (r + n == 0) continue;
        xml += "<ITEM DenomID='" + rows[i].cells[0].id + "' DenomVal='" + rows[i].cells[0].getAttribute('value') +
            "' Received='" + r + "' Issued='" + n + "' />";
    }
    xml += '</Denomination>';
    var total = document.getElementById('txtTotAmt').value;
    window.returnValue = xml;
    if (window.opener && !window.opener.closed && window.opener.fnDenomReturn) window.opener.fnDenomReturn(xml, total);
    window.close();
}

function fnDnClose(evt) {
    window.close();
}

// The Denomination button of a CyDenom row: opens the popup for the row's currency and amount;
// fnDenomReturn puts what it returns into the row and the control's hidden fields. Nothing opens
// in view mode (HdnGetDenMode 'V').
function fnCallDenom(txtCy, txtAmt, txtDenAmt, hdnMode, hdnGetDenTot, hdnGetDenomXML, hdnDenXml, hdnDenTot, hdnDenomDet, hdnAmtDen, hdnCshEx) {
    if (hdnMode.value == 'V') return;
    window.fnDenomReturn = function (xml, total) {
        txtDenAmt.value = total;
        hdnGetDenomXML.value = xml;
        hdnGetDenTot.value = total;
        // Amount and DenAmt of every row, as numbers, so the server can compare them.
        var det = '<DenomDet>', table = txtCy.closest('table');
        for (var i = 0; table.querySelector('#txtCy' + i); i++) {
            det += "<ITEMDET CyID='" + table.querySelector('#txtCy' + i).value + "' Amount='" + (parseFloat(table.querySelector('#txtAmt' + i).value) || 0) +
                "' DenAmt='" + (parseFloat(table.querySelector('#txtDenAmt' + i).value) || 0) + "' />";
        }
        hdnAmtDen.value = hdnDenomDet.value = det + '</DenomDet>';
    };
    window.open('/CashDenn.aspx?Cy=' + encodeURIComponent(txtCy.value) + '&Amt=' + encodeURIComponent(txtAmt.value), 'CashDenn', 'width=420,height=520');
}

// The text of s, escaped for XML.
function fnXmlText(s) {
    return String(s).replace(/&/g, '&amp;').replace(/</g, '&lt;').replace(/>/g, '&gt;').replace(/"/g, '&quot;').replace(/'/g, '&apos;');
}

// The grid control (GRID.ascx). Browsers no longer bind a table to an XML data island (dataSrc,
// dataFld), so on load the grid's body row is repeated here for each record of its XML, each
// field (a child element or attribute of the record) in the cell bound to it: the
// grid's hidden XML (GetGridXml), or at first the island named by dataSrc (a
// <script type="text/xml"> element).
window.addEventListener('load', function () {
    document.querySelectorAll('table.FGTABLE').forEach(function (table) {
        fnBindGrid(table.id.replace(/_GridTable$/, ''));
    });
});

function fnBindGrid(id) {
    var hdn = document.getElementById(id + '_hdnXmlString'), table = document.getElementById(id + '_GridTable');
    var island = document.getElementById(document.getElementById(id + '_hdnXmlId').value);
    if (!hdn.value && island) hdn.value = island.textContent.trim();
    var body = table.tBodies[0];
    if (!table.gridRow) table.gridRow = body.rows[0];
    while (body.rows.length) body.deleteRow(0);
    var records = hdn.value ? new DOMParser().parseFromString(hdn.value, 'text/xml').documentElement.children : [];
    var totals = {};
    for (var r = 0; r < records.length; r++) {
        var row = table.gridRow.cloneNode(true);
        row.querySelectorAll('[datafld]').forEach(function (span) {
            var field = span.getAttribute('datafld'), value = '';
            for (var c = 0; c < records[r].children.length; c++) {
                if (records[r].children[c].localName.toLowerCase() == field.toLowerCase()) value = records[r].children[c].textContent;
            }
            if (records[r].hasAttribute(field)) value = records[r].getAttribute(field);
            span.textContent = value;
            totals[field] = (totals[field] || 0) + (parseFloat(value) || 0);
        });
        body.appendChild(row);
    }
    document.getElementById(id + '_hdnRecordCount').value = records.length;
    document.getElementById(id + '_hdnTotalColumns').value.split(',').forEach(function (field) {
        var span = document.getElementById(id + '_' + field);
        if (span) span.textContent = totals[field] || 0;
    });
}

// The row button of a grid: selects its row and opens the Update/Delete/Cancel buttons.
function selectGridRow(id) {
    var row = window.event.target.closest('tr');
    cancelGridRow(id);
    document.getElementById(id + '_hdnRecNo').value = row.sectionRowIndex;
    row.style.backgroundColor = '#ffe4b5';
    fnGridEditMode(id, true);
}

// Deletes the selected row: its record leaves the grid's XML and is added to the deleted rows
// (GetDelRows).
function deleteGridRow(id) {
    var hdn = document.getElementById(id + '_hdnXmlString'), recNo = document.getElementById(id + '_hdnRecNo').value;
    if (recNo === '') return;
    var doc = new DOMParser().parseFromString(hdn.value, 'text/xml'), record = doc.documentElement.children[recNo];
    document.getElementById(id + '_hdnDelRec').value += new XMLSerializer().serializeToString(record);
    doc.documentElement.removeChild(record);
    hdn.value = new XMLSerializer().serializeToString(doc);
    cancelGridRow(id);
    fnBindGrid(id);
}

// Update: the screen fields that the grid's key fields ('control id:field', joined by ',') and
// display fields (control ids, each bound to a field by the grid's control list) name are
// written into the selected row.
function updateGridRow(id) {
    var hdn = document.getElementById(id + '_hdnXmlString'), recNo = document.getElementById(id + '_hdnRecNo').value;
    if (recNo === '') return;
    var doc = new DOMParser().parseFromString(hdn.value, 'text/xml'), record = doc.documentElement.children[recNo];
    var bound = fnGridCtrlFields(id), pairs = [];
    document.getElementById(id + '_hdnKeyFlds').value.split(',').forEach(function (key) { pairs.push(key.split(':')); });
    document.getElementById(id + '_hdnDisplayFld').value.split(',').forEach(function (ctl) { pairs.push([ctl, bound[ctl]]); });
    pairs.forEach(function (pair) {
        var ctl = document.getElementById(pair[0]);
        if (!ctl || !pair[1]) return;
        var el = record.getElementsByTagName(pair[1])[0];
        if (el) el.textContent = ctl.value;
        else record.setAttribute(pair[1], ctl.value);
    });
    hdn.value = new XMLSerializer().serializeToString(doc);
    cancelGridRow(id);
    if (document.getElementById(id + '_GridTable').ctrlList) gridLoad(id);
    else fnBindGrid(id);
}

// Disables (blnDisable true) or enables the grid: the buttons that select its rows.
function FnEnableGridTbl(id, blnDisable) {
    document.getElementById(id + '_GridTable').querySelectorAll('input').forEach(function (b) { b.disabled = blnDisable; });
}

function cancelGridRow(id) {
    var rows = document.getElementById(id + '_GridTable').tBodies[0].rows;
    for (var r = 0; r < rows.length; r++) rows[r].style.backgroundColor = '';
    document.getElementById(id + '_hdnRecNo').value = '';
    fnGridEditMode(id, false);
}

// Edit mode (a row selected) opens the buttons; hdnBtnStatus keeps the mode over a post back.
function fnGridEditMode(id, edit) {
    ['btnUpdate', 'btnDelete', 'btnCancel'].forEach(function (b) { document.getElementById(id + '_' + b).disabled = !edit; });
    document.getElementById(id + '_hdnBtnStatus').value = edit ? 'false' : 'true';
}

// The assign-value control (TTAssignValue.ascx): options move between the two lists, and both
// lists go as XML into the hidden fields that it reads back (sourcegroupCode, groupCode).
function addGroup() {
    fnMoveOptions('source', 'destination');
}

function removeGroup() {
    fnMoveOptions('destination', 'source');
}

function fnMoveOptions(from, to) {
    var target = document.getElementById(to);
    Array.prototype.slice.call(document.getElementById(from).selectedOptions).forEach(function (o) { target.appendChild(o); });
    updateGroupCodeValue();
}

function updateGroupCodeValue() {
    [['source', 'sourcegroupCode'], ['destination', 'groupCode']].forEach(function (list) {
        var xml = '<Options>', options = document.getElementById(list[0]).options;
        for (var i = 0; i < options.length; i++) xml += '<Option Value="' + fnXmlText(options[i].value) + '" Text="' + fnXmlText(options[i].text) + '" />';
        document.getElementsByName(list[1])[0].value = xml + '</Options>';
    });
}

// The multi-control (TTMultiControl.ascx): what is typed into a box becomes the Value after the
// box's caption in the control's hidden XML, which it reads back on post back.
function fnOnFocusTTDynCtrl(ctl) {
    ctl.select();
}

function fnOnLostFocusTTDynCtrl(ctl, hdnName, caption) {
    var hdn = document.getElementsByName(hdnName)[0], xml = hdn.value, at = xml.indexOf(caption);
    if (at < 0) return;
    at += caption.length;
    hdn.value = xml.substring(0, at) + fnXmlText(ctl.value) + xml.substring(xml.indexOf('</Value>', at));
}

// A mandatory box left empty: its error label says so.
function fnRequiredField(ctl, errLabel, caption) {
    errLabel.textContent = ctl.value == '' ? caption + ' is required' : '';
}

// A date box takes only a date in the program's date format (the DateFormat setting,
// dd/MM/yyyy): other text is refused, and the box is emptied and keeps the cursor.
function fnDateValidation(ctl) {
    var d = /^(\d{2})\/(\d{2})\/(\d{4})$/.exec(ctl.value), date = d ? new Date(d[3], d[2] - 1, d[1]) : null;
    if (ctl.value == '' || (date && date.getDate() == d[1] && date.getMonth() == d[2] - 1 && date.getFullYear() == d[3])) return;
    alert(ctl.value + ' is not a date (dd/MM/yyyy)');
    ctl.value = '';
    ctl.focus();
}

// The tree view control (TTTreeView.ascx with TTTreeView.xsl): a click selects a root or a node
// (the hidden TXTXMLSelectedID, -Caption, -Value and its path TXTXMLTreePath, read back on post
// back); restoreStructure opens the path again after a post back.
function fnTreeSelect(link) {
    var path = [];
    for (var d = link.closest('details'); d; d = d.parentElement.closest('details')) path.unshift(d.id.substring(3));
    document.getElementById('TXTXMLSelectedID').value = link.dataset.id;
    document.getElementById('TXTXMLSelectedCaption').value = link.dataset.caption;
    document.getElementById('TXTXMLSelectedValue').value = link.dataset.value;
    document.getElementById('TXTXMLTreePath').value = path.join('/');
    fnTreeMark();
    return false;
}

function restoreStructure(path) {
    path.split('/').forEach(function (id) {
        var d = document.getElementById('TV_' + id);
        if (d) d.open = true;
    });
    fnTreeMark();
}

function fnTreeMark() {
    var selected = document.getElementById('TXTXMLSelectedID').value;
    document.querySelectorAll('a[data-id]').forEach(function (a) { a.style.fontWeight = a.dataset.id == selected ? 'bold' : ''; });
}
// The business-options control (TTBusnOptions.ascx). Its find button opens the pick list of the
// operation's settlement options; the picked row comes back into TXTOption and clicks
// btnHdnTTSel, which keeps the option's id (the row's first value) and posts back.
function FnBOOptionSel(btn) {
    var id = btn.id.replace(/BTXTOption$/, '');
    var vn = 'SAM_sSelOprsSetlmntOptns:' + document.getElementById(id + 'hdnOperation').value + '.' +
        document.getElementById(id + 'hdnBrID').value + '.' + document.getElementById(id + 'hdnMnuID').value;
    window.open('/TTSelector.aspx?VN=' + encodeURIComponent(vn) + '&HD=Settlement%20Option&RTN=' + id + 'TXTOption&BTN=' + id + 'btnHdnTTSel', 'TTSel', 'width=500,height=400');
}

function FnBOTakeOption(btn) {
    var txt = document.getElementById(btn.id.replace(/btnHdnTTSel$/, 'TXTOption'));
    txt.value = txt.value.split('|')[0];
}

// The rows of table (a grid or the Balance Detail table): its body row is repeated for each
// record of xml, each field (an attribute or element of the record) in the cell bound to it
// (dataFld). Returns the records.
function fnBindRecords(table, xml) {
    var body = table.tBodies[0];
    if (!table.gridRow) table.gridRow = body.rows[0];
    while (body.rows.length) body.deleteRow(0);
    var records = xml ? new DOMParser().parseFromString(xml, 'text/xml').documentElement.children : [];
    for (var r = 0; r < records.length; r++) {
        var row = table.gridRow.cloneNode(true);
        row.querySelectorAll('[datafld]').forEach(function (span) {
            var field = span.getAttribute('datafld'), el = records[r].getElementsByTagName(field)[0];
            span.textContent = records[r].hasAttribute(field) ? records[r].getAttribute(field) : (el ? el.textContent : '');
        });
        body.appendChild(row);
    }
    return records;
}

// The fields that the grid's control list binds to the screen controls, by control id.
function fnGridCtrlFields(gridId) {
    var bound = {};
    (document.getElementById(gridId + '_GridTable').ctrlList || '').split(':').forEach(function (c) { bound[c.split('.')[0]] = c.split('.')[1]; });
    return bound;
}

// Shows the control's legs (the grid's XML) in its grid. The control list (ctrlList, 'control
// id.field' joined by ':') binds the screen controls to the fields of a leg: Add (addButton)
// appends a leg (an ITEMDET of the NewDataSet, as the server writes them) of their values, and
// the footer shows the total of each total column, given by its control id, under its field.
function gridLoad(gridId, xmlId, ctrlList, addButton) {
    if (document.readyState != 'complete') return window.addEventListener('load', function () { gridLoad(gridId, xmlId, ctrlList, addButton); });
    var hdn = document.getElementById(gridId + '_hdnXmlString'), table = document.getElementById(gridId + '_GridTable');
    if (!table) return;
    if (ctrlList) table.ctrlList = ctrlList;
    if (addButton) document.getElementById(addButton).onclick = function () {
        var doc = new DOMParser().parseFromString(hdn.value || '<NewDataSet />', 'text/xml'), record = doc.createElement('ITEMDET');
        var bound = fnGridCtrlFields(gridId);
        for (var ctl in bound) {
            if (document.getElementById(ctl)) record.setAttribute(bound[ctl], document.getElementById(ctl).value);
        }
        doc.documentElement.appendChild(record);
        hdn.value = new XMLSerializer().serializeToString(doc);
        gridLoad(gridId);
    };
    var records = fnBindRecords(table, hdn.value), bound = fnGridCtrlFields(gridId);
    document.getElementById(gridId + '_hdnTotalColumns').value.split(',').forEach(function (ctl) {
        var span = document.getElementById(gridId + '_' + bound[ctl]), total = 0;
        if (!span) return;
        for (var r = 0; r < records.length; r++) total += parseFloat(records[r].getAttribute(bound[ctl])) || 0;
        span.textContent = Math.round(total * 100) / 100;
    });
}

// After an appropriation: each head's amount box gets the amount appropriated to it (OptnAmt of
// its row in hdnPendingApp), and the Balance Detail table shows the pending heads.
function FnAssignAppropAmt(id) {
    var xml = document.getElementById(id + '_hdnPendingApp').value;
    if (!xml) return;
    new DOMParser().parseFromString(xml, 'text/xml').querySelectorAll('[GLHeadName]').forEach(function (row) {
        var box = document.getElementById(id + '_TXT' + row.getAttribute('GLHeadName'));
        if (box) box.value = row.getAttribute('OptnAmt');
    });
    FnShowPendingDet(id);
}

// Disables (blnDisable true) or enables the control's amount boxes of the heads (hdnTotCtrls).
function FnEnableAmtFlds(id, blnDisable) {
    document.getElementById(id + '_hdnTotCtrls').value.split(',').forEach(function (ctl) {
        var box = document.getElementById(ctl);
        if (box) box.disabled = blnDisable;
    });
}

// Shows the pending heads that the control keeps (hdnPendingApp) in its Balance Detail table.
function FnShowPendingDet(id) {
    fnBindRecords(document.getElementById(id + '_DivPend').querySelector('table'), document.getElementById(id + '_hdnPendingApp').value);
}

// An option that is not one of the operation's settlement options: its label says so, and the
// option's name and ledger fields are emptied.
function FnSetlmntVald(id) {
    document.getElementById(id + '_VTXTOption').textContent = 'Not a settlement option of this operation';
    ['TXTOptionName', 'hdnGLType', 'hdnGLHead', 'hdnGLHeadGrp', 'hdnAutoCr', 'hdnIDHID', 'hdnVchType'].forEach(function (f) {
        document.getElementById(id + '_' + f).value = '';
    });
}

// The control's Focus(): the cursor goes to its settlement option box (the script names no
// control, so the page's first).
function SetlmntFocus() {
    document.querySelector('input[id$="_TXTOption"]').focus();
}

// Empties the heads' amount boxes.
function FnClearAmtFlds(id) {
    document.getElementById(id + '_hdnTotCtrls').value.split(',').forEach(function (ctl) {
        var box = document.getElementById(ctl);
        if (box) box.value = '';
    });
}

// After an option is chosen and on each post back, the heads' amount boxes are open for entry
// (FnEnableAmtFlds locks them after this where the option is not).
function FnEnableCtrls(id) {
    FnEnableAmtFlds(id, false);
}

// HideGrid: the legs grid is hidden (FnHideDetail) or shown (FnShowInDetail).
function FnHideDetail(id) {
    document.getElementById(id + '_trGrdTxn').style.display = 'none';
}

function FnShowInDetail(id) {
    document.getElementById(id + '_trGrdTxn').style.display = '';
}

// HideSetlmnt: the settlement option's row is hidden.
function FnHideSetlmnt(id) {
    document.getElementById(id + '_trSetlmnt').style.display = 'none';
}

// The host's header fields (GetHdrFields, control ids joined by ',') can't be changed while the
// control holds legs, so the legs keep the header they were entered under.
function FnBOHdrFldsPB(id) {
    var legs = document.getElementById(id + '_GrdTrans_hdnXmlString').value != '';
    document.getElementById(id + '_hdnHdrKeyCtrl').value.split(',').forEach(function (ctl) {
        var box = document.getElementById(ctl);
        if (box) box.readOnly = legs;
    });
}

// A head's amount box: on focus its text is selected, and on leaving it an amount is written
// with two decimals ('F'). Only digits go in, and a point where decimals are allowed ('Y'), with
// at most intDec decimals and no amount above dblMax.
function fnOnFocusTTBsn(ctl, evt) {
    ctl.select();
}

function fnOnLostFocus(ctl, strFormat, evt) {
    if (strFormat == 'F' && ctl.value != '') ctl.value = (parseFloat(ctl.value) || 0).toFixed(2);
}

function fnNumkeypress(ctl, intDec, intMin, dblMax, strDecimal, evt) {
    var text = ctl.value.substring(0, ctl.selectionStart) + String.fromCharCode(evt.which || evt.keyCode) + ctl.value.substring(ctl.selectionEnd);
    var number = strDecimal == 'Y' ? new RegExp('^[0-9]*(\\.[0-9]{0,' + intDec + '})?$') : /^[0-9]*$/;
    if (!number.test(text) || parseFloat(text) > dblMax) evt.preventDefault();
}

// A head's amount box keeps only digits and the point (IE's onpropertychange).
function fnNumonly(ctl, strSign, evt) {
    ctl.value = ctl.value.replace(/[^0-9.]/g, '');
}
