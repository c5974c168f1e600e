' Lets a page run under a configured Windows account, switch a request between http and https, and
' check menu access for a role. Logon reads the account name and encrypted password from app
' settings, logs on to the given domain, duplicates the token at impersonation level and starts
' impersonating. The resulting context is kept in TempUser so that a later Logoff can undo it, so
' Logon must succeed before Logoff is called. FuncisMnuValid asks a stored procedure whether the
' role may open a screen and, when it may not, appends a localised V105 message.
Option Strict On
Imports System.Resources
Imports System.Reflection.Assembly
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Threading
Imports System.Globalization

Namespace SAM
Public Class ClsSecurity
    Inherits System.Object

#Region "Global Variables"
    Dim ObjDB As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim drSqlRead As SqlClient.SqlDataReader
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip

    Private Declare Auto Function LogonUser Lib "advapi32.dll" Alias "LogonUser" (ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String, ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Boolean
    Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal handle As IntPtr) As Boolean

    Declare Auto Function DuplicateToken Lib "advapi32.dll" (ByVal ExistingTokenHandle As IntPtr, _
                      ByVal SECURITY_IMPERSONATION_LEVEL As Integer, _
                      ByRef DuplicateTokenHandle As IntPtr) As Boolean


    Private Declare Function RevertToSelf Lib "advapi32.dll" () As Long

    Const LOGON32_LOGON_INTERACTIVE As Integer = 9
    Const LOGON32_PROVIDER_DEFAULT As Integer = 0

    ''' <summary>
    ''' Set by Logon and undone by Logoff; it stays Nothing until a Logon succeeds, so calling
    ''' Logoff before then throws a NullReferenceException that is rethrown.
    ''' </summary>
    Dim TempUser As System.Security.Principal.WindowsImpersonationContext
    Dim objDecrypt As New TTDataAccess.FRW.TTDataAccess.DAComCon()

