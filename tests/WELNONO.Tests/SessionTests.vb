Imports Xunit

''' <summary>
''' The session jobs: customer login, password changes, business date, logout, hand-off, cashier
''' popup and the exit and help pages.
''' </summary>
Public Class SessionTests
    ''' <summary>
    ''' Opens the customer login page before every submit, so each attempt posts against a freshly
    ''' loaded form. The fields are given as name and value pairs, and __EVENTTARGET names ImgLogin
    ''' as the control that raised the postback. The callers here ignore the returned string and
    ''' read web.Page or web.Text afterwards.
    ''' </summary>
    Private Shared Function CustomerLogIn(ByVal web As Browser, ByVal customer As String, ByVal password As String) As String
        web.Open("/UI_CES_Login.aspx")
        Return web.Submit("TXTUserName", customer, "TXTPassword", password, "__EVENTTARGET", "ImgLogin")
    End Function

    ''' <summary>
    ''' Four logins on one Browser: a good one, then a wrong password, an empty user id and an empty
    ''' password. Each refusal is read from the lblErrorMsg of the page that the latest submit left
    ''' behind.
    ''' </summary>
    <Fact>
    Public Sub CustomerLogsInOrIsRefused()
        Dim web As New Browser
        CustomerLogIn(web, "CUS001", "Welnono@1")
        Assert.Contains("fnOpenHomePage('UL_HomePage.aspx')", web.Page)
        ' The audit count only has to be above zero, so rows left by earlier runs cannot make this
        ' fail.
        Assert.True(CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit WHERE UserId = 'mem999/MEMBER' AND Oprn = 'Login'")) > 0)
        CustomerLogIn(web, "CUS001", "wrong")
        Assert.Equal("Invalid User Name or Password", web.Text("lblErrorMsg"))
        CustomerLogIn(web, "", "Welnono@1")
        ' The empty user id gets its own message, and the assertion expects its leading and
        ' trailing spaces exactly.
        Assert.Equal(" Enter Valid UserId ", web.Text("lblErrorMsg"))
        CustomerLogIn(web, "CUS001", "")
        Assert.Equal("Invalid User Name or Password", web.Text("lblErrorMsg"))
    End Sub

    ''' <summary>
    ''' An empty password for CUS002 opens the change-password window instead of the home page. A
    ''' first password is then set with an empty old password, and logging in with it must reach the
    ''' home page.
    ''' </summary>
    <Fact>
    Public Sub NewCustomerSetsAFirstPasswordAndLogsIn()
        Dim web As New Browser
        CustomerLogIn(web, "CUS002", "")
        Assert.Contains("WinOpen('UI_CESChangePassword.aspx'", web.Page)
        ' The customer's name is carried in the UName query value, not in a form field.
        web.Open("/UI_CESChangePassword.aspx?UName=CUS002")
        web.Submit("TXTOldPwd", "", "TXTNewPwd", "First@123", "TXTCnfPwd", "First@123", "__EVENTTARGET", "BtnSubmit")
        Assert.Equal("Password Changed", web.Text("lblErrorMsg"))
        CustomerLogIn(web, "CUS002", "First@123")
        Assert.Contains("fnOpenHomePage('UL_HomePage.aspx')", web.Page)
    End Sub

    ''' <summary>
    ''' Two changes are refused on the same page: first a wrong old password, then a confirmation
    ''' that does not match. Logging in afterwards with the unchanged password shows that neither
    ''' attempt changed it.
    ''' </summary>
    <Fact>
    Public Sub CustomerPasswordChangeChecksOldAndConfirmation()
        Dim web As New Browser
        web.Open("/UI_CESChangePassword.aspx?UName=CUS003")
        web.Submit("TXTOldPwd", "wrong", "TXTNewPwd", "Other@123", "TXTCnfPwd", "Other@123", "__EVENTTARGET", "BtnSubmit")
        Assert.Equal("Invalid Password", web.Text("lblErrorMsg"))
        web.Submit("TXTOldPwd", "Welnono@1", "TXTNewPwd", "Other@123", "TXTCnfPwd", "Other@124", "__EVENTTARGET", "BtnSubmit")
        Assert.Equal(" Password Not Matched", web.Text("lblErrorMsg"))
        CustomerLogIn(web, "CUS003", "Welnono@1")
        Assert.Contains("fnOpenHomePage", web.Page)
    End Sub

    ''' <summary>
    ''' Reopens the staff change page on each call, so every attempt starts from a fresh form. It
    ''' returns the message label's text so that a test can compare it directly.
    ''' </summary>
    Private Shared Function ChangeStaffPassword(ByVal web As Browser, ByVal oldPassword As String, ByVal newPassword As String, ByVal confirmation As String) As String
        web.Open("/UI_ChangePassword.aspx")
        web.Submit("TXTOldPwd", oldPassword, "TXTNewPwd", newPassword, "TXTCnfPwd", confirmation, "__EVENTTARGET", "BtnSubmit")
        Return web.Text("lblErrorMsg")
    End Function

    ''' <summary>
    ''' A user still on the default password is given a modal change dialog instead of the home-page
    ''' redirect. The change page shows the session's user name, and logging in with the new
    ''' password then redirects to the home page.
    ''' </summary>
    <Fact>
    Public Sub UserWithDefaultPasswordChangesItAndLogsIn()
        Dim web As New Browser
        web.LogIn("firstuser", "Welnono@1")
        Assert.Contains("showModalDialog('/UI_ChangePassword.aspx'", web.Page)
        web.Open("/UI_ChangePassword.aspx")
        Assert.Equal("firstuser", web.Text("txtUsrName"))
        Assert.Equal("Password Changed", ChangeStaffPassword(web, "Welnono@1", "Second@123", "Second@123"))
        web.LogIn("firstuser", "Second@123")
        Assert.Contains("window.location.href = '/UL_HomePage.aspx'", web.Page)
    End Sub

    ''' <summary>
    ''' Before any login, the change page only offers a link back to the login page.
    ''' </summary>
    <Fact>
    Public Sub StaffPasswordChangeRules()
        Dim web As New Browser
        web.Open("/UI_ChangePassword.aspx")
        Assert.Contains("FnLinkUp('/UI_login.aspx')", web.Page)
        web.LogIn("pwduser", "Welnono@1")
        ' Each refusal is read back through ChangeStaffPassword in turn: the length rule, a
        ' mismatched confirmation, a password found in the history and the current password
        ' itself.
        Assert.Equal("Password length should be atleast 6 char.", ChangeStaffPassword(web, "Welnono@1", "Short1", "Short1"))
        Assert.Equal(" Password Not Matched", ChangeStaffPassword(web, "Welnono@1", "Longer@123", "Longer@124"))
        Assert.Equal("Present Password Exist in the Password History.Provide Another Password", ChangeStaffPassword(web, "Welnono@1", "Welnono@0", "Welnono@0"))
        Assert.Equal("Present Password Exist in the Password History.Provide Another Password", ChangeStaffPassword(web, "Welnono@1", "Welnono@1", "Welnono@1"))
        ' Logging in with the original password proves that none of the refused changes was
        ' stored.
        web.LogIn("pwduser", "Welnono@1")
        Assert.Contains("window.location.href = '/UL_HomePage.aspx'", web.Page)
    End Sub

    ''' <summary>
    ''' Dates are typed as dd/MM/yyyy. Tomorrow and an empty field each get their own message.
    ''' Yesterday is accepted, the page closes itself, and the home page's tdBusDt then shows that
    ''' same date.
    ''' </summary>
    <Fact>
    Public Sub WorkingDateChangesOnlyToAPastOrPresentDate()
        Dim web As New Browser
        web.LogIn("admin", "Welnono@1")
        web.Open("/UI_ChangeDate.aspx")
        web.Submit("TTDDate", Date.Today.AddDays(1).ToString("dd/MM/yyyy"), "__EVENTTARGET", "BtnSubmit")
        Assert.Equal("Future Date not Allowed.", web.Text("lblErrorMsg"))
        web.Submit("TTDDate", "", "__EVENTTARGET", "BtnSubmit")
        Assert.Equal("Please Select The Date.", web.Text("lblErrorMsg"))
        web.Submit("TTDDate", Date.Today.AddDays(-1).ToString("dd/MM/yyyy"), "__EVENTTARGET", "BtnSubmit")
        Assert.Contains("CloseMe()", web.Page)
        web.Open("/UL_HomePage.aspx")
        Assert.Equal(Date.Today.AddDays(-1).ToString("dd/MM/yyyy"), web.Text("tdBusDt"))
    End Sub

    ''' <summary>
    ''' After logout the user row must carry a LogoutTime, and audit rows must exist for both Logout
    ''' and Session Verification.
    ''' </summary>
    <Fact>
    Public Sub LogoutRecordsItAndEndsTheSession()
        Dim web As New Browser
        web.LogIn("admin", "Welnono@1")
        web.Open("/UI_Logout.aspx")
        Assert.Contains("RedirectToIPM();", web.Page)
        Assert.NotNull(Browser.Scalar("SELECT LogoutTime FROM SAM_tUser WHERE UserID = 'admin' AND LogoutTime IS NOT NULL"))
        Assert.True(CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit WHERE ResId = 'Logout.aspx' AND Oprn = 'Logout' AND UserId = 'admin/ADMIN'")) > 0)
        ' The Session Verification rows have more text after admin/ADMIN/, so they are matched
        ' with LIKE rather than equality.
        Assert.True(CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit WHERE Oprn = 'Session Verification' AND UserId LIKE 'admin/ADMIN/%'")) > 0)
        ' Opening a page that needs a session falls back to the login link, which shows the
        ' session has really ended.
        web.Open("/UI_ChangePassword.aspx")
        Assert.Contains("FnLinkUp('/UI_login.aspx')", web.Page)
        ' Logging out from a window of its own closes it.
        web.LogIn("admin", "Welnono@1")
        ' With Close=1 the page emits window.close() in place of the redirect.
        web.Open("/UI_Logout.aspx?Close=1")
        Assert.Contains("window.close()", web.Page)
    End Sub

    ''' <summary>
    ''' Both hand-off pages expose the logged-in user id and company 1112 in named fields. Only
    ''' UI_AutoLogin is also checked for branch 1.
    ''' </summary>
    <Fact>
    Public Sub HandOffPagesCarryTheSessionUser()
        Dim web As New Browser
        web.LogIn("admin", "Welnono@1")
        web.Open("/UI_AutoLogin.aspx")
        Assert.Equal("admin", web.Text("f_fendetec_User_Id"))
        Assert.Equal("1", web.Text("brid"))
        Assert.Equal("1112", web.Text("company"))
        web.Open("/UI_AutoLogin_bug.aspx")
        Assert.Equal("admin", web.Text("f_fendetec_User_Id"))
        Assert.Equal("1112", web.Text("company"))
    End Sub

    ''' <summary>
    ''' These pages are opened without any login. The cashier popup echoes its CSHID value into
    ''' txtUsrName, and the help page is only checked for an HTTP 200.
    ''' </summary>
    <Fact>
    Public Sub SmallPopupsOpen()
        Dim web As New Browser
        web.Open("/UI_CshLogin.aspx?CSHID=C01")
        Assert.Equal("C01", web.Text("txtUsrName"))
        web.Open("/ExitConfirm.aspx")
        Assert.Equal("Do you want to exit WELNONO?", web.Text("LblShowmsg"))
        web.Open("/HelpShortcuts.aspx")
        Assert.Equal(Net.HttpStatusCode.OK, web.Status)
    End Sub
End Class
