' Declares instance state only: a default culture of en-US, three-element result arrays, parameter
' collections, a dataset, and helper objects for data access, XML messages and string handling.
Imports System.Web
Imports System.Data
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Public Class DmdChrgCalc
    Dim p_Result As Integer
    Dim intResult As Integer
    Dim strUnqID, StrErrMsg As String
    Dim StrRet(2), StrLclRet(2) As String
    Dim colParam, colParamName As Collection
    Dim DsObj As DataSet
    Dim strLang As String = "en-US"
    Dim dsOM As DataSet = New DataSet
    Dim objTxn As New DAComCon
    Dim objXMLMsg As New clsXMLMessage
    Dim objBSyGen As New clsWELNONOGEN
    Dim objTTDepr As New StrManip

End Class
