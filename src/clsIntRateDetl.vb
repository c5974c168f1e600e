' Looks up interest details for a product through two stored procedures, choosing a SQL Server or
' OLE DB connection from the database type held in configuration. Each lookup first calls
' FuncInitComp to load the connection string and type, opens a fresh connection, runs its
' procedure with the product id as the only parameter, and closes the connection in Finally.
' Results come back in the StrLclRet field array, with "-1" in slot 0 for found and "0" for not
' found.
Imports System
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports WELNONOFRW.FRW.WELNONOBase
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Data.OleDb

Public Class clsIntRateDetl
    Private P_strType, P_cnStr, P_strApp, P_strpath As String
    Private P_blnlog As Boolean
    Private cnSQL As New SqlConnection
    Private cnOLE As OleDbConnection
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private drSqlReaddel As SqlDataReader
    Private droleReaddel As OleDbDataReader
    Dim StrRet() As String = New String(2) {}
    ''' <summary>
    ''' This array is returned itself, not a copy, so an array a caller still holds changes on the
    ''' next call on this instance.
    ''' </summary>
    Dim StrLclRet() As String = New String(2) {}
    Dim intret As Integer
    Dim DSobj As DataSet
    Dim objErr As WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objDB As New DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjWELNONO As New WELNONOFRW.FRW.CBS_Config.CBS_Config

#Region "Function to Init the base Opbject"
    ''' <summary>
    ''' Loads the connection string and database type into fields; each lookup calls this before
    ''' choosing which connection to open.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            P_cnStr = ObjWELNONO.GetCnStr()
            P_strType = ObjWELNONO.GetDBType()
        Catch ex As Exception
            Throw
        Finally

        End Try
    End Function
#End Region

#Region "FnFetchIntDetl"
    Public Function FnFetchIntDetl(ByVal prdid As String) As String()
        Try
            Dim dsIntDetl As New DataSet
            Dim colParam As New Collection
            colParam.Add(prdid)
            FuncInitComp()
            With objDB
                ' P_strType is a string compared with numbers, so "0" selects SqlConnection and
                ' "1" OleDbConnection; any other numeric value runs no query and leaves the
                ' DataSet with no tables, giving the not-found result.
                If P_strType = 0 Then
                    cnSQL = New SqlConnection
                    ' If the connection does not open, the procedure is skipped and the empty
                    ' DataSet leads to "0".
                    If .FuncOpenConnection(P_cnStr, cnSQL) Then
                        dsIntDetl = .FuncSPRtnDS(cnSQL, "LON_SPFetchIntDetl", colParam)
                    End If
                ElseIf P_strType = 1 Then
                    cnOLE = New OleDbConnection
                    If .FuncOpenConnection(P_cnStr, cnOLE) Then
                        dsIntDetl = .FuncSPRtnDS(cnOLE, "LON_SPFetchIntDetl", colParam)
                    End If
                End If
            End With
            ' Any returned table counts as found even with no rows, so "-1" can carry XML of an
            ' empty table; renaming it to ITEMDET sets the element name its rows get in that XML.
            If dsIntDetl.Tables.Count > 0 Then
                dsIntDetl.Tables(0).TableName = "ITEMDET"
                StrLclRet(0) = "-1"
                StrLclRet(1) = objTheDll.FnDSToXML(dsIntDetl)
            Else
                StrLclRet(0) = "0"
                StrLclRet(1) = "Nothing"
            End If
            Return StrLclRet
        Catch ex As Exception
            ' StrLclRet is a field shared across calls, so on error it is reset to the
            ' no-result values before it is returned.
            StrLclRet(0) = "0"
            StrLclRet(1) = "Nothing"
            Return StrLclRet
        Finally
            ' Closes and drops whichever connection type was chosen, also after a failed open or a
            ' caught error.
            If P_strType = 0 Then
                cnSQL.Close()
                cnSQL = Nothing
            ElseIf P_strType = 1 Then
                cnOLE.Close()
                cnOLE = Nothing
            End If
        End Try
    End Function
#End Region

#Region "FncheckPrdid"
    ''' <summary>
    ''' Slot 0 is "-1" when LON_SPchkIntPrdid returns at least one row for the product, and "0" for
    ''' no table or no rows, or after a caught error. Slot 1 is never set here.
    ''' </summary>
    Public Function FncheckPrdid(ByVal prdid As String) As String()
        Try
            Dim dsChkPrd As New DataSet
            Dim colParam As New Collection
            colParam.Add(prdid)
            FuncInitComp()
            With objDB
                If P_strType = 0 Then
                    cnSQL = New SqlConnection
                    If .FuncOpenConnection(P_cnStr, cnSQL) Then
                        dsChkPrd = .FuncSPRtnDS(cnSQL, "LON_SPchkIntPrdid", colParam)
                    End If
                ElseIf P_strType = 1 Then
                    cnOLE = New OleDbConnection
                    If .FuncOpenConnection(P_cnStr, cnOLE) Then
                        dsChkPrd = .FuncSPRtnDS(cnOLE, "LON_SPchkIntPrdid", colParam)
                    End If
                End If
            End With
            If dsChkPrd.Tables.Count > 0 Then
                If dsChkPrd.Tables(0).Rows.Count > 0 Then
                    StrLclRet(0) = "-1"
                Else
                    StrLclRet(0) = "0"
                End If
            Else
                StrLclRet(0) = "0"
            End If
            ' Slot 1 keeps whatever an earlier call on this instance left there, such as XML from
            ' FnFetchIntDetl, since the same array is returned.
            Return StrLclRet
        Catch ex As Exception
            StrLclRet(0) = "0"
            Return StrLclRet
        Finally
            If P_strType = 0 Then
                cnSQL.Close()
                cnSQL = Nothing
            ElseIf P_strType = 1 Then
                cnOLE.Close()
                cnOLE = Nothing
            End If
        End Try
    End Function
#End Region

End Class
