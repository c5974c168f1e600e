' Reads a single field value out of an XML message: FnGetFldValue turns the XML into a DataSet
' through StrManip and takes the named column from the first row of the first table. FuncInitComp
' separately loads the connection string and database type from configuration into fields that no
' other method in this class reads.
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

Public Class clsintparam
    Private P_strType, P_cnStr, P_strApp, P_strpath As String
    Private P_blnlog As Boolean
    Private cnSQL As New SqlConnection
    Private cnOLE As OleDbConnection
    Private drSqlRead As SqlDataReader
    Private droleRead As OleDbDataReader
    Private drSqlReaddel As SqlDataReader
    Private droleReaddel As OleDbDataReader
    Dim StrRet() As String = New String(2) {}
    Dim StrLclRet() As String = New String(2) {}
    Dim intret As Integer
    Dim DSobj As DataSet
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjWELNONO As New WELNONOFRW.FRW.CBS_Config.CBS_Config

#Region "Function to Init the base Opbject"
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

#Region "Function to Get Field Values From XML"
    Public Function FnGetFldValue(ByVal strxml As String, ByVal strfld As String) As String
        Try
            Dim Ds As New DataSet
            Ds = objTheDll.FnXMLToDS(strxml, "")
            ' Only the first row of the first table is read; XML that yields no table or no row,
            ' or a missing column, raises an exception that the Catch passes on, and the value is
            ' converted to String implicitly.
            Dim strFldValue As String = Ds.Tables(0).Rows(0).Item(strfld)
            Return strFldValue
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region
End Class
