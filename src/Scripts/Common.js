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
