Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.WELNONOFRW.FRW.TTUnAuthorized
    ''' <summary>
    ''' Entries that wait for approval. Each function returns "-1" and its result in the second
    ''' element.
    ''' </summary>
    Public Class TTUnAuthorized
        Dim objDB As New DAComCon

        ''' <summary>
        ''' The number of approvals still pending for the transaction in strApprvXML
        ''' (SAM_sSelPenApprvLvl).
        ''' </summary>
        Public Function Fn_SAM_sSelPenApprvLvl(ByVal strUniqueId As String, ByVal strApprvXML As String) As String()
            Dim colParam As New Collection
            colParam.Add(strApprvXML)
            Return New String() {"-1", CStr(objDB.FuncSPRtnDS(strUniqueId, "SAM_sSelPenApprvLvl", colParam).Tables(0).Rows(0)(0))}
        End Function

        ''' <summary>
        ''' The number of approvals still pending for the entry strMainVal of a screen
        ''' (SAM_sSelPenApprvLvlEnt).
        ''' </summary>
        Public Function Fn_SAM_sSelPenApprvLvlEnt(ByVal strUniqueId As String, ByVal strMnuID As String, ByVal strMainVal As String, ByVal StrOprBrID As String) As String()
            Dim colParam As New Collection
            colParam.Add(strMnuID)
            colParam.Add(strMainVal)
            colParam.Add(StrOprBrID)
            Return New String() {"-1", CStr(objDB.FuncSPRtnDS(strUniqueId, "SAM_sSelPenApprvLvlEnt", colParam).Tables(0).Rows(0)(0))}
        End Function

        ''' <summary>
        ''' Whether a transaction needs approval (FRW_sChkApprvTXN), from the HeaderDetail row of
        ''' strApprvXML (ScrID, OprtnID, BrID): "0" when it needs none, so it is approved at once,
        ''' else "-1" and the number of approval levels.
        ''' </summary>
        Public Function FnChkApprvTXN(ByVal strUnqID As String, ByVal strApprvXML As String) As String()
            Dim colParam As New Collection
            colParam.Add(strApprvXML)
            Dim strLvl As String = CStr(objDB.FuncSPRtnDS(strUnqID, "FRW_sChkApprvTXN", colParam).Tables(0).Rows(0)(0))
            Return New String() {If(strLvl = "0", "0", "-1"), strLvl}
        End Function
    End Class
End Namespace
