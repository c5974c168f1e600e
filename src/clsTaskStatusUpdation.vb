Public Class clsTaskStatusUpdation
    Dim p_Result As Integer
    Dim intResult As Integer
    Dim StrErrMsg As String
    Dim P_cnStr As String
    Dim strUnqID As String = "TaskStatus"
    ''' <summary>
    ''' Each array has three elements, with indices 0 to 2.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim colParam As Microsoft.VisualBasic.Collection
    Dim colParamName As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Defaults to "en-US", and strUnqID is always "TaskStatus" for every instance.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim dsOM As New DataSet

    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon()
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBSyGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config

    ''' <summary>
    ''' Records one step of an end-of-day task (SAM_sTaskStatusInsert): its name and level, the
    ''' names and values of its parameters, the rows done and failed, and its status ("Started",
    ''' "Completed", "Failed"...). It runs on its own connection ("TaskStatus"), so the record stays
    ''' when the task's transaction is rolled back.
    ''' </summary>
    Public Sub FnInsertTaskStatus(ByVal strTaskID As String, ByVal strTaskName As String, ByVal strTaskLevel As String, ByVal strParamNames As String, ByVal strParamValues As String, ByVal intRecordCount As Integer, ByVal intFailedCount As Integer, ByVal strBusnsDt As String, ByVal strStatus As String, ByVal strErrMsg As String, ByVal strUserID As String)
        colParam = New Microsoft.VisualBasic.Collection
        colParam.Add(strTaskID)
        colParam.Add(strTaskName)
        colParam.Add(strTaskLevel)
        colParam.Add(strParamNames)
        colParam.Add(strParamValues)
        colParam.Add(intRecordCount)
        colParam.Add(intFailedCount)
        colParam.Add(strBusnsDt)
        colParam.Add(strStatus)
        colParam.Add(strErrMsg)
        colParam.Add(strUserID)
        objTxn.FuncSPRtnDS(strUnqID, "SAM_sTaskStatusInsert", colParam)
    End Sub
End Class
