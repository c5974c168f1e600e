Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.WELNONOFRW.FRW.TTDraft
    ''' <summary>
    ''' Entries that a user keeps as drafts of a screen (FRW_tDraft). Each function returns "-1"
    ''' and its result in the second element, or "0" when there is nothing.
    ''' </summary>
    Public Class DAL_Draft
        Dim objDB As New DAComCon

        Public Sub FnInitComp()
            objDB = New DAComCon
        End Sub

        ''' <summary>
        ''' Keeps the screen XML strXml as a draft of the entry strScrMVal (FRW_sDraftInsert); the
        ''' second element is the draft's id.
        ''' </summary>
        Public Function FnInsertDraft(ByVal strUnqID As String, ByVal strMnuID As String, ByVal strScrMVal As String, ByVal strOprBrID As String, ByVal strScrID As String, ByVal strXml As String, ByVal strUsrID As String, ByVal strLogDt As String) As String()
            Dim colParam As New Collection
            colParam.Add(strMnuID)
            colParam.Add(strScrMVal)
            colParam.Add(strOprBrID)
            colParam.Add(strScrID)
            colParam.Add(strXml)
            colParam.Add(strUsrID)
            colParam.Add(strLogDt)
            Return New String() {"-1", CStr(objDB.FuncSPRtnDS(strUnqID, "FRW_sDraftInsert", colParam).Tables(0).Rows(0)(0))}
        End Function

        ''' <summary>
        ''' The draft strKeyID (FRW_sDraftGet): the XML of its row, whose first column is the screen
        ''' XML that was kept.
        ''' </summary>
        Public Function FnGetDraft(ByVal strUnqID As String, ByVal strKeyID As String) As String()
            Dim colParam As New Collection
            colParam.Add(strKeyID)
            Dim ds As DataSet = objDB.FuncSPRtnDS(strUnqID, "FRW_sDraftGet", colParam)
            Return New String() {If(ds.Tables(0).Rows.Count = 0, "0", "-1"), ds.GetXml()}
        End Function

        Public Function FnDeleteDraft(ByVal strUnqID As String, ByVal strKeyID As String) As String()
            Dim colParam As New Collection
            colParam.Add(strKeyID)
            Dim intRows As Integer = CInt(objDB.FuncSPRtnDS(strUnqID, "FRW_sDraftDelete", colParam).Tables(0).Rows(0)(0))
            Return New String() {If(intRows = 0, "0", "-1"), CStr(intRows)}
        End Function
    End Class
End Namespace
