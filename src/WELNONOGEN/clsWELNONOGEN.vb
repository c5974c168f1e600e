' Helpers for screens that read and overwrite named values in an array of entity collections,
' where each collection is keyed by "NAME" and "INNERTEXT", and that record screen actions in the
' audit trail. The two entity helpers change the caller's collections in place, so a value set by
' FnChngEntColValues is what a later FnRtnEntColValue returns for the same name. Audit entries go
' through DAL_AuditTrial, keyed by a one-letter action code.
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW.TTComFunctions
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTAuditTrail

Imports System.EventArgs
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail

Namespace WELNONOGEN
Public Class clsWELNONOGEN

    Private objErr As New TTErrorHandler.ErrorHandler

    ''' <summary>
    ''' Scans the entries in order and compares names without regard to case, then returns the
    ''' INNERTEXT of the first match. It returns "" when no entry matches, and also for an empty
    ''' array, since UBound is then -1 and the loop never runs.
    ''' </summary>
    Public Function FnRtnEntColValue(ByVal ColnEntVar() As Collection, ByVal ItemName As String) As String
        Dim strValue As String
        Dim i As Integer
        Try
            strValue = ""
            For i = 0 To UBound(ColnEntVar)
                ' An entry without a "NAME" key makes the Collection lookup throw, and the Catch
                ' passes that on to the caller.
                If UCase(ColnEntVar(i)("NAME")) = UCase(ItemName) Then
                    strValue = ColnEntVar(i)("INNERTEXT")
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
        Return strValue
    End Function

    ''' <summary>
    ''' Unlike the read above, this does not stop at the first match, so every entry with that name
    ''' gets the new value.
    ''' </summary>
    Public Function FnChngEntColValues(ByVal ColnEntVar() As Collection, ByVal ItemName As String, ByVal ItemValue As String) As Object
        Dim i As Integer
        Try
            For i = 0 To UBound(ColnEntVar)
                If UCase(ColnEntVar(i)("NAME")) = UCase(ItemName) Then
                    ' A Collection item cannot be reassigned by key, so the old INNERTEXT is
                    ' removed and the new value added under the same key. Remove throws if the
                    ' entry has no INNERTEXT. After the Add, INNERTEXT is the last item of that
                    ' collection.
                    ColnEntVar(i).Remove("INNERTEXT")
                    ColnEntVar(i).Add(ItemValue, "INNERTEXT")
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes one "Screen" audit row dated today, formatted with Global_asax.DateFormat, for a
    ''' known action code. For example, "M" is stored as "Modify" and "U" as "GetUnauthorised".
    ''' Nothing is written for an unknown code, or when StrSendToAudit is anything but "Y".
    ''' </summary>
    Public Sub ProcInsertAudit(ByVal Action As String, ByVal StrMnuId As String, ByVal UNQID As String, ByVal evUsrId As String, Optional ByVal StrSendToAudit As String = "Y")
        Try
            Dim objAudit As New DAL_AuditTrial
            ' The match is case-sensitive, so a lower-case code such as "m" writes nothing.
            Select Case Action
                Case "F"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Draft")
                    End If
                Case "V"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "View")
                    End If
                Case "D"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Delete")
                    End If
                Case "N"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Add")
                    End If
                Case "M"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Modify")
                    End If
                Case "Z"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Cancel")
                    End If
                Case "C"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Confirm")
                    End If
                Case "A"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Approval")
                    End If
                Case "R"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Reject")
                    End If
                Case "L"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                Case "P"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                Case "H"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "History")
                    End If
                Case "G"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If
                Case "U"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If
                Case "E"
                    If StrSendToAudit = "Y" Then
                        objAudit.FnCallFrmUIInsertAudit(UNQID, "Screen", evUsrId, StrMnuId, Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
            End Select
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
End Namespace
