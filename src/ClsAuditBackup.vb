' Runs the end-of-day audit task: audit rows are written to a dated fixed-width text file and then
' deleted from the database. The start, completion or failure of each step is recorded through the
' task-status updater. FnAuditEODTask opens a transaction, calls FnAuditBackup, and calls
' FnAuditDelete only if the backup returned true. It commits only when both steps succeeded;
' otherwise it rolls back. The returned array holds "-1" and an empty message on success, or "0"
' and "Audit Not Deleted" on failure.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices.Marshal
Imports System.Configuration.ConfigurationManager
Imports System.EnterpriseServices
Imports System.Transactions
Imports System.IO
Imports TTDataAccess.FRW
Imports TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTDeveloper

Public Class ClsAuditBackup
    Dim ObjDs As New DataSet
    Dim ObjDb As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim ObjFile As StreamWriter
    Dim objTskSc As New clsTaskStatusUpdation
    Dim StrReturnValue(2) As String
    Public Function FnAuditEODTask(ByVal UniqueId As String, ByVal FileName As String, ByVal strBusnsDt As String, ByVal strUserID As String) As String()
        Try
            Dim BlnRtnValue As Boolean = True
            Dim ObjDb As New TTDataAccess.FRW.TTDataAccess.DAComCon
            Dim BCnfgr As New WELNONOFRW.FRW.CBS_Config.CBS_Config
            ' The transaction is opened on the ObjDb local to this method, at the ReadUnCommited
            ' level, and is committed or rolled back at the end of this method.
            ObjDb.FuncBeginTransaction(UniqueId, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.ReadUnCommited)
            Dim RecordCount As Integer

            ' The Started entry is logged with the file name as passed in, before the date is
            ' added to it.
            objTskSc.FnInsertTaskStatus("", "FnAuditBackup", "GRP", "FileName", FileName, 0, 0, strBusnsDt, "Started", "", strUserID)

            ' CDate parses the business date under the current culture. The upper-cased name gets
            ' the dd-MM-yy date inserted before .TXT, so audit.txt becomes AUDIT, then the date,
            ' then .TXT; a name without .TXT is only upper-cased.
            FileName = Replace(UCase(FileName), ".TXT", CDate(strBusnsDt).ToString("dd-MM-yy") & ".TXT")
            BlnRtnValue = FnAuditBackup(UniqueId, FileName, RecordCount)
            If BlnRtnValue = True Then

                objTskSc.FnInsertTaskStatus("", "FnAuditBackup", "GRP", "FileName", FileName, RecordCount, 0, strBusnsDt, "Completed", "", strUserID)

                objTskSc.FnInsertTaskStatus("", "FnAuditDelete", "GRP", "", "", 0, 0, strBusnsDt, "Started", "", strUserID)

                ' Deletion runs only after a successful backup, and its Completed entry reuses the
                ' row count from the backup.
                BlnRtnValue = BlnRtnValue And FnAuditDelete(UniqueId)

                If BlnRtnValue = True Then
                    objTskSc.FnInsertTaskStatus("", "FnAuditDelete", "GRP", "", "", RecordCount, 0, strBusnsDt, "Completed", "", strUserID)
                Else
                    objTskSc.FnInsertTaskStatus("", "FnAuditDelete", "GRP", "", "", 0, 0, strBusnsDt, "Failure", "", strUserID)
                End If
            Else
                objTskSc.FnInsertTaskStatus("", "FnAuditBackup", "GRP", "", "", 0, 0, strBusnsDt, "Failure", "", strUserID)
            End If

            If BlnRtnValue = True Then
                ObjDb.FuncCommitTransaction(UniqueId)

                StrReturnValue(0) = "-1"
                StrReturnValue(1) = ""
            Else
                ObjDb.FuncRollbackTransaction(UniqueId)

                StrReturnValue(0) = "0"
                StrReturnValue(1) = "Audit Not Deleted"

            End If
            Return StrReturnValue
        Catch ex As Exception
            ' The ObjDb declared inside Try is out of scope here, so this rollback goes through
            ' the class-level ObjDb with the same UniqueId.
            ObjDb.FuncRollbackTransaction(UniqueId)
            Throw
        End Try
    End Function
    Private Function FnAuditBackup(ByVal UniqueID As String, ByVal FileName As String, ByRef RecordCount As Integer) As Boolean
        Try
            Dim intcount As Integer = Nothing
            Dim StrAuditRow As String
            ' StreamWriter creates the file or overwrites an existing one; if the select returns
            ' no table, the file is left empty and True is still returned.
            ObjFile = New StreamWriter(FileName)
            ObjDs = ObjDb.FuncSPRtnDS(UniqueID, "SAM_sAuditSelect")
            If ObjDs.Tables.Count > 0 Then
                RecordCount = ObjDs.Tables(0).Rows.Count
                For intcount = 0 To ObjDs.Tables(0).Rows.Count - 1
                    ' Each of the five columns is left-aligned and space-padded to 30 characters,
                    ' so a row is at least 150 characters; longer values are not cut and push the
                    ' later columns right.
                    StrAuditRow = String.Format("{0,-30}", ObjDs.Tables(0).Rows(intcount)("AccessType"))
                    StrAuditRow = StrAuditRow & String.Format("{0,-30}", ObjDs.Tables(0).Rows(intcount)("UserId"))
                    StrAuditRow = StrAuditRow & String.Format("{0,-30}", ObjDs.Tables(0).Rows(intcount)("ResId"))
                    StrAuditRow = StrAuditRow & String.Format("{0,-30}", ObjDs.Tables(0).Rows(intcount)("OprnTime"))
                    StrAuditRow = StrAuditRow & String.Format("{0,-30}", ObjDs.Tables(0).Rows(intcount)("Oprn"))

                    ObjFile.WriteLine(StrAuditRow)
                Next
                ObjFile.Close()
                ObjDs = Nothing
            End If
            Return True
        Catch ex As Exception
            Throw
        Finally
            ' This also releases the file when the select or a write throws; closing again after
            ' the earlier Close does no harm.
            If ObjFile IsNot Nothing Then
                ObjFile.Close()
            End If
        End Try
    End Function
    Private Function FnAuditDelete(ByVal UniqueID As String) As Boolean
        Try
            Dim intRet As Integer = ObjDb.FuncExecuteSP(UniqueID, "SAM_sAuditDelete", TTDataAccess.FRW.TTDataAccess.DAComCon.UdtCnnType.ReadWrite)
            ' Only a negative result from the delete procedure counts as failure; zero or any
            ' positive value is success.
            If intRet < 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
