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
End Class
End Namespace
