Imports TTDataAccess.FRW

Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports WELNONOFRW.FRW

Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTXMLMessage

Imports TTDataAccess.FRW.TTDataAccess

Imports WELNONO.SAM

Public Class DAL_ExportData
    Private P_strType As String
    Private P_cnStr As String

    Private cnSQL As New SqlConnection
    Private cnOLE As OleDbConnection

    Dim StrRet(2) As String

    Dim objErr As ErrorHandler
    Dim objDB As New DataAccess
    Dim objTxn As New DAComCon
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim DSobj As DataSet
    Dim ObjTHEMEPROCBS As New WELNONO.DAL_WELNONO.clsWELNONO

    ''' <summary>
    ''' Runs the procedure named by strSPName with no parameters and returns the BussDt column of
    ''' its first row as a string. A result with no table, no row or no BussDt column throws, and
    ''' the error is rethrown.
    ''' </summary>
    Public Function FnGetBusnsDt(ByVal strUnqID As String, ByVal strSPName As String) As String
        Try
            DSobj = New DataSet
            DSobj = objTxn.FuncSPRtnDS(strUnqID, strSPName)
            FnGetBusnsDt = CStr(DSobj.Tables(0).Rows(0).Item("BussDt"))
        Catch ex As Exception
            Throw
        Finally
            ' The value has already been copied into the result before DSobj is cleared.
            DSobj = Nothing
        End Try
    End Function

End Class
