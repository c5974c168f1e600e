Imports Xunit

''' <summary>
''' Instrument ledger posting, called directly as the screens and end-of-day tasks would, on the
''' savings accounts ILP0001 to ILP0003 of tests/data.sql.
''' </summary>
Public Class LedgerPostingTests
    ''' <summary>
    ''' Each posting call takes a unique id as its first argument. Prefixing a fresh GUID gives
    ''' every call its own id, so no two tests or loop passes share one.
    ''' </summary>
    Private Shared Function UnqID() As String
        Return "ILP_" & Guid.NewGuid().ToString()
    End Function

    ''' <summary>
    ''' The ledger XML of one entry on a savings account: its header and one detail line.
    ''' </summary>
    Private Shared Function Ledger(ByVal grp As Integer, ByVal txn As String, ByVal opr As String, ByVal acct As String, ByVal side As String,
                                   ByVal amount As Decimal, ByVal approve As String, Optional ByVal contra As String = "ILPDEP") As String
        ' The header carries the account, operation, group and approval flag, and the detail line
        ' carries the debit or credit side and the amount. Both use the same TxnID and Ldgr so the
        ' two rows belong together. The detail's contra fields (branch 2, ILP0003) stay fixed
        ' whatever account is passed, and only ContraOprtnID can be changed.
        Return "<Ledger><NewDataSet><HeaderLdgr InsGrpID=""" & grp & """ TxnID=""" & txn & """ Ldgr=""DEP"" BrID=""1"" PrdID=""ILPSB"" AcctID=""" & acct &
            """ OprBrID=""1"" OprID=""" & opr & """ OprType=""WDL"" BusnsDt=""2026-12-15"" CyFK=""INR"" JVNo=""" & txn & """ FASTxnID="""" Approve=""" & approve &
            """ CrtdBy=""ilpuser"" CrtdDt=""2026-12-15"" MnLdgrInsGrpID=""0"" MnLdgrInsGrpSlNo=""0"" RVersion=""0"" />" &
            "<DetailLdgr TxnID=""" & txn & """ Ldgr=""DEP"" OptnTypeID=""1"" TxnType=""" & side & """ Amount=""" & amount & """ SetlmntID=""CASH"" ContraOprtnID=""" & contra &
            """ TxnBrID=""2"" TxnPrdID=""ILPSB"" TxnACNo=""ILP0003"" ValueDt=""2026-12-15"" Narration=""ILP test"" /></NewDataSet></Ledger>"
    End Function

    ''' <summary>
    ''' A voucher with one debit and one credit row.
    ''' </summary>
    Private Shared Function Voucher(ByVal vch As String, ByVal debit As Decimal, ByVal credit As Decimal) As String
        ' Debit and credit are separate arguments so that an unbalanced pair can be built, as with
        ' 100 against 90 in AnUnbalancedVoucherIsRefused. The debit row names SB001 and account
        ' ILP0001. The credit row names CSH001 with no product or account.
        Return "<TransactionDetails OprtngBrID=""1"" VchType=""CVR"" VchNo=""" & vch & """ PrdID=""ILPSB"" GLHeadID=""SB001"" AcctID=""ILP0001"" AcctBrID=""1"" " &
               "ValDt=""2026-12-15"" TxnType=""D"" DrAmt=""" & debit & """ CrAmt=""0"" CyID=""INR"" Narration=""ILP"" InitFrom=""DEP"" />" &
               "<TransactionDetails OprtngBrID=""1"" VchType=""CVR"" VchNo=""" & vch & """ PrdID="""" GLHeadID=""CSH001"" AcctID="""" AcctBrID=""1"" " &
               "ValDt=""2026-12-15"" TxnType=""C"" DrAmt=""0"" CrAmt=""" & credit & """ CyID=""INR"" Narration=""ILP"" InitFrom=""DEP"" />"
    End Function

    ''' <summary>
    ''' The FASTxnID given here is the TxnID that the voucher rows and the ledger header are
    ''' expected to carry. The tests query FAS_tVoucher by it. An empty value is passed when no
    ''' voucher goes with the call.
    ''' </summary>
    Private Shared Function TxnDetail(ByVal fasTxn As String) As String
        Return "<NewDataSet><TxnHdr BrID=""1"" BusnDt=""2026-12-15"" CrtdBy=""ilpuser"" CrtdDt=""2026-12-15"" FASTxnID=""" & fasTxn & """ /></NewDataSet>"
    End Function

    ''' <summary>
    ''' Reads only branch 1 and product ILPSB, so it serves the ILPSB accounts; the ledger-class
    ''' tests query SAM_tInstAcct by account alone instead. The account is bound as the positional
    ''' parameter, not pasted into the SQL.
    ''' </summary>
    Private Shared Function Baln(ByVal acct As String) As Decimal
        Return CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE BrID = '1' AND PrdID = 'ILPSB' AND AcctID = ?", acct))
    End Function

    <Fact>
    Public Sub PostsEntriesWithChargesAndABalancedVoucher()
        ' The arguments are: unique id, new ledger XML, old ledger XML (empty for a plain insert),
        ' voucher, transaction detail, "ONSCR", language, an empty error envelope, the override
        ' flag and a menu id. The result is expected as {"-1", group, "0"}, where "-1" marks
        ' success.
        Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), Ledger(47001, "T47001", "ILPWDL", "ILP0001", "D", 200, "Y"), "",
            Voucher("V47001", 200, 200), TxnDetail("F47001"), "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False, "ILPMNU")
        Assert.Equal({"-1", "47001", "0"}, ret)
        ' A debit of 200 is expected to leave the account at 800.
        Assert.Equal(800D, Baln("ILP0001"))
        ' The approved header must carry the FASTxnID that TxnDetail supplied, which ties the
        ' ledger entry to its voucher.
        Assert.Equal("F47001", Browser.Scalar("SELECT FASTxnID FROM SAM_tInstLdgrHdr WHERE InsGrpID = 47001 AND Approve = 'Y'"))
        Assert.Equal(200D, CDec(Browser.Scalar("SELECT Amount FROM SAM_tInstLdgrDet WHERE InsGrpID = 47001 AND TxnType = 'D'")))
        ' The charge of 10 under ILPCH1 appears in none of the inputs, so it must come from the
        ' account's product setup when the withdrawal posts.
        Assert.Equal(10D, CDec(Browser.Scalar("SELECT SUM(Amt) FROM SAM_tDmdChrg WHERE AcctID = 'ILP0001' AND PrdChrgID = 'ILPCH1'")))
        ' Debits and credits under F47001 are both expected to total 200, matching
        ' Voucher("V47001", 200, 200).
        Assert.Equal(200D, CDec(Browser.Scalar("SELECT SUM(DrAmt) FROM FAS_tVoucher WHERE TxnID = 'F47001'")))
        Assert.Equal(200D, CDec(Browser.Scalar("SELECT SUM(CrAmt) FROM FAS_tVoucher WHERE TxnID = 'F47001'")))
    End Sub

    <Fact>
    Public Sub TheSameGroupAndTransactionNumbersAtTwoBranchesAreTwoEntries()
        ' Both passes use group 47100 and transaction T47100. Only OprBrID, OprtngBrID and the
        ' FASTxnID suffix differ, so the operating branch must be part of the entry's key for the
        ' second pass not to overwrite the first.
        For Each br As String In {"1", "2"}
            Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(),
                Ledger(47100, "T47100", "ILPDEP", "ILP0003", "C", 30, "Y").Replace("OprBrID=""1""", "OprBrID=""" & br & """"), "",
                Voucher("V47100", 30, 30).Replace("OprtngBrID=""1""", "OprtngBrID=""" & br & """"), TxnDetail("F47100" & br), "ONSCR", "en-US", "<ERRMSG></ERRMSG>", True)
            Assert.Equal("-1", ret(0))
        Next
        ' The MySQL-style GROUP_CONCAT, ordered by branch, expects exactly two headers: branch 1
        ' with F471001 and branch 2 with F471002.
        Assert.Equal("1:F471001,2:F471002", Browser.Scalar("SELECT GROUP_CONCAT(OprBrID, ':', FASTxnID ORDER BY OprBrID) FROM SAM_tInstLdgrHdr WHERE InsGrpID = 47100"))
    End Sub

    <Fact>
    Public Sub ABusinessRuleBreachComesBackAsItsMessageUnlessOverridden()
        ' With the override False, a debit of 80 on an account holding 50 must be refused.
        Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), Ledger(47002, "T47002", "ILPDEP", "ILP0002", "D", 80, "Y"), "",
            Voucher("V47002", 80, 80), TxnDetail("F47002"), "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False)
        ' A refusal comes back as "0", with the rule message in the second element inside a
        ' BRExceptions block.
        Assert.Equal("0", ret(0))
        Assert.Contains("<BRExceptions><MSGID>BR001</MSGID><MSGVALUE>The balance of the account is not enough for this debit.</MSGVALUE>", ret(1))
        ' The refusal must leave nothing behind: no header, no voucher rows, and the balance still
        ' 50.
        Assert.Equal(0, CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tInstLdgrHdr WHERE InsGrpID = 47002")))
        Assert.Equal(0, CInt(Browser.Scalar("SELECT COUNT(*) FROM FAS_tVoucher WHERE TxnID = 'F47002'")))
        Assert.Equal(50D, Baln("ILP0002"))

        ' The same call with the override True posts anyway: 50 - 80 gives the -30 checked below.
        ret = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), Ledger(47002, "T47002", "ILPDEP", "ILP0002", "D", 80, "Y"), "",
            Voucher("V47002", 80, 80), TxnDetail("F47002"), "ONSCR", "en-US", "<ERRMSG></ERRMSG>", True)
        Assert.Equal("-1", ret(0))
        Assert.Equal(-30D, Baln("ILP0002"))
    End Sub

    <Fact>
    Public Sub AnUnbalancedVoucherIsRefused()
        ' The ledger XML is empty, so only the voucher is posted. A debit of 100 against a credit
        ' of 90 must be refused ("0") and write no voucher rows.
        Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), "", "", Voucher("V47003", 100, 90), TxnDetail("F47003"),
            "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False)
        Assert.Equal("0", ret(0))
        Assert.Equal(0, CInt(Browser.Scalar("SELECT COUNT(*) FROM FAS_tVoucher WHERE TxnID = 'F47003'")))
    End Sub

    <Fact>
    Public Sub AnApprovedEntryToTheInterBranchLedgerWritesItsRegister()
        ' The contra operation ILPIBT is the inter-branch one. No voucher is passed and the
        ' transaction detail has an empty FASTxnID.
        Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), Ledger(47004, "T47004", "ILPWDL", "ILP0003", "D", 75, "Y", "ILPIBT"), "",
            "", TxnDetail(""), "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False)
        Assert.Equal("-1", ret(0))
        ' The register row is found by the group number as OrgTxnId, with Opp 'Y', the main
        ' account ILP0003 and opposite branch 1. Its amount must be the posted 75.
        Assert.Equal(75D, CDec(Browser.Scalar("SELECT TxnAmt FROM IBT_tRegister WHERE OrgTxnId = '47004' AND Opp = 'Y' AND MainAcctId = 'ILP0003' AND OppBrId = '1'")))
    End Sub
    <Fact>
    Public Sub DeletesAGroupAndGivesBackItsBalance()
        Dim ilp As New clsInstLdgrPosting
        ' A credit of 40 is expected to raise ILP0004 to 540.
        Assert.Equal("-1", ilp.FnInsertInstLdgrEntry(UnqID(), Ledger(51001, "T51001", "ILPDEP", "ILP0004", "C", 40, "Y"), "", "", TxnDetail(""),
            "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False)(0))
        Assert.Equal(540D, Baln("ILP0004"))
        ' The delete takes a unique id, branch, business date, group and ledger. This call
        ' succeeds, yet the header is still counted afterwards.
        Assert.Equal("-1", ilp.FnDeleteInstLdgrEntry(UnqID(), "1", "2026-12-15", 51001, "DEP")(0))
        Assert.Equal(1, CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tInstLdgrHdr WHERE InsGrpID = 51001")))
        ' Only the call with the extra "N" argument removes the header, and the account falls back
        ' from 540 to 500.
        Assert.Equal("-1", ilp.FnDeleteInstLdgrEntry(UnqID(), "1", "2026-12-15", 51001, "DEP", "N")(0))
        Assert.Equal(0, CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tInstLdgrHdr WHERE InsGrpID = 51001")))
        Assert.Equal(500D, Baln("ILP0004"))
    End Sub

    <Fact>
    Public Sub ReversesAVoucherAndWritesItsReplacement()
        ' The voucher data layer is called directly, with no ledger posting in between.
        Dim fas As New WELNONO.FAS.clsDAL_VoucherEntry
        ' The call passes the voucher to reverse (V60, 100 each side) and its replacement (V60N,
        ' 120 each side) for branch ILPBR.
        Dim ret() As String = fas.FuncReverseVoucherEntry(UnqID(), "ILPBR", "2026-12-15", Voucher("V60", 100, 100), Voucher("V60N", 120, 120), "ilpuser", "2026-12-15")
        Assert.Equal("-1", ret(0))
        ' The reversal is stored under TxnID '1' and VchNo '1'. V60 credited CSH001 with 100, so
        ' the reversal shows CSH001 as a debit of 100 on the business date. The "100.00" shows the
        ' amount column keeps two decimals.
        Assert.Equal("100.00 D 2026-12-15", Browser.Scalar("SELECT CONCAT(DrAmt, ' ', TxnType, ' ', BusnDt) FROM FAS_tVoucher WHERE BrID = 'ILPBR' AND TxnID = '1' AND GLHeadID = 'CSH001' AND VchNo = '1'"))
        ' Likewise, SB001 was debited 100 in V60 and is credited 100 in the reversal.
        Assert.Equal(100D, CDec(Browser.Scalar("SELECT SUM(CrAmt) FROM FAS_tVoucher WHERE BrID = 'ILPBR' AND TxnID = '1' AND GLHeadID = 'SB001'")))
        ' The second element returns the TxnID given to the replacement, "2", one past the
        ' reversal's "1".
        Assert.Equal("2", ret(1))
        Assert.Equal(120D, CDec(Browser.Scalar("SELECT SUM(DrAmt) FROM FAS_tVoucher WHERE BrID = 'ILPBR' AND TxnID = '2' AND VchNo = 'V60N'")))
        Assert.Equal(120D, CDec(Browser.Scalar("SELECT SUM(CrAmt) FROM FAS_tVoucher WHERE BrID = 'ILPBR' AND TxnID = '2'")))

        ' The insert's result is not checked. It only sets up F60M with 12.34 on each side for the
        ' modify below.
        fas.FuncInsertVoucherEntry(UnqID(), "ILPBR", "2026-12-15", Voucher("V60M", 12.34D, 12.34D), "ilpuser", "2026-12-15", "F60M")
        ' The modify returns success, the same FASTxnID and an empty third element. The result is
        ' converted to a String array because that is how the comparison is made.
        Assert.Equal({"-1", "F60M", ""}, CType(fas.FuncModifyVoucherEntry(UnqID(), "ILPBR", "2026-12-15", Voucher("V60M", 15, 15), "ilpuser", "2026-12-15", "F60M"), String()))
        ' Two rows with debits of 15 mean the modified voucher replaced the 12.34 rows instead of
        ' being added beside them.
        Assert.Equal("2 15.00", Browser.Scalar("SELECT CONCAT(COUNT(*), ' ', SUM(DrAmt)) FROM FAS_tVoucher WHERE TxnID = 'F60M'"))
    End Sub
    ''' <summary>
    ''' The business row (XMLMain) of one entry for a ledger class, as the dispatch hands it on.
    ''' </summary>
    Private Shared Function Business(ByVal grp As Integer, ByVal opr As String, ByVal prd As String, ByVal acct As String, ByVal amount As Decimal,
                                     ByVal contraOpr As String, ByVal contraPrd As String, ByVal contraAcct As String, ByVal jv As String, Optional ByVal ldgr As String = "") As String
        ' One Table row carries the entry, the contra account (TxnProduct, TxnACNo, AOprtnID) and
        ' the amount, given both as TxnAmount and Principal. GrdRecStatus "I" marks an insert. The
        ' ledger code fills both Ldgr and OLedgr. FASTxnID is left empty for callers to replace.
        Return "<NewDataSet><Table HdrUnqID=""1"" BrID=""1"" PrdID=""" & prd & """ AcctID=""" & acct & """ OprBrID=""1"" OprID=""" & opr & """ OprType="""" " &
            "BusnsDt=""2026-12-15"" CrtdBy=""ilpuser"" CrtdDt=""2026-12-15"" CshrID=""C1"" CyFK=""INR"" CyID=""INR"" FASTxnID="""" FrmIDH=""N"" " &
            "GrdRecStatus=""I"" InsGrpID=""" & grp & """ InsGrpSlNo=""1"" LstIGrpSlNo=""1"" JVNo=""" & jv & """ Lang=""en-US"" LstApprvdBy="""" LstApprvdDt="""" " &
            "MnLdgr="""" MnLdgrInsGrpID=""0"" MnLdgrInsGrpSlNo=""0"" Narration=""ILP"" Option=""CASH"" ScrID=""ILPSCR"" TokenNo=""0"" TxnSrc=""ILPSCR"" " &
            "TxnAmount=""" & amount & """ TxnBranch=""1"" TxnProduct=""" & contraPrd & """ TxnACNo=""" & contraAcct & """ AOprtnID=""" & contraOpr & """ " &
            "ValueDt=""2026-12-15"" AvailDt=""2026-12-15"" VchType=""CVR"" HeadName=""Principal"" TxnChqDt="""" TxnChqNo="""" TxnDraweeBnk="""" " &
            "TxnDraweeBrn="""" TxnInFavour="""" CBOChequeType="""" TXTMICRNO="""" IBTNo="""" Ldgr=""" & ldgr & """ OLedgr=""" & ldgr & """ ActMnLdgr="""" " &
            "Principal=""" & amount & """ Baln=""Y"" TmpVch=""N"" IsExists=""N"" ShowToHO=""N"" ShowToResBr=""N"" ResEntry=""N"" OrgEntry=""N"" /></NewDataSet>"
    End Function

    ''' <summary>
    ''' The settlement row (XMLSetlmt) of that entry: the amount and the contra account.
    ''' </summary>
    Private Shared Function Settlement(ByVal amount As Decimal, ByVal contraOpr As String, ByVal contraPrd As String, ByVal contraAcct As String, Optional ByVal extra As String = "") As String
        ' Extra attributes are pasted just before the closing of the row. This is how an IDH
        ' settlement brings its GL head fields.
        Return "<NewDataSet><Table HdrUnqID=""1"" SetlmntID=""CASH"" SetlmntOptnName=""Cash"" SetlmntOptnID=""CASH"" TxnAmount=""" & amount & """ ValueDt=""2026-12-15"" " &
            "AvailDt=""2026-12-15"" Narration=""ILP"" TxnBrID=""1"" TxnPrdID=""" & contraPrd & """ TxnACNo=""" & contraAcct & """ ContraOprtnID=""" & contraOpr & """ " &
            "TokenNo=""0"" TxnChqNo="""" TxnChqSlNo="""" TxnChqDt="""" TxnDraweeBnk="""" TxnDraweeBrn="""" TxnInFavourof="""" Realised=""N"" RealisedDt="""" FASTxnID="""" " &
            "GrdRecStatus=""I"" InsGrpSlNo=""1"" MnLdgrInsGrpID=""0"" MnLdgrInsGrpSlNo=""0"" OptnType="""" TXTMICRNO="""" CBOChequeType="""" InstPost=""N"" Amount=""" & amount & """ " & extra & " /></NewDataSet>"
    End Function

    <Fact>
    Public Sub CashAndDepositLedgersBuildAPairThatPostsWithABalancedVoucher()
        ' The cash side is on ILPCSH1, with the deposit account ILP0005 as its contra.
        Dim csh() As String = New clsCSHInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), Business(52001, "ILPDEP", "ILPCS", "ILPCSH1", 300, "ILPDEP", "ILPSB", "ILP0005", "J52001"),
            Settlement(300, "ILPDEP", "ILPSB", "ILP0005"), "Y", "", False)
        ' The first element is the status. The second and third are the ledger XML and voucher XML
        ' that the class built, which get posted below.
        Assert.Equal("-1", csh(0))
        ' The deposit side mirrors the cash side: ILP0005 with the cash account as its contra
        ' through ILPCIN. Both sides share group 52001 and JV J52001.
        Dim dep() As String = New clsDEPInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), Business(52001, "ILPDEP", "ILPSB", "ILP0005", 300, "ILPCIN", "ILPCS", "ILPCSH1", "J52001"),
            Settlement(300, "ILPCIN", "ILPCS", "ILPCSH1"), "Y", "", False)
        Assert.Equal("-1", dep(0))
        ' The two sides' ledger fragments are joined, and so are their voucher fragments, so that
        ' one posting call writes both entries and one voucher.
        Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), csh(1) & dep(1), "", csh(2) & dep(2), TxnDetail("F52001"),
            "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False)
        Assert.Equal({"-1", "52001", "0"}, ret)
        ' The credit of 300 is expected to leave ILP0005 at 300.
        Assert.Equal(300D, Baln("ILP0005"))
        ' The voucher must debit CSH001 by 300 and credit SB001 by 300, so the legs built by the
        ' two classes balance.
        Assert.Equal(300D, CDec(Browser.Scalar("SELECT DrAmt FROM FAS_tVoucher WHERE TxnID = 'F52001' AND GLHeadID = 'CSH001'")))
        Assert.Equal(300D, CDec(Browser.Scalar("SELECT CrAmt FROM FAS_tVoucher WHERE TxnID = 'F52001' AND GLHeadID = 'SB001'")))
    End Sub
    ''' <summary>
    ''' Each ledger class, as the dispatch picks it, builds its entry and voucher for a credit
    ''' of 100 paid in cash; posted with the cash leg, the voucher balances.
    ''' </summary>
    <Theory>
    <InlineData("LON", 55001)>
    <InlineData("INS", 55002)>
    <InlineData("CUS", 56001)>
    <InlineData("INT", 57001)>
    <InlineData("BRS", 53001)>
    <InlineData("IDH", 58001)>
    <InlineData("IBT", 59001)>
    <InlineData("FAM", 54001)>
    Public Sub EachLedgerClassBuildsAnEntryThatPostsWithTheCashLeg(ByVal ldgr As String, ByVal grp As Integer)
        ' The test data names each ledger's account ILP<ledger>1, for example ILPLON1.
        Dim acct As String = "ILP" & ldgr & "1"
        ' LedgerClass returns Object, so this call binds late, by name, at run time. That lets the
        ' one line drive every ledger class.
        Dim own() As String = LedgerClass(ldgr).FnInsertInstLdgrEntry(UnqID(), OwnBusiness(ldgr, grp, 100), OwnSettlement(ldgr, 100), "Y", "", False)
        Assert.Equal("-1", own(0))
        ' The cash leg is built against the same group with the same amount of 100.
        Dim csh() As String = New clsCSHInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), CashBusiness(ldgr, grp, 100), CashSettlement(ldgr, 100), "Y", "", False)
        Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), csh(1) & own(1), "", csh(2) & own(2), TxnDetail("F" & grp),
            "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False)
        ' The posting must return the group given in the InlineData row.
        Assert.Equal({"-1", CStr(grp), "0"}, ret)
        ' LON and INS accounts are expected at -100 after a credit of 100, and all other ledgers
        ' at +100.
        Assert.Equal(If(ldgr = "LON" Or ldgr = "INS", -100D, 100D), CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE AcctID = ?", acct)))
        ' Each ledger's credit of 100 is expected under the GL head named GL<ledger>, for example
        ' GLLON.
        Assert.Equal(100D, CDec(Browser.Scalar("SELECT CrAmt FROM FAS_tVoucher WHERE TxnID = ? AND GLHeadID = ?", "F" & grp, "GL" & ldgr)))
    End Sub
    ''' <summary>
    ''' Picks the class the dispatch would use. LON and INS share one class. IBT maps to
    ''' clsIBRInstLdgrPosting. DEP, FAM and any other code fall to clsDEPInstLdgrPosting.
    ''' </summary>
    Private Shared Function LedgerClass(ByVal ldgr As String) As Object
        Select Case ldgr
            Case "LON", "INS" : Return New clsLONInstLdgrPosting
            Case "CUS" : Return New clsCUSInstLdgrPosting
            Case "INT" : Return New clsINTInstLdgrPosting
            Case "BRS" : Return New clsBRSInstLdgrPosting
            Case "IDH" : Return New clsIDHInstLdgrPosting
            Case "IBT" : Return New clsIBRInstLdgrPosting
            Case Else : Return New clsDEPInstLdgrPosting
        End Select
    End Function

    ''' <summary>
    ''' The rows of a credit of an amount to account ILP<ledger>1 paid in cash (the own side) and
    ''' of its cash leg; an IDH entry stands for a deposit and carries its heads in its rows.
    ''' </summary>
    Private Shared Function OwnBusiness(ByVal ldgr As String, ByVal grp As Integer, ByVal amount As Decimal, Optional ByVal fasTxn As String = "") As String
        ' The own side credits ILP<ledger>1 under operation ILP<ledger>C, with the cash account
        ' ILPCSH1 as contra through ILPCIN. An IDH row is sent with ledger DEP. The optional
        ' FASTxnID fills the row's single empty FASTxnID attribute.
        Return Business(grp, "ILP" & ldgr & "C", "ILP" & ldgr, "ILP" & ldgr & "1", amount, "ILPCIN", "ILPCS", "ILPCSH1", "J" & grp, If(ldgr = "IDH", "DEP", ldgr)).Replace("FASTxnID=""""", "FASTxnID=""" & fasTxn & """")
    End Function

    Private Shared Function OwnSettlement(ByVal ldgr As String, ByVal amount As Decimal) As String
        ' Only IDH gets the extra GL head attributes: head GLIDH, credit side, option type 1.
        ' Every other ledger gets a plain settlement.
        Return Settlement(amount, "ILPCIN", "ILPCS", "ILPCSH1", If(ldgr = "IDH", "GLHeadName=""Principal"" OptnName=""Principal"" OptnID=""GLIDH"" TxnType=""C"" AcctSlNo=""0"" OptnTypeID=""1"" GLHeadID=""GLIDH"" GLHeadIdCD=""C"" VchType=""CVR""", ""))
    End Function

    Private Shared Function CashBusiness(ByVal ldgr As String, ByVal grp As Integer, ByVal amount As Decimal, Optional ByVal fasTxn As String = "") As String
        ' The cash side is on ILPCSH1, with the own account as its contra. No ledger code is
        ' passed, so Ldgr and OLedgr stay empty.
        Return Business(grp, "ILP" & ldgr & "C", "ILPCS", "ILPCSH1", amount, "ILP" & ldgr & "C", "ILP" & ldgr, "ILP" & ldgr & "1", "J" & grp).Replace("FASTxnID=""""", "FASTxnID=""" & fasTxn & """")
    End Function

    Private Shared Function CashSettlement(ByVal ldgr As String, ByVal amount As Decimal) As String
        ' The cash settlement points back to the own account and operation.
        Return Settlement(amount, "ILP" & ldgr & "C", "ILP" & ldgr, "ILP" & ldgr & "1")
    End Function

    ''' <summary>
    ''' An entry of each ledger class with an approval step is posted unapproved, which moves no
    ''' balance, then approved through the class: the approved entry takes the place of the
    ''' unapproved one and posts with a balanced voucher.
    ''' </summary>
    <Theory>
    <InlineData("DEP", 54101)>
    <InlineData("CUS", 56101)>
    <InlineData("INT", 57101)>
    <InlineData("BRS", 53101)>
    <InlineData("IDH", 58101)>
    <InlineData("IBT", 59101)>
    Public Sub EachLedgerClassApprovesAnEntry(ByVal ldgr As String, ByVal grp As Integer)
        Dim acct As String = "ILP" & ldgr & "1"
        ' "N" as the approve argument posts the entry unapproved.
        Dim own() As String = LedgerClass(ldgr).FnInsertInstLdgrEntry(UnqID(), OwnBusiness(ldgr, grp, 30), OwnSettlement(ldgr, 30), "N", "", False)
        Dim csh() As String = New clsCSHInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), CashBusiness(ldgr, grp, 30), CashSettlement(ldgr, 30), "N", "", False)
        ' No voucher and an empty FASTxnID are passed, since nothing is due to the ledger until
        ' approval.
        Assert.Equal({"-1", CStr(grp), "0"}, New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), csh(1) & own(1), "", "", TxnDetail(""),
            "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False))
        ' This balance is read after the unapproved post, so the check below attributes the full
        ' 30 to the approval.
        Dim before As Decimal = CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE AcctID = ?", acct))
        ' The header must still be unapproved at this point.
        Assert.Equal("N", Browser.Scalar("SELECT Approve FROM SAM_tInstLdgrHdr WHERE InsGrpID = ? AND AcctID = ?", grp, acct))

        ' The approve call gets the same rows, now carrying FASTxnID F<group>. The ledger XML it
        ' returns is the approved entry.
        Dim ownA() As String = LedgerClass(ldgr).FnApproveInstLdgrEntry(UnqID(), OwnBusiness(ldgr, grp, 30, "F" & grp), OwnSettlement(ldgr, 30), "Y", "", False)
        Assert.Equal("-1", ownA(0))
        Dim cshA() As String = New clsCSHInstLdgrPosting().FnApproveInstLdgrEntry(UnqID(), CashBusiness(ldgr, grp, 30, "F" & grp), CashSettlement(ldgr, 30), "Y", "", False)
        ' The unapproved XML from the first round is passed as the second argument, as the entries
        ' to be replaced by the approved ones.
        Assert.Equal({"-1", CStr(grp), "0"}, New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), cshA(1) & ownA(1), csh(1) & own(1), cshA(2) & ownA(2), TxnDetail("F" & grp),
            "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False))
        ' The approval alone must raise the balance by 30.
        Assert.Equal(before + 30D, CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE AcctID = ?", acct)))
        ' Exactly one approved header for the account means the approved entry replaced the
        ' unapproved one instead of being added beside it.
        Assert.Equal(1, CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tInstLdgrHdr WHERE InsGrpID = ? AND AcctID = ? AND Approve = 'Y'", grp, acct)))
        ' Credits under F<group> must total the 30 that was approved.
        Assert.Equal(30D, CDec(Browser.Scalar("SELECT SUM(CrAmt) FROM FAS_tVoucher WHERE TxnID = ?", "F" & grp)))
    End Sub
    ''' <summary>
    ''' An unapproved entry of each ledger class with a modify step is modified through the
    ''' class to a new amount; the modified entry takes the place of the old one.
    ''' </summary>
    <Theory>
    <InlineData("DEP", 54201)>
    <InlineData("CUS", 56201)>
    <InlineData("INT", 57201)>
    <InlineData("BRS", 53201)>
    <InlineData("IDH", 58201)>
    <InlineData("IBT", 59201)>
    Public Sub EachLedgerClassModifiesAnEntry(ByVal ldgr As String, ByVal grp As Integer)
        Dim acct As String = "ILP" & ldgr & "1"
        ' Both sides are posted unapproved with 30, so they can still be modified.
        Dim own() As String = LedgerClass(ldgr).FnInsertInstLdgrEntry(UnqID(), OwnBusiness(ldgr, grp, 30), OwnSettlement(ldgr, 30), "N", "", False)
        Dim csh() As String = New clsCSHInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), CashBusiness(ldgr, grp, 30), CashSettlement(ldgr, 30), "N", "", False)
        Assert.Equal("-1", New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), csh(1) & own(1), "", "", TxnDetail(""), "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False)(0))

        ' The update call gets the same rows with the new amount of 45.
        Dim ownM() As String = LedgerClass(ldgr).FnUpdateInstLdgrEntry(UnqID(), OwnBusiness(ldgr, grp, 45), OwnSettlement(ldgr, 45), "N", "", False)
        Assert.Equal("-1", ownM(0))
        Dim cshM() As String = New clsCSHInstLdgrPosting().FnUpdateInstLdgrEntry(UnqID(), CashBusiness(ldgr, grp, 45), CashSettlement(ldgr, 45), "N", "", False)
        ' The old XML goes in second place, as the entries the modified ones replace.
        Assert.Equal("-1", New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), cshM(1) & ownM(1), csh(1) & own(1), "", TxnDetail(""), "ONSCR", "en-US", "<ERRMSG></ERRMSG>", False)(0))
        ' Detail rows are joined to headers on group, ledger and TxnID. Summing them for the own
        ' account must give 45, not 30 + 45.
        Assert.Equal(45D, CDec(Browser.Scalar("SELECT SUM(d.Amount) FROM SAM_tInstLdgrDet d JOIN SAM_tInstLdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID " &
                                              "WHERE h.InsGrpID = ? AND h.AcctID = ?", grp, acct)))
        ' Two headers, own and cash, confirm that the old entries were replaced.
        Assert.Equal(2, CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tInstLdgrHdr WHERE InsGrpID = ?", grp)))
    End Sub
    <Fact>
    Public Sub ALedgerClassReturnsTheBusinessRuleMessageUnlessOverridden()
        ' The row describes a withdrawal of 100 from ILP0006 to cash through ILPCOUT, under ledger
        ' DEP.
        Dim biz As String = Business(54301, "ILPWDL", "ILPSB", "ILP0006", 100, "ILPCOUT", "ILPCS", "ILPCSH1", "J54301", "DEP")
        Dim ret() As String = New clsDEPInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), biz, Settlement(100, "ILPCOUT", "ILPCS", "ILPCSH1"), "Y", "", False)
        ' With the override False, the ledger class itself refuses the debit and returns BR001,
        ' before any posting is made.
        Assert.Equal("0", ret(0))
        Assert.Contains("<BRExceptions><MSGID>BR001</MSGID><MSGVALUE>The balance of the account is not enough for this debit.</MSGVALUE>", ret(1))
        ' With the override True, it builds the entry, and its ledger XML names the account.
        ret = New clsDEPInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), biz, Settlement(100, "ILPCOUT", "ILPCS", "ILPCSH1"), "Y", "", True)
        Assert.Equal("-1", ret(0))
        Assert.Contains("AcctID=""ILP0006""", ret(1))
    End Sub
    ''' <summary>
    ''' The ledger XML of one side of a pair, as the screens hand it to the pair posting: the
    ''' business row as HeaderLdgr and its settlement as DetailLdgr.
    ''' </summary>
    Private Shared Function Side(ByVal biz As String, ByVal setl As String) As String
        ' The Table row is renamed to HeaderLdgr and the settlement row to DetailLdgr. Both
        ' NewDataSet wrappers are stripped and the pair is wrapped in one. This works only because
        ' each input holds exactly one Table row opening with "<NewDataSet><Table ".
        Return "<NewDataSet>" & biz.Replace("<NewDataSet><Table ", "<HeaderLdgr ").Replace("</NewDataSet>", "") &
            setl.Replace("<NewDataSet><Table ", "<DetailLdgr ").Replace("</NewDataSet>", "") & "</NewDataSet>"
    End Function

    <Fact>
    Public Sub PostsAnOwnAndOppositeLedgerPairWithItsVoucher()
        ' The own side is the cash ledger on ILPCSH1 and carries FASTxnID F48001. Its contra is
        ' the deposit account ILPDEP1.
        Dim own As String = Side(Business(48001, "ILPDEPC", "ILPCS", "ILPCSH1", 60, "ILPDEPC", "ILPDEP", "ILPDEP1", "J48001", "CSH").Replace("FASTxnID=""""", "FASTxnID=""F48001"""), CashSettlement("DEP", 60))
        ' The opposite side is the deposit ledger on ILPDEP1, with no FASTxnID of its own.
        Dim opp As String = Side(Business(48001, "ILPDEPC", "ILPDEP", "ILPDEP1", 60, "ILPCIN", "ILPCS", "ILPCSH1", "J48001", "DEP"), OwnSettlement("DEP", 60))
        Dim before As Decimal = CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE AcctID = 'ILPDEP1'"))
        ' This overload takes the own side, the opposite side, a menu id and "ONSCR", with no
        ' voucher. It is expected to return the group in the second element.
        Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), own, opp, "ILPMNU", "ONSCR")
        Assert.Equal("-1", ret(0))
        Assert.Equal("48001", ret(1))
        Assert.Equal(before + 60D, CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE AcctID = 'ILPDEP1'")))
        ' The DEP header carries F48001 although only the cash side supplied it, so the pair must
        ' share one FASTxnID.
        Dim fasTxn As String = CStr(Browser.Scalar("SELECT FASTxnID FROM SAM_tInstLdgrHdr WHERE InsGrpID = 48001 AND Ldgr = 'DEP'"))
        Assert.Equal("F48001", fasTxn)
        ' The voucher built from the pair must balance at 60 each side.
        Assert.Equal(60D, CDec(Browser.Scalar("SELECT SUM(DrAmt) FROM FAS_tVoucher WHERE TxnID = ?", fasTxn)))
        Assert.Equal(60D, CDec(Browser.Scalar("SELECT SUM(CrAmt) FROM FAS_tVoucher WHERE TxnID = ?", fasTxn)))
    End Sub
    <Fact>
    Public Sub APairAgainstTheInterBranchLedgerWritesItsRegister()
        ' The contra operation ILPIBT on the cash side makes this an inter-branch pair.
        Dim own As String = Side(Business(48002, "ILPDEPC", "ILPCS", "ILPCSH1", 65, "ILPIBT", "ILPDEP", "ILPDEP1", "J48002", "CSH").Replace("FASTxnID=""""", "FASTxnID=""F48002"""), CashSettlement("DEP", 65))
        Dim opp As String = Side(Business(48002, "ILPDEPC", "ILPDEP", "ILPDEP1", 65, "ILPCIN", "ILPCS", "ILPCSH1", "J48002", "DEP"), OwnSettlement("DEP", 65))
        ' Take(2) compares only status and group, whatever follows them.
        Assert.Equal({"-1", "48002"}, New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), own, opp, "ILPMNU", "ONSCR").Take(2))
        ' The register row is keyed by the group and names the cash account as its main account.
        Assert.Equal(65D, CDec(Browser.Scalar("SELECT TxnAmt FROM IBT_tRegister WHERE OrgTxnId = '48002' AND MainAcctId = 'ILPCSH1'")))
    End Sub
    ''' <summary>
    ''' The screen XML of a posting on main ledger ldgr: the session values, the ledger table
    ''' of the screen and TBLCONTROL with the business-option rows (BOXML).
    ''' </summary>
    Private Shared Function ScreenXml(ByVal ldgr As String, ByVal opr As String, ByVal boRows As String, ByVal busnColumns As String,
                                      Optional ByVal mnu As String = "ILPMNU", Optional ByVal grp As String = "0", Optional ByVal deleted As String = "") As String
        ' The session values go in ENTITY. The screen's header table is named
        ' <ledger>_tInstLdgrHdr and holds the operation and group, with "0" for a new entry. BOXML
        ' and DeletedRec are escaped with SecurityElement.Escape, so their rows travel as text
        ' inside TBLCONTROL rather than as child elements.
        Return "<SCRXML><ENTITY><EVBRID>1</EVBRID><evUsrId>ilpuser</evUsrId><evMnuId>" & mnu & "</evMnuId><evLogDt>2026-12-15</evLogDt>" &
            "<evUsrBrwLang>en-US</evUsrBrwLang><EVBUSNSDT>2026-12-15</EVBUSNSDT><evOprtnTag>N</evOprtnTag></ENTITY><DATA><NewDataSet>" &
            "<" & ldgr & "_tInstLdgrHdr><OprID>" & opr & "</OprID><InsGrpID>" & grp & "</InsGrpID></" & ldgr & "_tInstLdgrHdr><TBLCONTROL><BOXML>" &
            Security.SecurityElement.Escape("<NewDataSet>" & boRows & "</NewDataSet>") & "</BOXML><ActualApp></ActualApp><DeletedRec>" & Security.SecurityElement.Escape(deleted) & "</DeletedRec>" &
            "<CHKForIDH>N</CHKForIDH><TxnSrc>ILPSCR</TxnSrc><BusnColumns>" & busnColumns & "</BusnColumns><BusnHdnColumns></BusnHdnColumns></TBLCONTROL>" &
            "</NewDataSet></DATA><ERRMSG></ERRMSG></SCRXML>"
    End Function

    <Fact>
    Public Sub PostsFromTheScreenBusinessOptions()
        ' The business-option row is built from Business: Option becomes TCSH, the row loses its
        ' wrapper, and it gains TxnID, IsIDH, TxnJVNo, PKID, AutoCr and a Cash amount of 70. Group
        ' 0 lets the posting assign the group.
        Dim bo As String = Business(0, "ILPDEPC", "ILPDEP", "ILPDEP1", 70, "ILPDEPC", "ILPDEP", "ILPDEP1", "J48101", "CSH").Replace("Option=""CASH""", "Option=""TCSH""").Replace("<NewDataSet><Table ", "<Table TxnID="""" IsIDH=""N"" TxnJVNo=""J48101"" PKID=""1"" AutoCr=""Y"" Cash=""70"" ").Replace("</NewDataSet>", "")
        Dim before As Decimal = CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE AcctID = 'ILPCSH1'"))
        ' The screen call takes the screen XML, the ledger twice ("CSH") and the override flag.
        ' The group it assigns comes back as the second element.
        Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), ScreenXml("CSH", "ILPDEPC", bo, "BrID,PrdID,AcctID,OprID,OprBrID,CshrID"), "CSH", "CSH", False)
        Assert.Equal("-1", ret(0))
        Dim grp As String = ret(1)
        ' The row names ILPDEP1, yet the cash account ILPCSH1 is expected to rise by the 70 as
        ' well.
        Assert.Equal(before + 70D, CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE AcctID = 'ILPCSH1'")))
        ' The deposit side must be written as a credit of 70 in the assigned group.
        Assert.Equal("C", Browser.Scalar("SELECT d.TxnType FROM SAM_tInstLdgrDet d JOIN SAM_tInstLdgrHdr h ON h.InsGrpID = d.InsGrpID AND h.Ldgr = d.Ldgr AND h.TxnID = d.TxnID " &
                                         "WHERE h.InsGrpID = ? AND h.AcctID = 'ILPDEP1' AND d.Amount = 70", grp))
        ' The voucher's TxnID is the group number, and its VchNo is the JV from the row.
        Assert.Equal(70D, CDec(Browser.Scalar("SELECT DrAmt FROM FAS_tVoucher WHERE TxnID = ? AND VchNo = 'J48101' AND GLHeadID = 'CSH001'", grp)))
        Assert.Equal(70D, CDec(Browser.Scalar("SELECT CrAmt FROM FAS_tVoucher WHERE TxnID = ? AND VchNo = 'J48101' AND GLHeadID = 'GLDEP'", grp)))
    End Sub
    Private Shared Function ScreenBO(ByVal amount As Decimal, ByVal jv As String, Optional ByVal txn As String = "", Optional ByVal status As String = "I") As String
        ' This is the same row as in PostsFromTheScreenBusinessOptions, minus the Cash attribute.
        ' It adds a TxnID and a grid status: "I" to insert, "A" to approve, "M" to modify.
        Return Business(0, "ILPDEPC", "ILPDEP", "ILPDEP1", amount, "ILPDEPC", "ILPDEP", "ILPDEP1", jv, "CSH").Replace("Option=""CASH""", "Option=""TCSH""").Replace("GrdRecStatus=""I""", "GrdRecStatus=""" & status & """").Replace("<NewDataSet><Table ", "<Table TxnID=""" & txn & """ IsIDH=""N"" TxnJVNo=""" & jv & """ PKID=""1"" AutoCr=""Y"" ").Replace("</NewDataSet>", "")
    End Function

    <Fact>
    Public Sub ApprovesAnEntryPostedFromTheScreen()
        Dim ilp As New clsInstLdgrPosting
        ' Under menu ILPAPR the post is expected to leave both headers unapproved.
        Dim ret() As String = ilp.FnInsertInstLdgrEntry(UnqID(), ScreenXml("CSH", "ILPDEPC", ScreenBO(80, "J50001"), "BrID,PrdID,AcctID,OprID,OprBrID,CshrID", "ILPAPR"), "CSH", "CSH", False)
        Assert.Equal("-1", ret(0))
        Dim grp As String = ret(1)
        Assert.Equal(2, CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tInstLdgrHdr WHERE InsGrpID = ? AND Approve = 'N'", grp)))
        Dim before As Decimal = CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE AcctID = 'ILPDEP1'"))
        ' The cash header's TxnID is fed back into the approval row so that the approval names the
        ' existing entry.
        Dim txn As String = CStr(Browser.Scalar("SELECT TxnID FROM SAM_tInstLdgrHdr WHERE InsGrpID = ? AND Ldgr = 'CSH'", grp))

        ' The approval goes through the screen path with status "A" and the existing group.
        ret = New clsInstLdgrPosting().FnApproveInstLdgrEntry(UnqID(), ScreenXml("CSH", "ILPDEPC", ScreenBO(80, "J50001", txn, "A"), "BrID,PrdID,AcctID,OprID,OprBrID,CshrID", "ILPAPR", grp), "CSH", "CSH", False)
        Assert.Equal("-1", ret(0))
        Assert.Equal(grp, ret(1))
        ' ILPDEP1 is expected to rise by 80 only on approval.
        Assert.Equal(before + 80D, CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE AcctID = 'ILPDEP1'")))
        Assert.Equal(0, CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tInstLdgrHdr WHERE InsGrpID = ? AND Approve = 'N'", grp)))
        ' Both legs of J50001 must total 80, CSH001 debited and GLDEP credited.
        Assert.Equal(80D, CDec(Browser.Scalar("SELECT SUM(DrAmt) FROM FAS_tVoucher WHERE VchNo = 'J50001' AND GLHeadID = 'CSH001'")))
        Assert.Equal(80D, CDec(Browser.Scalar("SELECT SUM(CrAmt) FROM FAS_tVoucher WHERE VchNo = 'J50001' AND GLHeadID = 'GLDEP'")))
    End Sub
    <Fact>
    Public Sub ModifiesAnEntryPostedFromTheScreen()
        ' The entry is posted under ILPAPR, so it stays unapproved and can be modified.
        Dim ret() As String = New clsInstLdgrPosting().FnInsertInstLdgrEntry(UnqID(), ScreenXml("CSH", "ILPDEPC", ScreenBO(40, "J49001"), "BrID,PrdID,AcctID,OprID,OprBrID,CshrID", "ILPAPR"), "CSH", "CSH", False)
        Dim grp As String = ret(1)
        Dim txn As String = CStr(Browser.Scalar("SELECT TxnID FROM SAM_tInstLdgrHdr WHERE InsGrpID = ? AND Ldgr = 'CSH'", grp))

        ' The modify row carries the existing TxnID, status "M" and the new amount of 95.
        ret = New clsInstLdgrPosting().FnUpdateInstLdgrEntry(UnqID(), ScreenXml("CSH", "ILPDEPC", ScreenBO(95, "J49001", txn, "M"), "BrID,PrdID,AcctID,OprID,OprBrID,CshrID", "ILPAPR", grp), "CSH", "CSH", False)
        Assert.Equal("-1", ret(0))
        Assert.Equal(2, CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tInstLdgrHdr WHERE InsGrpID = ?", grp)))
        ' Both headers remain and each detail now carries 95: 2 × 95 = 190. Any leftover 40 would
        ' make the sum 230.
        Assert.Equal(190D, CDec(Browser.Scalar("SELECT SUM(Amount) FROM SAM_tInstLdgrDet WHERE InsGrpID = ?", grp)))
        ' Modifying must not approve anything.
        Assert.Equal(0, CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tInstLdgrHdr WHERE InsGrpID = ? AND Approve = 'Y'", grp)))
    End Sub
End Class
