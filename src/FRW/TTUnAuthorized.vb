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
        Public Sub FuncInitComp()
            objDB = New DAComCon
        End Sub

        ''' <summary>
        ''' The approval levels of a menu (FRW_sChkApprv): "0" when its entries need no approval,
        ''' else "-1" and the number of levels.
        ''' </summary>
        Public Function FnChkApprv(ByVal strUnqID As String, ByVal strMnuID As String) As String()
            Dim colParam As New Collection
            colParam.Add(strMnuID)
            Dim strLvl As String = CStr(objDB.FuncSPRtnDS(strUnqID, "FRW_sChkApprv", colParam).Tables(0).Rows(0)(0))
            Return New String() {If(strLvl = "0", "0", "-1"), strLvl}
        End Function

        ''' <summary>
        ''' The entry strScrMVal of a menu that waits for approval at the branch
        ''' (FRW_sUnAuthFetch): "-1" and the XML of its row (the screen XML first, then its id), or
        ''' "0" when none waits.
        ''' </summary>
        Public Function FnFetchFrmUnAuth(ByVal UnqID As String, ByVal strMnuID As String, ByVal strScrMVal As String, ByVal strOprBrID As String) As String()
            Dim colParam As New Collection
            colParam.Add(strMnuID)
            colParam.Add(strScrMVal)
            colParam.Add(strOprBrID)
            Dim ds As DataSet = objDB.FuncSPRtnDS(UnqID, "FRW_sUnAuthFetch", colParam)
            Return New String() {If(ds.Tables(0).Rows.Count = 0, "0", "-1"), ds.GetXml()}
        End Function

        ''' <summary>
        ''' The waiting entry with the id strKeyID (FRW_sUnAuthGet), as FnFetchFrmUnAuth.
        ''' </summary>
        Public Function FnGETUnAuth(ByVal strUnqID As String, ByVal strKeyID As String) As String()
            Dim colParam As New Collection
            colParam.Add(strKeyID)
            Dim ds As DataSet = objDB.FuncSPRtnDS(strUnqID, "FRW_sUnAuthGet", colParam)
            Return New String() {If(ds.Tables(0).Rows.Count = 0, "0", "-1"), ds.GetXml()}
        End Function

        ''' <summary>
        ''' Removes the waiting entries of a screen for the key strUniqueKey at the branch
        ''' (FRW_sUnAuthDelRecs): "-1" and the number removed.
        ''' </summary>
        Public Function FnDelUnAuthRecs(ByVal struniqueid As String, ByVal StrScrId As String, ByVal strUniqueKey As String, ByVal StrBrId As String) As String()
            Dim colParam As New Collection
            colParam.Add(StrScrId)
            colParam.Add(strUniqueKey)
            colParam.Add(StrBrId)
            Return New String() {"-1", CStr(objDB.FuncSPRtnDS(struniqueid, "FRW_sUnAuthDelRecs", colParam).Tables(0).Rows(0)(0))}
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
