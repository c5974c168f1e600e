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
End Class
