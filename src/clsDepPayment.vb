Imports System
Imports System.String
Imports System.DateTime
Imports System.Math
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.CBS_Config

''' <summary>
''' Working state for deposit payment. Each instance creates its own string, config and data access
''' helpers.
''' </summary>
Public Class clsDepPayment

    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim ObjTHEMEPROCBS As New clsWELNONO
    Dim objBConfg As New CBS_Config
    Dim ObjTxn As New DAComCon

    Dim strUniqueID As String

    Public Function FnDALOperationId(ByVal OprId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelOperation", OprId)
    End Function

    Public Function FnDALPrid(ByVal PrdID As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelProductName", PrdID)
    End Function

    Public Function FnDALBrid(ByVal BrID As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelBrName", BrID)
    End Function

    Public Function FnDALAcctid(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelAccount", BrId, PrdID, AcctId)
    End Function

    ''' <summary>
    ''' The next due date of a loan account: "-1" and its row, "1" when nothing is due, "0" when
    ''' there is no such account.
    ''' </summary>
    Public Function FnDALAcctid_DueDt(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String()
        Dim arrResult() As String = FnLookUp(Nothing, "LON_sSelDueDt", BrId, PrdID, AcctId)
        If arrResult(0) = "-1" AndAlso Not objTdll.FnXMLToDS(arrResult(1)).Tables(0).Columns.Contains("DueDt") Then arrResult(0) = "1"
        Return arrResult
    End Function

    ''' <summary>
    ''' The operation when it has a settlement option at the branch on the screen of menu MnuId.
    ''' </summary>
    Public Function FnDALCollecOperationId(ByVal MnuId As String, ByVal BrId As String, ByVal OprId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelMnuOperation", MnuId, BrId, OprId)
    End Function

    Public Function FnDALCollectionBrid(ByVal Param As String, ByVal BrId As String, ByVal MnuId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelBrName", BrId)
    End Function

    ''' <summary>
    ''' The settlement options of the operation at the branch, on the screen of menu ScrId.
    ''' </summary>
    Public Function FnBusinessSettlementOption(ByVal OprId As String, ByVal ScrId As String, ByVal BrId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelOprsSetlmntOptns", OprId, BrId, ScrId)
    End Function

    ''' <summary>
    ''' The operation with its products, one row a product.
    ''' </summary>
    Public Function FnDALOprtnwthPrdid(ByVal OprId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelOprProduct", OprId)
    End Function

End Class
