' Records the demanded charges for one account by passing the call's values positionally to the
' SAM_sOnTxnDmdChrg_INS stored procedure through DAComCon. It reads the first result row as a
' status and message pair. A status of "0" turns the message into error XML, with text looked up
' in resources for strLang.
Imports System
Imports System.Data
Imports System.String
Imports System.DateTime
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage

Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Math

Public Class clsDmdChrgCalc

    Dim p_Result As Integer

    Dim intResult As Integer

    Dim strUnqID As String
    Dim StrErrMsg As String
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim colParam As Collection
    Dim colParamName As Collection
    Dim DsObj As DataSet
    Dim strLang As String = "en-US"
    Dim dsOM As New DataSet

    Dim objTxn As New DAComCon
    Dim objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New clsWELNONOGEN

    Dim objTTDepr As New StrManip


    ''' <summary>
    ''' Records the charges in StrChrgXML (ITEMDET rows: BrID, PrdID, AcctID, CyID, TxnAmount,
    ''' PrdChrgID) as demanded from the account on the business date
    ''' (SAM_sOnTxnDmdChrg_INS). Returns "-1", or "0" and the message.
    ''' </summary>
    Public Function Fn_SAM_sOnTxnDmdChrg_INS(ByVal StrUnqID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal StrChrgXML As String, ByVal strBusnDt As String, ByVal strUsrID As String, ByVal intYrs As Integer, ByVal intMnths As Integer, ByVal intDays As Integer, ByVal intCalcDays As Integer, ByVal strPrdChrgID As String, ByVal strBOXml As String) As String()
        ' The collection is positional, so its order must match the procedure's parameters;
        ' StrUnqID is not in this list and is passed separately.
        colParam = New Collection
        colParam.Add(strBrID)
        colParam.Add(strPrdID)
        colParam.Add(strAcctID)
        colParam.Add(StrChrgXML)
        colParam.Add(strBusnDt)
        colParam.Add(strUsrID)
        colParam.Add(intYrs)
        colParam.Add(intMnths)
        colParam.Add(intDays)
        colParam.Add(intCalcDays)
        colParam.Add(strPrdChrgID)
        colParam.Add(strBOXml)
        DsObj = objTxn.FuncSPRtnDS(StrUnqID, "SAM_sOnTxnDmdChrg_INS", colParam)
        ' Column 0 of the first row is the status and column 1 is the message; an empty result
        ' throws here.
        StrRet(0) = CStr(DsObj.Tables(0).Rows(0)(0))
        StrRet(1) = CStr(DsObj.Tables(0).Rows(0)(1))
        If StrRet(0) = "0" Then
            StrRet(1) = objXMLMsg.FuncAppendMessage("<ERRMSG></ERRMSG>", StrRet(1), "Error", objTTDepr.FNReadResource(StrRet(1), strLang, "MSG"), "")
        End If
        Return StrRet
    End Function

End Class
