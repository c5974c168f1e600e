Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
Imports WELNONOFRW.FRW.TTDirectoryServices.TTDirectoryServicesComponent
Imports WELNONO.SAM.ClsSecurity
Imports WELNONO.CES.DAL.clsDal_CESLogin
Imports TTDataAccess.FRW.TTDataAccess

Partial Class UI_CES_Login
    Inherits System.Web.UI.Page
    Dim ObjAudit As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim LgIn As New WELNONOFRW.FRW.TTDirectoryServices.TTDirectoryServicesComponent
    Dim ObjIMP As New WELNONO.SAM.ClsSecurity
    Dim ObjDb As New TTDataAccess.FRW.TTDataAccess.DAComCon
    ''' <summary>
    ''' Both variables are created as new DataSets; ds is page-level so that AssignSessionValues can
    ''' read the row that VerifyUser loaded into it during the same request.
    ''' </summary>
    Dim ds, ds1 As New DataSet
    ''' <summary>
    ''' Used only on the blank-password path, where FindUser decides whether the change-password
    ''' window is opened.
    ''' </summary>
    Dim ChPass As New UI_CESChangePassword
    Dim ADSResult As Boolean

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Runs on every request; the build date and time are joined with no separator between
            ' them.
            lblVersion.Text = Application("Version") & " - " & Application("BuildDate") & Application("BuildTime")
            ' Credentials are checked only when the form is posted back, so the first load just
            ' shows the version.
            If IsPostBack Then
                FnGetUser()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub ImgLogin_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImgLogin.ServerClick


    End Sub
    ''' <summary>
    ''' Reads the two text boxes and rejects an empty user name before any connection is opened. Len
    ''' of Nothing is 0, so a missing value is rejected too. Exceptions are published rather than
    ''' shown.
    ''' </summary>
    Function FnGetUser()
        Try
            Dim Username, Password As String
            Username = CType(TXTUserName, TextBox).Text
            Password = CType(TXTPassword, TextBox).Text
            If Len(Username) < 1 Then
                lblErrorMsg.Text = " Enter Valid UserId "
            Else
                VerifyUser(Username, Password)
            End If
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
        End Try

    End Function


    Function VerifyUser(ByVal Username As String, ByVal Password As String)

        Dim VsSessionConsID, strAudSessionconId, sMessage, VsScript, strServername As String
        Try
            Dim StrPWD As String
            Dim objString As New WELNONOFRW.FRW.TTDeveloper.StrManip
            Dim OM As New WELNONO.CES.OM.OM_CESLogin
            Dim DAL As New WELNONO.CES.DAL.clsDal_CESLogin
            strServername = Global_asax.strserver

            ' The connection id is kept in session so later requests reuse the same name. Any
            ' stored value shorter than 3 characters, including Nothing, is replaced with "USC_"
            ' plus the session id.
            VsSessionConsID = Session.Item("SessionConId")

            'For Login First time need to create a connection
            If Len(VsSessionConsID) < 3 Then
                VsSessionConsID = "USC_" & Session.SessionID
                Session.Item("SessionConId") = VsSessionConsID
            End If
            ' Audit rows use a separate id derived from the same value, for example "AUDIT_USC_"
            ' followed by the session id.
            strAudSessionconId = "AUDIT_" & VsSessionConsID


            ' The connection opened here is closed in the Finally block on every exit path,
            ' including the error path.
            ObjDb.FuncCreateConnection(VsSessionConsID, "COMMON")

            Dim StrUserType = System.Configuration.ConfigurationSettings.AppSettings.Get("UserType")

            ' A blank password skips ValidUser entirely and only asks FindUser whether the user
            ' exists.
            If Password = "" Then
                StrPWD = "" 'User can select for ChangePassword
                ' Call ADS API and check the user - credentials 
                If ChPass.FindUser(VsSessionConsID, Username, Password) = False Then
                    lblErrorMsg.Text = (ReadErrorMessage("V117"))
                Else
                    VsScript = ("<script language=""JavaScript"">WinOpen('UI_CESChangePassword.aspx','Y,Y,Y,Y,N,Y,Y,Y,N,Y,Y,N,Y,N,N','CES20','CES20','Username','','No');</script>")
                    Page.RegisterStartupScript("OpenScript", VsScript)
                End If

            Else
                ' The password is passed to ValidUser only in its encrypted form, along with the
                ' configured UserType. The XML result is turned into ds.
                StrPWD = objString.Encrypt(Password)
                ds = objString.FnXMLToDS(OM.ValidUser(VsSessionConsID, Username, StrPWD, StrUserType), "")

                ' Only a first row with LoginStatus 0 counts as success. A missing table or an
                ' empty table shows message V117. A nonzero status shows the message whose code is
                ' in that row's ErrorDesc column.
                If ds.Tables.Count > 0 Then

                    If ds.Tables(0).Rows.Count > 0 Then
                        If ds.Tables(0).Rows(0).Item("LoginStatus") = 0 Then

                            ' This must run before the audit insert below, because the audit text
                            ' is built from evUsrId and evJobRole that it stores.
                            AssignSessionValues()

                            ObjAudit.InsertAudit(strAudSessionconId, "Admin", Session("evUsrId") & "/" & Session("evJobRole"), "Login.aspx", Now, "Login")


                            VsScript = ("<script language=""JavaScript"">fnOpenHomePage('UL_HomePage.aspx'); fnHideWindow();</script>")
                            ' Success and the change-password path register their scripts under
                            ' the same key, "OpenScript".
                            Page.RegisterStartupScript("OpenScript", VsScript)

                        Else
                            ObjAudit.InsertAudit(strAudSessionconId, "Admin", Username, "Login.aspx", Now, "Login failed")
                            lblErrorMsg.Text = (ReadErrorMessage(ds.Tables(0).Rows(0).Item("ErrorDesc")))

                        End If

                    Else
                        ObjAudit.InsertAudit(strAudSessionconId, "Admin", Username, "Login.aspx", Now, "Login failed")
                        lblErrorMsg.Text = (ReadErrorMessage("V117"))
                    End If

                Else
                    ObjAudit.InsertAudit(strAudSessionconId, "Admin", Username, "Login.aspx", Now, "Login failed")
                    lblErrorMsg.Text = (ReadErrorMessage("V117"))
                End If

            End If

        Catch exp As Exception
            ' Any failure, including a missing column in AssignSessionValues, shows message V122
            ' and is then published.
            lblErrorMsg.Text = (ReadErrorMessage("V122"))

            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(exp)
        Finally
            'dispose the Components
            ObjDb.FuncCloseConnection(VsSessionConsID)
        End Try
    End Function

    ''' <summary>
    ''' Copies fields from the first row of ds into session keys that other pages read. Each column
    ''' must exist, or the exception is rethrown to VerifyUser. BussDt is converted with CDate and
    ''' stored as day-month-year with dashes.
    ''' </summary>
    Function AssignSessionValues()
        Try
            Session("evUsrId") = ds.Tables(0).Rows(0).Item("UsedId")
            Session("evJobRole") = ds.Tables(0).Rows(0).Item("UserGroupId")
            Session("evBrId") = ds.Tables(0).Rows(0).Item("BrID")
            Session("evBrDefLangId") = ds.Tables(0).Rows(0).Item("Lang")

            ' These use the server's current culture short formats.
            Session("evLogDt") = Now.ToShortDateString
            Session("evLogTime") = Now.ToShortTimeString
            ' The browser's first preferred language is stored only when the request sends one.
            If Request.UserLanguages IsNot Nothing AndAlso Request.UserLanguages.Length > 0 Then Session("evUsrBrwLang") = Request.UserLanguages(0)
            ' For example, a PrdDesc of "X" and a Version of "2" give "X - [2]".
            Session("evPrdDesc") = Application("PrdDesc") & " - [" & Application("Version") & "]"
            Session("evBnkName") = ds.Tables(0).Rows(0).Item("BnkName")
            Session("evBusnsDt") = CDate(ds.Tables(0).Rows(0).Item("BussDt")).ToString("dd-MM-yyyy")
            Session("evBrName") = ds.Tables(0).Rows(0).Item("BrName")
            Session("evBrCyId") = ds.Tables(0).Rows(0).Item("BrLCy")
            Session("evCmpName") = ds.Tables(0).Rows(0).Item("CmpName")
            Session("evCusID") = ds.Tables(0).Rows(0).Item("CusID")

            ' Navigation keys are reset to empty so that a new login carries no screen state from
            ' earlier use of the session.
            Session("evMnuId") = ""
            Session("evScrId") = ""
            Session("evOprtnTag") = ""
            Session("evRecStatus") = ""
            Session("evTaskName") = ""

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks up the resource text for the code under en-US and type "MSG", so messages are always
    ''' English. It wraps the text in an ERRMSG XML document via FuncAppendMessage, then returns
    ''' MSGVALUE from the first row of the parsed DataSet. Errors are rethrown to the caller.
    ''' </summary>
    Public Function ReadErrorMessage(ByVal ErrorCode As String) As String

        Dim objString As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim objError As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
        Dim ds As New DataSet

        Try
            Dim V_MSGXML As String = "<ERRMSG></ERRMSG>"
            V_MSGXML = objError.FuncAppendMessage(V_MSGXML, ErrorCode, "PROCESS", objString.FNReadResource(ErrorCode, "en-US", "MSG"), "")
            ds = objString.FnXMLToDS(V_MSGXML, "")
            Dim ErrorDesc As String = ds.Tables(0).Rows(0).Item("MSGVALUE")
            Return ErrorDesc


        Catch ex As Exception
            Throw
        Finally
            objError = Nothing
            objString = Nothing
            ds = Nothing
        End Try
    End Function
End Class
