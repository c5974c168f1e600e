Imports System.Net
Imports Xunit

''' <summary>
''' The account enquiry tabs of UL_AccountEnquiry.asmx for the seeded accounts of customer CUS001,
''' and the image handler.
''' </summary>
Public Class AccountEnquiryTests
    ''' <summary>
    ''' The HTML a web method returns (HTTP GET), decoded from its XML answer.
    ''' </summary>
    Private Shared Function Tab(ByVal method As String, ByVal query As String) As String
        ' Each call uses a new Browser, so no cookie or page is carried from one tab request to
        ' the next.
        Dim web As New Browser
        web.Open("/UL_AccountEnquiry.asmx/" & method & "?" & query)
        Assert.Equal(HttpStatusCode.OK, web.Status)
        ' The web method answers with its HTML escaped inside an XML string element, and decoding
        ' it lets the assertions match raw tags such as <td>.
        Return WebUtility.HtmlDecode(web.Page)
    End Function

    Private Shared Function Acct(ByVal prd As String, ByVal acctId As String) As String
        ' A new GUID gives every request its own strUniqueId, prefixed ENQ. The branch is fixed at
        ' 1, and prd and acctId pick the seeded account.
        Return "strUniqueId=ENQ" & Guid.NewGuid().ToString("N") & "&BranchId=1&ProductId=" & prd & "&AccountId=" & acctId
    End Function

    ''' <summary>
    ''' Computed once when the class is first used, so a run that crosses midnight keeps the earlier
    ''' date.
    ''' </summary>
    Private Shared ReadOnly Today As String = Date.Today.ToString("yyyy-MM-dd")

    <Fact>
    Public Sub AccountBalanceAndLoanTabsShowTheAccount()
        Assert.Contains(">Asha Rao</TD>", Tab("FnAccDetails", Acct("SB", "1001") & "&BussDate=" & Today & "&calling=SB"))
        Dim balance As String = Tab("FnAccBalanceDetails", Acct("SB", "1001") & "&BussDate=" & Today)
        ' The match includes the markup exactly as emitted, down to the two spaces before id, so
        ' any change to the cell's attributes breaks it.
        Assert.Contains(">Balance</TD><TD align=left  id=Colm4 class=TDNameAdd>21500.00</TD>", balance)
        Assert.Contains(">2000.00</TD>", balance)
        Assert.Contains("<td>9860.00</td><td>790.00</td><td>10650.00</td><td>0.00</td>", Tab("FnSchdlDetls", Acct("LON", "2001") & "&BussDate=" & Today))
        Dim arrear As String = Tab("FnArrearDetls", Acct("LON", "2001") & "&BussDate=" & Today)
        Assert.Contains("<td>4</td>", arrear)
        Assert.Contains("<td>5650.00</td>", arrear)
        ' The arrear list holds installment 4 but not installment 6, which the schedule tab of the
        ' same account does show.
        Assert.DoesNotContain("<td>6</td>", arrear)
        Assert.Contains("<td>11.50</td>", Tab("FnROIDetails", Acct("LON", "2001") & "&BussDate=" & Today & "&calling=LON"))
        Assert.Contains("<td>Standard</td>", Tab("FnRiskDetails", Acct("LON", "2001") & "&BussDate=" & Today & "&calling=LON"))
        Assert.Contains("<td>PF</td>", Tab("FnPF_RCDetails", Acct("LON", "2001") & "&BussDate=" & Today & "&calling=LON"))
        Assert.Contains("<td>60000.00</td>", Tab("FnRefiAccDetails", "strUniqueId=ENQR&RefinanceId=RF01&BussDate=" & Today & "&calling=LON"))
        ' RF01 must leave loan 2001 out of its eligible list, while RF02 must include it.
        Assert.DoesNotContain("<td>2001</td>", Tab("FnRefiEligibleDetl", "strUniqueId=ENQR&RefinanceId=RF01&BussDate=" & Today & "&calling=LON"))
        Assert.Contains("<td>2001</td>", Tab("FnRefiEligibleDetl", "strUniqueId=ENQR&RefinanceId=RF02&BussDate=" & Today & "&calling=LON"))
    End Sub

    <Fact>
    Public Sub TabsOfAnAccountWithoutRowsSayThereIsNoData()
        ' Taking the text after the second '>' up to the next '<' skips the XML declaration and
        ' the opening tag of the wrapping element. The message must therefore come first in the
        ' answer, with no tag of its own around it.
        Assert.Equal("Currently No Data Is Available", Tab("FnSchdlDetls", Acct("SB", "ENQ1") & "&BussDate=" & Today).Split(">"c)(2).Split("<"c)(0))
        Assert.Contains("<p>Currently No Data Available for this Tab </p>", Tab("FnCheqDetl", Acct("SB", "ENQ1")))
        Assert.Contains("<p>Currently No Data Available for this Tab </p>", Tab("WithoutTodate", Acct("SB", "ENQ1") & "&BussDate=" & Today & "&calling=SB"))
        Assert.Contains("<p>No Images Found</p>", Tab("FnImageDetl", "BranchId=1&ProductId=SB&AccountId=ENQ1"))
    End Sub

    <Fact>
    Public Sub DatedTabsShowTheRowsBetweenTheirDates()
        Dim txns As String = Tab("WithoutTodate", Acct("SB", "1001") & "&BussDate=" & Today & "&calling=SB")
        Assert.Contains("<td>T0002</td>", txns)
        Assert.DoesNotContain("<td>T0004</td>", txns)
        ' A window of the last 15 days keeps T0002 and drops T0001. These ranged dates are
        ' dd-MM-yyyy, while the WithoutTodate call above takes yyyy-MM-dd and drops T0004 instead.
        Dim recent As String = Tab("WithTodate", Acct("SB", "1001") & "&BussDate=" & Date.Today.AddDays(-15).ToString("dd-MM-yyyy") & "&ToDate=" & Date.Today.ToString("dd-MM-yyyy") & "&calling=SB")
        Assert.Contains("<td>T0002</td>", recent)
        Assert.DoesNotContain("<td>T0001</td>", recent)
        Dim schedule As String = Tab("WithoutScheduledate", Acct("LON", "2001") & "&BussDate=" & Today & "&calling=LON")
        Assert.Contains("EMI Start Date:<INPUT type=text value=" & Date.Today.AddMonths(-5).ToString("dd-MM-yyyy"), schedule)
        Assert.Contains("<td>6</td>", schedule)
        Assert.Contains("<td>10650.00</td><td>Returned</td>", Tab("WithoutDate", Acct("LON", "2001") & "&BussDate=" & Today & "&calling=LON"))
        Assert.Contains("<td>90.00</td>", Tab("WithoutTDSTodate", Acct("DEP", "3001") & "&BussDate=" & Today & "&calling=DEP"))
    End Sub

    <Fact>
    Public Sub ScheduleDatesOutsideTheAccountAreRefused()
        Dim query As String = Acct("LON", "2001") & "&calling=LON&BussDate="
        ' From four months back to today, the schedule shows installment 3. Moving the start a
        ' year back, or the end a year ahead, gives the refusal message instead of rows.
        Assert.Contains("<td>3</td>", Tab("WithScheduledate", query & Date.Today.AddMonths(-4).ToString("dd-MM-yyyy") & "&ToDate=" & Date.Today.ToString("dd-MM-yyyy")))
        Assert.Contains("Date Should be Between Account Opening Date And Schedule date", Tab("WithScheduledate", query & Date.Today.AddYears(-1).ToString("dd-MM-yyyy") & "&ToDate=" & Date.Today.ToString("dd-MM-yyyy")))
        Assert.Contains("Date Should be Between Account Opening Date And Schedule date", Tab("WithScheduledate", query & Date.Today.ToString("dd-MM-yyyy") & "&ToDate=" & Date.Today.AddYears(1).ToString("dd-MM-yyyy")))
    End Sub

    <Fact>
    Public Sub ChequeLienAndImageTabsShowTheAccount()
        Assert.Contains("<td>100001</td><td>100025</td>", Tab("FnCheqDetl", Acct("SB", "1001")))
        Assert.Contains("<td>Cheque lost</td>", Tab("FnStopCheqDetl", Acct("SB", "1001")))
        ' With an empty query, the method still answers with its filter form, recognised by the
        ' FrChqNo input.
        Assert.Contains("id='FrChqNo'", Tab("FnUsedCheqDetl", ""))
        Dim used As String = Tab("FnUsedCheqDetlFilter", Acct("SB", "1001") & "&FrChequeNo=100002&ToChequeNo=All")
        Assert.Contains("<td>100002</td>", used)
        Assert.DoesNotContain("<td>100001</td>", used)
        Assert.Contains("<td>Locker rent</td>", Tab("FnLienDetl", "BranchId=1&ProductId=SB&AccountId=1001"))
        ' The photo tag points at ImageFile.ashx with the customer's id joined to _Photo.png,
        ' which is the file the handler test below fetches.
        Assert.Contains("Photo:<br/><IMG alt='No Image' src='ImageFile.ashx?imageName=CUS001_Photo.png'>", Tab("FnImageDetl", "BranchId=1&ProductId=SB&AccountId=1001"))
    End Sub

    <Fact>
    Public Sub ImageHandlerServesOnlyFilesOfTheImageFolder()
        Dim web As New Browser
        web.Open("/ImageFile.ashx?imageName=CUS001_Photo.png")
        Assert.Equal(HttpStatusCode.OK, web.Status)
        ' A PNG file begins with one byte followed by the letters PNG, so characters 1 to 3 of the
        ' body show that an image was sent.
        Assert.Equal("PNG", web.Page.Substring(1, 3))
        ' The encoded ../ makes a name that leaves the image folder, and it must get 404 rather
        ' than the file.
        web.Open("/ImageFile.ashx?imageName=..%2FWeb.config")
        Assert.Equal(HttpStatusCode.NotFound, web.Status)
    End Sub
End Class
