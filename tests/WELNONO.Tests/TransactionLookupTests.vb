Imports System.Collections.Generic
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' The transaction look-up web services: outward clearing, deposit payment, MICR, demand-draft
''' numbers and clearing types, called by a logged-in screen.
''' </summary>
Public Class TransactionLookupTests
    ''' <summary>
    ''' The string a web method answers (HttpGet), or Nothing for a nil answer.
    ''' </summary>
    Private Shared Function Invoke(ByVal web As Browser, ByVal service As String, ByVal method As String, ByVal ParamArray args() As String) As String
        ' The args come in name and value pairs, so an odd count makes args(i + 1) run past the
        ' end. Only the values are escaped. For example, ("BrID", "1", "PrdID", "SD01") becomes
        ' BrID=1&PrdID=SD01, and no args leave an empty query after the "?".
        Dim query As New List(Of String)
        For i As Integer = 0 To args.Length - 1 Step 2
            query.Add(args(i) & "=" & Uri.EscapeDataString(args(i + 1)))
        Next
        web.Open("/" & service & ".asmx/" & method & "?" & String.Join("&", query))
        ' The status is checked before parsing, so a server error fails here rather than as an XML
        ' parse error.
        Assert.Equal(Net.HttpStatusCode.OK, web.Status)
        ' The method's string is carried as the text of the answer's root element, and Value gives
        ' it back decoded. That is why the tests compare against raw markup such as <Data
        ' status='Suc'>.
        Dim answer As XElement = XDocument.Parse(web.Page).Root
        ' A Nothing return comes back as an element marked xsi:nil. Its Value would be empty, so
        ' the attribute is the only thing that tells Nothing apart from an empty string.
        If answer.Attribute(XNamespace.Get("http://www.w3.org/2001/XMLSchema-instance") + "nil") IsNot Nothing Then Return Nothing
        Return answer.Value
    End Function

    ''' <summary>
    ''' Every test in this class calls the services through a session logged in as admin.
    ''' </summary>
    Private Shared Function Teller() As Browser
        Dim web As New Browser
        web.LogIn("admin", "Welnono@1")
        Return web
    End Function

    ''' <summary>
    ''' Wraps a value in the success envelope the services answer with, so each expectation only
    ''' states the inner value.
    ''' </summary>
    Private Shared Function Suc(ByVal value As String) As String
        Return "<Data status='Suc'>" & value & "</Data>"
    End Function

    <Fact>
    Public Sub OutwardClearingLookUpsAnswerForSeededValues()
        Dim web As Browser = Teller()
        ' Seeded due dates are relative to today, so the expected date is built the same way:
        ' today plus 10 days as dd-MM-yyyy.
        Dim due As String = Date.Today.AddDays(10).ToString("dd-MM-yyyy")
        Assert.Equal(Suc("Head Office"), Invoke(web, "OWClrEntry", "FnWSBrID", "BrID", "1"))
        Assert.Equal(Suc("-1"), Invoke(web, "OWClrEntry", "FnChkValidPrdid", "Prdid", "SD01", "MnuId", "OWCLR"))
        Assert.Equal(Suc("Savings Deposit"), Invoke(web, "OWClrEntry", "FnWSPrdID", "PrdID", "SD01"))
        Assert.Equal(Suc("Vikram Shah"), Invoke(web, "OWClrEntry", "FnWSPDCAcctID", "Acctid", "5001"))
        Assert.Equal(Suc("Savings Deposit"), Invoke(web, "OWClrEntry", "FnWSBPVPrdID", "PrdID", "SD01"))
        Assert.Equal(Suc("Personal Loan"), Invoke(web, "OWClrEntry", "FnWSBPVPrdIDST", "PrdID", "PL01"))
        Assert.Equal(Suc("Clearing Adjustment"), Invoke(web, "OWClrEntry", "FnWSglheadid", "glheadid", "GL100"))
        Assert.Equal(Suc("Sundry Creditors"), Invoke(web, "OWClrEntry", "FnWSglheadidST", "glheadid", "GL200"))
        ' The _CRV variant answers the head's name followed by a slash and one more field.
        Assert.Equal(Suc("Clearing Adjustment/1"), Invoke(web, "OWClrEntry", "FnWSglheadid_CRV", "glheadid", "GL100", "PrdId", "SD01"))
        Assert.Equal(Suc("Kavita Menon"), Invoke(web, "OWClrEntry", "FnWSAcctID3", "BrId", "1", "PrdID", "SD01", "GlheadID", "GL100", "AcctId", "1001"))
        Assert.Equal(Suc("Kavita Menon"), Invoke(web, "OWClrEntry", "FnWSAcctID", "BrId", "1", "PrdID", "SD01", "AcctId", "1001"))
        Assert.Equal(Suc("National Trade Bank"), Invoke(web, "OWClrEntry", "FnWSDrwBankCode", "BankCode", "NTB"))
        Assert.Equal(Suc("Andheri"), Invoke(web, "OWClrEntry", "FnWSDrwBankBrCode", "BankCode", "NTB", "BankBrCode", "002"))
        ' The fields are joined with "/": account, name, two amounts, product, the due date, and
        ' then the due date plus three months. With a due date 10 days from today, the last field
        ' is that day moved on by 3 months.
        Assert.Equal(Suc("5001/Vikram Shah/2500.00/2500.00/PL01/" & due & "/" & Date.Today.AddDays(10).AddMonths(3).ToString("dd-MM-yyyy")),
                     Invoke(web, "OWClrEntry", "FnWSAcctIDCCCC", "BrId", "1", "PrdID", "PL01", "AcctId", "5001"))
        Assert.Equal(Suc("Head Office"), Invoke(web, "OWClrEntry", "FnWSBrIDCCC", "BrID", "1"))
        Assert.Equal(Suc("9001"), Invoke(web, "OWClrEntry", "FnWSBRSACCtCCC", "BrID", "1"))
    End Sub

    ''' <summary>
    ''' Failures use status='Error'. "No records found:" echoes the value that was looked up, and a
    ''' key that matches several rows answers "More than one record found".
    ''' </summary>
    <Fact>
    Public Sub OutwardClearingReportsNoMatchAndSeveralMatches()
        Dim web As Browser = Teller()
        Assert.Equal("<Data status='Error'>No records found:9</Data>", Invoke(web, "OWClrEntry", "FnWSBrID", "BrID", "9"))
        ' The brackets stay as &lt; and &gt; even after Invoke has decoded the transport XML, so
        ' the service itself escapes the value it echoes.
        Assert.Equal("<Data status='Error'>No records found:&lt;GL200&gt;</Data>", Invoke(web, "OWClrEntry", "FnWSglheadid", "glheadid", "<GL200>"))
        ' The same branch, product and account as the FnWSAcctID3 success above, but with GL200,
        ' finds nothing, so the head is part of the match.
        Assert.Equal("<Data status='Error'>No records found:1001</Data>", Invoke(web, "OWClrEntry", "FnWSAcctID3", "BrId", "1", "PrdID", "SD01", "GlheadID", "GL200", "AcctId", "1001"))
        Assert.Equal("<Data status='Error'>More than one record found</Data>", Invoke(web, "OWClrEntry", "FnWSPDCAcctID", "Acctid", "OW5002"))
    End Sub

    <Fact>
    Public Sub DepositPaymentLookUpsAnswerForSeededRows()
        Dim web As Browser = Teller()
        Assert.Equal(Suc("Deposit Payment"), Invoke(web, "UL_DepPayment", "FnWSOperationId", "OprId", "DPPAY"))
        Assert.Equal(Suc("Head Office"), Invoke(web, "UL_DepPayment", "FnWSBrID", "BrID", "1"))
        ' All three methods must answer the same name for the same branch, product and account.
        For Each method As String In {"FnWSAcctID", "FnWSCusInfoAcctID", "FnWSIntAcctID"}
            Assert.Equal(Suc("Kavita Menon"), Invoke(web, "UL_DepPayment", method, "BrId", "1", "PrdID", "SD01", "AcctId", "1001"))
        Next
        Assert.Equal(Suc("Vikram Shah"), Invoke(web, "UL_DepPayment", "FnWSLoanAcctID", "BrId", "1", "PrdID", "PL01", "AcctId", "5001"))
        Assert.Equal(Suc(Date.Today.AddDays(10).ToString("dd-MM-yyyy")), Invoke(web, "UL_DepPayment", "FnWSLoanAcctID_DueDt", "BrId", "1", "PrdID", "PL01", "AcctId", "5001"))
        Assert.Equal(Suc("Deposit Collection"), Invoke(web, "UL_DepPayment", "FnWSDepCollectionOperationId", "MnuId", "DEPCOL", "BrId", "1", "OprId", "DPCOL"))
        ' An empty Param still goes out as "Param=", since escaping an empty string gives an empty
        ' string.
        Assert.Equal(Suc("Head Office"), Invoke(web, "UL_DepPayment", "FnWSCollectionBrID", "Param", "", "BrId", "1", "MnuId", "DEPCOL"))
        Assert.Equal(Suc("Cash Payment"), Invoke(web, "UL_DepPayment", "FnWSBusinessSettlementOption", "OprId", "DPPAY", "ScrId", "DEPPAY", "BrId", "1"))
        ' Unlike the others, this method answers nested elements instead of plain text.
        Assert.Equal("<Data status='Suc'><prdid>SD01</prdid><oprtnName>Deposit Payment</oprtnName></Data>", Invoke(web, "UL_DepPayment", "FnWSOprtnwthPrdid", "OprId", "DPPAY"))
    End Sub

    <Fact>
    Public Sub DepositPaymentReportsNoMatchSeveralMatchesAndNothingDue()
        Dim web As Browser = Teller()
        Assert.Equal("<Data status='Error'>No records found:NONE</Data>", Invoke(web, "UL_DepPayment", "FnWSOperationId", "OprId", "NONE"))
        ' DPCOL was found above under menu DEPCOL, so refusing it under DEPPAY shows the menu is
        ' part of the match.
        Assert.Equal("<Data status='Error'>No records found:DPCOL</Data>", Invoke(web, "UL_DepPayment", "FnWSDepCollectionOperationId", "MnuId", "DEPPAY", "BrId", "1", "OprId", "DPCOL"))
        Assert.Equal("<Data status='Error'>More than one record found</Data>", Invoke(web, "UL_DepPayment", "FnWSBusinessSettlementOption", "OprId", "DPTWO", "ScrId", "DEPPAY", "BrId", "1"))
        ' An unknown account gets its own "Invalid account:" message, distinct from the "No
        ' records found:" form.
        Assert.Equal("<Data status='Error'>Invalid account:NONE</Data>", Invoke(web, "UL_DepPayment", "FnWSLoanAcctID_DueDt", "BrId", "1", "PrdID", "PL01", "AcctId", "NONE"))
        Assert.Equal("<Data status='Error'>1</Data>", Invoke(web, "UL_DepPayment", "FnWSLoanAcctID_DueDt", "BrId", "1", "PrdID", "PL01", "AcctId", "OW5003"))
    End Sub

    ''' <summary>
    ''' Looks up a MICR code to find the bank and branch, deletes the day's transaction, then fills
    ''' two lists.
    ''' </summary>
    <Fact>
    Public Sub MicrServiceFindsBankAndBranchDeletesTheDaysTransactionAndFillsLists()
        Dim web As Browser = Teller()
        Dim bank As String = Invoke(web, "WSMICR", "FnBranchBankFetchFromDB", "MICRNO", "400010002")
        Assert.Contains("<BankCode>NTB</BankCode>", bank)
        Assert.Contains("<OBBrName>Andheri</OBBrName>", bank)
        ' An unknown MICR number answers nil, which Invoke turns into Nothing.
        Assert.Null(Invoke(web, "WSMICR", "FnBranchBankFetchFromDB", "MICRNO", "999999999"))
        Dim today As String = Date.Today.ToString("dd-MM-yyyy")
        ' These calls depend on their order. The first delete answers "-1" and removes the row, as
        ' the count confirms. A repeat delete on the same id then answers nil, and so does OWT002.
        Assert.Equal("-1", Invoke(web, "WSMICR", "FnCallServicedlettxn", "BrId", "1", "busnsdate", today, "txnid", "OWT001"))
        ' The count is compared as a Long, whatever numeric type the query returns.
        Assert.Equal(0L, CLng(Browser.Scalar("SELECT COUNT(*) FROM SAM_tTxn WHERE TxnID = 'OWT001'")))
        Assert.Null(Invoke(web, "WSMICR", "FnCallServicedlettxn", "BrId", "1", "busnsdate", today, "txnid", "OWT001"))
        Assert.Null(Invoke(web, "WSMICR", "FnCallServicedlettxn", "BrId", "1", "busnsdate", today, "txnid", "OWT002"))
        Assert.Contains("<ChqTypeName>Demand Draft</ChqTypeName>", Invoke(web, "WSMICR", "FngetChequTypFromDB"))
        ' The single argument carries "SAM_sSelBranch:Head" as one string, and the answer must
        ' contain the head office row.
        Assert.Contains("<BrName>Head Office</BrName>", Invoke(web, "WSMICR", "FNAjaxFill", "SPNamePrms", "SAM_sSelBranch:Head"))
    End Sub

    ''' <summary>
    ''' The current value is stored, so the order matters. Reading gives 500, moving on from 500
    ''' gives 501, and a second read then gives 501. Account 1001 answers nil.
    ''' </summary>
    <Fact>
    Public Sub DraftNumbersAreReadAndMovedOn()
        Dim web As Browser = Teller()
        Assert.Equal("500", Invoke(web, "WSMultiDDIssuance", "FnGetCurVal", "BrID", "1", "OperationID", "DDTST", "AccountID", "9001"))
        Assert.Equal("501", Invoke(web, "WSMultiDDIssuance", "FnSetNextVal", "BrID", "1", "OperationID", "DDTST", "curValue", "500"))
        Assert.Equal("501", Invoke(web, "WSMultiDDIssuance", "FnGetCurVal", "BrID", "1", "OperationID", "DDTST", "AccountID", "9001"))
        Assert.Null(Invoke(web, "WSMultiDDIssuance", "FnGetCurVal", "BrID", "1", "OperationID", "DDTST", "AccountID", "1001"))
        ' The auto-generation flag is read by calling the class directly, not through a web
        ' service.
        Assert.Contains("<AutoGenFlag>Y</AutoGenFlag>", New WELNONO.clsUIFunctions().FnGetDDAutoGenFlag("1"))
    End Sub

    ''' <summary>
    ''' All three lists use clearing option O. The full list has both High Value and Return, the
    ''' entry screen only High Value, and the open/close screen only Return. The unknown option X
    ''' answers nil.
    ''' </summary>
    <Fact>
    Public Sub ClearingTypesAreListedForEachScreen()
        Dim web As Browser = Teller()
        Dim all As String = Invoke(web, "WSTTClrTypeSelection", "FnGetClrType", "ClrOption", "O")
        Dim entry As String = Invoke(web, "WSTTClrTypeSelection", "FnGetClrTypeSCR", "ClrOption", "O")
        Dim openClose As String = Invoke(web, "WSTTClrTypeSelection", "FnGetClrTypeBOCSCR", "ClrOption", "O")
        Assert.Contains("High Value", all)
        Assert.Contains("Return", all)
        Assert.Contains("High Value", entry)
        Assert.DoesNotContain("Return", entry)
        Assert.Contains("Return", openClose)
        Assert.DoesNotContain("High Value", openClose)
        Assert.Null(Invoke(web, "WSTTClrTypeSelection", "FnGetClrType", "ClrOption", "X"))
    End Sub
End Class
