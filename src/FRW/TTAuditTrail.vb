Imports TTDataAccess.FRW.TTDataAccess

Namespace Global.WELNONOFRW.FRW.TTAuditTrail
    ''' <summary>
    ''' Writes audit rows (SAM_sAuditInsert) on the connection that UniqueId names.
    ''' </summary>
    Public Class DAL_AuditTrial
        Public Sub InsertAudit(ByVal UniqueId As String, ByVal AccessType As String, ByVal UserId As String, ByVal ResId As String, ByVal OprnTime As Object, ByVal Oprn As String)
            Dim colParam As New Collection
            colParam.Add(AccessType)
            colParam.Add(UserId)
            colParam.Add(ResId)
            colParam.Add(CStr(OprnTime))
            colParam.Add(Oprn)
            Dim objDB As New DAComCon
            objDB.FuncSPRtnDS(UniqueId, "SAM_sAuditInsert", colParam)
        End Sub

        ''' <summary>
        ''' The audit row of a screen action: UNQID names the screen's connection.
        ''' </summary>
        Public Sub FnCallFrmUIInsertAudit(ByVal UNQID As String, ByVal AccessType As String, ByVal evUsrId As String, ByVal StrMnuId As String, ByVal OprnTime As String, ByVal Oprn As String)
            InsertAudit(UNQID, AccessType, evUsrId, StrMnuId, OprnTime, Oprn)
        End Sub
    End Class
End Namespace
