Imports WELNONOFRW.FRW
Imports WELNONO.SAM.OM
Imports TTDataAccess

Partial Class UI_ChangePassword
    Inherits System.Web.UI.Page

    Dim ObjIMP As New WELNONO.SAM.ClsSecurity
    Dim ObjAudit As New TTAuditTrail.DAL_AuditTrial()

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region
    Private ReadOnly ServerName = "WinNT://" + Environment.MachineName + ",computer"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Session.Timeout is in minutes and setTimeout wants milliseconds, so a 20-minute session
        ' fires FnSessionEnded after 1,200,000 ms.
        Dim SessionIdle As String = "<script language=javascript> window.setTimeout ('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
        RegisterStartupScript("SessionExp", SessionIdle)
        ' With no signed-in user id, a client script sends the browser to the login page and
        ' nothing else on the page is set up.
        If Session("evUsrId") = "" Then
            Dim tScript As String
            tScript = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
            RegisterStartupScript("Login", tScript)
            Exit Sub
        Else
            ' The box only shows the session's user; the change itself reads the user name from
            ' the session again, not from this box.
            txtUsrName.Text = CStr(Session("evUsrId"))
            txtUsrName.ReadOnly = True
        End If
    End Sub

  
    Private Sub BtnSubmit_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSubmit.ServerClick
        Dim dst As New TTDirectoryServices.TTDirectoryServicesComponent
        Dim oDS As New DataSet
        Dim col As New Collection()
        Dim PassStat As String
        Dim ObjStrManip As New TTDeveloper.StrManip()
        Dim ObjLogin As New OM_Login
        Dim ErrMsg, Password As String
        Dim AuditKey As String
        Dim tda As TTDataAccess.FRW.TTDataAccess.DAComCon
        tda = New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim cbsConfig As New CBS_Config.CBS_Config
        Dim cbsEnv As String = Global_asax.strserver
        Dim strkey As String = Global_asax.Salt
        Dim OSPassStatus As String
        Try
            If txtUsrName.Text = "" Then
                Me.lblErrorMsg.Text = "Unknown User - Contact SysAdmin"
                Exit Sub
            End If
            ' One key per session names the connection, is passed to ChangePwd and the audit
            ' writes, and is closed in Finally.
            AuditKey = "CHPWD_" & Session.SessionID

            tda.FuncCreateConnection(AuditKey, cbsConfig.GetCnStr)

            Dim NewPassword As String
            Dim OldPassword As String
            OldPassword = TXTOldPwd.Text
            NewPassword = TXTNewPwd.Text
            Password = TXTCnfPwd.Text
            Dim UserName As String
            UserName = CStr(Session("evUsrId"))
            ' Anything shorter than 7 characters is rejected before the login service is called.
            If NewPassword.Length() < 7 Then
                Me.lblErrorMsg.Text = "Password length should be atleast 6 char."
                Exit Sub
            End If

            ' A mismatched confirmation never reaches the login service, and the mismatch is
            ' audited.
            If (NewPassword = Password) Then
                OSPassStatus = ObjLogin.ChangePwd(AuditKey, UserName, OldPassword, NewPassword)


                ' Only the status "1" counts as success; any other status shows the history
                ' message and leaves without an audit entry.
                If OSPassStatus = "1" Then
                    ObjAudit.InsertAudit(AuditKey, "Admin", CStr(Session("evUsrId")), "UI_ChangePassword.aspx", Now, "Succesfully changed Password")
                    Me.lblErrorMsg.Text = "Password Changed"
                ElseIf OSPassStatus <> "1" Then
                    Me.lblErrorMsg.Text = "Present Password Exist in the Password History.Provide Another Password"
                    Exit Sub
                Else
                    ObjAudit.InsertAudit(AuditKey, "Admin", CStr(Session("evUsrId")), "UI_ChangePassword.aspx", Now, "Invalid Password")
                    Me.lblErrorMsg.Text = "Invalid Password"
                End If
            Else
                Me.lblErrorMsg.Text = " Password Not Matched"
                ObjAudit.InsertAudit(AuditKey, "Admin", CStr(Session("evUsrId")), "UI_ChangePassword.aspx", Now, "Confirm password failed")
            End If
        Catch ex As Exception
            ' The exception text is not shown to the user; only a generic audit entry and message
            ' are produced.
            ObjAudit.InsertAudit(AuditKey, "Admin", CStr(Session("evUsrId")), "UI_ChangePassword.aspx", Now, "Unknown Error - While changing password")
            Me.lblErrorMsg.Text = "Unknown Error - Contact SysAdmin"
        Finally
            tda.FuncCloseConnection(AuditKey)
        End Try
    End Sub

    ''' <summary>
    ''' Sets a local machine account's password through the WinNT provider without the old password.
    ''' It returns True or rethrows, and Find throws if the account does not exist.
    ''' </summary>
    Public Function ChangePassword(ByVal UserName As String, ByVal NewPassword As String) As Boolean
        Try

            Dim ServerLocation = "WinNT://" + Environment.MachineName + ",computer"
            Dim UseIdArr As String = ""
            Dim UserFlag As Boolean = False

            Using entry As New DirectoryServices.DirectoryEntry(ServerLocation)
                Using user As DirectoryServices.DirectoryEntry = entry.Children.Find(UserName)
                    user.Invoke("SetPassword", New Object() {NewPassword})
                    user.CommitChanges()
                    UserFlag = True
                End Using
            End Using

        Catch ex As Exception
            Throw
        End Try
        Return True
    End Function
End Class
