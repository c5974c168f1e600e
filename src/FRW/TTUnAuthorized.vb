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
        ''' Queues the screen XML strXml of the entry strScrMVal of a menu for approval at the branch
        ''' (FRW_sUnAuthInsert), needing the menu's approval levels: "-1" and the entry's id.
        ''' </summary>
        Public Function FnInsertUnAuth(ByVal UnqID As String, ByVal strMnuID As String, ByVal strScrMVal As String, ByVal strOprBrID As String, ByVal strScrID As String, ByVal strUsrID As String, ByVal strLogDt As String, ByVal strXml As String) As String()
            Dim colParam As New Collection
            colParam.Add(strMnuID)
            colParam.Add(strScrMVal)
            colParam.Add(strOprBrID)
            colParam.Add(strScrID)
            colParam.Add(strXml)
            colParam.Add(strUsrID)
            colParam.Add(strLogDt)
            Return New String() {"-1", CStr(objDB.FuncSPRtnDS(UnqID, "FRW_sUnAuthInsert", colParam).Tables(0).Rows(0)(0))}
        End Function

        ''' <summary>
        ''' Replaces the screen XML of the waiting entry (FRW_sUnAuthUpdate): "-1" and the number of
        ''' entries changed.
        ''' </summary>
        Public Function FnUpdateUnAuth(ByVal UnqID As String, ByVal strMnuID As String, ByVal strScrMVal As String, ByVal strOprBrID As String, ByVal strScrID As String, ByVal strXml As String, ByVal strModBy As String, ByVal strModDt As String) As String()
            Dim colParam As New Collection
            colParam.Add(strMnuID)
            colParam.Add(strScrMVal)
            colParam.Add(strOprBrID)
            colParam.Add(strXml)
            colParam.Add(strModBy)
            colParam.Add(strModDt)
            Return New String() {"-1", CStr(objDB.FuncSPRtnDS(UnqID, "FRW_sUnAuthUpdate", colParam).Tables(0).Rows(0)(0))}
        End Function

        ''' <summary>
        ''' One approval of the waiting entry by strUsrID (FRW_sUnAuthApprove): "1" and the XML of
        ''' its row (the screen XML first, then its id) when it was the last one needed, "3" when
        ''' more are pending, "5" when the user queued the entry, "0" when none waits.
        ''' </summary>
        Public Function FnApprove(ByVal UnqID As String, ByVal strMnuID As String, ByVal strScrMVal As String, ByVal strOprBrID As String, ByVal strUsrID As String, ByVal strLogDt As String) As String()
            Dim colParam As New Collection
            colParam.Add(strMnuID)
            colParam.Add(strScrMVal)
            colParam.Add(strOprBrID)
            colParam.Add(strUsrID)
            Dim ds As DataSet = objDB.FuncSPRtnDS(UnqID, "FRW_sUnAuthApprove", colParam)
            Dim strStatus As String = CStr(ds.Tables(0).Rows(0)(0))
            If strStatus <> "1" Then Return New String() {strStatus, ""}
            Dim dsRow As New DataSet
            dsRow.Tables.Add(ds.Tables(1).Copy())
            Return New String() {strStatus, dsRow.GetXml()}
        End Function

        ''' <summary>
        ''' Rejects the waiting entry, which is removed (FRW_sUnAuthDelete): "-1", or "0" when none
        ''' waits.
        ''' </summary>
        Public Function FnReject(ByVal UnqID As String, ByVal strMnuID As String, ByVal strScrMVal As String, ByVal strOprBrID As String) As String()
            Return FnDeleteUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID)
        End Function

        ''' <summary>
        ''' Removes the waiting entry (FRW_sUnAuthDelete): "-1", or "0" when none waits.
        ''' </summary>
        Public Function FnDeleteUnAuth(ByVal UnqID As String, ByVal strMnuID As String, ByVal strScrMVal As String, ByVal strOprBrID As String) As String()
            Dim colParam As New Collection
            colParam.Add(strMnuID)
            colParam.Add(strScrMVal)
            colParam.Add(strOprBrID)
            Dim strCount As String = CStr(objDB.FuncSPRtnDS(UnqID, "FRW_sUnAuthDelete", colParam).Tables(0).Rows(0)(0))
            Return New String() {If(strCount = "0", "0", "-1"), strCount}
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
