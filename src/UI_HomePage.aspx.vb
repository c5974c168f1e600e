' Home page code-behind. On each request it first checks that the session holds a user id, and if
' not it emits a script that sends the browser to the login page. Otherwise it fills the role and
' language lists, the captions and the header fields from session values. It then rebuilds the
' session so that only a fixed set of keys is kept, and stores the user's menu as XML in a hidden
' field for client script. The Get-it button passes a typed command through a shared helper,
' records the resolved screen's call details in session and redirects to or opens the target.
' Changing language saves the choice to session and to the database through a stored procedure,
' then reloads the page.
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Xml
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.DAL_WELNONO
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class UL_HomePage
    Inherits System.Web.UI.Page
    Dim ObjWELNONO As New clsWELNONO
    Dim objconfig As New WELNONOFRW.FRW.TTConfig.clsConfiguration
    Dim strUniqueID As String
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Evaluated when the page object is built, before any event runs. FnGetIt uses it to join the
    ''' four call-detail fields it stores in session.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt") 'accessing orig. delimiter
    Dim ObjTTMsg As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' Passed as the language argument to GetErrMsg by both error handlers.
    ''' </summary>
    Dim strlang As String
    Dim ObjOM As New OM_SAMCommon
    ''' <summary>
    ''' Shared by FnFillRoleCombo and FnFillMarquee. Because the marquee is loaded last, after a
    ''' role fill this holds the marquee data, not the roles.
    ''' </summary>
    Dim ds As New DataSet
    Dim ObjStrManip As New WELNONOFRW.FRW.TTDeveloper.StrManip

