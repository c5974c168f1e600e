Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Transactions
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
    ''' Runs the ALM calculation chosen by Type in one transaction. It returns "-1" and an empty
    ''' message on success, or "0" and "ALM Not Completed" on failure.
    ''' </summary>
    Public Function FnALMEODTask(UniqueId As String, LoginID As String, ValueDt As String, BrId As String, Type As String, AllowOverride As String) As String()
        Dim StrLclTaskNm As String
        Try
            Dim blnIRALM As Boolean = True
            Dim strResLcl(2) As String
            ' For example, Type "IR" gives the task name "ALM - IR" for every status record of
            ' this run.
            StrLclTaskNm = "ALM - " + Type
            Dim StrUniqueID As String

            StrUniqueID = UniqueId
            ' RepeatableRead keeps rows read by the calculation locked until commit or rollback.
            ObjDB.FuncBeginTransaction(StrUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.RepeatableRead)

            ' The parameter names and the pipe-joined values must stay in the same order.
            objTskSc.FnInsertTaskStatus("", StrLclTaskNm, "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId + "|" + LoginID + "|" + ValueDt + "|" + BrId + "|" + AllowOverride, 0, 0, StrBusnsDt, "Started", "", LoginID)

            ' Any other Type leaves blnIRALM True, so the run is recorded as completed and
            ' committed without a calculation.
            If Type = "IR" Then
                blnIRALM = FnIRALMCalc(UniqueId, ValueDt, BrId, AllowOverride)
            ElseIf Type = "Time" Then
                blnIRALM = FnTimeALMCalc(UniqueId, ValueDt, BrId, AllowOverride)
            ElseIf Type = "IRTime" Then
                blnIRALM = FnIRTimeALMCalc(UniqueId, ValueDt, BrId, AllowOverride)
            End If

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
            objTskSc.FnInsertTaskStatus("", StrLclTaskNm, "GRP", "UniqueId|LoginID|ValueDt|BrId|AllowOverride", UniqueId + "|" + LoginID + "|" + ValueDt + "|" + BrId + "|" + AllowOverride, 0, 0, StrBusnsDt, "Failed - " + ex.Message, "", LoginID)
            ObjDB.FuncRollbackTransaction(UniqueId)
        End Try
    End Function
End Class
