Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTAuditTrail
Imports System.Data
Imports System.Collections.ObjectModel
Imports WELNONOFRW.FRW.TTDirectoryServices
Imports System.DirectoryServices
Imports WELNONOFRW.FRW.CBS_Config

Partial Class UI_CESChangePassword
    Inherits System.Web.UI.Page

#Region "Constructor/Variable(s)/Object(s) Declaration"

    Dim ObjIMP As New SAM.ClsSecurity
    Dim ObjStrManip As New StrManip
    ''' <summary>
    ''' One DAComCon serves the page. Each click registers a connection under its own key, and every
    ''' stored procedure call and audit insert passes that key back.
    ''' </summary>
    Dim ObjDb As New DAComCon

    Dim ObjAudit As New DAL_AuditTrial

    Private ReadOnly ServerName As Object = "WinNT://" & System.Environment.MachineName & ",computer"

#End Region

#Region "Web Form Designer Generated Code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents UsrCaption As System.Web.UI.WebControls.Label
    Protected WithEvents UserName As System.Web.UI.WebControls.Label
    Protected WithEvents TXTOldPwd As TTtext.FRW.TTtext
    Protected WithEvents TXTNewPwd As TTtext.FRW.TTtext
    Protected WithEvents TXTCnfPwd As TTtext.FRW.TTtext

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

#Region "Page Event Handlers"

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This call is required by the ASP.NET Web Form Designer.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The user comes from the session value evCusId. The UName query string value is used only
        ' when that is empty or missing.
        txtUsrName.Text = Session("evCusId")

        ' In VB a string compared with Nothing is treated as empty, so a missing session value
        ' also lands here.
        If txtUsrName.Text = "" Or txtUsrName.Text = Nothing Then

            txtUsrName.Text = Request.QueryString("UName")

        End If

        ' The box is display only. The click handler finds the user again from the session or the
        ' query string, not from this box.
        txtUsrName.Enabled = False
    End Sub

#End Region

#Region "Buttons EventHandlers"

    ''' <summary>
    ''' The confirmation check runs first, then the old password is verified, then the new one is
    ''' stored. Every outcome writes an audit row and sets lblErrorMsg.
    ''' </summary>
    Private Sub BtnSubmit_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubmit.ServerClick


        Try

            Dim ObjDataComp As New TTDirectoryServicesComponent

            Dim ObjDsDetails As New DataSet
            Dim collection As New Collection
            Dim oOM_Login As New SAM.OM.OM_Login
            Dim OMCBSConfig As New CBS_Config
            ' A session id of abc gives the key "CHPWD_abc". FindUser, ChangePassword and
            ' InsertAudit all receive this same key.
            Dim connUniqueId As String = ("CHPWD_" + Session.SessionID)


            ' This must run before FindUser and ChangePassword, which use the connection
            ' registered under this key.
            ObjDb.FuncCreateConnection(connUniqueId, OMCBSConfig.GetCnStr)


            Dim OldPassword As String = TXTOldPwd.Text
            Dim NewPassword As String = TXTNewPwd.Text
            Dim cnfPassword As String = TXTCnfPwd.Text
            Dim CusId As String = Session("evCusId")

            If CusId = "" Or CusId = Nothing Then

                CusId = Request.QueryString("UName")

            End If

            ' A mismatch stops before any stored procedure call. Only the audit row is written.
            If NewPassword = cnfPassword Then

                ' ChangePassword is reached only when FindUser returns True, because the ElseIf is
                ' tested only after the first test fails.
                If FindUser(connUniqueId, CusId, OldPassword) = False Then

                    lblErrorMsg.Text = "Invalid Password"
                    ObjAudit.InsertAudit(connUniqueId, "Admin", CusId, "UI_ChangePassword.aspx", Now, "Invalid Password")

                ElseIf ChangePassword(connUniqueId, CusId, NewPassword) = True Then

                    ObjAudit.InsertAudit(connUniqueId, "Admin", CusId, "UI_CESChangePassword.aspx", Now, "Succesfully changed Password")

                    lblErrorMsg.Text = "Password Changed"
                Else

                    ObjAudit.InsertAudit(connUniqueId, "Admin", CusId, "UI_CESChangePassword.aspx", Now, "Error - Password Not Changed")

                    lblErrorMsg.Text = " Error - Password Not Changed"

                End If

            Else

                lblErrorMsg.Text = " Password Not Matched"
                ObjAudit.InsertAudit(connUniqueId, "Admin", CusId, "UI_CESChangePassword.aspx", Now, "Confirm password failed")

            End If

        Catch ex As Exception

            ' Exceptions rethrown by FindUser or ChangePassword end here and show a generic
            ' message.
            ObjAudit.InsertAudit(UniqueID, "Admin", Session("evCusId"), "UI_CESChangePassword.aspx", Now, "Unknown Error - While changing password")
            lblErrorMsg.Text = "Unknown Error - Contact SysAdmin"

        End Try

    End Sub

#End Region

#Region "User Defined Functions"

    ''Changes the user password
    Function ChangePassword(ByVal UniqueId As String, ByVal UserName As String, ByVal NewPassword As String) As Boolean

        Try

            Dim collection As New Collection
            Dim ObjDsDetails As New DataSet

            ' The same ObjStrManip.Encrypt is applied to the old password in FindUser, so a later
            ' verification compares values produced the same way.
            Dim eNewPWD As String = ObjStrManip.Encrypt(NewPassword)

            'adds the username and password as params to the sp
            collection.Add(UserName)
            ' Values go in the order user name, then password. FindUser builds its collection in
            ' the same order.
            collection.Add(eNewPWD)

            'calls the sp to change the password
            ObjDsDetails = ObjDb.FuncSPRtnDS(UniqueId, "CES_sUpdateUserPass", collection)

            ' Success needs at least one table with at least one row. Both no table and an empty
            ' first table give False.
            If ObjDsDetails.Tables.Count > 0 Then

                If (ObjDsDetails.Tables(0).Rows.Count > 0) Then
                    Return True

                Else
                    Return False

                End If

            Else
                Return False

            End If

        Catch ex As Exception

            ' The rethrow keeps the original exception for the click handler's Catch.
            Throw

        End Try

    End Function

    ''Finds whether the credentioal is valid or not
    Function FindUser(ByVal UniqueId As String, ByVal UserName As String, ByVal OldPassword As String)

        Try

            Dim eOldPwd As String

            'checks if the password is blank and takes diffrent path for blank passwords
            If OldPassword = "" Then

                ' A blank old password is sent unchanged instead of through Encrypt. Any other
                ' value is encrypted as in ChangePassword.
                eOldPwd = OldPassword
            Else

                eOldPwd = ObjStrManip.Encrypt(OldPassword)

            End If

            Dim collection As New Collection
            Dim ObjDsDetails As New DataSet

            'adds the username and password as params to the sp
            collection.Add(UserName)
            collection.Add(eOldPwd)

            'calls the sp to find if the credentials are correct
            ObjDsDetails = ObjDb.FuncSPRtnDS(UniqueId, "CES_sPassVerifyUser", collection)

            'checks the return to see if the user and pass is correct
            If ObjDsDetails.Tables.Count > 0 Then

                ' True only when the verify procedure returns a row for this user and password
                ' pair. The row's contents are not read.
                If (ObjDsDetails.Tables(0).Rows.Count > 0) Then

                    Return True

                Else
                    Return False

                End If

            Else
                Return False
            End If

        Catch ex As Exception

            ' The rethrow hands failures to the click handler, which shows the generic error.
            Throw

        End Try

    End Function
#End Region


End Class
