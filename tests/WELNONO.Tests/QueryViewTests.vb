Imports Xunit
Imports WELNONO
Imports WELNONO.DAL_WELNONO
Imports WELNONO.SAM.BL
Imports WELNONO.SAM.OM
Imports WELNONOFRW.FRW.TTXMLMessage

''' <summary>
''' The query view and its shortcut box, the business look-ups and clsWELNONO's helpers for the
''' screens.
''' </summary>
Public Class QueryViewTests
    ''' <summary>
    ''' The URL as the SAM menu links it, with plain ampersands; QueryViewOf checks the menu offers
    ''' it before opening it.
    ''' </summary>
    Private Const QueryView As String = "/UL_QuerySelPage_View.aspx?ACR=V&MID=SAMQRYVW&SCR=SAMQRYVW&MPT=Security > Enquiry > Query View&CHILD=N"

    Private Shared Function QueryViewOf(ByVal user As String) As Browser
        Dim web As New Browser
        web.LogIn(user, "Welnono@1")
        web.Open("/UI_MainPage.aspx?MID=SAM")
        Assert.Contains("UL_QuerySelPage_View.aspx?ACR=V&amp;MID=SAMQRYVW&amp;SCR=SAMQRYVW", web.Page)
        web.Open(QueryView)
        Return web
    End Function

    Private Shared Function View(ByVal web As Browser, ByVal branch As String, ByVal query As String) As String
        web.Open(QueryView)
        ' Reopening gives a fresh form. Branch, query code and tool action V are then posted
        ' through the hidden button btnToolHidden, and the resulting page is returned.
        Return web.Submit("TXTCboBr", branch, "TXTCboSel", query, "ToolTxt", "V", "__EVENTTARGET", "btnToolHidden")
    End Function

    Private Shared Function Unique() As String
        ' Gives each business call its own first argument: Q8 followed by a GUID without dashes.
        Return "Q8" & Guid.NewGuid().ToString("N")
    End Function

    <Fact>
    Public Sub QueryViewRunsEachKindOfQueryForTheBranch()
        Dim web As Browser = QueryViewOf("admin")
        ' The page opens on the user's branch 1 with its name and the acronym QRYVW. BRUSR lists
        ' only the chosen branch's users, so remote, who is in branch 2, is absent. BRLST lists
        ' other branches too, and USRVW lists users of every branch with their roles.
        Assert.Equal("1", web.Text("TXTCboBr"))
        Assert.Equal("Head Office", web.Text("DTXTCboBr"))
        Assert.Equal("QRYVW", web.Text("HDNQryVUAcronym"))
        Assert.Contains("<td>diruser</td><td>TELLER</td>", View(web, "1", "BRUSR"))
        Assert.DoesNotContain("<td>remote</td>", web.Page)
        Assert.Contains("<td>2</td><td>Remote Branch</td><td>" & Date.Today.ToString("dd-MM-yyyy") & "</td>", View(web, "1", "BRLST"))
        Assert.Contains("<td>2</td><td>remote</td><td>ADMIN</td>", View(web, "1", "USRVW"))
    End Sub

    <Fact>
    Public Sub QueryViewWithNoRowsOrBlankFieldsShowsNoRows()
        Dim web As Browser = QueryViewOf("admin")
        ' A branch with no users and an unknown branch both give "No records found", and the
        ' field-details table gets no cells.
        For Each branch As String In {"Q8", "NOSUCH"}
            Assert.Contains("No records found", View(web, branch, "BRUSR"))
            Assert.DoesNotContain("<td>", web.Text("TTSFieldDtls"))
        Next
        Dim other As Browser = QueryViewOf("admin")
        ' On a fresh page, a blank branch or a blank query shows neither rows nor the message.
        For Each fields As String() In {New String() {"1", ""}, New String() {"", "BRLST"}}
            View(other, fields(0), fields(1))
            Assert.DoesNotContain("<td>", other.Text("TTSFieldDtls"))
            Assert.DoesNotContain("No records found", other.Page)
        Next
    End Sub

    <Fact>
    Public Sub ABlankOrUnknownQueryAfterOneHasRunShowsItsMessage()
        Dim web As Browser = QueryViewOf("admin")
        ' After a query has run, a blank query gives the V002 message and an unknown one "No
        ' records found", unlike a blank field on a fresh page.
        View(web, "1", "BRLST")
        Assert.Contains("Please select the Query", View(web, "1", ""))
        Assert.Contains("No records found", View(web, "1", "NOSUCH"))
    End Sub

    <Fact>
    Public Sub HistoryOnTheQueryViewStaysOnThePage()
        Dim web As Browser = QueryViewOf("admin")
        ' Tool action H keeps the user on the query view: no redirect, same title.
        web.Submit("TXTCboBr", "1", "TXTCboSel", "BRLST", "ToolTxt", "H", "__EVENTTARGET", "btnToolHidden")
        Assert.Null(web.Location)
        Assert.Contains("<title>WELNONO - Query View</title>", web.Page)
    End Sub

    <Fact>
    Public Sub QueryWithNoPurposeIsRefusedWithV002()
        ' The object model is called directly. Each entity variable is a collection of value
        ' (INNERTEXT) and name (NAME), and the DETAIL dataset has one TBLCONTROLDEF row for branch
        ' 1 with a blank purpose. FnFetchFrmDB answers status and XML, and FuncGetXMLString
        ' unpacks the messages into strErrMsg.
        Dim objXMLMsg As New clsXMLMessage
        Dim ColnEntVar(3) As Collection
        Dim names() As String = {"evMnuId", "evUsrId", "evOprtnTag", "evUsrBrwLang"}
        Dim values() As String = {"SAMQRYVW", "admin", "V", "en-US"}
        For i As Integer = 0 To 3
            ColnEntVar(i) = New Collection
            ColnEntVar(i).Add(values(i), "INNERTEXT")
            ColnEntVar(i).Add(names(i), "NAME")
        Next
        Dim ds As New DataSet("DETAIL")
        Dim dt As DataTable = ds.Tables.Add("TBLCONTROLDEF")
        For Each col As String In {"HDU_PK_ID", "BrId", "Purp", "InputType", "Query", "Result"}
            dt.Columns.Add(col, GetType(String))
        Next
        dt.Rows.Add("", "1", "", "", "", "")
        Dim strRes() As String = New OM_QryVw().FnFetchFrmDB(objXMLMsg.FuncSetXMLString(ColnEntVar, ds, ""), "False")
        Dim strErrMsg As String = Nothing
        objXMLMsg.FuncGetXMLString(strRes(1), ColnEntVar, ds, strErrMsg, "")
        Assert.NotEqual("-1", strRes(0))
        Assert.Contains("<MSGID>V002</MSGID><MSGVALUE>Please select the Query</MSGVALUE>", strErrMsg)
    End Sub

    <Fact>
    Public Sub ShortcutOnTheQueryViewOpensTheScreen()
        Dim web As Browser = QueryViewOf("admin")
        View(web, "1", "BRLST")
        ' The shortcut box still redirects after a query has run; an unknown code only refocuses
        ' the box.
        web.Submit("txtGetIt", "chpwd", "__EVENTTARGET", "btnGetIt")
        Assert.StartsWith("/UI_ChangePassword.aspx?ACR=ADEV&MID=SAMPWD&SCR=SAMPWD", web.Location)
        web.Open(QueryView)
        web.Submit("txtGetIt", "NOSUCH", "__EVENTTARGET", "btnGetIt")
        Assert.Null(web.Location)
        Assert.Contains("document.getElementById('txtGetIt').focus()", web.Page)
    End Sub

    <Fact>
    Public Sub RDPenaltyWithNoAppropriationGivesNoVoucher()
        Dim appropriation As String = ""
        ' With an empty appropriation no voucher is produced, and the answer is "".
        Assert.Equal("", New clsCommonToLdgr().FnBOforRDPenalty(Unique(), New DataSet, "<NewDataSet><Table><TxnAmount>25</TxnAmount></Table></NewDataSet>", appropriation, "DEP", "Q8MNU", 0))
    End Sub

    <Fact>
    Public Sub LookUpsGiveTheNameOrZero()
        Dim objBL As New clsBLBusnValidation
        ' A look-up gives the name or id for a known key and "0" otherwise. A savings account is
        ' not a loan, so the loan customer look-up gives "0", and the account check gives "0" for
        ' branch 2.
        Assert.Equal("Head Office", objBL.Fn_sSelBrName(Unique(), "1"))
        Assert.Equal("Home Loan", objBL.Fn_sSelProductName(Unique(), "Q8LN"))
        Assert.Equal("HL01", objBL.Fn_sSelPrdHeadID(Unique(), "Q8LN"))
        Assert.Equal("Ravi Kumar", objBL.Fn_sCSHSelCashierName(Unique(), "Q8CSH"))
        Assert.Equal("Asha Rao", objBL.Fn_sSelCustName(Unique(), "Q8CUS1"))
        Assert.Equal("Asha Rao", objBL.Fn_LON_sSelCustName(Unique(), "Q8L001"))
        Assert.Equal("Q8S001", objBL.Fn_SAM_sSelChkACNo(Unique(), "1", "Q8SB", "Q8S001"))
        Assert.Equal("0", objBL.Fn_LON_sSelCustName(Unique(), "Q8S001"))
        Assert.Equal("0", objBL.Fn_SAM_sSelChkACNo(Unique(), "2", "Q8SB", "Q8S001"))
        Assert.Equal("0", objBL.Fn_sSelBrName(Unique(), "NOSUCH"))
        Dim objQry As New clsBlQryVw
        Assert.Equal("Remote Branch", objQry.Fn_sSelBrName(Unique(), "2"))
        Assert.Equal("0", objQry.Fn_sSelBrName(Unique(), "NOSUCH"))
        Assert.Equal("Savings", objQry.Fn_sSelProductName(Unique(), "Q8SB"))
    End Sub

    ''' <summary>
    ''' One entity variable evRecStatus is passed with an empty value. FnReturnRecStatusEnt writes
    ''' the status text into its INNERTEXT, which is read back.
    ''' </summary>
    Private Shared Function RecStatus(ByVal strKey As String, ByVal strMode As String, ByVal strApprove As String, ByVal strReject As String) As String
        Dim ColnEntVar(0) As Collection
        ColnEntVar(0) = New Collection
        ColnEntVar(0).Add("", "INNERTEXT")
        ColnEntVar(0).Add("evRecStatus", "NAME")
        Call New clsWELNONO().FnReturnRecStatusEnt(Unique(), "en-US", "SAMQRYVW", strKey, ColnEntVar, strMode, "1", strApprove, strReject)
        Return ColnEntVar(0)("INNERTEXT")
    End Function

    <Fact>
    Public Sub RecordStatusTellsThePendingApprovals()
        ' Mode M reports pending approvals when there are any, and mode H gives History. With none
        ' pending, the approve flag gives Approved, the reject flag Rejected, and neither
        ' Authorised.
        Assert.Equal("2 approval(s) pending", RecStatus("Q8KEY", "M", "N", "N"))
        Assert.Equal("History", RecStatus("Q8NONE", "H", "N", "N"))
        Assert.Equal("Authorised", RecStatus("Q8NONE", "M", "N", "N"))
        Assert.Equal("Rejected", RecStatus("Q8NONE", "M", "N", "Y"))
        Assert.Equal("Approved", RecStatus("Q8NONE", "M", "Y", "N"))
        Dim ColnEntVar(0) As Collection
        ColnEntVar(0) = New Collection
        ColnEntVar(0).Add("", "INNERTEXT")
        ColnEntVar(0).Add("EVRECSTATUS", "NAME")
        Dim strApprvXML As String = "<NewDataSet><HeaderDetail><ScrID>Q8SCR</ScrID><BrID>1</BrID><InsGrpID>Q8GRP</InsGrpID></HeaderDetail></NewDataSet>"
        ' Here the variable name is in upper case, and the pending count is found from the screen,
        ' branch and group in HeaderDetail.
        Call New clsWELNONO().FnReturnRecStatusTxn(Unique(), "en-US", strApprvXML, ColnEntVar)
        Assert.Equal("1 approval(s) pending", ColnEntVar(0)("INNERTEXT"))
    End Sub

    <Fact>
    Public Sub ListsTransactionIdsAndShortcutsForTheScreens()
        Dim ds As DataSet = New clsWELNONO().FnRtnListItem(Unique(), "Lang", Nothing, Nothing)
        Assert.Equal("English", ds.Tables(0).Rows(0)("LangName"))
        Dim objSys As New clsWELNONO
        ' Get gives "1" and set to 5 stores 5. Asking to set 3, below the stored 5, gives 6 with
        ' "Changed", and the next get gives 7.
        Assert.Equal({"-1", "1", "1", Nothing}, objSys.FuncGetTxnID(Unique(), "Q8TXN", "1", ""))
        Assert.Equal({"-1", "5", "0"}, objSys.FuncSetTxnID(Unique(), "Q8TXN", "1", "5", ""))
        Assert.Equal({"-1", "6", "Changed"}, objSys.FuncSetTxnID(Unique(), "Q8TXN", "1", "3", ""))
        Assert.Equal("7", objSys.FuncGetTxnID(Unique(), "Q8TXN", "1", "")(1))
        Dim ColnGetIt As New Collection
        ' The shortcut look-up answers XML with the screen URL and fills ColnGetIt. For a role
        ' without the screen it answers HasValues 0 and sets ColnGetIt to Nothing.
        Dim strXml As String = objSys.FnGetItCommonForAJAX("QRYVW", "SAMQRYVW", "admin", "ADMIN", ColnGetIt, ",")
        Assert.Contains("<URL>UL_QuerySelPage_View.aspx?ACR=V&MID=SAMQRYVW&SCR=SAMQRYVW&MPT=Security > Enquiry > Query View&CHILD=N</URL>", strXml)
        Assert.Equal("SAMQRYVW", ColnGetIt("ScreenId"))
        Assert.Equal("<HasValues>0</HasValues>", objSys.FnGetItCommonForAJAX("QRYVW", "SAMQRYVW", "diruser", "TELLER", ColnGetIt, ","))
        Assert.Null(ColnGetIt)
    End Sub
End Class
