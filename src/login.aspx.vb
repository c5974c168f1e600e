Imports WELNONO.SAM
Imports System.Web.UI
Imports System.Security.Cryptography
Imports TTDataAccess.FRW

Public Class login
    Inherits System.Web.UI.Page
    Dim TheKey() As Byte = New Byte(7) {}
    Dim Vector() As Byte = New Byte() {&H12, &H44, &H16, &HEE, &H88, &H15, &HDD, &H41}

    Dim ObjAudit As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim LgIn As New WELNONOFRW.FRW.TTDirectoryServices.TTDirectoryServicesComponent
    Dim ObjIMP As New WELNONO.SAM.ClsSecurity
    Dim ObjDb As New TTDataAccess.FRW.TTDataAccess.DAComCon
    ''' <summary>
    ''' Holds the user dataset that VerifyUser loads from ValidUser. AssignSessionValues reads row 0
    ''' of this field, so it must only run after VerifyUser has filled it.
    ''' </summary>
    Dim ds As New DataSet
    Dim ADSResult As Boolean

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Runs the login check on postbacks, except when ImageButton3 posted the form. An image button
    ''' posts "&lt;UniqueID&gt;.x" and ".y" click coordinates, so this test detects that button. Its
    ''' own Click handler calls FnGetUser, so skipping it here keeps the check from running twice.
    ''' TXTBank is refilled from application state on every load.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If IsPostBack AndAlso Request.Form(ImageButton3.UniqueID & ".x") Is Nothing Then
                FnGetUser()
            End If

            TXTBank.Text = Application("ApplicationBankID")
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ImgLogin_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImgLogin.ServerClick

    End Sub
    ''' <summary>
    ''' Checks the user name first, then the password. Only when both are non-empty does it call
    ''' VerifyUser. Len of Nothing is 0 in VB, so a missing value counts as empty. Exceptions are
    ''' published through ExceptionManager instead of being shown in the label.
    ''' </summary>
    Public Function FnGetUser()
        Dim Username, Password As String

        Try

            Username = TXTUserName.Text
            Password = TXTPassword.Text
            If Len(Username) < 1 Then
                lblErrorMsg.Text = " Enter Valid UserId "

            ElseIf Len(Password) < 1 Then
                lblErrorMsg.Text = " Enter Valid Password"
            Else
                VerifyUser(Username, Password)
            End If

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
        End Try
    End Function
    Public Function GetIPAddress()


        Dim strip As String
        strip = Request.UserHostAddress
        strip = strip & " - " & System.Web.HttpContext.Current.Request.Url.AbsoluteUri

        Dim strHostName As String
        Dim iPAddress As String
        strHostName = System.Net.Dns.GetHostName()
        iPAddress = System.Net.Dns.GetHostByName(strHostName).AddressList(0).ToString()

        GetIPAddress = iPAddress & " - " & strip
        Return GetIPAddress.ToString

    End Function

    Function VerifyUser(ByVal Username As String, ByVal Password As String)
        Dim ConId, AuditConID, DirURL, ReturnXML As String

        Try
            Dim StrMp As New WELNONOFRW.FRW.TTDeveloper.StrManip
            Dim ObjOMLogin As New WELNONO.SAM.OM.OM_Login
            Dim ServerName As String
            ServerName = Global_asax.strserver
            Dim Ip As String
            Ip = CType(GetIPAddress(), String)
            Dim localhostname As String = System.Web.HttpContext.Current.Request.Url.Host
            ConId = Session("SessionConId")

            ' A missing session value gives Len 0, so a new ID is built and stored for later
            ' requests in the same session. For example, SessionID "abc123" gives "USC_abc123",
            ' and the audit ID becomes "AUDIT_USC_abc123".
            If Len(ConId) < 3 Then
                ConId = "USC_" & Session.SessionID
                Session("SessionConId") = ConId
            End If
            'User connection ID
            AuditConID = "AUDIT_" & ConId
            'Create database connection with User's connction id 
            ObjDb.FuncCreateConnection(ConId, "COMMON")
            'Verify whether the branch is authorized to access the application through this url
            ds = StrMp.FnXMLToDS(ObjOMLogin.ValidURL(ConId, Username, localhostname), "")

            ' A first cell of "0" means ValidURL rejected this branch for the requested host. The
            ' failure is audited and the method returns before the credentials are checked. If the
            ' returned table has no rows, an exception is raised and handled by the Catch below.
            If ds.Tables(0).Rows(0).Item(0).ToString = "0" Then
                ObjAudit.InsertAudit(AuditConID, "Admin", Username, "Login.aspx", Now(), "Login failed -" & Ip)
                lblErrorMsg.Text = "Branch is Not Authorised to access IBS Application through this URL"
                Return False
            End If
            'Verify whether the user is a valid user or not
            ds = StrMp.FnXMLToDS(ObjOMLogin.ValidUser(ConId, Username, Password), "")
            Dim TTUserType As String
            ' A user name equal to the configured "UserType" setting is sent to another login
            ' page, whatever ValidUser returned. Passing False to Redirect avoids ending the
            ' response with a thread abort, and CompleteRequest skips the remaining pipeline
            ' events.
            TTUserType = System.Configuration.ConfigurationSettings.AppSettings.Get("UserType")
            If Username = TTUserType Then
                Response.Redirect("/UI_CES_Login.aspx", False)
                Context.ApplicationInstance.CompleteRequest()
            Else
                If ds.Tables.Count > 0 Then
                    If ds.Tables(0).Rows.Count > 0 Then
                        ' LoginStatus 0 means success. Status 9 and status 10 both lead to a
                        ' password change; 10 also shows an expiry alert first. Any other value is
                        ' a failure, and its ErrorDesc column holds a message code.
                        If ds.Tables(0).Rows(0).Item("LoginStatus") = 0 Then
                            Dim strScript As String
                            AssignSessionValues()
                            ObjAudit.InsertAudit(AuditConID, "Admin", Session("evUsrId") & "/" & Session("evJobRole"), "Login.aspx", Now(), "Login -" & Ip)
                            ' Navigation to the home page happens in the browser through a startup
                            ' script, so the server does not redirect on success. HDN_VAL is set
                            ' to "S" as well.
                            strScript = "<script language=""JavaScript"">window.location.href = '/UL_HomePage.aspx'; </script>"
                            RegisterStartupScript("OpenScript", strScript)
                            HDN_VAL.Value = "S"

                        ElseIf ds.Tables(0).Rows(0).Item("LoginStatus") = 9 Then
                            ' Only evUsrId is stored here, without the full session, so the
                            ' change-password dialog knows which user it is for.
                            Dim strScript As String
                            Session("evUsrId") = Username
                            ObjAudit.InsertAudit(AuditConID, "Admin", Username, "Login.aspx", Now(), "Def Pwd-Chg Req-" & Ip)
                            strScript = "<script language=""JavaScript"">window.showModalDialog('/UI_ChangePassword.aspx' ,'', 'dialogHeight: 310px; dialogWidth: 390px;edge: Sunken;directories=no;center: Yes;help: no;scrollbars=no; resizable: No; status: no;toolbar=no;menubar=no;location=no; modal=yes;titlebar=no;')</script>"
                            RegisterStartupScript("OpenScript", strScript)
                        ElseIf ds.Tables(0).Rows(0).Item("LoginStatus") = 10 Then
                            Dim strScript, Message As String

                            Session("evUsrId") = Username
                            ObjAudit.InsertAudit(AuditConID, "Admin", Username, "Login.aspx", Now(), "Def Pwd-Chg Req-" & Ip)
                            Message = "<SCRIPT language='javascript'>alert('Password Expired! Please Change Your Password');</SCRIPT>"
                            ' The alert uses a different key from "OpenScript", so both scripts
                            ' are emitted: first the alert, then the dialog.
                            RegisterStartupScript("PasswordChange", Message)

                            strScript = "<script language=""JavaScript"">window.showModalDialog('/UI_ChangePassword.aspx' ,'', 'dialogHeight: 310px; dialogWidth: 390px;edge: Sunken;directories=no;center: Yes;help: no;scrollbars=no; resizable: No; status: no;toolbar=no;menubar=no;location=no; modal=yes;titlebar=no;')</script>"
                            RegisterStartupScript("OpenScript", strScript)

                        Else
                            'Audit Trial InsertAudit(SessionCon, UserID, LoobBack, Function/Screen, Date, Description)
                            ObjAudit.InsertAudit(AuditConID, "Admin", Username, "Login.aspx", Now(), "Login failed-" & Ip)
                            lblErrorMsg.Text = ReadErrorMessage(ds.Tables(0).Rows(0).Item("ErrorDesc"))
                        End If
                    Else
                        ObjAudit.InsertAudit(AuditConID, "Admin", Username, "Login.aspx", Now(), "Login failed-" & Ip)
                        ' No rows, or no tables, from ValidUser is treated as a failed login with
                        ' message code V117.
                        lblErrorMsg.Text = ReadErrorMessage("V117")
                    End If
                Else
                    ObjAudit.InsertAudit(AuditConID, "Admin", Username, "Login.aspx", Now(), "Login failed-" & Ip)
                    lblErrorMsg.Text = ReadErrorMessage("V117")
                End If

            End If
        Catch ex As Exception
            ' Any exception, including one rethrown by AssignSessionValues, shows message V122.
            ' The Finally closes the connection on every path, including the early Return False.
            lblErrorMsg.Text = ReadErrorMessage("V122")
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
        Finally
            ObjDb.FuncCloseConnection(ConId)
        End Try
    End Function
    ''' <summary>
    ''' Copies columns from row 0 of the shared ds into session keys that other pages read. The
    ''' column names must match what ValidUser returns. The business date is stored as
    ''' day-month-year with two-digit day and month. The menu, screen and task keys are reset to
    ''' empty strings. Errors are rethrown so VerifyUser reports them.
    ''' </summary>
    Public Function AssignSessionValues()
        Try

            Session("evUsrId") = ds.Tables(0).Rows(0).Item("UsedId")
            Session("evJobRole") = ds.Tables(0).Rows(0).Item("UserGroupId")
            Session("evBrId") = ds.Tables(0).Rows(0).Item("BrID")
            Session("evBrDefLangId") = ds.Tables(0).Rows(0).Item("Lang")
            Session("evLogDt") = Now.ToShortDateString
            Session("evLogTime") = Now.ToShortTimeString

            ' UserLanguages is Nothing when the browser sends no Accept-Language header. Entry 0
            ' is the browser's first listed language.
            If Not Request.UserLanguages Is Nothing AndAlso Request.UserLanguages.Length > 0 Then
                Session("evUsrBrwLang") = Request.UserLanguages(0)
            End If
            Session("evPrdDesc") = Application("PrdDesc") & " - [" & Application("Version") & "]"
            Session("evBnkName") = ds.Tables(0).Rows(0).Item("BnkName")

            Session("evBusnsDt") = CDate(ds.Tables(0).Rows(0).Item("BussDt")).ToString("dd-MM-yyyy")
            Session("evBrName") = ds.Tables(0).Rows(0).Item("BrName")
            Session("evBrCyId") = ds.Tables(0).Rows(0).Item("BrLCy")
            Session("evCmpName") = ds.Tables(0).Rows(0).Item("CmpName")
            Session("LstLogin") = ds.Tables(0).Rows(0).Item("LoginTime")
            Session("evMnuId") = ""
            Session("evScrId") = ""
            Session("evOprtnTag") = ""
            Session("evRecStatus") = ""
            Session("evTaskName") = ""
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Looks up the text for ErrorCode in the "en-US" "MSG" resource and appends it under the code
    ''' to an empty ERRMSG document. It then turns that document into a dataset and returns MSGVALUE
    ''' from the first row. The local ds hides the page field, so the user dataset is left
    ''' untouched.
    ''' </summary>
    Public Function ReadErrorMessage(ByVal ErrorCode As String) As String

        Dim cResource As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim StrMP As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim ds As New DataSet
        Try
            Dim strXMLErrMsg As String = "<ERRMSG></ERRMSG>"
            strXMLErrMsg = cResource.FuncAppendMessage(strXMLErrMsg, ErrorCode, "PROCESS", StrMP.FNReadResource(ErrorCode, "en-US", "MSG"), "")
            ds = StrMP.FnXMLToDS(strXMLErrMsg, "")
            ReadErrorMessage = ds.Tables(0).Rows(0).Item("MSGVALUE")
            Return ReadErrorMessage
        Catch ex As Exception

            Throw
        Finally
            cResource = Nothing
            StrMP = Nothing
            ds = Nothing
        End Try
    End Function

    
    Private Sub ImgLogin_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImgLogin.Init

    End Sub

    Protected Sub ImageButton1_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton1.Click
    End Sub

    ''' <summary>
    ''' Runs the same validation path that Page_Load skips for this button.
    ''' </summary>
    Protected Sub ImageButton3_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton3.Click
        FnGetUser()
    End Sub
End Class
