Imports System.IO
Imports Xunit

''' <summary>
''' The end-of-day tasks (jobs 61–69), called as the scheduler would. They purge shared tables, so
''' they run alone, after the other classes.
''' </summary>
<CollectionDefinition("EOD", DisableParallelization:=True)>
Public Class EODCollection
End Class

<Collection("EOD")>
Public Class EODTests
    Private Shared Function TaskStatus(ByVal task As String) As String
        Return CStr(Browser.Scalar("SELECT GROUP_CONCAT(Status ORDER BY TaskStatusID SEPARATOR ',') FROM SAM_tTaskStatus WHERE TaskName = ?", task))
    End Function

    Private Shared Function Baln(ByVal acct As String) As Decimal
        Return CDec(Browser.Scalar("SELECT Baln FROM SAM_tInstAcct WHERE BrID = '1' AND AcctID = ?", acct))
    End Function

    <Fact>
    Public Sub AuditBackupWritesEveryRowToADatedFileAndPurgesThem()
        Browser.Scalar("INSERT INTO SAM_tAudit (AccessType, UserId, ResId, OprnTime, Oprn) VALUES ('LOGIN', 'eoduser', 'UI_login', '2026-12-15 09:00', 'Login')")
        Dim rows As Integer = CInt(Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit"))
        Dim result As String() = New WELNONO.ClsAuditBackup().FnAuditEODTask("EODAudit", "audit.txt", "2026-12-15", "admin")
        Assert.Equal({"-1", "", Nothing}, result)
        Dim lines As String() = File.ReadAllLines(Path.Combine(Environment.CurrentDirectory, "AUDIT15-12-26.TXT"))
        Assert.Equal(rows, lines.Length)
        Assert.Contains("LOGIN" & Space(25) & "eoduser" & Space(23) & "UI_login" & Space(22) & "2026-12-15 09:00" & Space(14) & "Login" & Space(25), lines)
        Assert.Equal(0L, Browser.Scalar("SELECT COUNT(*) FROM SAM_tAudit"))
        Assert.Equal("Started,Completed", TaskStatus("FnAuditBackup"))
        Assert.Equal("Started,Completed", TaskStatus("FnAuditDelete"))
    End Sub

    <Fact>
    Public Sub EventLogBackupCopiesTheEntriesAndClearsTheLog()
        EventLog.WriteEntry("WELNONOEOD", "Cash vault closed")
        Dim result As String() = New WELNONO.ClsEventLogBackup().FnEventLogEODTask(".", "WELNONOEOD", "events.txt", "2026-12-15", "admin")
        Assert.Equal("-1", result(0))
        Assert.Contains("Cash vault closed", File.ReadAllText(Path.Combine(Environment.CurrentDirectory, "EVENTS15-12-26.TXT")))
        Assert.Equal(0, New EventLog With {.Source = "WELNONOEOD"}.Entries.Count)

        result = New WELNONO.ClsEventLogBackup().FnEventLogEODTask(".", "NOSUCHSOURCE", "events.txt", "2026-12-15", "admin")
        Assert.Equal({"0", "Event Log Not Deleted"}, {result(0), result(1)})
        Assert.Equal("Started,Completed,Started,Failure", TaskStatus("FnLogBackup"))
        Assert.Equal("Started,Completed", TaskStatus("FnLogDelete"))
    End Sub
    <Fact>
    Public Sub ALMPutsTheBranchBalancesIntoBucketsOfEachKind()
        Dim alm As New WELNONO.ClsDalALMCalculation
        For Each kind As String In {"IR", "Time", "IRTime"}
            Assert.Equal({"-1", "", Nothing}, alm.FnALMEODTask("EODALM", "admin", "2026-12-15", "1", kind, "N"))
        Next
        Dim buckets As String = "SELECT GROUP_CONCAT(Bucket, ':', Amount ORDER BY Bucket) FROM ALM_tResult WHERE BrID = '1' AND ValueDt = '2026-12-15' AND ALMType = ?"
        Assert.Equal("0-30:20000.00,91-180:12000.00", Browser.Scalar(buckets, "IR"))
        Assert.Equal("31-90:20000.00,>365:17000.00", Browser.Scalar(buckets, "Time"))
        Assert.Equal("0-30:20000.00,91-180:12000.00,>365:5000.00", Browser.Scalar(buckets, "IRTime"))

        Assert.Equal({"0", "ALM Not Completed", Nothing}, alm.FnALMEODTask("EODALM", "admin", "2026-12-15", "2", "Time", "N"))
        Assert.Equal("Started,Completed,Started,Failed", TaskStatus("ALM - Time"))
    End Sub

    <Fact>
    Public Sub PLTransferEmptiesTheIncomeAndExpenseAccountsIntoThePLAccount()
        Dim pl As New WELNONO.ClsPLPosting
        Assert.Equal({"-1", ""}, pl.FnPLEODTask("EODPL", "admin", "2026-12-15", "1", "N").Take(2))
        ' 1500 of income less 400 of expense.
        Assert.Equal({0D, 0D, 1100D}, {Baln("EODINC1"), Baln("EODEXP1"), Baln("EODPL01")})
        Assert.Equal("400.00/1500.00", Browser.Scalar("SELECT CONCAT(SUM(DrAmt), '/', SUM(CrAmt)) FROM FAS_tVoucher WHERE GLHeadID = 'PL001'"))
        Assert.Equal("1900.00/1900.00", Browser.Scalar("SELECT CONCAT(SUM(DrAmt), '/', SUM(CrAmt)) FROM FAS_tVoucher WHERE BrID = '1' AND TxnID IN (SELECT FASTxnID FROM SAM_tInstLdgrHdr WHERE AcctID = 'EODPL01')"))

        ' Nothing is left to transfer.
        Assert.Equal({"0", "P&L Not Completed"}, pl.FnPLEODTask("EODPL", "admin", "2026-12-15", "1", "N").Take(2))
        Assert.Equal("Started,Completed,Started,Failed", TaskStatus("PLPosting"))
    End Sub

    <Fact>
    Public Sub AccrualsArePostedAgainstTheInterestAccountsAndReversed()
        Dim yr As New WELNONO.clsYrEndRoutine
        Assert.Equal({"-1", ""}, yr.FnAccruEODTask("EODACR", "1", "2026-12-15", "admin", "ACCRUPROPOSAL").Take(2))
        ' 36500 at 10 % for the 30 days since 2026-11-15.
        Assert.Equal({36800D, -300D}, {Baln("EODSB01"), Baln("EODINTP")})
        Assert.Equal({"-1", ""}, yr.FnAccruEODTask("EODACR", "1", "2026-12-15", "admin", "ODPROPOSAL").Take(2))
        ' 7300 at 12 % for the 60 days since 2026-10-16.
        Assert.Equal({-7444D, 144D}, {Baln("EODLN01"), Baln("EODINTE")})
        Assert.Equal({"-1", ""}, yr.FnAccruEODTask("EODACR", "1", "2026-12-16", "admin", "ACCRUREVERSAL").Take(2))
        Assert.Equal({36500D, -7300D, 0D, 0D}, {Baln("EODSB01"), Baln("EODLN01"), Baln("EODINTP"), Baln("EODINTE")})

        Assert.Equal({"0", "AccruPosting Not Completed"}, yr.FnAccruEODTask("EODACR", "1", "2026-12-16", "admin", "ACCRUREVERSAL").Take(2))
        Assert.Equal("Started,Completed,Started,Completed,Started,Completed,Started,Failed", TaskStatus("AccruPosting"))
    End Sub
End Class
