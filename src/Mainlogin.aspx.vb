' Handles the login form: on postback it checks that a user name and password were typed, verifies
' them against a directory server, then looks the account up in the database. On success it fills
' the session and emits a startup script that opens the home page; otherwise it shows a message
' read from resources. Outcomes after the directory lookup write an audit record, except the
' redirect for the configured user type. A connection named by a per-session client id is opened
' before the checks and closed in VerifyUser's Finally. The field ds is filled by VerifyUser and
' read by AssignSessionValues, so that order must hold.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls.DataGrid
Imports System.Web.UI.WebControls.DataGridColumn
Imports System.Web.HttpServerUtility
Imports System.DirectoryServices
Imports System.Security.Principal
Imports WELNONOFRW.FRW.TTDirectoryServices
Imports WELNONO.SAM.OM
Imports WELNONO.SAM

Partial Public Class Mainlogin
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Audit writer; every record from this page uses the key "AUDIT_" plus the client id.
    ''' </summary>
    Dim ObjAudit As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim LgIn As New WELNONOFRW.FRW.TTDirectoryServices.TTDirectoryServicesComponent()
    ''' <summary>
    ''' Decides whether the directory lookup runs between Logon and Logoff.
    ''' </summary>
    Dim ObjIMP As New WELNONO.SAM.ClsSecurity
    Dim ObjDb As New TTDataAccess.FRW.TTDataAccess.DAComCon

    ''' <summary>
    ''' Page-level so that AssignSessionValues can read row 0 of the account lookup done in
    ''' VerifyUser.
    ''' </summary>
    Dim ds As New DataSet
    Dim ADSResult As Boolean

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.

        InitializeComponent()
    End Sub

#End Region

#Region "Declaration"
    Protected WithEvents TXTUserName As TTtext.FRW.TTtext
    Protected WithEvents TXTPassword As TTtext.FRW.TTtext
    Protected WithEvents lblErrorMsg As System.Web.UI.WebControls.Label
    Protected WithEvents lblVersion As System.Web.UI.WebControls.Label

#End Region