#Region " Parent Declarations "
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Page Load "
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim LObjComm As New TTDataAccess.FRW.TTDataAccess.DataAccess
            Dim LDS As New DataSet
            Dim LXMLDoc As New XmlDocument()
            Dim LCon As New SqlClient.SqlConnection
            Dim rpt_str_Manip As New WELNONOFRW.FRW.TTDeveloper.StrManip
            Dim username As String
            ' Session.Timeout is in minutes, so a 20-minute timeout gives 20 * 60 * 1000 =
            ' 1,200,000 ms before the client calls FnSessionEnded. It is registered before the
            ' login check, so it is emitted even when the page sends the user to login.
            Dim Scriptstr As String = "<script language=javascript> window.setTimeout ('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", Scriptstr)
            Dim strXMLDoc As String
            ' A missing session item is Nothing, and in VB Nothing compares equal to "". An
            ' expired or never-set user id therefore also takes this path, and Exit Sub skips all
            ' page setup.
            If Session.Item("evUsrId") = "" Then
                strXMLDoc = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", strXMLDoc)
                Exit Sub
            End If

            ' Roles are fetched only on the first load, which also fills the marquee. Postbacks
            ' keep the list items through view state. On both paths the selection is reset to the
            ' role held in session before the posted value is applied below.
            If IsPostBack Then
                CMBRoles.SelectedValue = Session.Item("evJobRole")
            Else
                FnFillRoleCombo()
                CMBRoles.SelectedValue = Session.Item("evJobRole")
            End If

            If Len(Request.Form("CMBRoles")) > 1 AndAlso Not IsNothing(CMBRoles.Items.FindByValue(Request.Form("CMBRoles"))) Then Session.Item("evJobRole") = Request.Form("CMBRoles")

            '********************PAGE CONTENTS**************************************
            Dim LstrXMLDoc As String

            '******************************************************************
            HdnMenuID.Value = Session("evMnuId")
            HdnScreenID.Value = Session("evScrId")
            tdMenuPath.InnerText = ""

            Dim ds3 As DataSet
            ' Runs on every request, postbacks included. It rebuilds the language list but keeps
            ' the user's current selection.
            FnFillCombo()
            tdBankName.InnerText = Session("evBnkName") & " -" & Session("evBrName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            LBLCmpName.Text = Session("evCmpName")
            tdBusDt.InnerText = Session("evBusnsDt")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
            LTXTLstLgn.Text = Session.Item("LstLogin")
            sbDatePnl.InnerText = Now().Date
            LangID.InnerText = Session("evUsrBrwLang")
            sbTimePnl.InnerText = ""
            ' Builds the four-field value "menu|screen||" with path and rights left empty. For
            ' example, menu M1 and screen S1 give "M1|S1||", which FnRetPageHdnVal(…, 2) reads
            ' back as "S1".
            HdnPageQryStrVal.Value = Session.Item("evMnuId") + "|"
            HdnPageQryStrVal.Value += Session.Item("evScrId") + "|"
            HdnPageQryStrVal.Value += "|"
            HdnPageQryStrVal.Value = HdnPageQryStrVal.Value & ""
            Fnspanis()
            ' Must run after the header fields above have read their session values. LstLogin,
            ' BtnTriggered and the per-screen CALLED keys are not among the keys kept, so they are
            ' gone after this call.
            FnRefreshSession()
            ' The first argument joins the screen id, the user id and the current time of day, so
            ' it differs on every call.
            ds3 = ObjOmMgr.FnGetMenuDetl(Session.Item("evScrId") + Session.Item("evUsrId") + Now().TimeOfDay.ToString, "M", Session.Item("evUsrId"), Session.Item("evJobRole"), "0")
            ' Renaming the dataset and its first table makes GetXml produce a menubar root with
            ' one menu element per row, which client script reads from hdnMenuXML. When no table
            ' comes back, the hidden field keeps its posted or empty value.
            ds3.DataSetName = "menubar"
            If ds3.Tables.Count > 0 Then ds3.Tables(0).TableName = "menu"
            If ds3.Tables.Count > 0 Then
                Dim sXMLmdi As String = ds3.GetXml
                hdnMenuXML.Value = sXMLmdi
            End If

        Catch ex As Exception
            ' Any failure during load is logged, its message is stored for the error page, and the
            ' user is redirected there.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Fills the language list from the list source, keyed by "UCLG_" plus the session id. The
    ''' first item is a placeholder with an empty value, captioned in English when the browser
    ''' language is en-US and in Spanish otherwise. Tables with two or more columns use column 0 as
    ''' text and column 1 as value; single-column tables use column 0 for both.
    ''' </summary>
    Public Function FnFillCombo()

        Try
            Dim ds As New DataSet
            Dim stest, struc, strchk As String
            stest = "<select>"
            struc = ""

            strUniqueID = "UCLG_" & Session.SessionID
            ds = ObjWELNONO.FnRtnListItem(strUniqueID, "Lang", Nothing, Nothing)

            ' The value chosen before the list is cleared is kept in struc so that it can be
            ' reselected after the rebuild. When nothing was selected it stays "", which reselects
            ' the placeholder.
            If Not IsNothing(LNSel.SelectedItem) Then
                stest = LNSel.SelectedItem.Text
                struc = LNSel.SelectedItem.Value
            End If
            LNSel.Items.Clear()
            strchk = Session.Item("evUsrBrwLang")
            If strchk = "en-US" Then
                stest = "-------Language-------"
            Else
                stest = "-------Idioma-------"
            End If
            LNSel.Items.Add(New ListItem(stest, ""))
            If ds.Tables.Count > 0 Then
                Dim dt As DataTable
                dt = ds.Tables(0)
                Dim i As Integer
                If dt.Rows.Count > 0 Then
                    For i = 0 To dt.Rows.Count - 1
                        If dt.Columns.Count > 1 Then
                            LNSel.Items.Add(New ListItem(dt.Rows(i)(0), dt.Rows(i)(1)))
                        Else
                            LNSel.Items.Add(New ListItem(dt.Rows(i)(0), dt.Rows(i)(0)))
                        End If
                    Next
                End If
                dt = Nothing
            End If

            LNSel.Items.FindByValue(FnChkDBNull(struc, "String")).Selected = True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reads the Msg column of the first returned row for the current user. A value of -1 does
    ''' nothing; a value of 1 shows an alert and opens the change-password page in a modal dialog;
    ''' any other value is ignored. The string is compared with numbers through VB's implicit
    ''' conversion.
    ''' </summary>
    Private Sub FnPasswordChange()
        Dim LdsPwd As DataSet
        Dim Lstr As String
        Dim password As String
        Lstr = Session.Item("evUsrId")
        LdsPwd = ObjOmMgr.FnGetMenuDet2(Lstr)
        password = LdsPwd.Tables(0).Rows(0)("Msg")
        If password = -1 Then
            'Expired
        ElseIf password = 1 Then
            Dim strJS_1 As String = "<SCRIPT language='javascript'>alert('Password is going to Expire! Please Change Your Password');</SCRIPT>"
            RegisterStartupScript("PasswordChange", strJS_1)
            Dim path As String = "<script language=""JavaScript"">window.showModalDialog('/UI_ChangePassword.aspx' ,'', 'dialogHeight: 310px; dialogWidth: 390px;edge: Sunken;directories=no;center: Yes;help: no;scrollbars=no; resizable: No; status: no;toolbar=no;menubar=no;location=no; modal=yes;titlebar=no;')</script>"
            RegisterStartupScript("PwdChange", path)
        End If
    End Sub

    ''' <summary>
    ''' DBNull becomes "" for type "String", or 0 for the listed numeric types; the type name is
    ''' matched after trimming and upper-casing. Every CR and LF anywhere in the value is then
    ''' removed, and the result is trimmed. For example, "ab" &amp; vbCrLf &amp; "cd " returns
    ''' "abcd", and a DBNull Int32 returns "0".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Dim StrDataType As String
        Try
            StrDataType = UCase(Trim(StrType))
            Select Case StrDataType
                Case UCase("String")
                    If IsDBNull(strValue) Then
                        strValue = ""
                    End If
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then
                        strValue = 0
                    End If
            End Select
            ''Replace the Beginning Messy String Characters
            strValue = Replace(strValue, Chr(13) & Chr(10), "")
            strValue = Replace(strValue, Chr(13), "")
            strValue = Replace(strValue, Chr(10), "")
            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same error path as Page_Load. Because Page_Load has already run, the session has already
    ''' been rebuilt when FnGetIt executes.
    ''' </summary>
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' The typed command is upper-cased and resolved together with the current screen id, the user
    ''' id and the role. A result of Nothing means no match, so focus returns to the text box and
    ''' nothing else changes.
    ''' </summary>
    Private Function FnGetIt()
        Try
            'After hitting arrow/go button,the userid entered should be redirected to
            'screen/page user wants to access. THIS IS NOT A SUCH case.It is more like
            'command based. This function will allow app designer to link up 'n' number
            'of pages he would like. For this,he should fill in some attributes in the
            'XMLMSGFILE.XML and use this function in the required page and go.Attributes
            'required in @XMLMSGFILE.XML is as follows:
            '1. Screen Shortform
            '2. Screen name with extension (can be used.aspx too)
            '3. Access restriction for selected user of the above screen

            'This function will retrieve the text entered in 'txtGetIt',chk for the attributes
            'and load the screen name if available.

            Dim strUserID As String = Request.Form("txtGetIt").ToUpper 'which txtbox's value have to be shown from getit automatically
            Dim resultColl As Microsoft.VisualBasic.Collection
            resultColl = New Microsoft.VisualBasic.Collection
            resultColl = objUIFunctions.FnGetItCommon(strUserID, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session.Item("evUsrId"), Session.Item("evJobRole"))
            If IsNothing(resultColl) Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            Session.Item("BtnTriggered") = "btnGetIt"
            ' -1 is VB's True as a number. The hidden field is rewritten with all four fields, so
            ' path and rights are now filled.
            If resultColl("HasValues") = -1 Then
                HdnPageQryStrVal.Value = resultColl("MnuId") + "|"
                HdnPageQryStrVal.Value += resultColl("ScreenId") + "|"
                HdnPageQryStrVal.Value += resultColl("MenuPath") + "|"
                HdnPageQryStrVal.Value += resultColl("AccessRights")

                ' Under the key "<ScreenId>CALLED" stores acronym, type, mode and key fields,
                ' joined by the page delimiter, for the target screen to read. These keys last
                ' only until this page's Page_Load next calls FnRefreshSession.
                Session.Item(resultColl("ScreenId") & "CALLED") = resultColl("ScrAcronym") + StrSeperator
                Session.Item(resultColl("ScreenId") & "CALLED") += resultColl("ScrType") + StrSeperator
                Session.Item(resultColl("ScreenId") & "CALLED") += resultColl("Mode") + StrSeperator
                Session.Item(resultColl("ScreenId") & "CALLED") += resultColl("KeyFields")
                Session.Item(resultColl("ScreenId") & "PrntTlBarAXN") = resultColl("Mode")

                ' When SplitLength is above 1, screen types EV and N register PageType as a
                ' startup script, so in those cases PageType holds script text. Any other type is
                ' treated as a URL. Redirect with False lets the rest of the page lifecycle
                ' finish.
                If resultColl("SplitLength") > 1 Then
                    Select Case UCase(resultColl("ScrType"))
                        Case "EV"
                            Session.Item("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", resultColl("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", resultColl("PageType"))
                        Case Else
                            Response.Redirect(resultColl("PageType"), False)
                    End Select
                Else
                    Response.Redirect(resultColl("PageType"), False)
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The position is 1-based: 1 is menu, 2 is screen, 3 is path, 4 is rights. For "M1|S1||",
    ''' position 2 returns "S1", and position 5 returns "" because Split gives only four elements.
    ''' The position must be 1 or more.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrArr(4) As String
            StrArr = Split(Value, "|")
            If StrArr.Length < ForMenuOrScreenOrPathOrRights Then
                Return "" 'Functions return empty,if array index doesn't exist.
                'Assumes that, if does, it will contain Rights only,if not then path,if not then screen,else menu so on.
            Else
                Return StrArr(ForMenuOrScreenOrPathOrRights - 1) 'Functions returns only element;index starts from 0
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies 22 session keys into locals, clears the whole session and writes the same keys back,
    ''' which drops every other key. Values go through String locals, so they come back as strings,
    ''' and a missing key comes back as Nothing. A new key that must survive needs both a read
    ''' before Clear and a write after it.
    ''' </summary>
    Private Function FnRefreshSession()
        Try
            Dim LUsrId As String
            Dim LMnuId As String
            Dim LScrId As String
            Dim LMnuPath As String
            Dim LAccRights As String
            Dim LBnkName As String
            Dim LBrId As String
            Dim LBrName As String
            Dim LBrDefLangId As String
            Dim LPrdDesc As String
            Dim LCmpName As String
            Dim LJobRole As String
            Dim LLogDt As String
            Dim LLogTime As String
            Dim LUsrBrwLang As String
            Dim LBusnsDt As String
            Dim LBrCyId As String
            Dim LOprtnTag As String
            Dim LRecStatus As String
            Dim LTaskName As String

            Dim LSessionConid As String

            Dim LCustId As String
            LBrId = Session.Item("evBrId")
            LBrDefLangId = Session.Item("evBrDefLangId")
            LLogDt = Session.Item("evLogDt")
            LLogTime = Session.Item("evLogTime")
            LUsrBrwLang = Session.Item("evUsrBrwLang")
            LBusnsDt = Session.Item("evBusnsDt")
            LBrCyId = Session.Item("evBrCyId")

            LOprtnTag = Session.Item("evOprtnTag")
            LRecStatus = Session.Item("evRecStatus")
            LTaskName = Session.Item("evTaskName")
            LUsrId = Session.Item("evUsrId")
            LMnuId = Session.Item("evMnuId")
            LScrId = Session.Item("evScrId")
            LMnuPath = Session.Item("evMnuPath")
            LAccRights = Session.Item("evAccessRights")
            LBnkName = Session.Item("evBnkName")
            LBrName = Session.Item("evBrName")
            LPrdDesc = Session.Item("evPrdDesc")
            LCmpName = Session.Item("evCmpName")
            LJobRole = Session.Item("evJobRole")
            LSessionConid = Session.Item("SessionConId")
            LCustId = Session.Item("evCusID")
            Session.Clear()

            Session.Item("evUsrId") = LUsrId
            Session.Item("evMnuId") = LMnuId
            Session.Item("evScrId") = LScrId
            Session.Item("evMnuPath") = LMnuPath
            Session.Item("evAccessRights") = LAccRights
            Session.Item("evBnkName") = LBnkName
            Session.Item("evBrName") = LBrName
            Session.Item("evPrdDesc") = LPrdDesc
            Session.Item("evCmpName") = LCmpName
            Session.Item("evJobRole") = LJobRole
            Session.Item("evBrId") = LBrId
            Session.Item("evBrDefLangId") = LBrDefLangId
            Session.Item("evLogDt") = LLogDt
            Session.Item("evLogTime") = LLogTime
            Session.Item("evUsrBrwLang") = LUsrBrwLang
            Session.Item("evBusnsDt") = LBusnsDt
            Session.Item("evBrCyId") = LBrCyId
            Session.Item("evOprtnTag") = LOprtnTag
            Session.Item("evRecStatus") = LRecStatus
            Session.Item("evTaskName") = LTaskName

            Session.Item("SessionConId") = LSessionConid
            Session.Item("evCusID") = LCustId

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Converts the role XML returned for this user and session into a dataset. Column 1 becomes
    ''' the text and column 0 the value. The dataset is expected to contain at least one table.
    ''' Filling the marquee at the end ties it to the first load.
    ''' </summary>
    Public Function FnFillRoleCombo()

        Dim i As Integer
        Dim user As String
        user = Session.Item("evUsrId")
        ds = ObjStrManip.FnXMLToDS(ObjOM.FuncGetUserRoles(Session.SessionID, user), "")

        i = 0
        CMBRoles.Items.Clear()
        While (i < ds.Tables(0).Rows.Count)
            CMBRoles.Items.Add(New ListItem(ds.Tables(0).Rows(i)(1), ds.Tables(0).Rows(i)(0)))
            i = i + 1
        End While
        If ds.Tables(0).Rows.Count = 1 Then
        End If
        FnFillMarquee()
    End Function

    ''' <summary>
    ''' Runs after Page_Load has copied any posted role into session, so the list now shows the
    ''' newly chosen role.
    ''' </summary>
    Private Sub BtnLogin_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnLogin.ServerClick
        CMBRoles.SelectedValue = Session.Item("evJobRole")
    End Sub

    ''' <summary>
    ''' Uses the fixed key "focus", so only the first focus script registered in a request is
    ''' emitted.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strOpenScr As String
            strOpenScr = "<SCRIPT language='javascript'>document.getElementById('" & ctrl & "').focus() </SCRIPT>"
            RegisterStartupScript("focus", strOpenScr)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each caption is looked up by resource key, browser language and "CAPTION". Nothing is turned
    ''' into "" so that Trim is safe to call. A blank result leaves the control's design-time text
    ''' in place.
    ''' </summary>
    Public Sub Fnspanis()

        Dim rp_str_Manip As New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim LTxt As String

        LTxt = rp_str_Manip.FNReadResource("Home_Roles", Session("evUsrBrwLang"), "CAPTION")
        If LTxt = Nothing Then LTxt = ""
        If (LTxt.Trim <> "") Then
            lbl_Roles.Text = LTxt
        End If

        LTxt = rp_str_Manip.FNReadResource("HomePage", Session("evUsrBrwLang"), "CAPTION")
        If LTxt = Nothing Then LTxt = ""
        If (LTxt.Trim <> "") Then
            LTXTPGCaption.Text = LTxt
        End If

        LTxt = rp_str_Manip.FNReadResource("HomePage_Logout", Session("evUsrBrwLang"), "CAPTION")
        If LTxt = Nothing Then LTxt = ""
        If (LTxt.Trim <> "") Then
            BtnLogout.Value = LTxt
        End If

        LTxt = rp_str_Manip.FNReadResource("HomePage_Exit", Session("evUsrBrwLang"), "CAPTION")
        If LTxt = Nothing Then LTxt = ""
        If (LTxt.Trim <> "") Then
            BtnExit.Value = LTxt
        End If

        LTxt = rp_str_Manip.FNReadResource("HomePage_Help", Session("evUsrBrwLang"), "CAPTION")
        If LTxt = Nothing Then LTxt = ""
        If (LTxt.Trim <> "") Then
            BtnHelp.Value = LTxt
        End If

        LTxt = rp_str_Manip.FNReadResource("HomePage_ReLogin", Session("evUsrBrwLang"), "CAPTION")
        If LTxt = Nothing Then LTxt = ""
        If (LTxt.Trim <> "") Then
            BtnLogin.Value = LTxt
        End If

        LTxt = rp_str_Manip.FNReadResource("HomePage_Password", Session("evUsrBrwLang"), "CAPTION")
        If LTxt = Nothing Then LTxt = ""
        If (LTxt.Trim <> "") Then
            BtnChgPassword.Value = LTxt
        End If

        LTxt = rp_str_Manip.FNReadResource("Select", Session("evUsrBrwLang"), "CAPTION")
        If LTxt = Nothing Then LTxt = ""
        If (LTxt.Trim <> "") Then
            Label1.Text = LTxt
        End If

        LTxt = rp_str_Manip.FNReadResource("Change", Session("evUsrBrwLang"), "CAPTION")
        If LTxt = Nothing Then LTxt = ""
        If (LTxt.Trim <> "") Then
            Submit3.Value = LTxt
        End If

    End Sub
    ''' <summary>
    ''' Reads the file node by node. Each Text or CDATA value overwrites dspcurrlang, so after the
    ''' loop it shows the last text node in the document. The element path is reset at every text
    ''' node. A read error closes the reader and shows the message in lblXMLFile.
    ''' </summary>
    Sub ReadXML(ByVal FileName As String)
        Dim bWithinElement As Boolean
        Dim sParentElement As String
        Dim sCurrLine As String
        Dim sChildElement As String
        Dim sChildText As String

        Dim xmlReader As XmlTextReader
        Try
            lblXMLFile.Text = ""
            xmlReader = New XmlTextReader(FileName)
            Do While xmlReader.Read()

                Select Case xmlReader.NodeType
                    Case XmlNodeType.Element
                        ' A new element was opened; check   
                        ' whether another element was already   
                        ' open; if so, append a > character   
                        If bWithinElement Then
                            If sCurrLine <> "" Then
                                sCurrLine += " > "
                            End If
                            sCurrLine += sParentElement
                        End If
                        ' The current element is the new one   
                        bWithinElement = True
                        sParentElement = xmlReader.Name

                    Case XmlNodeType.CDATA, XmlNodeType.Text
                        ' Found a Text or CDATA node. Just   
                        ' display the text   
                        bWithinElement = False

                        sCurrLine = "<P>" & sCurrLine
                        sChildText = xmlReader.Value
                        dspcurrlang.Text = sChildText

                        sParentElement = ""
                        sCurrLine = ""
                    Case Else
                        ' ignore everything else   
                End Select
            Loop
            ' close the reader   
            xmlReader.Close()
        Catch err As Exception
            If Not xmlReader Is Nothing Then xmlReader.Close()
            lblXMLFile.Text = "The following error occurred: " & err.Message
        End Try
    End Sub

    ''' <summary>
    ''' The value must be Base64 text encrypted with a key derived the same way from the same key
    ''' string and with the same IV. CryptDeriveKey with MD5 and a 128-bit size gives a 16-byte
    ''' Triple DES key. Invalid Base64 or a wrong key raises an exception to the caller.
    ''' </summary>
    Public Function TripleDESDecode(ByVal value As String, ByVal key As String) As String
        Dim des As New TripleDESCryptoServiceProvider

        des.IV = New Byte(7) {}

        Dim pdb As New PasswordDeriveBytes(key, New Byte() {})
        des.Key = pdb.CryptDeriveKey("RC2", "MD5", 128, New Byte(7) {})

        Dim buffer As Byte() = Convert.FromBase64String(value)

        ' The length argument only sets the stream's starting capacity; the stream grows to hold
        ' all the decrypted bytes.
        Dim ms As New MemoryStream(value.Length)
        Dim cs As New CryptoStream(ms, des.CreateDecryptor, CryptoStreamMode.Write)

        ' Write the byte array to the crypto stream and flush it 
        cs.Write(buffer, 0, buffer.Length)
        ' FlushFinalBlock processes the last block and removes padding, so the memory stream's
        ' length is then the exact length of the plaintext.
        cs.FlushFinalBlock()

        ' Get an array of bytes from the MemoryStream and 
        ' transform into a string 
        Dim decryptedBytes(CType(ms.Length - 1, Integer)) As Byte
        ms.Position = 0
        ms.Read(decryptedBytes, 0, CType(ms.Length, Integer))
        cs.Close()

        Return Encoding.UTF8.GetString(decryptedBytes)
    End Function

    ''' <summary>
    ''' The new language goes into session first, so the stored procedure receives it. A null user
    ''' id or language is sent as "". The connection is closed in Finally even when the procedure
    ''' fails. The final redirect reloads the page, so the language list and the captions are
    ''' rebuilt in the new language.
    ''' </summary>
    Public Sub Submit3_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Submit3.ServerClick
        Try
            Session.Item("evUsrBrwLang") = LNSel.SelectedItem.Value
            Dim LKey As String
            Dim LEncConStr As String
            Dim LConStr As String

            ' Must be the same key string that the ConString app setting was encrypted with.
            LKey = "<decryption-key>"

            LEncConStr = System.Configuration.ConfigurationSettings.AppSettings("ConString")
            LConStr = TripleDESDecode(LEncConStr, LKey)

            Dim LstrCmd As New SqlClient.SqlCommand("Exec SAM_sLangChange @UsrId, @UsrBrwLang", New SqlClient.SqlConnection(LConStr))
            LstrCmd.Parameters.AddWithValue("@UsrId", If(CStr(Session.Item("evUsrId")), ""))
            LstrCmd.Parameters.AddWithValue("@UsrBrwLang", If(CStr(Session.Item("evUsrBrwLang")), ""))
            LstrCmd.Connection.Open()
            Try
                LstrCmd.ExecuteNonQuery()
            Finally
                LstrCmd.Connection.Close()
            End Try

            Response.Redirect("UL_HomePage.aspx")
            Exit Sub

        Catch ex As Exception
            Throw
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Each row overwrites the text, so only the first column of the last row is shown. With no
    ''' table or no rows, the marquee is set to "". This also replaces the page-level ds.
    ''' </summary>
    Public Function FnFillMarquee()
        Dim i As Integer
        Dim user As String
        Dim Marquee As String
        Marquee = ""
        user = Session.Item("evUsrId")
        ds = ObjStrManip.FnXMLToDS(ObjOM.FuncGetMarquee(Session.SessionID, user), "")

        i = 0

        If ds.Tables.Count > 0 Then
            While (i < ds.Tables(0).Rows.Count)
                Marquee = ds.Tables(0).Rows(i)(0).ToString()
                i = i + 1
            End While
        Else
            Marquee = ""
        End If
        LBLMarquee.Text = Marquee.ToString
    End Function

End Class
