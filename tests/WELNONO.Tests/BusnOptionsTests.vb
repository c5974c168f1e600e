Imports System.Net
Imports Xunit

''' <summary>
''' The business-options control (job 39), the appropriation of a receipt (40) and its web service
''' (41), on the seeded loan repayment (LNREC) and write-off recovery (LNWO) of menu LNRCPT.
''' </summary>
Public Class BusnOptionsTests
    ''' <summary>
    ''' Calls a method of WsTTBusnsOptions.asmx over HTTP GET and returns the text it answers with.
    ''' </summary>
    Private Shared Function CallService(ByVal method As String, ByVal ParamArray fields() As String) As String
        Dim query As String = ""
        For i As Integer = 0 To fields.Length - 1 Step 2
            query &= If(query = "", "?", "&") & fields(i) & "=" & Uri.EscapeDataString(fields(i + 1))
        Next
        Dim web As New Browser
        web.Open("/WsTTBusnsOptions.asmx/" & method & query)
        Assert.Equal(HttpStatusCode.OK, web.Status)
        Return WebUtility.HtmlDecode(web.Page)
    End Function

    Private Shared Function OptionChange(ByVal operation As String, ByVal stlOption As String, ByVal autoCr As String) As String
        Return CallService("FnStlOptionChange", "StrSessionID", "BOPT_ws", "Operation", operation, "GetMnuID", "LNRCPT",
                           "StlOption", stlOption, "BrID", "1", "GetPrdID", "LN01", "GetAcctID", "LN0001", "GetBusnsDt", "",
                           "GetXML", "", "AutoCr", autoCr, "GetActualApp", "", "TxnAmount", "")
    End Function

    <Fact>
    Public Sub WebServiceAnswersForTheOperationAndItsOptions()
        Dim oneOption As String = CallService("FnAutoSetlmntSel", "StrSessionID", "BOPT_ws", "Operation", "LNWO", "GetMnuID", "LNRCPT", "BrID", "1")
        Assert.Contains("<AUTOSETLMNT><NewDataSet>", oneOption)
        Assert.Contains("<SetlmntID>TRF</SetlmntID>", oneOption)
        Dim several As String = CallService("FnAutoSetlmntSel", "StrSessionID", "BOPT_ws", "Operation", "LNREC", "GetMnuID", "LNRCPT", "BrID", "1")
        Assert.DoesNotContain("AUTOSETLMNT", several)
        Assert.Contains("<SetlmntID>CHQ</SetlmntID>", several)

        Dim cash As String = OptionChange("LNREC", "CASH", "Y")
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
        Dim failed As String = CallService("FnAutoSetlmntSel", "StrSessionID", "BOPT_ws", "Operation", "NOSUCHOPERATION", "GetMnuID", "LNRCPT", "BrID", "1")
        Assert.Contains("<CatchMsg>Data too long for column 'p_OprID'", failed)
    End Sub
End Class
