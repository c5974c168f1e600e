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
    var form = document.createElement('form');
    form.method = 'post';
    form.action = '/PrdConfigExcel.ashx';
    var field = document.createElement('input');
    field.type = 'hidden';
    field.name = 'fileName';
    field.value = FnPrdXml();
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
