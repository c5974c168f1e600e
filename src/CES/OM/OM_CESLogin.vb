Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports WELNONOFRW.FRW.TTDirectoryServices
Namespace CES.OM
Public Class OM_CESLogin
    ''' <summary>
    ''' Shared by both methods, which each call its FuncVerifyUserDetails with a different fourth
    ''' flag: "1" from fnLoginUser, "0" from ValidUser.
    ''' </summary>
    Dim LoginObj As New WELNONO.CES.BL.BL_CESLogin
#Region "ADS"

    ''' <summary>
    ''' Checks the user against the directory, then against the account records. Returns "-1" in
    ''' slot 0 on success, with slot 1 left unset. Any failure returns "0" with the same V020
    ''' message, whichever step failed.
    ''' </summary>
    Function fnLoginUser(ByVal UniqueId As String, ByVal Username As String, ByVal password As String) As String()
        Dim objDAComCon As New TTDataaccess.FRW.TTDataaccess.DAComCon
        Dim objCBS_Config As New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Dim dsUserDetails As New DataSet
        Dim objStrManip As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim OM_Login As New OM_CESLogin
        Dim strMsgKey As String
        Dim objAudit As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
        Dim ADObj As New WELNONOFRW.FRW.TTDirectoryServices.TTDirectoryServicesComponent
        Dim ObjSec As New WELNONO.SAM.ClsSecurity
        Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        ' New String(2) makes three slots, indexes 0 to 2. Only slots 0 and 1 are ever assigned,
        ' so slot 2 stays Nothing on every path.
        Dim StrRet() As String = New String(2) {}
        Dim success As Boolean

        Try
            Try
                ' Slot 0 is set to "-1" before any check. Every failure path must overwrite it
                ' with "0" before returning.
                StrRet(0) = "-1"

                ' Starts as an empty envelope. Each failure path adds the V020 entry to it through
                ' FuncAppendMessage, and the result goes back in slot 1.
                strMsgKey = "<ERRMSG></ERRMSG>"

                Dim strDirServer As String = Global_asax.strserver
                ' For example, "ABC" becomes "ChUser_ABC". That prefixed id opens the connection,
                ' tags the audit rows and is used to close the connection in Finally.
                UniqueId = "ChUser_" & UniqueId
                ' The connection opens before the directory check, so it is already open for the
                ' audit rows and the verification call. If opening it throws, the outer Catch
                ' returns "0".
                objDAComCon.FuncCreateConnection(UniqueId, objCBS_Config.GetCnStr)
                Dim retval As Boolean

                Try
                    ' When impersonating, the directory lookup runs inside Logon and Logoff for
                    ' the configured machine.
                    retval = ObjSec.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent().Name)
                    If retval Then
                        ObjSec.Logon(Global_asax.MachineName)
                        ' Logoff sits in Finally, so impersonation ends even when FindUser throws.
                        ' The exception then reaches the Catch below.
                        Try
                            success = ADObj.FindUser(strDirServer, Username, password, "")
                        Finally
                            ObjSec.Logoff()
                        End Try
                    Else
                        success = ADObj.FindUser(strDirServer, Username, password, "")
                    End If
                Catch ex As Exception
                    WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
                    strMsgKey = objXmlMsg.FuncAppendMessage(strMsgKey, "V020", "PROCESS", objStrManip.FNReadResource("V020", "en-US", "MSG"), "")
                    StrRet(0) = "0"
                    StrRet(1) = strMsgKey
                    Return StrRet
                End Try

                ' An ordinary directory rejection is audited against "Login.aspx" as "ADS Login
                ' failed". The failures after verification below are audited against "ChangeLogin"
                ' instead.
                If success <> True Then

                    objAudit.InsertAudit(UniqueId, "Admin", Username, "Login.aspx", Now, "ADS Login failed")
                    strMsgKey = objXmlMsg.FuncAppendMessage(strMsgKey, "V020", "PROCESS", objStrManip.FNReadResource("V020", "en-US", "MSG"), "")
                    StrRet(0) = "0"
                    StrRet(1) = strMsgKey
                    Return StrRet
                Else
                    ' date1 is never assigned before it is passed as the fifth argument. ValidUser
                    ' passes the caller's UserType in that position.
                    Dim date1 As String

                    ' The verification result comes back as XML and is turned into a DataSet. Only
                    ' the first row of the first table is read below.
                    dsUserDetails = objStrManip.FnXMLToDS(LoginObj.FuncVerifyUserDetails(UniqueId, Username, password, "1", date1), "")

                    ' A missing table or an empty result counts as a failed verification.
                    If dsUserDetails.Tables.Count > 0 Then
                        If dsUserDetails.Tables(0).Rows.Count > 0 Then
                            ' A LoginStatus of 0 is the only value that logs the user in.
                            If dsUserDetails.Tables(0).Rows(0).Item("LoginStatus") = 0 Then
                                'Login (ADS)ed By Authorized user
                                objAudit.InsertAudit(UniqueId, "Admin", Username, "ChangeLogin", Now, "Login")
                                ' Slot 1 is left as Nothing here, so callers must test slot 0
                                ' before reading any message.
                                StrRet(0) = "-1"
                                Return StrRet
                            Else
                                'Verification Failed
                                objAudit.InsertAudit(UniqueId, "Admin", Username, "ChangeLogin", Now, "Login failed")
                                strMsgKey = objXmlMsg.FuncAppendMessage(strMsgKey, "V020", "PROCESS", objStrManip.FNReadResource("V020", "en-US", "MSG"), "")
                                StrRet(0) = "0"
                                StrRet(1) = strMsgKey
                                Return StrRet
                            End If
                        Else
                            'Verification Failed
                            objAudit.InsertAudit(UniqueId, "Admin", Username, "ChangeLogin", Now, "Login failed")
                            strMsgKey = objXmlMsg.FuncAppendMessage(strMsgKey, "V020", "PROCESS", objStrManip.FNReadResource("V020", "en-US", "MSG"), "")
                            StrRet(0) = "0"
                            StrRet(1) = strMsgKey
                            Return StrRet
                        End If
                    Else
                        'Verification Failed
                        objAudit.InsertAudit(UniqueId, "Admin", Username, "ChangeLogin", Now, "Login failed")
                        StrRet(0) = "0"
                        strMsgKey = objXmlMsg.FuncAppendMessage(strMsgKey, "V020", "PROCESS", objStrManip.FNReadResource("V020", "en-US", "MSG"), "")
                        StrRet(0) = "0"
                        StrRet(1) = strMsgKey
                        Return StrRet
                    End If
                End If
            Catch ex As Exception
                WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
                strMsgKey = objXmlMsg.FuncAppendMessage(strMsgKey, "V020", "PROCESS", objStrManip.FNReadResource("V020", "en-US", "MSG"), "")
                StrRet(0) = "0"
                StrRet(1) = strMsgKey
                Return StrRet
            End Try
        Finally
            ' Finally runs on every Return above as well as on exceptions. This keeps the prefixed
            ' connection from being left open, and it closes by the same "ChUser_" id that opened
            ' it.
            objDAComCon.FuncCloseConnection(UniqueId)
            ' These references are cleared only after the connection is closed, because the close
            ' call still needs objDAComCon.
            OM_Login = Nothing
            objDAComCon = Nothing
            objCBS_Config = Nothing
            dsUserDetails = Nothing
            objStrManip = Nothing
            objAudit = Nothing
            ADObj = Nothing
            ObjSec = Nothing
            objXmlMsg = Nothing
        End Try
    End Function



#End Region

    ''' <summary>
    ''' Returns the verification XML as received, with the "0" flag and the caller's UserType.
    ''' </summary>
    Public Function ValidUser(ByVal UniqueId As String, ByVal UserName As String, ByVal Password As String, ByVal UserType As String) As String
        Dim xmlStatus As String
        ' Unlike fnLoginUser, this path adds no "ChUser_" prefix, opens no connection of its own,
        ' does no directory check and writes no audit rows. The caller must interpret the returned
        ' XML itself.
        xmlStatus = LoginObj.FuncVerifyUserDetails(UniqueId, UserName, Password, "0", UserType)

        Return xmlStatus

    End Function

End Class
End Namespace