#Region "Page Events"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        Try
            ' Runs on every request. With a Version of "3.0" the label starts "3.0 - ", and the
            ' build date and time follow with no separator between them.
            lblVersion.Text = Application("Version") & " - " & Application("BuildDate") & Application("BuildTime")
            ' A login is attempted only on postback, so the first request just shows the form.
            ' Exceptions here are dropped, leaving whatever message FnGetUser set.
            If IsPostBack Then
                FnGetUser()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Intentionally empty: the login is driven by the postback check in Page_Load.
    ''' </summary>
    Private Sub ImgLogin_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImgLogin.ServerClick
    End Sub
#End Region

#Region "User Defined Function"
    Function FnGetUser()
        Dim strUserName As String
        Dim strPassword As String

        Try
            strUserName = TXTUserName.Text
            strPassword = TXTPassword.Text
            ' Len returns 0 for Nothing as well as for an empty string. The user name is checked
            ' first, so when both fields are empty only the user id message shows.
            If Len(strUserName) < 1 Then
                lblErrorMsg.Text = " Enter Valid UserId "
            ElseIf Len(strPassword) < 1 Then
                lblErrorMsg.Text = " Enter Valid Password"
            Else
                VerifyUser(strUserName, strPassword)
            End If

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
        End Try

    End Function

    Function VerifyUser(ByVal Username As String, ByVal Password As String)

        Dim Str As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim LgInVU As New WELNONO.SAM.OM.OM_Login

        Dim strAudit As String
        Dim testVal As String
        Dim strDirServer As String

        ' Directory server name comes from a shared field on Global_asax.
        strDirServer = Global_asax.strserver

        Dim strClient As String
        Dim strRedirect As String
        Try
            strClient = CType(Session("SessionConId"), String)
            ' A stored id shorter than 3 characters, or none (Len 0), is replaced by "USC_" plus
            ' the session id. Storing it lets later requests in the session reuse the same
            ' connection name.
            If Len(strClient) < 3 Then
                strClient = "USC_" & Session.SessionID
                Session("SessionConId") = strClient
            End If

            strAudit = "AUDIT_" & strClient

            With ObjDb
                ' Opened before the directory check. The outer Finally closes it on every path,
                ' including the Exit Function statements below.
                .FuncCreateConnection(strClient, "COMMON")

                Try
                    ' Impersonation depends on the current Windows identity name. The inner
                    ' Finally guarantees Logoff even when FindUser throws.
                    If ObjIMP.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent.Name) = True Then
                        ObjIMP.Logon(Global_asax.MachineName)
                        Try
                            ADSResult = LgIn.FindUser(strDirServer, Username, Password, "")
                        Finally
                            ObjIMP.Logoff()
                        End Try
                    Else
                        ADSResult = LgIn.FindUser(strDirServer, Username, Password, "")
                    End If
                Catch ex As Exception
                    ' A failure in the lookup or impersonation shows the same message as wrong
                    ' credentials but writes no audit record.
                    lblErrorMsg.Text = ReadErrorMessage("V117")
                    Exit Function
                End Try
                ' If Authentication Fails.
                If ADSResult = False Then
                    lblErrorMsg.Text = ReadErrorMessage("V117")
                    ObjAudit.InsertAudit(strAudit, "Admin", Username, "Login.aspx", CStr(Now), "ADS Login failed")
                Else
                    ' The password is encrypted before being passed to ValidUser, and the returned
                    ' XML becomes the DataSet that replaces ds.
                    ds = Str.FnXMLToDS(LgInVU.ValidUser(strClient, Username, Str.Encrypt(Password)), "")

                    testVal = System.Configuration.ConfigurationSettings.AppSettings.Get("UserType")
                    ' AndAlso short-circuits, so a missing "Table" or an empty result cannot throw
                    ' on Rows(0). The False argument keeps the request running, so the Finally
                    ' still closes the connection.
                    If ds.Tables.Contains("Table") AndAlso ds.Tables("Table").Rows.Count > 0 AndAlso (ds.Tables("Table").Rows(0).Item("UsedId") = testVal) Then
                        Response.Redirect("/UI_CES_Login.aspx", False)
                        Exit Function
                    End If

                    If ds.Tables.Count > 0 Then
                        If ds.Tables(0).Rows.Count > 0 Then
                            ' Only a LoginStatus of 0 signs the user in; any other value uses
                            ' ErrorDesc as the message code.
                            If ds.Tables(0).Rows(0).Item("LoginStatus") = 0 Then

                                ' Must come after ds is filled; the audit line that follows reads
                                ' the session values it sets.
                                Call AssignSessionValues()
                                ObjAudit.InsertAudit(strAudit, "Admin", CStr(Session("evUsrId") & "/" & Session("evJobRole")), "Login.aspx", CStr(Now), "Login")

                                ' Calls fnOpenHomePage and fnHideWindow, which the page markup
                                ' must define. The URL uses the host the browser is on.
                                strRedirect = "<script language=""JavaScript"">" & _
                                            "fnOpenHomePage('http://' + window.location.host + '/UL_HomePage.aspx');" & _
                                            " fnHideWindow();" & _
                                            "</script>"
                                RegisterStartupScript("OpenScript", strRedirect)
                            Else

                                ObjAudit.InsertAudit(strAudit, "Admin", Username, "Login.aspx", CStr(Now), "Login failed")
                                ' ErrorDesc is treated as a resource code, not as display text.
                                lblErrorMsg.Text = ReadErrorMessage(ds.Tables(0).Rows(0).Item("ErrorDesc"))

                            End If
                        Else
                            ' No rows and no tables both end with the generic message and a "Login
                            ' failed" record.
                            ObjAudit.InsertAudit(strAudit, "Admin", Username, "Login.aspx", CStr(Now), "Login failed")
                            lblErrorMsg.Text = ReadErrorMessage("V117")
                        End If
                    Else
                        ObjAudit.InsertAudit(strAudit, "Admin", Username, "Login.aspx", CStr(Now), "Login failed")
                        lblErrorMsg.Text = ReadErrorMessage("V117")
                    End If

                End If
            End With

        Catch ex As Exception

            ' Any other exception shows a separate message code and is also published.
            lblErrorMsg.Text = ReadErrorMessage("V122")
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
        Finally
            ObjDb.FuncCloseConnection(strClient)
        End Try
    End Function

    ''' <summary>
    ''' Copies row 0 of ds into session keys that other pages read. A missing column throws, and
    ''' VerifyUser's handler catches it.
    ''' </summary>
    Function AssignSessionValues()
        Try
            Session("evUsrId") = ds.Tables(0).Rows(0).Item("UsedId")
            Session("evJobRole") = ds.Tables(0).Rows(0).Item("UserGroupId")
            Session("evBrId") = ds.Tables(0).Rows(0).Item("BrID")
            Session("evBrDefLangId") = ds.Tables(0).Rows(0).Item("Lang")
            ' Date and time are formatted with the server's culture.
            Session("evLogDt") = Now.ToShortDateString
            Session("evLogTime") = Now.ToShortTimeString
            ' This takes the first Accept-Language entry, where the request has one.
            If Not Request.UserLanguages Is Nothing AndAlso Request.UserLanguages.Length > 0 Then
                Session("evUsrBrwLang") = Request.UserLanguages(0)
            End If
            Session("evPrdDesc") = Application("PrdDesc") & " - [" & Application("Version") & "]"
            Session("evBnkName") = ds.Tables(0).Rows(0).Item("BnkName")
            ' CDate must succeed on BussDt. The result is a two-digit day, two-digit month and
            ' four-digit year joined by hyphens.
            Session("evBusnsDt") = CDate(ds.Tables(0).Rows(0).Item("BussDt")).ToString("dd-MM-yyyy")
            Session("evBrName") = ds.Tables(0).Rows(0).Item("BrName")
            Session("evBrCyId") = ds.Tables(0).Rows(0).Item("BrLCy")

            Session("evCmpName") = ds.Tables(0).Rows(0).Item("CmpName")
            ' All these below session veriables used for menu hirecy events

            Session("evMnuId") = ""
            ' Menu navigation state starts empty for each new login.
            Session("evScrId") = ""
            Session("evOprtnTag") = ""
            Session("evRecStatus") = ""
            Session("evTaskName") = ""

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Wraps the resource text for a code in an ERRMSG XML message, converts it to a DataSet and
    ''' returns the MSGVALUE of the first row. The language is fixed at en-US regardless of the
    ''' session.
    ''' </summary>
    Function ReadErrorMessage(ByVal ErrorCode As String) As String
        ' Start point: Reading Error message 
        Dim clsxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage()
        Dim Str As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim StrError As String
        Dim ds As New Data.DataSet
        Try

            ' Empty root element that FuncAppendMessage adds the single message to.
            StrError = "<ERRMSG></ERRMSG>"
            StrError = clsxml.FuncAppendMessage(StrError, ErrorCode, "PROCESS", Str.FNReadResource(ErrorCode, "en-US", "MSG"), "")
            ds = Str.FnXMLToDS(StrError, "")
            Dim Msgout As String
            Msgout = ds.Tables(0).Rows(0).Item("MSGVALUE")

            Return Msgout
        Catch ex As Exception
            Throw
        Finally
            ' Msgout has already been taken, so clearing these does not affect the returned value.
            clsxml = Nothing
            Str = Nothing
            ds = Nothing
        End Try
    End Function
#End Region
End Class
