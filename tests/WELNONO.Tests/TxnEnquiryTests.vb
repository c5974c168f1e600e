Imports Xunit
Imports System.Collections.Generic
Imports WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage

''' <summary>
''' The transaction enquiry screen and the account enquiry's server part.
''' </summary>
Public Class TxnEnquiryTests
    ''' <summary>
    ''' The screen URL carries the access code, the menu and screen ids, the menu path shown as the
    ''' caption, and CHILD=N. One test appends &amp;ReportId to it.
    ''' </summary>
    Private Const TxnEnquiry As String = "/UL_TxnEnquiry_Rpt.aspx?ACR=EPL&MID=TXNENQ&SCR=TXNENQ&MPT=Security > Enquiry > Transaction Enquiry&CHILD=N"

    ''' <summary>
    ''' Logs in, then checks that the SAM main page links to the screen before opening it. The link
    ''' appears with &amp;amp; because it is read from the HTML.
    ''' </summary>
    Private Shared Function TxnEnquiryOf(ByVal user As String) As Browser
        Dim web As New Browser
        web.LogIn(user, "Welnono@1")
        web.Open("/UI_MainPage.aspx?MID=SAM")
        Assert.Contains("UL_TxnEnquiry_Rpt.aspx?ACR=EPL&amp;MID=TXNENQ&amp;SCR=TXNENQ", web.Page)
        web.Open(TxnEnquiry)
        Return web
    End Function

    ''' <summary>
    ''' Toolbar clicks post through a hidden button, with ToolTxt holding the letter. The tests here
    ''' use E to search, L to clear and P to print. The caller's fields go first and the toolbar
    ''' pair last.
    ''' </summary>
    Private Shared Function Toolbar(ByVal web As Browser, ByVal letter As String, ByVal ParamArray fields() As String) As String
        Dim all As New List(Of String)(fields)
        all.AddRange({"ToolTxt", letter, "__EVENTTARGET", "btnToolHidden"})
        Return web.Submit(all.ToArray())
    End Function

    <Fact>
    Public Sub ExecuteSearchesTheTransactionsAndClearEmptiesTheForm()
        Dim web As Browser = TxnEnquiryOf("admin")
        Assert.Equal("Transaction Enquiry", web.Text("LTXTPGCaption"))
        Assert.Contains("<option value=""C"">CREDIT</option>", web.Page)
        Assert.Contains("<option value=""CHQ"">Cheque</option>", web.Page)
        Assert.Contains("<option value=""LON"">Personal Loan</option>", web.Page)
        Assert.Contains("<option value=""D"">Dormant</option>", web.Page)
        ' Today's transactions for account 1001 are expected to show only T0003, not T0001 or
        ' T0004.
        Dim found As String = Toolbar(web, "E", "CHKTdyTxn", "on", "TXTAcctId", "1001")
        Assert.Contains("<td>T0003</td>", found)
        Assert.DoesNotContain("<td>T0001</td>", found)
        Assert.DoesNotContain("<td>T0004</td>", found)
        ' While the today box is ticked, the start date is rendered disabled.
        Assert.Contains("name=""TTDStrtDt"" disabled=""disabled""", web.Page)
        ' Posting the box empty, with itself as the event target, unticks it and enables the date
        ' fields again.
        web.Submit("CHKTdyTxn", "", "__EVENTTARGET", "CHKTdyTxn")
        ' A range from 40 to 5 days ago, filtered to D, must find T0002 but not T0001.
        found = Toolbar(web, "E", "TTDStrtDt", Date.Today.AddDays(-40).ToString("dd/MM/yyyy"), "TTDEndDt", Date.Today.AddDays(-5).ToString("dd/MM/yyyy"), "CBOCrDr", "D")
        Assert.DoesNotContain("name=""TTDStrtDt"" disabled=""disabled""", found)
        Assert.Contains("<td>T0002</td>", found)
        Assert.DoesNotContain("<td>T0001</td>", found)
        ' Adding unauthorised transactions brings in today's T0004, which the plain search left
        ' out.
        Assert.Contains("<td>T0004</td>", Toolbar(web, "E", "CHKTdyTxn", "on", "CHKUnauthTxns", "on"))
        ' Clearing empties the account field and removes the grid rows.
        Toolbar(web, "L")
        Assert.Equal("", web.Text("TXTAcctId"))
        Assert.DoesNotContain("<td>T0004</td>", web.Page)
    End Sub

    <Fact>
    Public Sub ExecuteListsTheTransactionsByDate()
        Dim found As String = Toolbar(TxnEnquiryOf("admin"), "E", "CHKTdyTxn", "", "TTDStrtDt", "01/01/2026", "TTDEndDt", "31/12/2026", "TXTAcctId", "Q18001")
        Assert.Contains("<td>Q18T2</td>", found)
        ' The rows must come in the order Q18T2, Q18T3, Q18T1, which is not their id order.
        Assert.True(found.IndexOf("<td>Q18T2</td>") < found.IndexOf("<td>Q18T3</td>") AndAlso found.IndexOf("<td>Q18T3</td>") < found.IndexOf("<td>Q18T1</td>"))
    End Sub

    ''' <summary>
    ''' An end date before the start date is refused and no grid rows are shown. An upper amount
    ''' below the lower amount is refused as well.
    ''' </summary>
    <Fact>
    Public Sub InvertedRangesAreRefusedWithV004()
        Dim web As Browser = TxnEnquiryOf("admin")
        Toolbar(web, "E", "CHKTdyTxn", "", "TTDStrtDt", Date.Today.ToString("dd/MM/yyyy"), "TTDEndDt", Date.Today.AddDays(-1).ToString("dd/MM/yyyy"))
        Assert.Contains("End Date should not be less than Start Date", web.Page)
        Assert.DoesNotContain("<td>T0003</td>", web.Page)
        Toolbar(web, "E", "TTNLowAmt", "500", "TTNUpAmt", "100")
        Assert.Contains("Upper Amount should not be less than Lower Amt", web.Page)
    End Sub

    <Fact>
    Public Sub PrintOpensTheReportWindowWithTheReportCode()
        Dim web As New Browser
        web.LogIn("admin", "Welnono@1")
        web.Open(TxnEnquiry & "&ReportId=TXNRPT")
        ' Printing runs the search and opens the report window. The grid rows appear on the same
        ' page.
        Assert.Contains("window.open('Rpt\\TxnEnquiry.aspx','OpenReport'", Toolbar(web, "P", "CHKTdyTxn", "on", "TXTAcctId", "1001"))
        Assert.Contains("<td>T0003</td>", web.Page)
        ' When validation fails, the report window is not opened.
        Toolbar(web, "P", "TTNLowAmt", "500", "TTNUpAmt", "100")
        Assert.Contains("Upper Amount should not be less than Lower Amt", web.Page)
        Assert.DoesNotContain("OpenReport", web.Page)
    End Sub

    ''' <summary>
    ''' enqteller is refused the screen, and the form's option lists are not rendered.
    ''' </summary>
    <Fact>
    Public Sub ARoleWithoutTheMenuIsRefusedTheScreen()
        Dim web As New Browser
        web.LogIn("enqteller", "Welnono@1")
        web.Open(TxnEnquiry)
        Assert.Contains("You are not allowed to open this screen", web.Page)
        Assert.DoesNotContain("CREDIT</option>", web.Page)
    End Sub

    ''' <summary>
    ''' The screen XML an account enquiry screen hands OM_AccountEnquiry: its entity variables
    ''' and one TBLCONTROL row of the form's fields.
    ''' </summary>
    Private Shared Function AccountScreen(ByVal scrId As String, ByVal ParamArray fields() As String) As String
        ' evMnuId and evScrId both take the screen id, and evLogDt gets a new GUID on every call.
        ' The business date is written as yyyy-MM-dd, unlike the dd/MM/yyyy the web forms use.
        Dim names() As String = {"evUsrId", "evMnuId", "evScrId", "evOprtnTag", "evBrId", "evLogDt", "evUsrBrwLang", "evBusnsDt"}
        Dim values() As String = {"admin", scrId, scrId, "E", "1", Guid.NewGuid().ToString("N"), "en-US", Date.Today.ToString("yyyy-MM-dd")}
        Dim ColnEntVar(names.Length - 1) As Collection
        ' Each entity variable is its own Collection, with the value under the key INNERTEXT and
        ' the name under NAME.
        For i As Integer = 0 To names.Length - 1
            ColnEntVar(i) = New Collection
            ColnEntVar(i).Add(values(i), "INNERTEXT")
            ColnEntVar(i).Add(names(i), "NAME")
        Next
        Dim ds As New DataSet("DETAIL")
        Dim dt As DataTable = ds.Tables.Add("TBLCONTROL")
        ' Every column is a string that defaults to "", so fields the caller leaves out are sent
        ' empty.
        For Each col As String In {"TdyTxn", "TranId", "BrId", "PrdId", "AcctId", "CrDr", "StrtDt", "EndDt", "LowAmt", "UpAmt", "EntBy", "AuthBy", "UnauthTxns", "Ledger", "DSet", "BranchId", "PrdType"}
            dt.Columns.Add(col, GetType(String)).DefaultValue = ""
        Next
        Dim dr As DataRow = dt.Rows.Add()
        ' Fields come in name and value pairs. A name that is not one of the columns above makes
        ' the row indexer throw.
        For i As Integer = 0 To fields.Length - 1 Step 2
            dr(fields(i)) = fields(i + 1)
        Next
        Return New clsXMLMessage().FuncSetXMLString(ColnEntVar, ds, "")
    End Function

    <Fact>
    Public Sub AccountEnquiryInitialisesItsScreenAndSearches()
        Dim objXMLMsg As New clsXMLMessage
        Dim ColnEntVar() As Collection = Nothing
        Dim ds As DataSet = Nothing
        Dim strErrMsg As String = ""
        ' The first element of the result is the status and the second is the screen XML.
        ' FuncGetXMLString reads that XML back into ds, where PrdType and BranchId are filled for
        ' this screen.
        Dim strRes() As String = AccountEnquiryHost.InitPage(AccountScreen("ACCENQLON"))
        objXMLMsg.FuncGetXMLString(strRes(1), ColnEntVar, ds, strErrMsg, "")
        Assert.Equal("LON", ds.Tables("TBLCONTROL").Rows(0)("PrdType"))
        Assert.Equal("1", ds.Tables("TBLCONTROL").Rows(0)("BranchId"))
        strRes = AccountEnquiryHost.SetToDB(AccountScreen("ACCENQBAM", "TdyTxn", "N", "BrId", "1", "AcctId", "1001",
            "StrtDt", Date.Today.AddDays(-20).ToString("yyyy-MM-dd"), "EndDt", Date.Today.ToString("yyyy-MM-dd"), "UnauthTxns", "N"))
        ' "-1" marks a successful search, and the matching rows come back as XML in the DSet
        ' field.
        Assert.Equal("-1", strRes(0))
        objXMLMsg.FuncGetXMLString(strRes(1), ColnEntVar, ds, strErrMsg, "")
        Assert.Contains("<TxnID>T0002</TxnID>", ds.Tables("TBLCONTROL").Rows(0)("DSet"))
        Assert.DoesNotContain("<TxnID>T0001</TxnID>", ds.Tables("TBLCONTROL").Rows(0)("DSet"))
        strRes = AccountEnquiryHost.SetToDB(AccountScreen("ACCENQBAM", "TdyTxn", "N", "BrId", "1", "LowAmt", "900", "UpAmt", "100", "UnauthTxns", "N"))
        ' A lower amount above the upper amount makes "0" the status, with the V004 message in the
        ' returned XML.
        Assert.Equal("0", strRes(0))
        Assert.Contains("<MSGID>V004</MSGID><MSGVALUE>UpAmt should not be less than LowAmt</MSGVALUE>", strRes(1))
    End Sub
End Class

''' <summary>
''' OM_AccountEnquiry is a page class, and a page reads the configuration as a web application does;
''' so it is called in an ASP.NET application domain on a copy of the program's Web.config and of
''' the tests' assemblies (in the folder AccountEnquiryHost beside them).
''' </summary>
Public Class AccountEnquiryHost
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Built once, on the first InitPage or SetToDB call. It copies every file in the test folder
    ''' into AccountEnquiryHost/bin, overwriting older copies, except Web.config, which goes to the
    ''' folder's root. CreateApplicationHost loads this type from that bin folder and returns a
    ''' proxy, since the class is a MarshalByRefObject.
    ''' </summary>
    Private Shared ReadOnly Host As New Lazy(Of AccountEnquiryHost)(
        Function()
            Dim dir As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AccountEnquiryHost")
            IO.Directory.CreateDirectory(IO.Path.Combine(dir, "bin"))
            For Each f As String In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
                ' An empty folder name combines to the host folder itself, so Web.config lands at
                ' the application root.
                IO.File.Copy(f, IO.Path.Combine(dir, If(IO.Path.GetFileName(f) = "Web.config", "", "bin"), IO.Path.GetFileName(f)), True)
            Next
            Return CType(System.Web.Hosting.ApplicationHost.CreateApplicationHost(GetType(AccountEnquiryHost), "/", dir), AccountEnquiryHost)
        End Function)

    Public Shared Function InitPage(ByVal xml As String) As String()
        ' The call crosses to the hosted application domain through the proxy.
        Return Host.Value.Run(True, xml)
    End Function

    Public Shared Function SetToDB(ByVal xml As String) As String()
        Return Host.Value.Run(False, xml)
    End Function

    Public Function Run(ByVal init As Boolean, ByVal xml As String) As String()
        ' Runs inside the hosted domain and creates a new OM_AccountEnquiry for each call.
        Return If(init, New OM_AccountEnquiry().FnInitPage(xml), New OM_AccountEnquiry().FnSetToDB(xml, False))
    End Function
End Class
