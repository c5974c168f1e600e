Imports TTDataAccess.FRW.TTDataAccess
''' <summary>
''' this class is used for all the business rules used in cbs 
''' </summary>
''' <remarks></remarks>
Public Class clsDALBusnValidation
#Region "Declaration of variables"
    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Each instance creates its own DAComCon and configuration objects.
    ''' </summary>
    Private objDB As New DAComCon
    Private objBnkSysConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim colParam As Collection
    Private colParamName As Collection
    Dim DSObj As DataSet
    ''' <summary>
    ''' StrRet and StrLclRet each hold three elements, indexes 0 to 2.
    ''' </summary>
    Dim StrRet(2) As String
    Dim StrLclRet(2) As String
    Dim inti As Integer

#End Region


    ''' <summary>
    ''' The head of a product (sSelPrdHeadID).
    ''' </summary>
    Public Function Fn_sSelPrdHeadID(ByVal strUniqueID As String, ByVal strPrdID As String) As String
        Return FnRtnValue(strUniqueID, "sSelPrdHeadID", strPrdID)
    End Function

    Public Function Fn_SAM_sSelBrName(ByVal strUniqueID As String, ByVal strBrID As String) As String
        Return FnRtnValue(strUniqueID, "SAM_sSelBrName", strBrID)
    End Function

    Public Function Fn_SAM_sSelProductName(ByVal strUniqueID As String, ByVal strPrdID As String) As String
        Return FnRtnValue(strUniqueID, "SAM_sSelProductName", strPrdID)
    End Function

    Public Function Fn_sCSHSelCashierName(ByVal strUniqueID As String, ByVal strCashierID As String) As String
        Return FnRtnValue(strUniqueID, "sCSHSelCashierName", strCashierID)
    End Function

    ''' <summary>
    ''' The name of the customer who holds a loan account (LON_sSelCustName).
    ''' </summary>
    Public Function Fn_LON_sSelCustName(ByVal strUniqueID As String, ByVal strLnNo As String) As String
        Return FnRtnValue(strUniqueID, "LON_sSelCustName", strLnNo)
    End Function

    Public Function Fn_sSelCustName(ByVal strUniqueID As String, ByVal strCustID As String) As String
        Return FnRtnValue(strUniqueID, "sSelCustName", strCustID)
    End Function

    ''' <summary>
    ''' The account number when the account is on file at the branch under the product
    ''' (SAM_sSelAcctID).
    ''' </summary>
    Public Function Fn_SAM_sSelAcctID(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcNo As String) As String
        Return FnRtnValue(strUniqueID, "SAM_sSelAcctID", strBrID, strPrdID, strAcNo)
    End Function

End Class
