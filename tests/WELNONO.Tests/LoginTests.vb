Imports Xunit

''' <summary>
''' Logging in with a database password, and the application's start and sessions.
''' </summary>
Public Class LoginTests
    ''' <summary>
    ''' The login is checked three ways. The page carries the script redirect to the home page and
    ''' HDN_VAL holds "S". In the database, the user row gets a login time and at least one audit
    ''' row is written under the user id joined with its role by a slash.
    ''' </summary>
    <Fact>
    Public Sub SeededUserLogsInAndIsSentHome()
        Dim web As New Browser
        web.LogIn("admin", "Welnono@1")
        Assert.Contains("window.location.href = '/UL_HomePage.aspx'", web.Page)
        Assert.Equal("S", web.Text("HDN_VAL"))
        Assert.NotNull(Browser.Scalar("SELECT LoginTime FROM SAM_tUser WHERE UserID = 'admin'"))
        Assert.True(CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit WHERE UserId = 'admin/ADMIN' AND Oprn LIKE 'Login -%'")) > 0)
    End Sub

    <Fact>
    Public Sub StartUpLoadsTheBankAndTheVersion()
        Dim web As New Browser
        ' The bank code is filled into TXTBank before anyone logs in. The product description,
        ' with the version in brackets, is read from the home page after login.
        web.Open("/UI_login.aspx")
        Assert.Equal("WB", web.Text("TXTBank"))
        web.LogIn("admin", "Welnono@1")
        web.Open("/UL_HomePage.aspx")
        Assert.Equal("Theme Pro Home FIN  - [4.0.1.1]", web.Text("tdPrdDesc"))
    End Sub

    <Fact>
    Public Sub WrongPasswordOrUnknownUserShowsV117()
        Dim web As New Browser
        ' A wrong password for a known user gets the same message as an unknown user, and the page
        ' carries no redirect to the home page.
        web.LogIn("admin", "not-the-password")
        Assert.Equal("Invalid User Name or Password", web.Text("lblErrorMsg"))
        Assert.DoesNotContain("UL_HomePage.aspx", web.Page)
        ' The login runs once per click, so it is audited once.
        Dim audited As Long = CLng(Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit WHERE UserId = 'nobody'"))
        web.LogIn("nobody", "Welnono@1")
        Assert.Equal("Invalid User Name or Password", web.Text("lblErrorMsg"))
        ' The count is read just before the click, so the check holds however many rows earlier
        ' runs left for 'nobody'; exactly one new row is expected.
        Assert.Equal(audited + 1, CLng(Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit WHERE UserId = 'nobody'")))
    End Sub

    <Fact>
    Public Sub EmptyUserNameOrPasswordIsRefused()
        Dim web As New Browser
        ' Each blank field has its own message, compared with its leading and trailing spaces
        ' exactly as the page sets them.
        web.LogIn("", "Welnono@1")
        Assert.Equal(" Enter Valid UserId ", web.Text("lblErrorMsg"))
        web.LogIn("admin", "")
        Assert.Equal(" Enter Valid Password", web.Text("lblErrorMsg"))
    End Sub

    <Fact>
    Public Sub DefaultOrExpiredPasswordOpensThePasswordChange()
        Dim web As New Browser
        ' A user still on a default password is sent to the password change dialog with no expiry
        ' alert. An expired one gets the alert first and then the same dialog; newuser and olduser
        ' are expected to be seeded in those two states.
        web.LogIn("newuser", "Welnono@1")
        Assert.Contains("showModalDialog('/UI_ChangePassword.aspx'", web.Page)
        Assert.DoesNotContain("Password Expired!", web.Page)
        web.LogIn("olduser", "Welnono@1")
        Assert.Contains("alert('Password Expired! Please Change Your Password')", web.Page)
        Assert.Contains("showModalDialog('/UI_ChangePassword.aspx'", web.Page)
    End Sub

    <Fact>
    Public Sub BranchNotReachableThroughThisHostIsRefused()
        Dim web As New Browser
        ' The user remote is listed under branch 2 in the query view tests, and this host may not
        ' serve that branch. The login therefore ends with the branch message instead of a
        ' redirect.
        web.LogIn("remote", "Welnono@1")
        Assert.Equal("Branch is Not Authorised to access IBS Application through this URL", web.Text("lblErrorMsg"))
    End Sub

    <Fact>
    Public Sub CustomerUserNameGoesToTheCustomerLogin()
        Dim web As New Browser
        ' A user name of this form is redirected to the customer login whatever password is typed;
        ' Location holds the redirect target.
        web.LogIn("mem999", "anything")
        Assert.Equal("/UI_CES_Login.aspx", web.Location)
    End Sub
End Class
