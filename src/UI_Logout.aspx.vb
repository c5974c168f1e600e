' Logs the user out inside one read-committed transaction: a session-verification audit,
' FuncLogoutUser for the session's user and a logout audit, then a commit. It then picks a startup
' script from the Close query value and the user id, clears the session and registers the script.
' On any error it rolls back, publishes the exception, stores a message in the session and
' redirects to the error page. The connection is closed in Finally.
Imports System.Net.Mail
Imports WELNONOFRW.FRW.TTErrorHandler.ExceptionManager
Imports WELNONOFRW.FRW.CBS_Config
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONO.SAM.OM

Partial Public Class UI_Logout
    Inherits System.Web.UI.Page

    Private designerPlaceholderDeclaration As System.Object
    Dim ObjAudit As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim ObjCon As New DAComCon
    Dim strlang As String

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#Region "Page Events"
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '*Put user code to initialize the page here
        Dim ObjDA As New DAComCon
        Dim strAudit As String
        Dim strRedirect As String
        Dim strSID As String
        Try

            Dim objCnfg As New CBS_Config
            Dim ErrMsg As New Collection
            Dim ClientXml As New Collection

            Dim objCBSCommon As New OM_SAMCommon

            Dim strClose As String
            strClose = Request.QueryString.Item("Close")
            strSID = Session.SessionID
            ' For a session id "abc" the audit key is "Audit_ abc", with the space, and the
            ' connection name is "Logout_abc".
            strAudit = "Audit_ " & strSID
            strSID = "Logout_" & strSID

            With ObjDA
                .FuncCreateConnection(strSID, objCnfg.GetCnStr)
                .FuncBeginTransaction(strSID, DAComCon.UdtTransactionLevel.ReadCommitted)
                ' Records the user, role, UNQID and the session item count as user/role/id-(count)
                ' before the logout call runs.
                ObjAudit.InsertAudit(strAudit, "Admin", CStr(Session("evUsrId") & "/" & Session("evJobRole") & "/" & Session("UNQID") & "-(" & Session.Count & ")"), "LogoutTesting", CStr(Now), "Session Verification")
                objCBSCommon.FuncLogoutUser(strSID, Session("evUsrid"))
                ObjAudit.InsertAudit(strAudit, "Admin", CStr(Session("evUsrId") & "/" & Session("evJobRole")), "Logout.aspx", CStr(Now), "Logout")
                .FuncCommitTransaction(strSID)
            End With

            ' Close=1 just closes the window; otherwise the target depends on the user id.
            If strClose = "1" Then
                strRedirect = "<SCRIPT language='javascript'>window.close() </SCRIPT>"
            Else
                ' Users with id "mem999" go to the other login page; everyone else gets
                ' RedirectToIPM, a client function the page must define.
                If (Session("evUsrId") = "mem999") Then
                    strRedirect = "<SCRIPT language='javascript'>FnLinkUp('/UI_CES_login.aspx')</SCRIPT>"
                Else
                    strRedirect = "<SCRIPT language='javascript'>RedirectToIPM();</SCRIPT>"
                End If
            End If

            ' Must come after the branch above and the audits, which all read session values.
            Session.Clear()

            RegisterStartupScript("Login", strRedirect)

        Catch ex As Exception
            ' Undoes any audit or logout writes made before the failure.
            ObjDA.FuncRollbackTransaction(strSID)
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            ' The message is built from the VB Err object for the language in strlang.
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        Finally
            ObjDA.FuncCloseConnection(strSID)
        End Try
    End Sub
#End Region

End Class
