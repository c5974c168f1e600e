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
