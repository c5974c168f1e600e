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
    End Class
End Namespace