#End Region


    Dim RetHasRel As String

    Public Function Logon(ByVal strAdminDomain As String) As String

        Dim phToken As New IntPtr(0)
        Dim phDupeToken As New IntPtr(0)
        Dim ContextMessage As String
        Dim blnRetVal As Boolean
        Dim ErrorCode As Integer
        Dim newImpersonationContext As System.Security.Principal.WindowsImpersonationContext
        Dim userName, domain, password As String
        Dim lngLogonType As Long
        Dim lngLogonProvider As Long
        Dim newId As System.Security.Principal.WindowsIdentity
        Dim retCode As Boolean


        Try
            userName = System.Configuration.ConfigurationSettings.AppSettings("UsrName")
            password = System.Configuration.ConfigurationSettings.AppSettings("Password")
            ' The setting holds the password encrypted; it is decoded through DAComCon with a
            ' fixed key before the logon call.
            password = objDecrypt.TripleDESDecode(password, "<TRIPLEDES_KEY>")

            lngLogonType = LOGON32_LOGON_INTERACTIVE
            lngLogonProvider = LOGON32_PROVIDER_DEFAULT


            blnRetVal = LogonUser(userName, strAdminDomain, password, CInt(lngLogonType), CInt(lngLogonProvider), phToken)
            ' On failure the Win32 error is returned as text rather than thrown; a successful run
            ' returns Nothing, so callers tell success by a Nothing result.
            If Not blnRetVal Then
                ErrorCode = Runtime.InteropServices.Marshal.GetLastWin32Error()
                ContextMessage = "LogonUser failed with error code " & ErrorCode.ToString()
                Logon = ContextMessage
                Exit Function
            End If
            phDupeToken = IntPtr.Zero
            ' Level 2 is SecurityImpersonation; the duplicate, not the original token, is the
            ' handle the WindowsIdentity is built from.
            retCode = DuplicateToken(phToken, 2, phDupeToken)
            If retCode = False Then
                'Close the handle to the user token.
                CloseHandle(phToken)
                ContextMessage = "Exception thrown in trying to duplicate token."
                Logon = ContextMessage
                Exit Function
            End If
            'The token that is passed to the following constructor must 
            'be a primary token in order to use it for impersonation.
            newId = New System.Security.Principal.WindowsIdentity(phDupeToken)
            newImpersonationContext = newId.Impersonate()
            TempUser = newImpersonationContext
            ' Both handles are closed once the identity exists; impersonation goes on through the
            ' context held in TempUser.
            CloseHandle(phToken)
            CloseHandle(phDupeToken)
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FNReadResource(ByVal strCode As String, ByVal Strlang As String, ByVal strPurpose As String) As String
        Dim StrResource As String
        Dim objculture, objculturecur As System.Globalization.CultureInfo
        Dim rm As System.Resources.ResourceManager
        objculturecur = Thread.CurrentThread.CurrentCulture
        Dim objculturecurUI As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            ' The thread cultures are switched only for this lookup and restored in Finally, even
            ' when Strlang is not a valid culture name and CreateSpecificCulture throws.
            Thread.CurrentThread.CurrentCulture = CultureInfo.CreateSpecificCulture(Strlang)
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(Strlang)
            objculture = Thread.CurrentThread.CurrentCulture
            Dim strResName As String

            ' Only the purpose "SYSSECU" names a resource set; for any other purpose strResName
            ' stays Nothing, the ResourceManager constructor throws, and the inner Catch turns
            ' that into a Nothing result, just as a missing key gives Nothing.
            If strPurpose = "SYSSECU" Then strResName = "TTDataAccessRes"


            Try
                rm = New ResourceManager(strResName, [GetExecutingAssembly]())
                StrResource = rm.GetString(strCode, objculture)
            Catch ex As Exception
                StrResource = Nothing
            End Try
        Catch
            Throw
        Finally
            Thread.CurrentThread.CurrentCulture = objculturecur
            Thread.CurrentThread.CurrentUICulture = objculturecurUI
        End Try
        Return StrResource
    End Function

    'Logoff undoes the impersonation of the user
    Public Sub Logoff()
        Try
            TempUser.Undo()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The result depends only on the "impersonation" app setting, compared case-sensitively, so
    ''' "True" or a missing setting gives False; Role is not read.
    ''' </summary>
    Public Function IsImpersonation(ByVal Role As String) As Boolean
        Dim Impersonation As String
        Impersonation = System.Configuration.ConfigurationSettings.AppSettings.Get("impersonation")
        If Impersonation = "true" Then
            Return True
        Else
            Return False
        End If
    End Function

    'Function will redirect any non-https request coming for this page
    'to https req for the same page
    Public Function RequestSecurePage() As Object
        ' Redirect with True ends the response, so nothing after it in the page runs; an https URL
        ' is left alone and the function returns Nothing.
        Dim requestedAddress As String = System.Web.HttpContext.Current.Request.Url.ToString
        Dim resetAddress As String
        'if the requested address starts with "http://"
        If requestedAddress.StartsWith("http://") Then
            'replaces http with https
            resetAddress = requestedAddress.Replace("http://", "https://")
            'makes the request
            System.Web.HttpContext.Current.Response.Redirect(resetAddress, True)
        End If
    End Function

    ''' <summary>
    ''' Mirror of RequestSecurePage: an https URL is redirected to its http form and the response
    ''' ends, while any other URL passes through.
    ''' </summary>
    Public Function RequestUnsecurePage() As Object
        Dim requestedAddress As String = System.Web.HttpContext.Current.Request.Url.ToString
        Dim resetAddress As String
        If requestedAddress.StartsWith("https://") Then
            resetAddress = requestedAddress.Replace("https://", "http://")
            System.Web.HttpContext.Current.Response.Redirect(resetAddress, True)
        End If
    End Function

    ''' <summary>
    ''' Whether the role strRoleID may open the screen strScrID (SAM_sIsMnuValid): "-1", else "0"
    ''' and StrErrMsg with the message V105.
    ''' </summary>
    Public Function FuncisMnuValid(ByVal strUnqID As String, ByVal strUsrID As Object, ByVal strScrID As String, ByVal strDateTime As String, ByVal strBrID As Object, ByVal strRoleID As Object, ByVal StrErrMsg As String) As String()
        Dim colParam As New Collection
        colParam.Add(strScrID)
        colParam.Add(CStr(strRoleID))
        ' The procedure's first cell is read as a count: any value above zero grants access and
        ' StrErrMsg comes back unchanged. An empty result table throws rather than denying.
        If CInt(ObjDB.FuncSPRtnDS(strUnqID, "SAM_sIsMnuValid", colParam).Tables(0).Rows(0)(0)) > 0 Then
            Return New String() {"-1", StrErrMsg}
        End If
        ' A missing session value becomes an empty string and falls back to "en-US". The V105 text
        ' comes from the StrManip reader with purpose "MSG", not from this class's FNReadResource.
        Dim strLang As String = CStr(System.Web.HttpContext.Current.Session("evUsrBrwLang"))
        Return New String() {"0", New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage().FuncAppendMessage(StrErrMsg, "V105", "Validation", objTDll.FNReadResource("V105", If(strLang = "", "en-US", strLang), "MSG"))}
    End Function
End Class
End Namespace
