' Runs an end-of-day asset-liability calculation for one branch and value date inside a
' repeatable-read transaction keyed by UniqueId. FnALMEODTask logs a task status, picks a wrapper
' by Type, and each wrapper hands FnALMCalc the name of one stored procedure. FnALMCalc reports
' whether that procedure bucketed any balances. That answer decides whether the run is logged
' Completed and committed, or logged Failed and rolled back.
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Transactions
Imports WELNONOFRW
Imports System.Data.OleDb
Imports THEMEPROCBS.ProcessExecution
Partial Public Class ClsDalALMCalculation
    Private objTdll As New FRW.TTDeveloper.StrManip
    Private ObjILP As New clsInstLdgrPosting
    Private objTskSc As New clsTaskStatusUpdation
    Private ObjDB As New DAComCon
    Dim strConn As String

    Private ScrCaptnSchema As String

    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(value As String)
            ScrCaptnSchema = value
        End Set
    End Property
    Private StrErrMsg As String
    Dim strMnuID As String
    Dim strUsrID As String
    Dim strLogDt As String
    Dim strLang As String
    Dim StrBusnsDt As String


    ''' <summary>
    ''' Returns a three-element array. Element 0 is "-1" on success and "0" on failure, element 1
    ''' holds the message, and element 2 stays Nothing.
    ''' </summary>
    Public Function FnALMEODTask(UniqueId As String, LoginID As String, ValueDt As String, BrId As String, Type As String, AllowOverride As String) As String()
        Dim StrLclTaskNm As String
        Try
            Dim blnIRALM As Boolean = True
            Dim strResLcl(2) As String
            StrLclTaskNm = "ALM - " + Type
            Dim StrUniqueID As String

            StrUniqueID = UniqueId
            ' FnALMCalc passes this same UniqueId to FuncSPRtnDS, so the procedure's work is
            ' committed or rolled back with this transaction.
            ObjDB.FuncBeginTransaction(StrUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.RepeatableRead)

            ' Names and values are pipe-joined in matching order, for example
            ' "UniqueId|LoginID|ValueDt|BrId|AllowOverride" against "U1|admin|2024-01-31|001|N".
            objTskSc.FnInsertTaskStatus("", StrLclTaskNm, "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId + "|" + LoginID + "|" + ValueDt + "|" + BrId + "|" + AllowOverride, 0, 0, StrBusnsDt, "Started", "", LoginID)

            ' A Type other than "IR", "Time" or "IRTime" runs no procedure and leaves blnIRALM at
            ' True, so the task is still logged Completed and committed.
            If Type = "IR" Then
                blnIRALM = FnIRALMCalc(UniqueId, ValueDt, BrId, AllowOverride)
            ElseIf Type = "Time" Then
                blnIRALM = FnTimeALMCalc(UniqueId, ValueDt, BrId, AllowOverride)
            ElseIf Type = "IRTime" Then
                blnIRALM = FnIRTimeALMCalc(UniqueId, ValueDt, BrId, AllowOverride)
            End If

            ' A False result means either no balances were bucketed or a wrapper answered False;
            ' both cases log Failed and roll back.
            If blnIRALM Then
                objTskSc.FnInsertTaskStatus("", StrLclTaskNm, "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId + "|" + LoginID + "|" + ValueDt + "|" + BrId + "|" + AllowOverride, 0, 0, StrBusnsDt, "Completed", "", LoginID)
                ObjDB.FuncCommitTransaction(StrUniqueID)
                strResLcl(0) = "-1"
                strResLcl(1) = ""

            Else
                objTskSc.FnInsertTaskStatus("", StrLclTaskNm, "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId + "|" + LoginID + "|" + ValueDt + "|" + BrId + "|" + AllowOverride, 0, 0, StrBusnsDt, "Failed", "", LoginID)
                ObjDB.FuncRollbackTransaction(StrUniqueID)
                strResLcl(0) = "0"

                strResLcl(1) = "ALM Not Completed"

            End If
            Return strResLcl
        Catch ex As Exception
            ' The exception text is appended to the status, giving, for example, "Failed - "
            ' followed by the message. The status is written before the rollback.
            objTskSc.FnInsertTaskStatus("", StrLclTaskNm, "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId + "|" + LoginID + "|" + ValueDt + "|" + BrId + "|" + AllowOverride, 0, 0, StrBusnsDt, "Failed - " + ex.Message, "", LoginID)
            ObjDB.FuncRollbackTransaction(UniqueId)
            Return New String() {"0", "ALM Not Completed", Nothing}
        End Try
    End Function
    ''' <summary>
    ''' Interest-rate ALM: the branch's rate-sensitive balances by the days from ValueDt to their next
    ''' repricing (ALM_sIRALMCalc). False when the branch has no such balance.
    ''' </summary>
    Private Function FnIRALMCalc(ByVal UniqueId As String, ByVal ValueDt As String, ByVal BrId As String, ByVal AllowOverride As String) As Boolean
        Return FnALMCalc(UniqueId, "ALM_sIRALMCalc", ValueDt, BrId)
    End Function

    ''' <summary>
    ''' Time ALM: the branch's balances by the days from ValueDt to their maturity (ALM_sTimeALMCalc).
    ''' </summary>
    Private Function FnTimeALMCalc(ByVal UniqueId As String, ByVal ValueDt As String, ByVal BrId As String, ByVal AllowOverride As String) As Boolean
        Return FnALMCalc(UniqueId, "ALM_sTimeALMCalc", ValueDt, BrId)
    End Function

    ''' <summary>
    ''' Interest-rate and time ALM: the balances by the days to whichever comes first, repricing or
    ''' maturity (ALM_sIRTimeALMCalc).
    ''' </summary>
    Private Function FnIRTimeALMCalc(ByVal UniqueId As String, ByVal ValueDt As String, ByVal BrId As String, ByVal AllowOverride As String) As Boolean
        Return FnALMCalc(UniqueId, "ALM_sIRTimeALMCalc", ValueDt, BrId)
    End Function

    ''' <summary>
    ''' Runs one ALM procedure in the task's transaction; it answers the number of balances it put
    ''' into buckets.
    ''' </summary>
    Private Function FnALMCalc(ByVal UniqueId As String, ByVal strSPName As String, ByVal ValueDt As String, ByVal BrId As String) As Boolean
        Dim colParam As New Collection
        colParam.Add(ValueDt)
        colParam.Add(BrId)
        ' Reads only the Balances column of the first row of the first table. A count of 0 gives
        ' False and leads to a rollback, while 3 gives True. A missing table or row throws, and
        ' FnALMEODTask's Catch handles it.
        Return CInt(ObjDB.FuncSPRtnDS(UniqueId, strSPName, colParam).Tables(0).Rows(0)("Balances")) > 0
    End Function
End Class
