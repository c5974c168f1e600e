Imports System.IO
Imports Xunit

''' <summary>
''' The end-of-day tasks, called as the scheduler would. They purge shared tables, so they run
''' alone, after the other classes.
''' </summary>
<CollectionDefinition("EOD", DisableParallelization:=True)>
Public Class EODCollection
End Class

''' <summary>
''' The collection name ties this class to the definition above, whose disabled parallelization
''' keeps these purging tests from running alongside the others.
''' </summary>
<Collection("EOD")>
Public Class EODTests
    ''' <summary>
    ''' Joins every status row of one task name in TaskStatusID order. A task that first succeeds
    ''' and then fails reads Started,Completed,Started,Failed, and a task never run gives Nothing.
    ''' </summary>
    Private Shared Function TaskStatus(ByVal task As String) As String
        Return CStr(Browser.Scalar("SELECT GROUP_CONCAT(Status ORDER BY TaskStatusID SEPARATOR ',') FROM SAM_tTaskStatus WHERE TaskName = ?", task))
    End Function

    ''' <summary>
    ''' Balance of an account in branch 1, which most tests here use; BalnAt serves the pay-out test
    ''' in branch 3.
    ''' </summary>
    Private Shared Function Baln(ByVal acct As String) As Decimal
        Return BalnAt("1", acct)
    End Function

    Private Shared Function BalnAt(ByVal br As String, ByVal acct As String) As Decimal
        Return CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE BrID = ? AND AcctID = ?", br, acct))
    End Function

    ''' <summary>
    ''' Same join as TaskStatus, but filtered by TaskID, so a test can follow the statuses written
    ''' under an id it passed in, such as EODINT.
    ''' </summary>
    Private Shared Function TaskStatusOf(ByVal taskID As String) As String
        Return CStr(Browser.Scalar("SELECT GROUP_CONCAT(Status ORDER BY TaskStatusID SEPARATOR ',') FROM SAM_tTaskStatus WHERE TaskID = ?", taskID))
    End Function

    ''' <summary>
    ''' The screen XML of a screen on 2026-12-20 with the DataSet ds.
    ''' </summary>
    Private Shared Function ScrXml(ByVal ds As DataSet) As String
        ' Each entity variable is a Collection with its name under the key NAME and its value
        ' under INNERTEXT. The empty last argument of FuncSetXMLString is the message part, where
        ' the image tests pass an empty ERRMSG element.
        Dim vars As New List(Of Collection)
        For Each pair As String() In {({"evUsrId", "admin"}), ({"evMnuId", "EODMNU"}), ({"evLogDt", "2026-12-20"}), ({"evUsrBrwLang", "en-US"}), ({"evBusnsDt", "2026-12-20"})}
            Dim var As New Collection
            var.Add(pair(0), "NAME")
            var.Add(pair(1), "INNERTEXT")
            vars.Add(var)
        Next
        Return New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage().FuncSetXMLString(vars.ToArray(), ds, "")
    End Function

    <Fact>
    Public Sub AuditBackupWritesEveryRowToADatedFileAndPurgesThem()
        ' The inserted row makes sure the backup contains one known line. The count taken after it
        ' is the number of lines the file must have.
        Browser.Scalar("INSERT INTO SAM_tAudit (AccessType, UserId, ResId, OprnTime, Oprn) VALUES ('LOGIN', 'eoduser', 'UI_login', '2026-12-15 09:00', 'Login')")
        Dim rows As Integer = CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit"))
        ' On success the task returns three items: -1, an empty message and Nothing.
        Dim result As String() = New WELNONO.ClsAuditBackup().FnAuditEODTask("EODAudit", "audit.txt", "2026-12-15", "admin")
        Assert.Equal({"-1", "", Nothing}, result)
        ' The file name is the upper-cased stem of the given name followed by the task date as
        ' dd-MM-yy, written in the working directory.
        Dim lines As String() = File.ReadAllLines(Path.Combine(Environment.CurrentDirectory, "AUDIT15-12-26.TXT"))
        Assert.Equal(rows, lines.Length)
        ' Every field is padded to 30 characters: LOGIN is 5 characters plus 25 spaces, eoduser 7
        ' plus 23, UI_login 8 plus 22, the 16-character time plus 14, and Login 5 plus 25.
        Assert.Contains("LOGIN" & Space(25) & "eoduser" & Space(23) & "UI_login" & Space(22) & "2026-12-15 09:00" & Space(14) & "Login" & Space(25), lines)
        ' The purge removes every audit row, not just those of the date. COUNT comes back as a
        ' Long, hence 0L here while other tests convert with CInt.
        Assert.Equal(0L, Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit"))
        Assert.Equal("Started,Completed", TaskStatus("FnAuditBackup"))
        Assert.Equal("Started,Completed", TaskStatus("FnAuditDelete"))
    End Sub

    <Fact>
    Public Sub EventLogBackupCopiesTheEntriesAndClearsTheLog()
        ' The entry is written under the WELNONOEOD source, and the task then reads it from the
        ' local machine, given as ".".
        EventLog.WriteEntry("WELNONOEOD", "Cash vault closed")
        Dim result As String() = New WELNONO.ClsEventLogBackup().FnEventLogEODTask(".", "WELNONOEOD", "events.txt", "2026-12-15", "admin")
        Assert.Equal("-1", result(0))
        Assert.Contains("Cash vault closed", File.ReadAllText(Path.Combine(Environment.CurrentDirectory, "EVENTS15-12-26.TXT")))
        Assert.Equal(0, New EventLog With {.Source = "WELNONOEOD"}.Entries.Count)

        ' For a source with no log the backup records Failure and returns 0 with a message.
        ' FnLogDelete keeps a single Started,Completed run, so the failed backup wrote no delete
        ' status.
        result = New WELNONO.ClsEventLogBackup().FnEventLogEODTask(".", "NOSUCHSOURCE", "events.txt", "2026-12-15", "admin")
        Assert.Equal({"0", "Event Log Not Deleted"}, {result(0), result(1)})
        Assert.Equal("Started,Completed,Started,Failure", TaskStatus("FnLogBackup"))
        Assert.Equal("Started,Completed", TaskStatus("FnLogDelete"))
    End Sub
    <Fact>
    Public Sub ALMPutsTheBranchBalancesIntoBucketsOfEachKind()
        Dim alm As New WELNONO.ClsDalALMCalculation
        ' The same task runs once per kind on branch 1, and every kind must succeed.
        For Each kind As String In {"IR", "Time", "IRTime"}
            Assert.Equal({"-1", "", Nothing}, alm.FnALMEODTask("EODALM", "admin", "2026-12-15", "1", kind, "N"))
        Next
        ' Buckets are ordered as text. 0-30 sorts before 31-90 and 91-180, and >365 comes last
        ' because > sorts after the digits.
        Dim buckets As String = "SELECT GROUP_CONCAT(Bucket, ':', Amount ORDER BY Bucket) FROM ALM_tResult WHERE BrID = '1' AND ValueDt = '2026-12-15' AND ALMType = ?"
        Assert.Equal("0-30:20000.00,91-180:12000.00", Browser.Scalar(buckets, "IR"))
        Assert.Equal("31-90:20000.00,>365:17000.00", Browser.Scalar(buckets, "Time"))
        Assert.Equal("0-30:20000.00,91-180:12000.00,>365:5000.00", Browser.Scalar(buckets, "IRTime"))

        ' For branch 2 the task reports failure. The status name includes the kind, so ALM - Time
        ' shows the successful Time run from the loop and then this failed one.
        Assert.Equal({"0", "ALM Not Completed", Nothing}, alm.FnALMEODTask("EODALM", "admin", "2026-12-15", "2", "Time", "N"))
        Assert.Equal("Started,Completed,Started,Failed", TaskStatus("ALM - Time"))
    End Sub

    <Fact>
    Public Sub PLTransferEmptiesTheIncomeAndExpenseAccountsIntoThePLAccount()
        Dim pl As New WELNONO.ClsPLPosting
        ' Take(2) compares only the code and the message, leaving any further returned item
        ' unchecked.
        Assert.Equal({"-1", ""}, pl.FnPLEODTask("EODPL", "admin", "2026-12-15", "1", "N").Take(2))
        ' 1500 of income less 400 of expense.
        Assert.Equal({0D, 0D, 1100D}, {Baln("EODINC1"), Baln("EODEXP1"), Baln("EODPL01")})
        ' The PL head takes the 400 expense as a debit and the 1500 income as a credit. The
        ' vouchers of the PL account balance at 1900 a side, which is 1500 plus 400.
        Assert.Equal("400.00/1500.00", Browser.Scalar("SELECT CONCAT(SUM(DrAmt), '/', SUM(CrAmt)) FROM FAS_tVoucher WHERE GLHeadID = 'PL001'"))
        Assert.Equal("1900.00/1900.00", Browser.Scalar("SELECT CONCAT(SUM(DrAmt), '/', SUM(CrAmt)) FROM FAS_tVoucher WHERE BrID = '1' AND TxnID IN (SELECT FASTxnID FROM SAM_tInstLdgrHdr WHERE AcctID = 'EODPL01')"))

        ' Nothing is left to transfer.
        Assert.Equal({"0", "P&L Not Completed"}, pl.FnPLEODTask("EODPL", "admin", "2026-12-15", "1", "N").Take(2))
        Assert.Equal("Started,Completed,Started,Failed", TaskStatus("PLPosting"))
    End Sub

    <Fact>
    Public Sub AccrualsArePostedAgainstTheInterestAccountsAndReversed()
        Dim yr As New WELNONO.clsYrEndRoutine
        ' The expected figures follow balance × rate × days / 365. Here 36500 × 0.10 × 30 / 365 =
        ' 300, added to the account and taken from the interest account.
        Assert.Equal({"-1", ""}, yr.FnAccruEODTask("EODACR", "1", "2026-12-15", "admin", "ACCRUPROPOSAL").Take(2))
        ' 36500 at 10 % for the 30 days since 2026-11-15.
        Assert.Equal({36800D, -300D}, {Baln("EODSB01"), Baln("EODINTP")})
        ' For the overdraft, 7300 × 0.12 × 60 / 365 = 144, which moves the loan from -7300 to
        ' -7444 and the income account to 144.
        Assert.Equal({"-1", ""}, yr.FnAccruEODTask("EODACR", "1", "2026-12-15", "admin", "ODPROPOSAL").Take(2))
        ' 7300 at 12 % for the 60 days since 2026-10-16.
        Assert.Equal({-7444D, 144D}, {Baln("EODLN01"), Baln("EODINTE")})
        ' A reversal on the following day returns all four accounts to their balances before
        ' accrual. A second reversal finds nothing and fails, which gives the final Failed status.
        Assert.Equal({"-1", ""}, yr.FnAccruEODTask("EODACR", "1", "2026-12-16", "admin", "ACCRUREVERSAL").Take(2))
        Assert.Equal({36500D, -7300D, 0D, 0D}, {Baln("EODSB01"), Baln("EODLN01"), Baln("EODINTP"), Baln("EODINTE")})

        Assert.Equal({"0", "AccruPosting Not Completed"}, yr.FnAccruEODTask("EODACR", "1", "2026-12-16", "admin", "ACCRUREVERSAL").Take(2))
        Assert.Equal("Started,Completed,Started,Completed,Started,Completed,Started,Failed", TaskStatus("AccruPosting"))
    End Sub

    <Fact>
    Public Sub DepositsDueAreRenewedWithTheirInterestInABatchAndFromTheScreen()
        Dim arc As New WELNONO.clsAutoRenewal
        ' The result is checked by its first item only. 10000 × 0.073 × 90 / 365 = 180 is added to
        ' the deposit, and the next maturity lies 90 days on.
        Assert.Equal("-1", arc.FnAutoRenewal("EODARC", "2026-12-15", "admin", "1", "EODTD", "N")(0))
        ' 10000 at 7.3 % for 90 days; EODTD02 is not due yet.
        Assert.Equal({10180D, 20000D, -180D}, {Baln("EODTD01"), Baln("EODTD02"), Baln("EODINTD")})
        Assert.Equal("10180.00 2027-03-15", Browser.Scalar("SELECT CONCAT(DepAmt, ' ', MaturityDt) FROM DEP_tDepAcctMst WHERE AcctID = 'EODTD01'"))

        ' The screen path names the deposit in DEP_tDepAcctMst and repeats its id as OldAcctID in
        ' the TBLCONTROL row.
        Dim ds As New DataSet
        ds.Tables.Add("DEP_tDepAcctMst").Columns.AddRange({New DataColumn("BrID"), New DataColumn("PrdID"), New DataColumn("AcctID")})
        ds.Tables(0).Rows.Add("1", "EODTD", "EODTD02")
        ds.Tables.Add("TBLCONTROL").Columns.Add("OldAcctID")
        ds.Tables(1).Rows.Add("EODTD02")
        ' Not approved: the renewal is only proposed.
        Assert.Equal("-1", arc.FnAutoRenewal("EODARC", ScrXml(ds), "N", False)(0))
        Assert.Equal(20000D, Baln("EODTD02"))
        ' 20000 at 7.3 % for 180 days.
        Assert.Equal("-1", arc.FnAutoRenewal("EODARC", ScrXml(ds), "Y", False)(0))
        ' 20000 × 0.073 × 180 / 365 = 720 gives 20720, and the interest account moves from -180 to
        ' -900.
        Assert.Equal({20720D, -900D}, {Baln("EODTD02"), Baln("EODINTD")})
    End Sub

    <Fact>
    Public Sub JournalsFromAScreenArePostedWithAndWithoutAVoucher()
        ' One debit and one credit line of 250 are defined, so both calls below get balanced
        ' journals.
        Dim ds As New DataSet
        Dim lines As DataTable = ds.Tables.Add("ITEMDET")
        lines.Columns.AddRange({New DataColumn("BrID"), New DataColumn("PrdID"), New DataColumn("AcctID"), New DataColumn("TxnType"), New DataColumn("TxnAmount"), New DataColumn("GLHeadID")})
        lines.Rows.Add("1", "EODJL", "EODJL01", "D", "250", "JL001")
        lines.Rows.Add("1", "EODJL", "EODJL02", "C", "250", "JL002")
        Dim arc As New WELNONO.clsAutoRenewal
        Dim ret As String() = arc.FnJLPosting("EODJL", "admin", "2026-12-20", "1", ScrXml(ds), "N")
        Assert.Equal("-1", ret(0))
        Assert.Equal({-250D, 250D}, {Baln("EODJL01"), Baln("EODJL02")})
        Assert.Equal("250.00/250.00", Browser.Scalar("SELECT CONCAT(SUM(DrAmt), '/', SUM(CrAmt)) FROM FAS_tVoucher WHERE BrID = '1' AND TxnID = ?", ret(1)))

        ' The second call moves the same balances again, to -500 and 500, but is expected to leave
        ' no voucher rows under the transaction id it returns.
        ret = arc.FnJLCashPosting("EODJL", "admin", "2026-12-20", "1", ScrXml(ds), "N")
        Assert.Equal("-1", ret(0))
        Assert.Equal({-500D, 500D}, {Baln("EODJL01"), Baln("EODJL02")})
        Assert.Equal(0L, Browser.Scalar("SELECT COUNT(*) FROM FAS_tVoucher WHERE BrID = '1' AND TxnID = ?", ret(1)))
    End Sub

    <Fact>
    Public Sub StandingInstructionsDueAreExecutedOrMarkedFailed()
        ' The return value is discarded, so everything is checked through the tables afterwards.
        Call New WELNONO.ClsDALSISettings().FnReturnBOXML("EODSI", "2026-12-15", "1", "INR", "admin", "en-US")
        Assert.Equal({700D, 300D, 100D}, {Baln("EODSB11"), Baln("EODSB12"), Baln("EODSB13")})
        ' EODSI01 ran: its next date moves on a month, and a balanced 300 voucher pair is posted
        ' for EODSB11. EODSI02 keeps its date with status F, and its failure text is recorded
        ' against its TaskID.
        Assert.Equal("S 2027-01-15", Browser.Scalar("SELECT CONCAT(Status, ' ', NextDt) FROM SI_tSettings WHERE SIID = 'EODSI01'"))
        Assert.Equal("F 2026-12-15", Browser.Scalar("SELECT CONCAT(Status, ' ', NextDt) FROM SI_tSettings WHERE SIID = 'EODSI02'"))
        Assert.Equal("300.00/300.00", Browser.Scalar("SELECT CONCAT(SUM(DrAmt), '/', SUM(CrAmt)) FROM FAS_tVoucher WHERE BrID = '1' AND TxnID IN (SELECT FASTxnID FROM SAM_tInstLdgrHdr WHERE AcctID = 'EODSB11')"))
        Assert.Equal("Failed: The balance of the account is not enough for this debit.", Browser.Scalar("SELECT CONCAT(Status, ': ', ErrMsg) FROM SAM_tTaskStatus WHERE TaskID = 'EODSI02' AND Status = 'Failed'"))
        Assert.Equal("Completed,Started,Failed,Started", TaskStatus("Standing Instruction Settings"))
    End Sub

    <Fact>
    Public Sub PayOutsShareADistributionAccountOutWithItsExcessAndPayWholeBalances()
        Dim po As New WELNONO.clsDALPayOuts
        ' Branch 3 keeps these pay-out accounts apart from branch 1. The distribution is expected
        ' to post one balanced set of vouchers totalling 1000.
        po.FnReturnBOXML("EODPO", "2026-12-15", "3", "INR", "admin", "en-US")
        ' 40 % and 25 % of 1000; the remaining 350 to the excess account.
        Assert.Equal({400D, 250D, 350D, 0D}, {BalnAt("3", "EODMEM1"), BalnAt("3", "EODMEM2"), BalnAt("3", "EODRES"), BalnAt("3", "EODPOOL")})
        Assert.Equal("1000.00/1000.00", Browser.Scalar("SELECT CONCAT(SUM(DrAmt), '/', SUM(CrAmt)) FROM FAS_tVoucher WHERE BrID = '3'"))

        ' The whole-balance pay-outs run under the EODINT id. The statuses show one Failed row,
        ' whose text is the balance error, between the Started and the two Completed rows.
        po.FnReturnBOXMLPayOut("EODPO", "2026-12-15", "3", "EODSI", "EODINT", "INR", "admin", "en-US")
        Assert.Equal({0D, 450D, 50D, 0D}, {BalnAt("3", "EODIP01"), BalnAt("3", "EODSV01"), BalnAt("3", "EODIP00"), BalnAt("3", "EODLO01")})
        Assert.Equal("Started,Failed,Completed,Completed", TaskStatusOf("EODINT"))
        Assert.Equal("The balance of the account is not enough for this debit.", Browser.Scalar("SELECT ErrMsg FROM SAM_tTaskStatus WHERE TaskID = 'EODINT' AND Status = 'Failed'"))
    End Sub
End Class
