Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.WELNONOFRW.FRW.TTDenomination
    ''' <summary>
    ''' The notes and coins of a currency.
    ''' </summary>
    Public Class clsDenomination
        Dim objDB As New DAComCon

        ''' <summary>
        ''' "-1" and the XML of the denominations of the currency that is ObjColln's one value
        ''' (FRW_sGetDenomValues: DenomID, DenomName, DenomVal, highest value first), run on the
        ''' connection of lsConName.
        ''' </summary>
        Public Function FnGetDenomValues(ByVal lsConName As String, ByVal ObjColln As Collection) As String()
            Return New String() {"-1", objDB.FuncSPRtnDS(lsConName, "FRW_sGetDenomValues", ObjColln).GetXml()}
        End Function
    End Class
End Namespace
