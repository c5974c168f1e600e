Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Transactions
Namespace DALAppropriation
    ''' <summary>
    ''' Each instance creates its own DAComCon, CBS_Config and StrManip objects.
    ''' </summary>
    Public Class clsDALAppropriation
#Region "Declaration"
        Private ODamt As Double
        Private P_strType As String
        Private p_Result As Integer
        Private resamt As Double
        Dim dsobj As DataSet
        Private colparam As Collection
        Private colParamName As Collection
        Private i As Integer
        Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Private objTheDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Private objdb As New DAComCon
#End Region


        ''' <summary>
        ''' How a transaction amount of an operation on an account is taken up by the option types
        ''' of its heads (SAM_sGetODAmt): the XML of a DataSet Apprptn with one row per option type,
        ''' OptnTypeID and OptnAmt. The ledger postings pass the account, product, branch, amount,
        ''' operation, business date, value date and operation type; the pay-outs pass the
        ''' operation, branch, product, account and amount only.
        ''' </summary>
        Public Function FnGetODAmt(ByVal strUniqueID As String, ByVal strAcctID As Object, ByVal strPrdID As Object, ByVal strBrID As Object, ByVal dblAmount As Object, ByVal strOprID As Object, Optional ByVal strBusnDt As String = Nothing, Optional ByVal strValueDt As Object = Nothing, Optional ByVal OprtnType As String = "", Optional ByVal strPurpose As String = "") As Object
            If strBusnDt Is Nothing Then
                Return FnSAM_sGetODAmt(strUniqueID, strAcctID, strPrdID, strBrID, dblAmount, strOprID, "")
            End If
            Return FnSAM_sGetODAmt(strUniqueID, strOprID, strBrID, strPrdID, strAcctID, dblAmount, strBusnDt)
        End Function

        ''' <summary>
        ''' FnGetODAmt for the credit side of a standing instruction.
        ''' </summary>
        Public Function FnGetODAmt_SI(ByVal strUniqueID As String, ByVal strOprID As Object, ByVal strBrID As Object, ByVal strPrdID As Object, ByVal strAcctID As Object, ByVal dblTxnAmount As Double, ByVal OprtnType As Object, ByVal strBusnsDt As String) As Object
            Return FnSAM_sGetODAmt(strUniqueID, strOprID, strBrID, strPrdID, strAcctID, dblTxnAmount, strBusnsDt)
        End Function

        Private Function FnSAM_sGetODAmt(ByVal strUniqueID As String, ByVal strOprID As Object, ByVal strBrID As Object, ByVal strPrdID As Object, ByVal strAcctID As Object, ByVal dblAmount As Object, ByVal strBusnDt As String) As String
            colparam = New Collection
            colparam.Add(strOprID)
            colparam.Add(strBrID)
            colparam.Add(strPrdID)
            colparam.Add(strAcctID)
            colparam.Add(Val(dblAmount))
            colparam.Add(strBusnDt)
            dsobj = objdb.FuncSPRtnDS(strUniqueID, "SAM_sGetODAmt", colparam)
            dsobj.DataSetName = "Apprptn"
            Return dsobj.GetXml()
        End Function
    End Class
End Namespace
