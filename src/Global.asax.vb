Imports System
Imports System.Data
Imports System.Configuration
Imports System.Web
Imports System.Web.Mail
Imports System.Web.SessionState
Imports TTDataAccess.FRW.TTDataAccess

''' <summary>
''' Application-level events: loads configuration once at start-up and writes event-log and audit
''' records when sessions start and end.
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    ''' <summary>
    ''' These Shared fields are set in Application_Start and read by every request and session of
    ''' the application.
    ''' </summary>
    Public Shared strserver As String
    Public Shared language, DateFormat, MachineName As String
    Public Shared Salt As String
    Private UniqueId As String
    Dim ObjCon As New DAComCon

#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region


    ''' <summary>
    ''' GetConfigDetails runs before FnLoadAdminInfo. Its own errors are caught inside it, so admin
    ''' info still loads after a failed config read.
    ''' </summary>
    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        'builds the machine intial information
        Call GetConfigDetails()

        ObjCon.FnLoadAdminInfo()
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started
        UniqueId = "USC_" & Session.SessionID
        ' The connection id is "USC_" plus the session id. For example, session "abc123" gets
        ' "USC_abc123".
        Session("SessionConId") = UniqueId
        ''''''''''''''event log added
        Dim objlogin As New SAM.DAL.ClsDal_Login
        objlogin.FnWriteEventLog("SessionLog", Session.SessionID, "", "", "", "Session On Start")
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires at the beginning of each request

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires upon attempting to authenticate the use

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
    End Sub

    ''' <summary>
    ''' ASP.NET raises Session_End only for in-process session state. No request is running at this
    ''' point, so only the Session object is available.
    ''' </summary>
    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends

        ''''''''''''''event log added
        Dim objlogin As New SAM.DAL.ClsDal_Login
        objlogin.FnWriteEventLog("SessionLog", Session.SessionID, "", "", "", "Session On End")

        Dim oDAComCon As New DAComCon     '''''''This is used by TTDA Layer

        'InsertAudit
        Dim objAudit As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial

        Dim ActvCon As String
        Try
            Dim objQry As New OM_SAMCommon
            Dim objcon As New WELNONOFRW.FRW.CBS_Config.CBS_Config

            ' The connection name is built from the session id, so sessions ending at the same
            ' time do not share a named connection.
            ActvCon = "UserLog_" & Session.SessionID
            oDAComCon.FuncCreateConnection(ActvCon, objcon.GetCnStr)
            ' A missing user id compares equal to "" here, so sessions that never logged in skip
            ' the logout call but are still audited.
            If Session("evUsrId") <> "" Then
                objQry.FuncLogoutUser(ActvCon, Session("evUsrId"))
            End If
            ' The audit text is user/role/UNQID-(item count). For example: "U01/Teller/X9-(12)".
            objAudit.InsertAudit(ActvCon, "Admin", Session("evUsrId") & "/" & Session("evJobRole") & "/" & Session("UNQID") & "-(" & Session.Count & ")", "SessionEnd", Date.Now.ToString("dd-MM-yyyy"), "SessionEnded")
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
        Finally
            ''''''''Common is called since UniqueId is not defined
            oDAComCon.FuncCloseConnection(ActvCon)
            oDAComCon = Nothing
        End Try

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        '       Fires when the application  ends
        '       Get the instance of the running ASP.NET runtime.
        Const EVENT_SOURCE As String = ".NET Runtime"
        Const EVENTLOG_NAME As String = "Application"


        ' The shutdown reason and stack are read from private runtime fields by name through
        ' reflection, so this depends on the runtime's internal field names.
        Dim runtime As System.Web.HttpRuntime = _
            GetType(System.Web.HttpRuntime).InvokeMember("_theRuntime", _
            System.Reflection.BindingFlags.NonPublic Or _
            System.Reflection.BindingFlags.Static Or _
            System.Reflection.BindingFlags.GetField, _
            Nothing, Nothing, Nothing)

        '       If runtime is null then we did not have HttpException
        '       (i.e. application was shut down not because of our code)
        If runtime Is Nothing Then Exit Sub
        Dim shutDownMessage As String = runtime.GetType().InvokeMember("_shutDownMessage", System.Reflection.BindingFlags.NonPublic _
                Or System.Reflection.BindingFlags.Instance Or _
                System.Reflection.BindingFlags.GetField, Nothing, runtime, Nothing)

        Dim shutDownStack As String = runtime.GetType().InvokeMember("_shutDownStack", System.Reflection.BindingFlags.NonPublic _
                Or System.Reflection.BindingFlags.Instance Or _
                System.Reflection.BindingFlags.GetField, Nothing, runtime, Nothing)
        ' The event source is created only when it is missing, which needs rights to register a
        ' new source.
        If Not System.Diagnostics.EventLog.SourceExists(EVENT_SOURCE) Then
            System.Diagnostics.EventLog.CreateEventSource(EVENT_SOURCE, EVENTLOG_NAME)
        End If

        Dim log As New System.Diagnostics.EventLog()
        log.Source = EVENT_SOURCE
        log.WriteEntry(String.Format(vbCrLf & vbCrLf & "_shutDownMessage={0}" & vbCrLf & vbCrLf & "_shutDownStack={1}", _
                shutDownMessage, shutDownStack), EventLogEntryType.Error)

    End Sub

    ''' <summary>
    ''' Fills the Shared settings and Application("Version"). Any failure is caught, so start-up
    ''' continues with whatever was already set.
    ''' </summary>
    Private Function GetConfigDetails()
        Dim strCon As String

        Dim oDAComCon As New DAComCon     '''''''This is used by TTDA Layer
        Try
            Dim dsInit As New DataSet

            strserver = ConfigurationSettings.AppSettings.Get("DAP") + ConfigurationSettings.AppSettings.Get("servername")
            language = ConfigurationSettings.AppSettings.Get("Language")
            DateFormat = ConfigurationSettings.AppSettings.Get("DateFormat")
            MachineName = ConfigurationSettings.AppSettings.Get("servername")
            Salt = "YOUR_SALT_HERE"
            ' The connection name carries the current time to the second, making it distinct per
            ' start-up.
            strCon = "AppCon_" & Now

            oDAComCon.FuncCreateConnection(strCon, "COMMON")
            dsInit = oDAComCon.FuncSPRtnDS(strCon, "SAM_sGetInitVar")
            If dsInit.Tables.Count > 0 Then
                If dsInit.Tables(0).Rows.Count > 0 Then
                    Application("Version") = "4.0.1" & "." & dsInit.Tables(0).Rows(0)("Version")
                    Application("BuildDate") = "20111220"
                    Application("BuildTime") = "1133"
                    Application("PrdDesc") = "Theme Pro Home FIN "
                Else
                    ' With no rows or no table, only the fallback version is set, and BuildDate,
                    ' BuildTime and PrdDesc stay unset.
                    Application("Version") = "4.0.1.0"
                End If

            Else
                Application("Version") = "4.0.1.0"
            End If
        Catch ex As Exception
        Finally
            oDAComCon.FuncCloseConnection(strCon)     ''''This is a dll function
        End Try
    End Function

    Private Sub Global_UpdateRequestCache(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.UpdateRequestCache

    End Sub


End Class
