Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Web.UI.WebControls
Namespace BRValidation
Public Class ClsBRValidation

    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim ColBr As Collection  ' Condition Collection
    Dim ColBrName As Collection  ' Condition Collection
    Dim ColnEntVar() As Collection ' EnterPorint Variavle collection
    Dim dsBusr As DataSet
    Dim dsOM As DataSet = New DataSet
    Dim strMsgName As String
    Dim StrMsgID As String
    ''' <summary>
    ''' Starts as an empty ERRMSG element rather than Nothing.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' The bound is the upper index, so this holds three strings, indices 0 to 2, as does StrRet.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrRet(2) As String
    Dim intI As Integer
    Dim keyflds As String
    Dim Extype As String
    Dim Exdt As String
    Dim Resid As String
    Dim Exsrc As String
    Dim exmsg As String

    ''' <summary>
    ''' Checks the business rules of an operation: SAM_sSelBusRules gives one row per rule, naming
    ''' in RuleSP the procedure that checks it. That procedure gets the operation's XML and returns
    ''' one row per breach, with the message code first. Returns "-1", or "0" and the messages
    ''' (type BRExceptions) when a rule is broken and AllowOverride is not set.
    ''' </summary>
    Public Function FnBrValidation(ByVal strOprID As String, ByVal strBrXml As String, ByVal StrOprTag As String, ByVal strUnqID As String, ByVal strLang As String, ByVal AllowOverride As Boolean, ByVal strSchemaCaptn As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strSource As String, ByVal strOprBrID As String) As String()
        ColBr = New Collection
        ColBr.Add(strOprID)
        ColBr.Add(StrOprTag)
        dsBusr = objTxn.FuncSPRtnDS(strUnqID, "SAM_sSelBusRules", ColBr)
        StrErrMsg = "<ERRMSG></ERRMSG>"
        StrRet(0) = "-1"
        For Each drRule As DataRow In dsBusr.Tables(0).Rows
            ColBrName = New Collection
            ColBrName.Add(strBrXml)
            For Each drBreach As DataRow In objTxn.FuncSPRtnDS(strUnqID, CStr(drRule("RuleSP")), ColBrName).Tables(0).Rows
                StrMsgID = CStr(drBreach(0))
                If Not AllowOverride Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, StrMsgID, "BRExceptions", objTTDepr.FNReadResource(StrMsgID, strLang, "MSG"), "")
                    StrRet(0) = "0"
                End If
            Next
        Next
        StrRet(1) = StrErrMsg
        Return StrRet
    End Function
End Class
End Namespace
