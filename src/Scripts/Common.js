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

// Shows the control's legs (the grid's XML) in its grid: the grid's body row is repeated for each
// record, each field (an attribute or element of the record) in the cell bound to it (dataFld).
function gridLoad(gridId) {
    if (document.readyState != 'complete') return window.addEventListener('load', function () { gridLoad(gridId); });
    var xml = document.getElementById(gridId + '_hdnXmlString').value, table = document.getElementById(gridId + '_GridTable');
    if (!table) return;
    var body = table.tBodies[0];
    if (!table.legRow) table.legRow = body.rows[0];
    while (body.rows.length) body.deleteRow(0);
    var records = xml ? new DOMParser().parseFromString(xml, 'text/xml').documentElement.children : [];
    for (var r = 0; r < records.length; r++) {
        var row = table.legRow.cloneNode(true);
        row.querySelectorAll('[datafld]').forEach(function (span) {
            var field = span.getAttribute('datafld'), el = records[r].getElementsByTagName(field)[0];
            span.textContent = records[r].hasAttribute(field) ? records[r].getAttribute(field) : (el ? el.textContent : '');
        });
        body.appendChild(row);
    }
}

// After an appropriation: each head's amount box gets the amount appropriated to it (OptnAmt of
// its row in hdnPendingApp).
function FnAssignAppropAmt(id) {
    var xml = document.getElementById(id + '_hdnPendingApp').value;
    if (!xml) return;
    new DOMParser().parseFromString(xml, 'text/xml').querySelectorAll('[GLHeadName]').forEach(function (row) {
        var box = document.getElementById(id + '_TXT' + row.getAttribute('GLHeadName'));
        if (box) box.value = row.getAttribute('OptnAmt');
    });
}
