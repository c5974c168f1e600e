Imports WELNONO.SAM.BL
Imports WELNONO.SAM.DAL
Imports System.Security.Cryptography
Imports System.Text

Namespace SAM.OM
    ''' <summary>
    ''' Handles login and password change. It checks credentials through the business layer, hashes
    ''' passwords with a salted MD5, and writes an audit row for each login attempt.
    ''' </summary>
    Public Class OM_Login
        Dim LoginObj As New SAM.BL.clsBl_Login
        Dim oBJDAL As New SAM.DAL.ClsDal_Login


        Public Function fnLoginUser(ByVal UniqueId As String, ByVal Username As String, ByVal password As String) As String()
            Dim DALObj As New SAM.DAL.ClsDal_Login
            Dim BLObj As New OM_Login
            Dim Ds As New DataSet
            Dim DAObj As New TTDataAccess.FRW.TTDataAccess.DAComCon
            Dim objCBSConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
            Dim objDWS As New WELNONOFRW.FRW.TTDirectoryServices.TTDirectoryServicesComponent
            Dim fnPreAuth As Boolean
            Dim StrMsg As String
            Dim objStrmanip As New WELNONOFRW.FRW.TTDeveloper.StrManip
            Dim AuditTr As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
            Dim objSec As New ClsSecurity
            Dim strIPAdd As String
            Dim StrRetLogin(2) As String
            Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
            Try
                StrRetLogin(0) = "-1"
                StrMsg = "<ERRMSG></ERRMSG>"
                strIPAdd = Global_asax.strserver
                ' The prefixed key opens the connection, is passed to ValidUser and every audit
                ' row, and is the key closed in Finally.
                UniqueId = "ChUser_" & UniqueId
                DAObj.FuncCreateConnection(UniqueId, objCBSConfig.GetCnStr)
                ' ValidUser returns XML. The login succeeds only when it parses to at least one
                ' table whose first row has LoginStatus 0.
                Ds = objStrmanip.FnXMLToDS(BLObj.ValidUser(UniqueId, Username, password), "")
                If Ds.Tables.Count > 0 Then
                    If Ds.Tables(0).Rows.Count > 0 Then
                        If Ds.Tables(0).Rows(0).Item("LoginStatus") = 0 Then
                            AuditTr.InsertAudit(UniqueId, "Admin", Username, "ChangeLogin", Now, "Login")
                            ' On success only slot 0 is set, and slot 1 stays Nothing because no
                            ' message is built.
                            StrRetLogin(0) = "-1"
                            Return StrRetLogin
                        Else
                            AuditTr.InsertAudit(UniqueId, "Admin", Username, "ChangeLogin", Now, "Login failed")
                            ' Each failure branch returns "0" with the same resource message V020,
                            ' read in en-US, whatever the cause.
                            StrMsg = objXMLMsg.FuncAppendMessage(StrMsg, "V020", "PROCESS", objStrmanip.FNReadResource("V020", "en-US", "MSG"), "")
                            StrRetLogin(0) = "0"
                            StrRetLogin(1) = StrMsg
                            Return StrRetLogin
                        End If

                    Else
                        AuditTr.InsertAudit(UniqueId, "Admin", Username, "ChangeLogin", Now, "Login failed")
                        StrMsg = objXMLMsg.FuncAppendMessage(StrMsg, "V020", "PROCESS", objStrmanip.FNReadResource("V020", "en-US", "MSG"), "")
                        StrRetLogin(0) = "0"
                        StrRetLogin(1) = StrMsg
                        Return StrRetLogin
                    End If
                Else
                    AuditTr.InsertAudit(UniqueId, "Admin", Username, "ChangeLogin", Now, "Login failed")
                    StrRetLogin(0) = "0"
                    StrMsg = objXMLMsg.FuncAppendMessage(StrMsg, "V020", "PROCESS", objStrmanip.FNReadResource("V020", "en-US", "MSG"), "")
                    StrRetLogin(0) = "0"
                    StrRetLogin(1) = StrMsg
                    Return StrRetLogin
                End If
            Catch ex As Exception
                ' Exceptions are published and turned into the same "0"/V020 result instead of
                ' being rethrown, so the caller gets the status array.
                WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
                StrMsg = objXMLMsg.FuncAppendMessage(StrMsg, "V020", "PROCESS", objStrmanip.FNReadResource("V020", "en-US", "MSG"), "")
                StrRetLogin(0) = "0"
                StrRetLogin(1) = StrMsg
                Return StrRetLogin
            Finally
                ' Closes the connection under the prefixed key on every path, including the early
                ' returns inside Try.
                DAObj.FuncCloseConnection(UniqueId)
                BLObj = Nothing
                DAObj = Nothing
                objCBSConfig = Nothing
                Ds = Nothing
                objStrmanip = Nothing
                AuditTr = Nothing
                objDWS = Nothing
                objSec = Nothing
                objXMLMsg = Nothing
            End Try
        End Function

        Public Function ValidUser(ByVal UniqueId As String, ByVal UserName As String, ByVal Password As String) As String
            Dim result As String
            ' The password is hashed before it reaches the business layer, so stored values must
            ' be in the form makeMD5Hash produces.
            result = LoginObj.FuncVerifyUserDetails(UniqueId, UserName, makeMD5Hash(Password), "0")
            Return result
        End Function

        Public Function ValidURL(ByVal UniqueId As String, ByVal UserName As String, ByVal URL As String) As String
            Dim result As String
            result = LoginObj.FuncVerifyURLDetails(UniqueId, UserName, URL)
            Return result
        End Function

        Public Function ChangePwd(ByVal UniqueId As String, ByVal UserName As String, ByVal OldPassword As String, ByVal NewPassword As String) As String
            Dim result As String
            ' Both passwords go through the same hash. The old one matches what ValidUser checks,
            ' and the new one is stored in that same form.
            result = oBJDAL.FnSAM_sUpdUsrPwd(UniqueId, UserName, makeMD5Hash(OldPassword), makeMD5Hash(NewPassword))
            Return result
        End Function




        Public Function makeMD5Hash(ByVal strToHash As String) As String
            'Make a Md5 hash of the given string to be used as required
            'Salt is concatenated to strToHash here to generate the hash
            Dim strSalt As String = Global_asax.Salt
            Dim md5Obj As New Security.Cryptography.MD5CryptoServiceProvider()
            ' Input and salt are encoded together as ASCII before hashing.
            Dim bytesToHash() As Byte = System.Text.Encoding.ASCII.GetBytes(strToHash + strSalt)
            bytesToHash = md5Obj.ComputeHash(bytesToHash)
            Dim strResult As String = ""
            For Each b As Byte In bytesToHash
                ' x2 writes each of the 16 hash bytes as two lowercase hex digits, so a byte of 10
                ' becomes "0a" and the result is always 32 characters long.
                strResult += b.ToString("x2")
            Next
            Return strResult

        End Function
    End Class
End Namespace
