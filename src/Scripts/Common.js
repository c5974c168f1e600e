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
