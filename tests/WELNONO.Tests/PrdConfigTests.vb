Imports System.Net
Imports System.Net.Http
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Product configuration, the interest-rate and interest parameter popups, the interest of a new
''' instrument and the interest and repayment calculators.
''' </summary>
Public Class PrdConfigTests
    ''' <summary>
    ''' One client serves every direct post in this class; these posts go to the web services and
    ''' the handler without logging in.
    ''' </summary>
    Private Shared ReadOnly Client As New HttpClient

    ''' <summary>
    ''' The text a web service method or the handler answers to a form post.
    ''' </summary>
    Private Shared Function Post(ByVal path As String, ByVal ParamArray fields() As String) As HttpResponseMessage
        ' fields must come as name, value pairs in order; the loop steps by two and reads each
        ' value at i + 1.
        Dim form As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To fields.Length - 1 Step 2
            form.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Return Client.PostAsync(Browser.Site & path, New FormUrlEncodedContent(form)).Result
    End Function

    Private Shared Function Ws(ByVal path As String, ByVal ParamArray fields() As String) As String
        ' An ASMX answer wraps its string in a string element, and the pattern takes the inner
        ' text and decodes entities. Singleline lets the value span lines. An empty element such
        ' as <string /> fails the pattern but still contains "<string", so it gives "". An answer
        ' with no string element at all gives Nothing.
        Dim text As String = Post(path, fields).Content.ReadAsStringAsync().Result
        Dim value As Match = Regex.Match(text, "<string[^>]*>(.*)</string>", RegexOptions.Singleline)
        Return If(value.Success, WebUtility.HtmlDecode(value.Groups(1).Value), If(text.Contains("<string"), "", Nothing))
    End Function

    ''' <summary>
    ''' A configuration as the screen sends it: the deposit defaults with this product id, name and
    ''' one interest rate row, and one row of each other list.
    ''' </summary>
    Private Shared Function PrdXml(ByVal prdId As String, ByVal name As String, Optional ByVal roi As String = "7.5") As String
        ' The stored deposit defaults are edited by exact text replacement, so each Replace only
        ' bites if the default writes that attribute in single quotes with that value; otherwise
        ' the default value stays. The product id also becomes the short description. One row each
        ' of GL link, interest rate, charge and special rate is then added before the closing tag,
        ' with roi going into the single rate row.
        Dim xml As String = CStr(Browser.Scalar("SELECT XmlStr FROM SAM_tPrdDefault WHERE PrdCtgy = 'DEP'"))
        xml = xml.Replace("PrdId=''", "PrdId='" & prdId & "'").Replace("prdName='Term Deposit'", "prdName='" & name & "'").Replace("PrdDesc='Term deposit'", "PrdDesc='" & name & "'").Replace("PrdShrtDesc='TD'", "PrdShrtDesc='" & prdId & "'")
        Return xml.Replace("</PrdConfig>", "<GeneralLedgerLink OprType='CR' GLHead='2001' GLHeadName='Deposits' />" &
            "<InterestRateDetails EffDate='01/01/2020' Type='GEN' DurSlabType='D' DurSlabLower='0' DurSlabUpper='365' AmtSlabType='A' AmtSlabLower='0' AmtSlabUpper='100000' " &
            "AmtPercentSlabType='' AmtPercentSlabLower='' AmtPercentSlabUpper='' ROI='" & roi & "' PenalROI='1' Penalty='0' ExpiryROI='4' PreClsROI='6' />" &
            "<ChargeDetails OprName='OPN' ChrgId='SRV' ChrgType='FIX' ChrgAmt='50' ChrgPer='' EffDate='01/01/2020' />" &
            "<SpecialRate SRName='SNR' SRDevType='ADD' SRDevPercen='0.5' EffDate='01/01/2020' /></PrdConfig>")
    End Function

    Private Shared Function Workbook(ByVal xml As String) As Byte()
        ' The handler turns posted configuration XML into an .xls file, which the import tests
        ' upload back to the screen.
        Return Post("/PrdConfigExcel.ashx", "fileName", xml).Content.ReadAsByteArrayAsync().Result
    End Function

    Private Shared Function PkID(ByVal prdId As String) As String
        ' MAX picks the highest key when the product has more than one row.
        Return CStr(Browser.Scalar("SELECT MAX(PkID) FROM SAM_tPrdConfig WHERE PrdID = ?", prdId))
    End Function

    Private Shared Function Screen() As Browser
        Dim web As New Browser
        web.LogIn("admin", "Welnono@1")
        web.Open("/UI_MainPage.aspx?MID=PRD")
        ' The link is taken from the PRD module page, so it carries the query string the menu
        ' gives admin. It is HTML-encoded in the markup, hence the decode.
        Dim link As String = Regex.Match(web.Page, "href=""(PrdConfig\.aspx[^""]*)""").Groups(1).Value
        web.Open("/" & WebUtility.HtmlDecode(link))
        Return web
    End Function

    <Fact>
    Public Sub ScreenFillsItsListsDefaultsAndASavedConfiguration()
        Dim web As Browser = Screen()
        Assert.Contains("<option value=""DEP"">Deposit</option>", web.Page)
        Assert.Contains("<option value=""WB"">Welnono Bank</option>", web.Page)
        Assert.Contains("<option value=""D"">Days</option>", web.Page)
        ' FetchDefault with LON loads the loan defaults, including name and repayment method EFI.
        web.Submit("__EVENTTARGET", "FetchDefault", "__EVENTARGUMENT", "LON")
        Assert.Equal("Term Loan", web.Text("TTPrdName"))
        Assert.Contains("<option selected=""selected"" value=""EFI"">", web.Page)
        ' SndForAprov with an empty id sends a new configuration for approval. Posting Radio1 with
        ' "key:Approve:user:date" loads it with fields disabled and its rate rows in the grid.
        Assert.Equal("", Ws("/WSPrdConfig.asmx/SndForAprov", "strXML", PrdXml("T10OPEN", "Opened deposit"), "user", "admin", "id", "", "Purpose", "T10SEQ"))
        web.Submit("__EVENTTARGET", "Radio1", "__EVENTARGUMENT", PkID("T10OPEN") & ":Approve:admin:01/01/2026")
        Assert.Equal("Opened deposit", web.Text("TTPrdName"))
        Assert.Contains("name=""TTPrdName"" disabled=""disabled""", web.Page)
        Assert.Contains("<td data-f=""ROI"">7.5</td>", web.Page)
        ' clearFields empties both the fields and the grid.
        web.Submit("__EVENTTARGET", "clearFields")
        Assert.Equal("", web.Text("TTPrdName"))
        Assert.DoesNotContain("data-f=""ROI""", web.Page)
        Dim stranger As New Browser
        ' With no session the screen answers with a RedirectToIPM script.
        stranger.Open("/PrdConfig.aspx")
        Assert.Contains("RedirectToIPM();", stranger.Page)
    End Sub

    <Fact>
    Public Sub ImportFillsTheFieldsAndAsksBeforeOverwriting()
        Dim web As Browser = Screen()
        ' excImport reads every sheet of the uploaded workbook into the screen, including the GL
        ' link grid.
        web.Upload("ExcelImport", "new.xls", Workbook(PrdXml("T10NEW", "Imported deposit")), "__EVENTTARGET", "excImport")
        Assert.Equal("Imported deposit", web.Text("TTPrdName"))
        Assert.Equal("T10NEW", web.Text("TTPrdId"))
        Assert.Contains("<td data-f=""GLHeadName"">Deposits</td>", web.Page)

        ' Once a configuration with the same product id is saved, import asks before overwriting.
        ' The confirm's OK posts excImportOK with the existing key, and until then the fields keep
        ' their old content.
        Assert.Equal("", Ws("/WSPrdConfig.asmx/PrdConfigSave", "strXML", PrdXml("T10OVER", "First version"), "user", "admin"))
        web.Upload("ExcelImport", "over.xls", Workbook(PrdXml("T10OVER", "Second version")), "__EVENTTARGET", "excImport")
        Assert.Contains("confirm('Record Already Exists With the Same Product Id.Do you Want to Overwrite It?')", web.Page)
        Assert.Contains("__doPostBack('excImportOK','" & PkID("T10OVER") & "')", web.Page)
        Assert.NotEqual("Second version", web.Text("TTPrdName"))
        web.Submit("__EVENTTARGET", "excImportOK", "__EVENTARGUMENT", PkID("T10OVER"))
        Assert.Equal("Second version", web.Text("TTPrdName"))

        ' btnImportIRDetl takes only the rate rows from the workbook. The rest comes from the
        ' configuration passed URI-escaped in __EVENTARGUMENT: the name stays "Kept deposit" and
        ' the 7.5 rate row is replaced by 9.25.
        web.Upload("IrDetExcel", "rates.xls", Workbook(PrdXml("T10IRS", "Rates only", "9.25")), "__EVENTTARGET", "btnImportIRDetl",
                   "__EVENTARGUMENT", Uri.EscapeDataString(PrdXml("T10KEEP", "Kept deposit")))
        Assert.Equal("Kept deposit", web.Text("TTPrdName"))
        Assert.Contains("<td data-f=""ROI"">9.25</td>", web.Page)
        Assert.DoesNotContain("<td data-f=""ROI"">7.5</td>", web.Page)
    End Sub

    <Fact>
    Public Sub ExportGivesTheWorkbookWithItsEightSheets()
        ' The file name is the product id, today in day-month-year form, then .xls. Row 0 of each
        ' sheet holds column names and row 1 the first data row. In InterestRateDetails, ROI is
        ' column 11 because EffDate through AmtPercentSlabUpper fill columns 0 to 10 in the order
        ' PrdXml writes them.
        Dim answer As HttpResponseMessage = Post("/PrdConfigExcel.ashx", "fileName", PrdXml("T10EXP", "Exported deposit"))
        Assert.Equal("attachment; filename=T10EXP" & Date.Today.ToString("dd-MM-yyyy") & ".xls", answer.Content.Headers.GetValues("Content-Disposition")(0))
        Dim book As New NPOI.HSSF.UserModel.HSSFWorkbook(New IO.MemoryStream(answer.Content.ReadAsByteArrayAsync().Result))
        Dim names As New List(Of String)
        For i As Integer = 0 To 7
            names.Add(book.GetSheetName(i))
        Next
        Assert.Equal({"General", "InterestParameter", "TenureInformation", "SpecialFeatures", "GeneralLedgerLink", "InterestRateDetails", "ChargeDetails", "SpecialRate"}, names)
        Assert.Equal("Exported deposit", book.GetSheet("General").GetRow(1).GetCell(1).StringCellValue)
        Assert.Equal("ROI", book.GetSheet("InterestRateDetails").GetRow(0).GetCell(11).StringCellValue)
        Assert.Equal("7.5", book.GetSheet("InterestRateDetails").GetRow(1).GetCell(11).StringCellValue)
    End Sub

    <Fact>
    Public Sub SaveAndModifyKeepTheConfiguration()
        ' PrdConfigSave answers "" on success. PrdConfigGetAll with caller Modify lists saved rows
        ' as Radio1 postbacks of "key:Modify:user:". PrdConfigModSave answers the key and rewrites
        ' that same row's XmlStr; quotes are normalised so the check ignores quote style.
        Assert.Equal("", Ws("/WSPrdConfig.asmx/PrdConfigSave", "strXML", PrdXml("T10SAVE", "Saved deposit"), "user", "admin"))
        Dim id As String = PkID("T10SAVE")
        Assert.Contains("__doPostBack('Radio1','" & id & ":Modify:admin:", Ws("/WSPrdConfig.asmx/PrdConfigGetAll", "caller", "Modify"))
        Assert.Equal(id, Ws("/WSPrdConfig.asmx/PrdConfigModSave", "strXML", PrdXml("T10SAVE", "Modified deposit"), "user", "admin", "id", id))
        Assert.Contains("prdName=""Modified deposit""", CStr(Browser.Scalar("SELECT XmlStr FROM SAM_tPrdConfig WHERE PkID = ?", id)).Replace("'", """"))
    End Sub

    <Fact>
    Public Sub SentConfigurationIsApprovedOnceAndItsProductModified()
        Assert.Equal("", Ws("/WSPrdConfig.asmx/PrdConfigSave", "strXML", PrdXml("T10APP", "Approved deposit"), "user", "admin"))
        Dim id As String = PkID("T10APP")
        ' GetPrdID answers "1" for the purpose T10SEQ2, and SndForAprov then queues the saved row
        ' under that purpose for approval.
        Assert.Equal("1", Ws("/WSPrdConfig.asmx/GetPrdID", "purpose", "T10SEQ2"))
        Assert.Equal("", Ws("/WSPrdConfig.asmx/SndForAprov", "strXML", PrdXml("T10APP", "Approved deposit"), "user", "admin", "id", id, "Purpose", "T10SEQ2"))
        Assert.Contains("__doPostBack('Radio1','" & id & ":Approve:admin:", Ws("/WSPrdConfig.asmx/GetPrdXmlFor", "Purpose", "Approve"))
        ' ApprovePrdConfig creates the product master row and answers the product id. Approving
        ' the same row again gives "Error in Creating Product" while the product exists.
        Assert.Equal("T10APP", Ws("/WSPrdConfig.asmx/ApprovePrdConfig", "strXML", PrdXml("T10APP", "Approved deposit"), "CrtdBy", "admin", "CrtdDt", "01/01/2026",
                                  "ApprvdBy", "admin", "ApprvdDt", "02/01/2026", "id", id))
        Assert.Equal("Approved deposit", Browser.Scalar("SELECT PrdDesc FROM SAM_tPrdMst WHERE PrdID = 'T10APP'"))
        Assert.Equal("Error in Creating Product", Ws("/WSPrdConfig.asmx/ApprovePrdConfig", "strXML", PrdXml("T10APP", "Approved deposit"), "CrtdBy", "admin", "CrtdDt", "01/01/2026",
                                  "ApprvdBy", "admin", "ApprvdDt", "02/01/2026", "id", id))
        ' ProductApprove updates the existing product: the new name reaches SAM_tPrdMst and the
        ' new rate SAM_tPrdIntRate. GetPrdXmlFor for a purpose with nothing queued answers "No
        ' data Pending For" followed by the purpose.
        Assert.Equal(id, Ws("/WSPrdConfig.asmx/ProductApprove", "strXML", PrdXml("T10APP", "Renamed deposit", "6.75"), "user", "admin", "id", id))
        Assert.Equal("Renamed deposit", Browser.Scalar("SELECT PrdDesc FROM SAM_tPrdMst WHERE PrdID = 'T10APP'"))
        Assert.Equal("6.75", Browser.Scalar("SELECT ROI FROM SAM_tPrdIntRate WHERE PrdID = 'T10APP'"))
        Assert.Equal("No data Pending For T10None", Ws("/WSPrdConfig.asmx/GetPrdXmlFor", "Purpose", "T10None"))
    End Sub

    <Fact>
    Public Sub InterestRatePopupShowsItsListsAndToolOpens()
        Dim web As New Browser
        ' The popup opens without a login. Grid columns are given as name:width:align:field, and
        ' the duration type list starts disabled.
        web.Open("/PrdIntRateDetail.aspx")
        Assert.Contains("<option value=""SNR"">Senior citizen</option>", web.Page)
        Assert.Contains("<option value=""M"">Months</option>", web.Page)
        Assert.Contains("<option value=""P"">Percentage</option>", web.Page)
        Assert.Contains("ROI:20%:Left:ROI", web.Page)
        Assert.Contains("<select name=""CBODurType"" disabled=""disabled""", web.Page)
        web.Open("/UL_IRTool_Add.aspx")
        Assert.Equal(HttpStatusCode.OK, web.Status)
    End Sub

    <Fact>
    Public Sub InterestRatePopupShowsTheSlabRowsItIsGiven()
        Dim web As New Browser
        web.Open("/PrdIntRateDetail.aspx")
        ' Rows posted in sendxml are shown when the popup is next opened in the same session. The
        ' grid then lists slab columns at 14%, the rows come back HTML-encoded, and no fnshow()
        ' call is emitted.
        web.Submit("sendxml", "<NewDataSet><InterestRateDetails EffDate=""01/01/2027"" Type=""GEN"" DurSlabType=""M"" DurSlabLower=""1"" DurSlabUpper=""12"" " &
                   "AmtSlabType=""NA"" AmtSlabLower="""" AmtSlabUpper="""" AmtPercentSlabType=""NA"" AmtPercentSlabLower="""" AmtPercentSlabUpper="""" " &
                   "ROI=""7.5"" PenalROI=""1"" Penalty=""0"" ExpiryROI=""4"" PreClsROI=""6"" /></NewDataSet>")
        web.Open("/PrdIntRateDetail.aspx")
        Assert.Contains("DurSlabLower:14%:Left:DurSlabLower", web.Page)
        Assert.Contains("ROI=&quot;7.5&quot;", web.Page)
        Assert.DoesNotContain("fnshow()", web.Page)
    End Sub

    <Fact>
    Public Sub InterestParameterPopupFillsItsLists()
        Dim web As New Browser
        web.Open("/IntParam.aspx")
        ' The parameter popup has 17 select lists, such as interest type, anniversary basis and
        ' repayment method.
        Assert.Equal(17, Regex.Matches(web.Page, "<select\b").Count)
        Assert.Contains("<option value=""C"">Compound</option>", web.Page)
        Assert.Contains("<option value=""ANV"">Anniversary</option>", web.Page)
        Assert.Contains("<option value=""EFIFR"">Equated, flat rate</option>", web.Page)
    End Sub

    <Fact>
    Public Sub InterestOfANewInstrumentFollowsTheProductsRates()
        ' args alternate name and value, so a value sits at an odd index: 1 ProductId, 9
        ' PerInMonths, 17 IntCalType, 21 IntDeviation.
        Dim args As New List(Of String) From {"ProductId", "T10RATE", "AccOpDate", "15/12/2026", "AccEffDate", "15/12/2026", "DeptAmt", "10000", "PerInMonths", "12", "PerInDays", "0",
                                               "InterestDevPer", "0.5", "IntRepayFreq", "QLY", "IntCalType", "S", "IntProdDays", "365", "IntDeviation", "N", "SplRates", "0"}
        ' Simple interest for 12 months gives 10000 x 8 % = 800. While IntDeviation is N the 0.5
        ' deviation is left out; with Y it brings the rate to 8.5 %.
        Assert.Equal("800", Ws("/WSTTInstCreation.asmx/FnAutoGetInterestValues", args.ToArray()))
        args(21) = "Y"
        args(17) = "C"
        ' 8.5 % compounded quarterly for a year: 10000 x (1.02125^4 - 1).
        Assert.Equal("877.48", Ws("/WSTTInstCreation.asmx/FnAutoGetInterestValues", args.ToArray()))
        args(9) = "24"
        args(17) = "S"
        args(21) = "N"
        ' Two years, 731 days with 29 February 2028, at the 9 % slab: 10000 x 0.09 x 731 / 365.
        Assert.Equal("1802.47", Ws("/WSTTInstCreation.asmx/FnAutoGetInterestValues", args.ToArray()))
        ' A product with no rates gives an empty answer.
        args(1) = "T10NONE"
        Assert.Equal("", Ws("/WSTTInstCreation.asmx/FnAutoGetInterestValues", args.ToArray()))
    End Sub

    <Fact>
    Public Sub InterestDetailLookupsAndRepaymentScheduleByHand()
        Dim detl As New WELNONO.clsIntRateDetl
        ' In these results "-1" marks success. FnFetchIntDetl gives "-1" plus the rate rows as
        ' ITEMDET XML, and FncheckPrdid gives "-1" for a product with rates and "0" for one
        ' without.
        Dim rates As String() = detl.FnFetchIntDetl("T10RATE")
        Assert.Equal("-1", rates(0))
        Assert.Contains("<ITEMDET>", rates(1))
        Assert.Contains("<ROI>9</ROI>", rates(1))
        Assert.Equal("-1", detl.FncheckPrdid("T10RATE")(0))
        Assert.Equal("0", detl.FncheckPrdid("T10NONE")(0))

        ' 3000 at 12 % over 3 months: EMI 3000 x 0.01 x 1.01^3 / (1.01^3 - 1) = 1020.07, so 1020;
        ' interest 30, 20, 10 on the falling balance; principal 990, 1000, 1010.
        Dim calc As New WELNONO.DALCommon.ClsDAL_RepayCalc
        Dim rows As DataRowCollection = calc.EmiDbmList(3000, 3, 12, "MLY", "EFI", 2026, 3).Tables(0).Rows
        ' Each row holds EMI, interest, principal, closing balance and due date, e.g. 3000 - 990 =
        ' 2010. The last principal is the 1010 still owed. Due dates are month ends starting in
        ' the month passed.
        Assert.Equal(3, rows.Count)
        Assert.Equal({"1020", "30", "990", "2010", "31/03/2026"}, rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
        Assert.Equal({"1020", "20", "1000", "1010", "30/04/2026"}, rows(1).ItemArray.Select(Function(v) CStr(v)).ToArray())
        Assert.Equal({"1020", "10", "1010", "0", "31/05/2026"}, rows(2).ItemArray.Select(Function(v) CStr(v)).ToArray())
        ' Diminishing balance: principal 1000 each month, interest on the balance before it: 30, 20, 10.
        rows = calc.EmiDbmList(3000, 3, 12, "MLY", "DBM", 2026, 3).Tables(0).Rows
        ' Each instalment is 1000 principal plus that month's interest: 1030, 1020, 1010.
        Assert.Equal({"1030", "1020", "1010"}, rows.Cast(Of DataRow).Select(Function(r) CStr(r("EMI"))).ToArray())
        ' Quarterly over 6 months: two instalments of 1500 principal, each with three months' interest
        ' on the balance before it (90, then 45); the instalment alone is the principal over the periods.
        rows = calc.EmiDbmList(3000, 6, 12, "QLY", "DBM", 2026, 3).Tables(0).Rows
        Assert.Equal({"1590", "1545"}, rows.Cast(Of DataRow).Select(Function(r) CStr(r("EMI"))).ToArray())
        ' FnCalcRepayments gives its XML in element 1; here the arguments are 6 months, 0 days, 12
        ' % and quarterly.
        Assert.Contains("<IstRpyMntAmt>1500</IstRpyMntAmt>", calc.FnCalcRepayments("DBM", 3000, 0, 6, 0, 12, "QLY")(1))
        ' Daily over 10 days at 36.5 %: 0.1 % a day, so 3650 x 0.001 x 1.001^10 / (1.001^10 - 1) = 367.01.
        Assert.Contains("<IstRpyMntAmt>367</IstRpyMntAmt>", calc.FnCalcRepayments("EFI", 3650, 0, 0, 10, 36.5, "DLY")(1))
    End Sub
End Class
