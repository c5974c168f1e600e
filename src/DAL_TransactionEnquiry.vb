Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.WELNONOGEN
Public Class DAL_TransactionEnquiry
#Region "Declaration Part"
    Dim P_CnStr As String
    Dim P_strType As String
    Dim p_Result As Integer
    Dim intResult As Integer
    Dim StrRet(2), StrLclRet(2) As String
    Dim DSObj As DataSet
    Dim colParam As Collection
    Dim Coln() As Collection
    Dim ds As New DataSet
    Dim dtreader As SqlDataReader
    Dim cnsql As New SqlConnection
    Dim cnole As New OleDbConnection
    Dim strErrMsg As String
    Dim strLang As String
    Dim _ScrXmlSchema As String
    Dim colnEntVar() As Collection
    Dim objBSyGen As New clsWELNONOGEN
    Dim objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objTTDepr As New StrManip
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objXMLMsg As New clsXMLMessage
    Dim objdb As New DataAccess
    Dim objTxn As New DAComCon
#End Region

    ''' <summary>
    ''' Ensures a string column named ItmName exists on the first table. It then writes ItmVal into
    ''' every row.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            '''''''Add the column to the DS if missing
            If Not DSet.Tables(0).Columns.Contains(ItmName) Then
                DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            End If
            Dim i As Integer
            For i = 0 To DSet.Tables(0).Rows.Count - 1
                ' An empty ItmVal leaves existing values as they are. A newly added column then
                ' stays DBNull.
                If ItmVal <> "" Then
                    DSet.Tables(0).Rows(i)(ItmName) = ItmVal.ToString()
                End If
            Next i
        Catch
            Throw
        End Try
    End Function
End Class
