Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW


''' <summary>
''' Only holds helper fields, and each instance creates its own helpers when constructed.
''' </summary>
Public Class clsOWClrEntryService
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO

    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim ObjTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim strUniqueID As String

    Public Function FnDALBrid(ByVal BrID As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelBrName", BrID)
    End Function

    ''' <summary>
    ''' The product when the screen of menu MnuId accepts it.
    ''' </summary>
    Public Function FnDALValidPrdid(ByVal Prdid As String, ByVal MnuId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelPrdInList", MnuId, Prdid)
    End Function

    Public Function FnDALPrid(ByVal PrdID As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelProductName", PrdID)
    End Function

    ''' <summary>
    ''' The customer of a loan account whose post-dated cheques are on file, at any branch.
    ''' </summary>
    Public Function FnPdcAcctid(ByVal Acctid As String) As String()
        Return FnLookUp(Nothing, "CLG_sSelPDCAcct", Acctid)
    End Function

    Public Function FnDALBPVPrid(ByVal PrdID As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelPrdInList", "BPV", PrdID)
    End Function

    Public Function FnDALBPVPridST(ByVal PrdID As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelPrdInList", "BPVST", PrdID)
    End Function

    ''' <summary>
    ''' A GL head: a product of type GL.
    ''' </summary>
    Public Function FnDALglheadid(ByVal glheadid As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelGLHead", glheadid)
    End Function

    Public Function FnDALglheadidST(ByVal glheadid As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelPrdInList", "GLST", glheadid)
    End Function

    ''' <summary>
    ''' The GL head glheadid as a head of the product PrdId, with its option type.
    ''' </summary>
    Public Function FnDALglheadid_CRV(ByVal glheadid As String, ByVal PrdId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelPrdGLHead", glheadid, PrdId)
    End Function

    ''' <summary>
    ''' The account when its product has the GL head GlheadID.
    ''' </summary>
    Public Function FnDALAcctid3(ByVal BrId As String, ByVal PrdID As String, ByVal GlheadID As String, ByVal AcctId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelAcctGLHead", BrId, PrdID, GlheadID, AcctId)
    End Function

    Public Function FnDALAcctid(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String()
        Return FnLookUp(Nothing, "SAM_sSelAccount", BrId, PrdID, AcctId)
    End Function

    Public Function FnDALDrwBankCode(ByVal BankCode As String) As String()
        Return FnLookUp(Nothing, "CLG_sSelDrwBank", BankCode)
    End Function

    Public Function FnDALDrwBankBrCode(ByVal BankCode As String, ByVal BankBrCode As String) As String()
        Return FnLookUp(Nothing, "CLG_sSelDrwBankBr", BankCode, BankBrCode)
    End Function

    ''' <summary>
    ''' The loan account with its post-dated cheques, one row a cheque.
    ''' </summary>
    Public Function FnDALAcctIDValCCC(ByVal BrId As String, ByVal PrdID As String, ByVal AcctId As String) As String()
        Return FnLookUp(Nothing, "CLG_sSelPDCCheques", BrId, PrdID, AcctId)
    End Function

    ''' <summary>
    ''' The branch when it has a BRS (clearing) account.
    ''' </summary>
    Public Function FnDALBridCCC(ByVal BrID As String) As String()
        Return FnLookUp(Nothing, "CLG_sSelClrBranch", BrID)
    End Function

    ''' <summary>
    ''' The BRS (clearing) account of the branch.
    ''' </summary>
    Public Function FnDALBRSAcctCCC(ByVal BrID As String) As String()
        Return FnLookUp(Nothing, "CLG_sSelBRSAcct", BrID)
    End Function
End Class
