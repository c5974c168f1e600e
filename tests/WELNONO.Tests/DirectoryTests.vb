Imports Xunit

''' <summary>
''' Directory login, look-up popups, directory user pick and address types.
''' </summary>
Public Class DirectoryTests
    ''' <summary>
    ''' Fills both login fields and posts with the image button as the event target. Callers read
    ''' the outcome from web.Page rather than from the returned string.
    ''' </summary>
    Private Shared Function DirectoryLogIn(ByVal web As Browser, ByVal user As String, ByVal password As String) As String
        web.Open("/Mainlogin.aspx")
        Return web.Submit("TXTUserName", user, "TXTPassword", password, "__EVENTTARGET", "ImgLogin")
    End Function

    <Fact>
    Public Sub DirectoryUserLogsInAndAWrongPasswordIsRefused()
        Dim web As New Browser
        ' A good login renders a script call that opens the home page, not the page itself. The
        ' home page is therefore opened separately to read the user panel, which shows the user id
        ' with its role in brackets.
        DirectoryLogIn(web, "diruser", "Welnono@1")
        Assert.Contains("fnOpenHomePage('http://' + window.location.host + '/UL_HomePage.aspx')", web.Page)
        web.Open("/UL_HomePage.aspx")
        Assert.Equal("diruser[TELLER]", web.Text("sbUsrPnl"))
        DirectoryLogIn(web, "diruser", "Welnono@2")
        Assert.Equal("Invalid User Name or Password", web.Text("lblErrorMsg"))
        ' A refused login must also leave an audit row with this failure text. The check only asks
        ' for at least one, so other audit rows of the same user do not affect it.
        Assert.True(CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit WHERE UserId = 'diruser' AND Oprn = 'ADS Login failed'")) > 0)
        DirectoryLogIn(web, "", "Welnono@1")
        Assert.Equal(" Enter Valid UserId ", web.Text("lblErrorMsg"))
    End Sub

    <Fact>
    Public Sub LookupListsTheRowsOfTheNamedProcedure()
        Dim web As New Browser
        ' VN carries the procedure name and, after the colon, a search text. Here the text matches
        ' several branches, while the next test uses text that matches one branch and then none.
        web.Open("/TTSelector.aspx?VN=SAM_sSelBranch:e&RTN=TxtCboBr&HDN=2")
        ' Line breaks and tabs are removed before matching, so only the cell markup must agree.
        ' The branch name column is rendered hidden.
        Assert.Contains("<td>1</td><td style=""display:none;"">Head Office</td>", web.Page.Replace(vbCrLf, "").Replace(vbLf, "").Replace(vbTab, ""))
        Assert.Contains("<td>2</td><td style=""display:none;"">Remote Branch</td>", web.Page.Replace(vbCrLf, "").Replace(vbLf, "").Replace(vbTab, ""))
        ' With rows found the error value is -1; the next test expects 1 when nothing matches.
        Assert.Equal("-1", web.Text("HdnErrMsgvalue"))
        Assert.Equal("TxtCboBr", web.Text("HdnRtnCtrl"))
        Assert.DoesNotContain("Grid_SelText('TTSelector1',event)", web.Page)
        ' A branch inserted after the first render is expected to appear after a postback aimed at
        ' the selector, so the rows are read again on that postback.
        Browser.Scalar("INSERT INTO SAM_tBranch (BrID, BnkID, BrName, BrLCy, BussDt) VALUES ('4', 'WB', 'New Branch', 'INR', CURDATE())")
        web.Submit("__EVENTTARGET", "TTSelector1")
        Assert.Contains("New Branch", web.Page)
        web.Open("/TTMultiSelector.aspx?VN=SAM_sSelBranch:e&RTN=TxtCboBr")
        Assert.Contains("<input type=""checkbox"" />", web.Page)
        Assert.Contains("MultiSel_Return(&#39;TTMultiSelector1&#39;, &#39;TxtCboBr&#39;)", web.Page)
    End Sub

    <Fact>
    Public Sub LookupReturnsASingleRowAtOnceAndFlagsNoRows()
        Dim web As New Browser
        ' With exactly one matching row the page renders the Grid_SelText call that the listing
        ' test expects to be absent.
        web.Open("/TTSelector.aspx?VN=SAM_sSelBranch:Head")
        Assert.Contains("Grid_SelText('TTSelector1',event)", web.Page)
        Assert.Equal("-1", web.Text("HdnSelRow"))
        web.Open("/TTSelector.aspx?VN=SAM_sSelBranch:Nowhere")
        Assert.Equal("1", web.Text("HdnErrMsgvalue"))
        Assert.DoesNotContain("Grid_SelText('TTSelector1',event)", web.Page)
    End Sub

    <Fact>
    Public Sub DirectoryUsersAreListedWithTheirBranch()
        Dim web As New Browser
        web.Open("/DsTTSelector.aspx")
        Assert.Contains("<td>Directory User</td><td>diruser</td><td>1</td>", web.Page.Replace(vbCrLf, "").Replace(vbLf, "").Replace(vbTab, ""))
        Assert.Contains("Grid_SelText('TTSelector1',event)", web.Page)
    End Sub

    <Fact>
    Public Sub AddressPageListsTheAddressTypes()
        Dim web As New Browser
        web.Open("/UL_Address.aspx")
        Assert.Equal("OFF,PER,RES", web.Text("Hdnaddtype"))
        Assert.Contains("<ADDDESC>Residence</ADDDESC>", web.Text("Hdnadddesc"))
    End Sub
End Class
