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
    Dim cnole As OleDbConnection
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

    ''' <summary>
    ''' The transactions that match the enquiry (SAM_sTxnEnquiry), on the connection of strUnqID:
    ''' "-1" and the rows as XML (no rows: an empty result). TdyTxn "Y" takes the business date's
    ''' transactions, else StrtDt to Enddt; 01/01/1900 leaves a date open, as an upper amount of 0
    ''' and a blank field do. UnauthTxns "Y" takes the unauthorised ones, else the authorised ones.
    ''' </summary>
    Public Function FnGetData(ByVal strUnqID As String, ByVal TdyTxn As String, ByVal TranId As String, ByVal TrnBrId As String, ByVal EntityID As String, ByVal ActID As String, ByVal CrDr As String, ByVal StrtDt As Date, ByVal Enddt As Date, ByVal LwrAmt As Double, ByVal UprAmt As Double, ByVal EntBy As String, ByVal AuthBy As String, ByVal BusnsDt As Date, ByVal UnauthTxns As String, ByVal Ledger As String) As String()
        Try
            colParam = New Collection
            colParam.Add(TdyTxn)
            colParam.Add(TranId)
            colParam.Add(TrnBrId)
            colParam.Add(EntityID)
            colParam.Add(ActID)
            colParam.Add(CrDr)
            colParam.Add(StrtDt)
            colParam.Add(Enddt)
            colParam.Add(LwrAmt)
            colParam.Add(UprAmt)
            colParam.Add(EntBy)
            colParam.Add(AuthBy)
            colParam.Add(BusnsDt)
            colParam.Add(UnauthTxns)
            colParam.Add(Ledger)
            DSObj = objTxn.FuncSPRtnDS(strUnqID, "SAM_sTxnEnquiry", colParam)
            StrRet(0) = "-1"
            StrRet(1) = objTTDepr.FnDSToXML(DSObj)
            Return StrRet
        Catch
            Throw
        End Try
    End Function
End Class
