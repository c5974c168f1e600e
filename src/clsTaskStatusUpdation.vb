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

End Class
