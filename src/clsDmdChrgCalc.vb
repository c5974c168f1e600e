Imports System
Imports System.Data
Imports System.String
Imports System.DateTime
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage

Imports WELNONO.WELNONOGEN
Imports WELNONOFRW.FRW.TTDeveloper
Imports System.Math

''' <summary>
''' Working state for demand charge calculation. Each instance creates its own data access, XML
''' message and string helpers.
''' </summary>
Public Class clsDmdChrgCalc

    Dim p_Result As Integer

    Dim intResult As Integer

    Dim strUnqID As String
    Dim StrErrMsg As String
    ''' <summary>
    ''' Upper bound 2 gives three elements, indexes 0 to 2; StrLclRet matches.
    ''' </summary>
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

End Class
