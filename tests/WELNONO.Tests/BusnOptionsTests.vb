Imports System.Collections.Generic
Imports System.Net
Imports Xunit

''' <summary>
''' The business-options control, the appropriation of a receipt and its web service, on the seeded
''' loan repayment (LNREC) and write-off recovery (LNWO) of menu LNRCPT.
''' </summary>
Public Class BusnOptionsTests
    ''' <summary>
    ''' Calls a method of WsTTBusnsOptions.asmx over HTTP GET and returns the text it answers with.
    ''' </summary>
    Private Shared Function CallService(ByVal method As String, ByVal ParamArray fields() As String) As String
        ' Builds the query from name/value pairs: the first pair is led by ?, the rest by &, and
        ' only values are escaped. For example, ("Operation","LNREC","BrID","1") gives
        ' ?Operation=LNREC&BrID=1, and no pairs give an empty query.
        Dim query As String = ""
        For i As Integer = 0 To fields.Length - 1 Step 2
            query &= If(query = "", "?", "&") & fields(i) & "=" & Uri.EscapeDataString(fields(i + 1))
        Next
        Dim web As New Browser
        web.Open("/WsTTBusnsOptions.asmx/" & method & query)
        Assert.Equal(HttpStatusCode.OK, web.Status)
        ' Decoding the XML string answer once turns the escaped tags back into markup. Content
        ' escaped twice, as in the FnBOIsLand answer, still shows as &lt; afterwards.
        Return WebUtility.HtmlDecode(web.Page)
    End Function

    Private Shared Function OptionChange(ByVal operation As String, ByVal stlOption As String, ByVal autoCr As String) As String
        ' Every change is asked for menu LNRCPT, branch 1, product LN01 and account LN0001, with
        ' the business date, XML, actual appropriation and amount left empty. Only the operation,
        ' the option and the AutoCr flag vary.
        Return CallService("FnStlOptionChange", "StrSessionID", "BOPT_ws", "Operation", operation, "GetMnuID", "LNRCPT",
                           "StlOption", stlOption, "BrID", "1", "GetPrdID", "LN01", "GetAcctID", "LN0001", "GetBusnsDt", "",
                           "GetXML", "", "AutoCr", autoCr, "GetActualApp", "", "TxnAmount", "")
    End Function

    <Fact>
    Public Sub WebServiceAnswersForTheOperationAndItsOptions()
        Dim oneOption As String = CallService("FnAutoSetlmntSel", "StrSessionID", "BOPT_ws", "Operation", "LNWO", "GetMnuID", "LNRCPT", "BrID", "1")
        ' LNWO has a single settlement option, and its answer is wrapped in AUTOSETLMNT. LNREC has
        ' several, and its list comes without that wrapper.
        Assert.Contains("<AUTOSETLMNT><NewDataSet>", oneOption)
        Assert.Contains("<SetlmntID>TRF</SetlmntID>", oneOption)
        Dim several As String = CallService("FnAutoSetlmntSel", "StrSessionID", "BOPT_ws", "Operation", "LNREC", "GetMnuID", "LNRCPT", "BrID", "1")
        Assert.DoesNotContain("AUTOSETLMNT", several)
        Assert.Contains("<SetlmntID>CHQ</SetlmntID>", several)

        Dim cash As String = OptionChange("LNREC", "CASH", "Y")
        ' With CASH and AutoCr Y, the answer allows entry, names the GL head group and XML id of
        ' the operation, and carries charge CH01 of 25.00. CHQ refuses entry.
        Assert.Contains("<EntryAllowed>Y</EntryAllowed><FillCtrlsChk>", cash)
        Assert.Contains("<GLHeadGrp>CSHINFO</GLHeadGrp>", cash)
        Assert.Contains("<XMLID>OPRTN__LNREC</XMLID>", cash)
        Assert.Contains("<PrdChrgID>CH01</PrdChrgID>", cash)
        Assert.Contains("<ChrgAmt>25.00</ChrgAmt>", cash)
        Assert.Contains("<EntryAllowed>N</EntryAllowed>", OptionChange("LNREC", "CHQ", "Y"))

        Assert.Contains("&lt;Principal/&gt;", CallService("FnBOIsLand", "StrSessionID", "BOPT_ws", "Operation", "LNREC", "GetMnuID", "LNRCPT"))
    End Sub

    <Fact>
    Public Sub WebServiceShowsTheWriteOffMessageAndReturnsErrorsInCatchMsg()
        Assert.Contains("<LTXTMsgTag>This operation posts to a write-off account.</LTXTMsgTag>", OptionChange("LNWO", "TRF", "N"))
        Assert.DoesNotContain("LTXTMsgTag", OptionChange("LNREC", "TRF", "N"))
        ' An operation id too long for the p_OprID parameter makes the database call fail. The
        ' error text comes back inside CatchMsg with HTTP 200, since CallService asserts that
        ' status.
        Dim failed As String = CallService("FnAutoSetlmntSel", "StrSessionID", "BOPT_ws", "Operation", "NOSUCHOPERATION", "GetMnuID", "LNRCPT", "BrID", "1")
        Assert.Contains("<CatchMsg>Data too long for column 'p_OprID'", failed)
    End Sub

    Private Const Control As String = "TTBusnOptions1"

    Private Shared Function Disabled(ByVal web As Browser, ByVal id As String) As Boolean
        ' The pattern needs disabled="disabled" before id within the same tag, so it depends on
        ' the order in which the attributes are rendered.
        Return Text.RegularExpressions.Regex.IsMatch(web.Page, "<input[^>]*\bdisabled=""disabled""[^>]*id=""" & Control & "_" & id & """")
    End Function

    ''' <summary>
    ''' Posts the example page back, with the width that the script of its assign-value control posts.
    ''' </summary>
    Private Shared Sub PostBack(ByVal web As Browser, ByVal ParamArray fields() As String)
        Dim all As New List(Of String)(fields)
        ' CtrlWidth goes after the given fields, and Submit writes the pairs over the page's own
        ' inputs in order, so the posted width ends as 400.
        all.AddRange({"CtrlWidth", "400"})
        web.Submit(all.ToArray())
    End Sub

    <Fact>
    Public Sub ControlTakesAnOptionAndShowsItsHeadsLegsAndCharges()
        Dim web As New Browser
        web.Open("/Examples/Controls.aspx")
        Assert.Equal("Principal", web.Text(Control & "_LBLPrincipal"))
        Assert.Equal("Other Charges", web.Text(Control & "_LBLOther_Charges"))
        Assert.Contains("Other Charges", web.Text(Control & "_TR2"))
        Assert.Equal("", web.Text(Control & "_TXTOption"))
        Dim selector As New Browser
        ' A separate browser opens the selector for LNREC's options on menu LNRCPT. It is told to
        ' return into TXTOption and press btnHdnTTSel.
        selector.Open("/TTSelector.aspx?VN=SAM_sSelOprsSetlmntOptns%3ALNREC.1.LNRCPT&RTN=" & Control & "_TXTOption&BTN=" & Control & "_btnHdnTTSel")
        Assert.Contains("<td>CHQ</td><td>Cheque</td>", selector.Page)
        ' Posts CASH into TXTOption and targets the hidden button named as BTN for the selector.
        ' The charge leg of 25.00 then appears in the grid's XML.
        PostBack(web, Control & "$TXTOption", "CASH", "__EVENTTARGET", Control & "$btnHdnTTSel")
        Assert.Equal("Cash", web.Text(Control & "_TXTOptionName"))
        Assert.Equal("CSHINFO", web.Text(Control & "_hdnGLHeadGrp"))
        Dim legs As String = web.Text(Control & "_GrdTrans_hdnXmlString")
        Assert.Contains("TxnAmount=""25.00"" AOprtnID=""CHGINC""", legs)
        Assert.Contains("ChargeID=""CH01""", legs)
        Assert.Contains("Principal=""25.00"" Interest=""0"" Other_Charges=""0"" HostRef=""EXAMPLE""", legs)
        Assert.False(Disabled(web, "TXTCHQNo"))

        ' This time the event target is TXTOption itself. With CHQ, the cheque number box is
        ' disabled while the option box stays enabled.
        PostBack(web, Control & "$TXTOption", "CHQ", "__EVENTTARGET", Control & "$TXTOption")
        Assert.Equal("Cheque", web.Text(Control & "_TXTOptionName"))
        Assert.True(Disabled(web, "TXTCHQNo"))
        Assert.False(Disabled(web, "TXTOption"))
        Assert.Contains("FnEnableAmtFlds('" & Control & "',true)", web.Page)

        ' A posted HDNIDHPK of IDH0001 fills the option, transfer account and amount inputs. The
        ' interest is set by page script instead.
        PostBack(web, Control & "$HDNIDHPK", "IDH0001")
        Assert.Equal("TRF", web.Text(Control & "_TXTOption"))
        Assert.Equal("SB0001", web.Text(Control & "_TXTTrnACNo"))
        Assert.Equal("500", web.Text(Control & "_TXTTxnAmount"))
        Assert.Contains("document.getElementById('" & Control & "_TXTInterest').value = 100", web.Page)
    End Sub

    <Fact>
    Public Sub ControlChoosesASingleOptionAtOnceAndShowsTheWriteOffMessage()
        Dim web As New Browser
        web.Open("/Examples/Controls.aspx?BOOprtn=LNWO")
        Assert.Equal("TRF", web.Text(Control & "_TXTOption"))
        Assert.Equal("Transfer", web.Text(Control & "_TXTOptionName"))
        ' With only one option, the control picks it while rendering and locks the option box. The
        ' write-off message shows only after a postback.
        Assert.True(Disabled(web, "TXTOption"))
        Assert.Equal("", web.Text(Control & "_LTXTMsg"))
        PostBack(web)
        Assert.Equal("This operation posts to a write-off account.", web.Text(Control & "_LTXTMsg"))
    End Sub

    ''' <summary>
    ''' 150 over the overdue interest (100) and principal (80) of the example's account: interest is
    ''' paid in full, principal takes the remaining 50 and keeps 30 pending.
    ''' </summary>
    <Fact>
    Public Sub ReceiptIsAppropriatedOverTheOverdueHeadsInOrder()
        Dim web As New Browser
        web.Open("/Examples/Controls.aspx")
        ' The loan operation heads its pending table with due columns, while the deposit operation
        ' SBDEP below uses clear columns instead.
        Assert.Contains("<th>Due</th><th>Proposed Due</th>", web.Text(Control & "_DivPend"))
        PostBack(web, Control & "$TXTTxnAmount", "150", "__EVENTTARGET", Control & "$TXTTxnAmount")
        Dim pending As String = web.Text(Control & "_hdnPendingApp")
        Assert.Contains("GLHeadName=""Interest"" OverDueAmt=""100"" PendAmt=""0"" OptnAmt=""100""", pending)
        Assert.Contains("GLHeadName=""Principal"" OverDueAmt=""80"" PendAmt=""30"" OptnAmt=""50""", pending)
        Assert.Contains("FnAssignAppropAmt('" & Control & "')", web.Page)
        Assert.Contains("gridLoad('" & Control & "_GrdTrans','" & Control & "_OPRTN__LNREC','" & Control & "_TXTOptionName.HeadName:", web.Page)
        web.Open("/Examples/Controls.aspx?BOOprtn=SBDEP")
        Assert.Contains("<th>Clear</th><th>Proposed</th>", web.Text(Control & "_DivPend"))
    End Sub

    ''' <summary>
    ''' 1000 over the three approval levels of a loan repayment at the head office: 333 each (the
    ''' share is kept whole, so the shares need not add up to the amount).
    ''' </summary>
    <Fact>
    Public Sub AppropriationIsSplitEquallyOverTheApprovalLevels()
        ' Called in-process rather than through the page or the service. Requiring exactly three
        ' 333 entries means an added level, or a share that differs, fails the test.
        Dim xml As String = New Global.WELNONO.clsTTBusnsOptions().FnGetAppropriation("LNRCPT", "LNREC", "1", 1000)
        Assert.Equal(3, Text.RegularExpressions.Regex.Matches(xml, "<ApprAmount>333</ApprAmount>").Count)
        Assert.Contains("<GrpID>TELLER</GrpID>", xml)
    End Sub
End Class
