' Backs up one Windows event log to a dated text file and then clears that log. Before and after
' each step it records a task-status row through clsTaskStatusUpdation. FnEventLogEODTask drives
' the run: it stamps the file name with the business date, calls FnLogBackup, and calls
' FnLogDelete only when the backup returns True. Both helpers point the one shared ObjLog instance
' at the server and source name. Exceptions are rethrown without writing a Failure status row.
Imports System
Imports System.String
Imports System.Math
Imports System.DateTime
Imports System.Collections.ArrayList
Imports TTDataAccess.FRW.TTDataAccess
Imports System.DirectoryServices
Imports WELNONO.DAL_WELNONO

Public Class ClsEventLogBackup
    ''' <summary>
    ''' Three-slot result returned by FnEventLogEODTask; only slots 0 and 1 are set, and the same
    ''' array instance is handed back on every call.
    ''' </summary>
    Dim StrReturnValue(2) As String
    Dim ObjLog As New System.Diagnostics.EventLog

    Dim ObjFile As System.IO.StreamWriter
    Dim objTskSc As New clsTaskStatusUpdation


    Public Function FnEventLogEODTask(ByVal ServerName As String, ByVal EventLogName As String, ByVal FileName As String, ByVal strBusnsDt As String, ByVal strUserID As String) As String()
        Try

            Dim StrRetValue As Boolean = True

            objTskSc.FnInsertTaskStatus("", "FnLogBackup", "GRP", "ServerName|EventLogName|FileName", ServerName & "|" & EventLogName & "|" & FileName, 0, 0, strBusnsDt, "Started", "", strUserID)
            ' Uppercases the whole path and puts the business date, as dd-MM-yy, before every
            ' .TXT, so APP.TXT becomes APP, then the date, then .TXT; a path without .TXT gets no
            ' date. CDate throws here on an unparseable date, after the Started row has been
            ' written.
            FileName = Microsoft.VisualBasic.Strings.Replace(UCase(FileName), ".TXT", CDate(strBusnsDt).ToString("dd-MM-yy") & ".TXT")
            StrRetValue = FnLogBackup(ServerName, EventLogName, FileName)
            If StrRetValue = True Then
                objTskSc.FnInsertTaskStatus("", "FnLogBackup", "GRP", "ServerName|EventLogName|FileName", ServerName & "|" & EventLogName & "|" & FileName, 0, 0, strBusnsDt, "Completed", "", strUserID)
                objTskSc.FnInsertTaskStatus("", "FnLogDelete", "GRP", "ServerName|EventLogName", ServerName & "|" & EventLogName, 0, 0, strBusnsDt, "Started", "", strUserID)
                ' Reached only after a successful backup, so a log that failed to back up is never
                ' cleared.
                StrRetValue = StrRetValue And FnLogDelete(ServerName, EventLogName)
                If StrRetValue = True Then
                    objTskSc.FnInsertTaskStatus("", "FnLogDelete", "GRP", "ServerName|EventLogName", ServerName & "|" & EventLogName, 0, 0, strBusnsDt, "Completed", "", strUserID)
                Else
                    objTskSc.FnInsertTaskStatus("", "FnLogDelete", "GRP", "ServerName|EventLogName", ServerName & "|" & EventLogName, 0, 0, strBusnsDt, "Failure", "", strUserID)
                End If
            Else
                objTskSc.FnInsertTaskStatus("", "FnLogBackup", "GRP", "ServerName|EventLogName|FileName", ServerName & "|" & EventLogName & "|" & FileName, 0, 0, strBusnsDt, "Failure", "", strUserID)
            End If

            If StrRetValue = True Then

                StrReturnValue(0) = "-1"
                StrReturnValue(1) = ""
            Else
                ' A missing source at backup time and a failed clear both end here with the same
                ' message.
                StrReturnValue(0) = "0"
                StrReturnValue(1) = "Event Log Not Deleted"
            End If
            Return StrReturnValue

        Catch ex As Exception
            Throw
        End Try

    End Function
    Private Function FnLogBackup(ByVal ServerName As String, ByVal EventLogName As String, ByVal FileName As String) As Boolean
        Try
            Dim intCount As Integer = 0
            Dim objLogEventLogEntryCollection As System.Diagnostics.EventLogEntryCollection

            ' The name is checked as an event source on ServerName; when it is not registered,
            ' False is returned and no file is created.
            If System.Diagnostics.EventLog.SourceExists(EventLogName, ServerName) Then
                ObjLog.MachineName = ServerName
                ObjLog.Source = EventLogName
                objLogEventLogEntryCollection = ObjLog.Entries
                Dim strRecord As String
                ObjFile = New System.IO.StreamWriter(FileName)
                Try
                    For intCount = 0 To objLogEventLogEntryCollection.Count - 1
                        ' Each line is TimeWritten padded on the right to 30 characters, followed
                        ' by the full message.
                        strRecord = String.Format("{0,-30}", objLogEventLogEntryCollection(intCount).TimeWritten) & objLogEventLogEntryCollection(intCount).Message
                        ObjFile.WriteLine(strRecord)
                    Next
                Finally
                    ObjFile.Close()
                End Try
                objLogEventLogEntryCollection = Nothing
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    Private Function FnLogDelete(ByVal ServerName As String, ByVal EventLogName As String) As Boolean

        Try
            If System.Diagnostics.EventLog.SourceExists(EventLogName, ServerName) Then
                ObjLog.MachineName = ServerName
                ObjLog.Source = EventLogName
                ObjLog.Clear()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
