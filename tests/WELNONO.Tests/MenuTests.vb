Imports Xunit

''' <summary>
''' The home page, role switch, screen shortcuts, module menu and personal menu names.
''' </summary>
Public Class MenuTests
    ''' <summary>
    ''' Each test starts from a signed-in session sitting on the home page.
    ''' </summary>
    Private Shared Function HomeOf(ByVal user As String) As Browser
        Dim web As New Browser
        web.LogIn(user, "Welnono@1")
        web.Open("/UL_HomePage.aspx")
        Return web
    End Function

    <Fact>
    Public Sub HomePageShowsTheUserRolesMarqueeLanguagesAndModules()
        Dim web As Browser = HomeOf("admin")
        ' The user panel shows the user id followed by the current role in brackets, and the
        ' role-switch tests read this back.
        Assert.Equal("admin[ADMIN]", web.Text("sbUsrPnl"))
        Assert.Equal("Welnono Bank -Head Office", web.Text("tdBankName"))
        ' The business date is compared with today in day-month-year form, so the working date in
        ' the database must be today's.
        Assert.Equal(Date.Today.ToString("dd-MM-yyyy"), web.Text("tdBusDt"))
        Assert.Contains("<option selected=""selected"" value=""ADMIN"">Administrator</option>", web.Page)
        Assert.Contains("<option value=""TELLER"">Teller</option>", web.Page)
        Assert.Equal("Welcome to Welnono Bank", web.Text("LBLMarquee"))
        Assert.Contains("<option value=""en-US"">English</option>", web.Page)
        ' The module menu travels as XML in the hidden field hdnMenuXML; SAM is the module whose
        ' menu name is Security.
        Assert.Contains("<MnuID>SAM</MnuID>", web.Text("hdnMenuXML"))
        Assert.Equal("Role", web.Text("lbl_Roles"))
        ' A browser with no session gets a script sending it back to the login page.
        Dim stranger As New Browser
        stranger.Open("/UL_HomePage.aspx")
        Assert.Contains("FnLinkUp('/UI_login.aspx')", stranger.Page)
    End Sub

    <Fact>
    Public Sub RoleSwitchesOnlyToOneOfTheUsersRoles()
        Dim web As Browser = HomeOf("admin")
        ' Posting CMBRoles with BtnLogin changes the role. As TELLER, the module page offers the
        ' password change in view mode (ACR=V) and drops the working-date change.
        web.Submit("CMBRoles", "TELLER", "BtnLogin", "Change Role")
        Assert.Equal("admin[TELLER]", web.Text("sbUsrPnl"))
        web.Open("/UI_MainPage.aspx?MID=SAM")
        Assert.Contains("UI_ChangePassword.aspx?ACR=V&amp;MID=SAMPWD", web.Page)
        Assert.DoesNotContain("UI_ChangeDate.aspx", web.Page)
        web.Open("/UL_HomePage.aspx")
        ' MEMBER is not one of admin's roles, so the switch is ignored and the panel still shows
        ' TELLER.
        web.Submit("CMBRoles", "MEMBER", "BtnLogin", "Change Role")
        Assert.Equal("admin[TELLER]", web.Text("sbUsrPnl"))
    End Sub

    <Fact>
    Public Sub ShortcutOpensTheScreenTheRoleMayOpen()
        Dim web As Browser = HomeOf("admin")
        ' The shortcut matches in either case, as "chdt" and "CHDT" both resolve. The page
        ' redirects to the screen URL with the role's access code ADEV, the screen id and the menu
        ' path. Adding ",N" makes the page emit a FnNewWindow call with the same screen data
        ' instead of redirecting.
        web.Submit("txtGetIt", "chdt", "__EVENTTARGET", "btnGetIt")
        Assert.StartsWith("/UI_ChangeDate.aspx?ACR=ADEV&MID=SAMDAY&SCR=SAMDAY&MPT=Security > User > Change Working Date&CHILD=N", web.Location)
        web.Open("/UL_HomePage.aspx")
        web.Submit("txtGetIt", "CHDT,N", "__EVENTTARGET", "btnGetIt")
        Assert.Contains("FnNewWindow('UI_ChangeDate.aspx','','SAMDAY','Change Working Date','ADEV','Change Working Date','','','SAMDAY','Security > User > Change Working Date','N')", web.Page)
        web.Open("/UI_MainPage.aspx?MID=SAM")
        ' The shortcut box works from a module page as well as from home.
        web.Submit("txtGetIt", "chpwd", "__EVENTTARGET", "btnGetIt")
        Assert.StartsWith("/UI_ChangePassword.aspx?ACR=ADEV&MID=SAMPWD", web.Location)
    End Sub

    <Fact>
    Public Sub UnknownBlankOrForbiddenShortcutOpensNothing()
        Dim web As Browser = HomeOf("admin")
        ' For an unknown code and for a blank box, Location stays Nothing, so no redirect is sent.
        For Each shortcut As String In {"NOSUCH", ""}
            web.Submit("txtGetIt", shortcut, "__EVENTTARGET", "btnGetIt")
            Assert.Null(web.Location)
        Next
        ' Once the role is TELLER, CHDT is a known shortcut that the role may not open. The role
        ' is posted again with the shortcut because the form sends all its fields, and the page
        ' only puts focus back in the box.
        web.Submit("CMBRoles", "TELLER", "BtnLogin", "Change Role")
        web.Submit("CMBRoles", "TELLER", "txtGetIt", "CHDT", "__EVENTTARGET", "btnGetIt")
        Assert.Null(web.Location)
        Assert.Contains("document.getElementById('txtGetIt').focus()", web.Page)
    End Sub

    <Fact>
    Public Sub ModulePageShowsTheModulesMenuTree()
        Dim web As Browser = HomeOf("admin")
        ' The tree is nested lists whose links carry access code, menu id, screen id, menu path
        ' and child flag, HTML-encoded in the markup; opening a module keeps the role ADMIN.
        web.Open("/UI_MainPage.aspx?MID=SAM")
        Assert.Contains("<li>User<ul>", web.Page)
        Assert.Contains("<a href=""UI_ChangeDate.aspx?ACR=ADEV&amp;MID=SAMDAY&amp;SCR=SAMDAY&amp;MPT=Security > User > Change Working Date&amp;CHILD=N"">Change Working Date</a>", web.Page)
        Assert.Equal("admin[ADMIN]", web.Text("sbUsrPnl"))
        Dim stranger As New Browser
        stranger.Open("/UI_MainPage.aspx?MID=SAM")
        Assert.Contains("FnLinkUp('/UI_login.aspx')", stranger.Page)
    End Sub

    <Fact>
    Public Sub UserNamesAMenuRenamesItAndDeletesTheName()
        ' A separate user is used because the personal name is stored per user. Opening the SAM
        ' module page first is what makes the personalized page show SAM with its own name and an
        ' empty personal name.
        Dim web As Browser = HomeOf("menuuser")
        web.Open("/UI_MainPage.aspx?MID=SAM")
        web.Open("/UL_PersonalizedMenu.aspx")
        Assert.Equal("SAM", web.Text("lblMenuID"))
        Assert.Equal("Security", web.Text("lblMenuName"))
        Assert.Equal("", web.Text("txtDet"))
        ' BtnOk saves the name and closes the popup by script. Saving again replaces the name, and
        ' the home menu XML then carries "Safety" in place of the menu's name.
        web.Submit("txtDet", "My Security", "__EVENTTARGET", "BtnOk")
        Assert.Contains("window.close();", web.Page)
        web.Open("/UL_PersonalizedMenu.aspx")
        Assert.Equal("My Security", web.Text("txtDet"))
        web.Submit("txtDet", "Safety", "__EVENTTARGET", "BtnOk")
        web.Open("/UL_HomePage.aspx")
        Assert.Contains("<MnuName>Safety</MnuName>", web.Text("hdnMenuXML"))
        web.Open("/UI_MainPage.aspx?MID=SAM")
        web.Open("/UL_PersonalizedMenu.aspx")
        ' BtnDelete removes the personal name, so the menu falls back to its own name, Security.
        web.Submit("__EVENTTARGET", "BtnDelete")
        web.Open("/UL_HomePage.aspx")
        Assert.Contains("<MnuName>Security</MnuName>", web.Text("hdnMenuXML"))
    End Sub
End Class
