Imports System.Web.SessionState
Imports System.DirectoryServices.ActiveDirectory.DirectorySynchronization

Partial Public Class UI_MainPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Field initializers run in declaration order, so objUIFunctions already exists when
    ''' StrSeperator is fetched on the next line; StrSeperator is then used in FnGetIt to join the
    ''' four parts of each "&lt;ScreenId&gt;CALLED" session entry.
    ''' </summary>
    Dim objUIFunctions As New clsUIFunctions
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim ObjOmMgr As New OM_MainPage
    Dim strlang As String
#Region "Error Handler"
    Dim ObjTTErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim ObjErrMsg As New TTErrMsgPage
    Private ObjTTMsg As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
#End Region

    Dim ObjTHEMEPROCBS As New WELNONO.DAL_WELNONO.clsWELNONO
    Private objBnkSysGen As New WELNONOGEN.clsWELNONOGEN
    Dim ColnEntVar() As Microsoft.VisualBasic.Collection

    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    Dim StrRtnErrMsg As String
    ''' <summary>
    ''' Set in Page_Load from the MID query value before ProcLoadMenu runs, and passed to the menu
    ''' lookup there.
    ''' </summary>
    Dim Strmdlid As String

#Region " Web Form Designer Generated Code "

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

    ''' <summary>
    ''' The order of steps matters: query values go into session first, the labels read them, then
    ''' FnRefreshSession prunes the session and ProcLoadMenu builds the menu from what remains.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim Objstr As New WELNONOFRW.FRW.TTDeveloper.StrManip
            'Put user code to initialize the page here
            Dim strSessionExp As String
            ' The delay is in milliseconds, so the session timeout in minutes is multiplied out;
            ' for a 20 minute timeout this is 20 * 60 * 1000 = 1,200,000, and FnSessionEnded fires
            ' in the browser when the session would lapse without further requests.
            strSessionExp = "<script language=javascript> window.setTimeout ('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", strSessionExp)
            ' A missing key also passes this test, because VB compares Nothing equal to "", so a
            ' page without a logged-in user only registers the login redirect script and stops
            ' here.
            If Session("evUsrId") = "" Then
                Dim strLink As String
                strLink = "<SCRIPT language='javascript'>FnLinkUp('" & "/UI_login.aspx" & "')</SCRIPT>"
                RegisterStartupScript("Login", strLink)
                Exit Sub
            End If

            ' Runs before the labels below, so a menu or screen passed on the query string is what
            ' they display.
            FnInitScrSessions()
            ' Ten session values joined by "|" in a fixed order, menu id first and job role tenth;
            ' anything that splits this field depends on those positions.
            hdnNpa.Value = Session("evMnuId") + "|" + Session("evScrId") + "|" + Session("evMnuPath") + "|" + Session("evBnkName") + "|" + Session("evBrName") + "|" + Session("evPrdDesc") + "|" + Session("evCmpName") _
                           + "|" + Session("evBusnsDt") + "|" + Session("evUsrId") + "|" + Session("evJobRole")
            Strmdlid = Request.QueryString("MID")

            HdnMenuID.Value = Session("evMnuId")
            HdnScreenID.Value = Session("evScrId")
            tdMenuPath.InnerText = Session("evMnuPath")
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            LBLCmpName.Text = Session("evCmpName")
            tdBusDt.InnerText = Session("evBusnsDt")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
            sbDatePnl.InnerText = Now.Date

            sbTimePnl.InnerText = ""


            ' Builds "menu|screen|path|" with an empty rights slot, for example "M1|S5|Home|";
            ' FnGetIt reads slot 2 of it as the current screen id.
            HdnPageQryStrVal.Value = Session("evMnuId") + "|"
            HdnPageQryStrVal.Value += Session("evScrId") + "|"
            HdnPageQryStrVal.Value += Session("evMnuPath") + "|"
            HdnPageQryStrVal.Value += ""


            Fnspanis1()
            ' Must come after FnInitScrSessions, because it clears the session and keeps only its
            ' listed keys; ProcLoadMenu then reads evScrId, evUsrId and evJobRole from the
            ' refreshed session.
            FnRefreshSession()
            ProcLoadMenu()
        Catch ex As Exception
            '// Error Processing Routine 
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            ' The message is built from the VB Err object and stored in session, where the shared
            ' error page can pick it up after the redirect.
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")

        End Try
    End Sub
    ''' <summary>
    ''' Page_Load runs before this handler on the postback, so the session has already been
    ''' refreshed and the menu reloaded when FnGetIt starts.
    ''' </summary>
    Private Sub btnGetIt_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetIt()
        Catch ex As Exception
            '// Error Processing Routine 
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")

        End Try
    End Sub

    ''' <summary>
    ''' Turns the menu DataSet into nested XML for the Xml1 control: table 0 becomes "menu", each
    ''' later table a deeper level, and every level ends up tagged "item".
    ''' </summary>
    Private Sub ProcLoadMenu()
        Dim rel As DataRelation
        Dim ds As Data.DataSet
        Dim i As Integer
        Dim strXML As String
        Dim xmlDoc As System.Xml.XmlDocument
        Try
            ds = New System.Data.DataSet
            xmlDoc = New Xml.XmlDocument
            ' The first argument joins screen id, user id and the current time of day, so it
            ' differs between calls.
            ds = ObjOmMgr.FnGetMenuDetl(Session("evScrId") + Session("evUsrId") + Now.TimeOfDay.ToString, "S", Session("evUsrId"), Session("evJobRole"), Strmdlid)

            ds.DataSetName = "menubar"


            If ds.Tables.Count > 0 Then
                ds.Tables(0).TableName = "menu"
            End If
            If ds.Tables.Count > 1 Then
                ds.Tables(1).TableName = "item"
                ' Links column 0 of the menu table to column 0 of the first item table; passing
                ' True creates constraints, so parent values in that column must be unique.
                rel = New DataRelation("item", ds.Tables(0).Columns(0), ds.Tables(1).Columns(0), True)
                ds.Relations.Add(rel)
                rel.Nested = True
            End If
            ' Renames tables 1 onward to item1, item2 and so on (replacing the "item" name set
            ' above) and links column 1 of each table to column 0 of the next, nested so each
            ' child row is written inside its parent row.
            For i = 1 To ds.Tables.Count - 1
                ds.Tables(i).TableName = "item" + CStr(i)
                If i + 1 <= ds.Tables.Count - 1 Then
                    rel = New DataRelation("item" + CStr(i), CType(ds.Tables(i).Columns(1), DataColumn), CType(ds.Tables(i + 1).Columns(0), DataColumn), True)
                    ds.Relations.Add(rel)
                    rel.Nested = True
                End If
            Next i
            ' With three tables the XML reads menubar/menu/item1/item2; the loop below rewrites
            ' item1 and item2 tags to "item", giving one tag name at every depth.
            strXML = ds.GetXml
            If ds.Tables.Count > 1 Then
                For i = 1 To ds.Tables.Count - 1
                    strXML = Replace(strXML, "<item" + CStr(i) + ">", "<item>")
                    strXML = Replace(strXML, "</item" + CStr(i) + ">", "</item>")
                Next
            End If
            ' With no tables, Xml1 is left without a document.
            If ds.Tables.Count > 0 Then

                xmlDoc.LoadXml(strXML)
                Xml1.Document = xmlDoc
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Registers the focus script under the fixed key "focus", so only the first call in a request
    ''' takes effect.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strFocusCtrl As String
            'Set cursor on the given control..
            strFocusCtrl = "<SCRIPT language='javascript'>document.getElementById('" & ctrl & "').focus() </SCRIPT>"
            RegisterStartupScript("focus", strFocusCtrl)
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Parses the GetIt text box against the current screen id; on no result focus returns to the
    ''' box, otherwise the target screen's details are stored and it is opened or redirected to.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrGetIt As String
            ' values will split thr GetIt Command
            Dim ColGetIt As Collection
            StrGetIt = Request.Form("txtGetIt").ToUpper

            ColGetIt = New Collection

            ' Slot 2 of HdnPageQryStrVal is the screen id set in Page_Load or by an earlier GetIt.
            ColGetIt = objUIFunctions.FnGetItCommon(StrGetIt, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))

            If IsNothing(ColGetIt) Then
                SetFocus("txtGetIt")
                Exit Function
            Else
                'Store for those screens opened from the GetIt Qry
                Session("BtnTriggered") = "btnGetIt" 'Added on14-06-2007 for bug no:137
                '-----------------------------START---------------------------

                If ColGetIt("HasValues") = -1 Then

                    ' Rebuilds the hidden field with all four slots, this time including the
                    ' access rights.
                    HdnPageQryStrVal.Value = ColGetIt("MnuId") + "|"
                    HdnPageQryStrVal.Value += ColGetIt("ScreenId") + "|"
                    HdnPageQryStrVal.Value += ColGetIt("MenuPath") + "|"
                    HdnPageQryStrVal.Value += ColGetIt("AccessRights")
                    ' Stores acronym, screen type, mode and key fields for the target screen under
                    ' "<ScreenId>CALLED", joined by StrSeperator.
                    Session.Item(ColGetIt("ScreenId") & "CALLED") = ColGetIt("ScrAcronym") + StrSeperator
                    Session.Item(ColGetIt("ScreenId") & "CALLED") += ColGetIt("ScrType") + StrSeperator
                    Session.Item(ColGetIt("ScreenId") & "CALLED") += ColGetIt("Mode") + StrSeperator
                    Session.Item(ColGetIt("ScreenId") & "CALLED") += ColGetIt("KeyFields")


                    Session.Item(ColGetIt("ScreenId") & "PrntTlBarAXN") = ColGetIt("Mode")
                    ' For EV and N types PageType is registered as startup script, so it holds
                    ' script text; for other types, or when SplitLength is 1 or less, it is a URL.
                    ' Redirect with False does not end the response, so the method runs on to its
                    ' end.
                    If ColGetIt("SplitLength") > 1 Then
                        Select Case UCase(ColGetIt("ScrType"))
                            Case "EV"
                                Session("evScrType") = "EV"
                                RegisterStartupScript("OpenNewWindow", ColGetIt("PageType"))
                            Case "N"
                                RegisterStartupScript("OpenNewWindow", ColGetIt("PageType"))
                            Case Else
                                Response.Redirect(ColGetIt("PageType"), False)
                        End Select

                    Else
                        Response.Redirect(ColGetIt("PageType"), False)
                    End If

                End If

            End If


        Catch
            Throw
        End Try

    End Function

#Region "Check DB Null Function..."
    ''' <summary>
    ''' Replaces DBNull with "" for the type name "String" and with 0 for Int16, Int32, Int64 or
    ''' Double; the name is trimmed and compared case-insensitively, so (DBNull, " int32 ") returns
    ''' 0. Other type names, and non-null values, come back unchanged.
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object)
        Try
            Dim StrName As String

            StrName = UCase(Trim(StrType))

            Select Case StrName
                Case UCase("String")
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then strValue = 0
            End Select

            Return strValue
        Catch
            '// Bubble the Error to the Calling Routine
            Throw
        End Try
    End Function

#End Region

#Region "Init REQUEST QUERY into Session..."
    ''' <summary>
    ''' Copies MID, SCR, MPT and ACR into session only when present and non-empty; absent keys leave
    ''' the earlier session values in place.
    ''' </summary>
    Private Function FnInitScrSessions()
        Try
            If Request.QueryString("MID") <> "" Then
                Session("evMnuId") = Request.QueryString("MID")
            End If
            If Request.QueryString("SCR") <> "" Then
                Session("evScrId") = Request.QueryString("SCR")
            End If
            If Request.QueryString("MPT") <> "" Then
                Session("evMnuPath") = Request.QueryString("MPT")
            End If
            If Request.QueryString("ACR") <> "" Then
                Session("evAccessRights") = Request.QueryString("ACR")
            End If

        Catch
            '// Bubble the Error to the Calling Routine
            Throw
        End Try
    End Function

#End Region

#Region "Refresh Session with the Acronym and Req Page Details..."
    ''' <summary>
    ''' Snapshots 21 session keys, clears the session and writes them back, so every other entry,
    ''' such as the "&lt;ScreenId&gt;CALLED" entries, BtnTriggered or TTErrMsg, is dropped on each
    ''' page load. A key that was missing comes back as Nothing.
    ''' </summary>
    Private Function FnRefreshSession()
        Try

            Dim StrEvBrId = CType(Session("evBrId"), String)
            Dim StrEvBrDefLangId = CType(Session("evBrDefLangId"), String)
            Dim StrEvLogDt = CType(Session("evLogDt"), String)
            Dim StrEvLogTime = CType(Session("evLogTime"), String)
            Dim StrEvUsrBrwLang = CType(Session("evUsrBrwLang"), String)
            Dim StrEvBusnsDt = CType(Session("evBusnsDt"), String)
            Dim StrEvBrCyId = CType(Session("evBrCyId"), String)
            Dim StrEvOprtnTag = CType(Session("evOprtnTag"), String)
            Dim StrEvRecStatus = CType(Session("evRecStatus"), String)
            Dim StrEvTaskName = CType(Session("evTaskName"), String)
            Dim StrEvUsrId = CType(Session("evUsrId"), String)
            Dim StrEvMnuId = CType(Session("evMnuId"), String)
            Dim StrEvScrId = CType(Session("evScrId"), String)
            Dim StrEvMnuPath = CType(Session("evMnuPath"), String)
            Dim StrEvAccRights = CType(Session("evAccessRights"), String)
            Dim StrEvBnkNm = CType(Session("evBnkName"), String)
            Dim StrEvBrNm = CType(Session("evBrName"), String)
            Dim StrEvPrdDsc = CType(Session("evPrdDesc"), String)
            Dim StrEvCmpNm = CType(Session("evCmpName"), String)
            Dim StrEvJbRole = CType(Session("evJobRole"), String)
            Dim StrEvCusID = CType(Session("evCusID"), String)
            Session.Clear()

            Session("evUsrId") = StrEvUsrId
            Session("evMnuId") = StrEvMnuId
            Session("evScrId") = StrEvScrId
            Session("evMnuPath") = StrEvMnuPath
            Session("evAccessRights") = StrEvAccRights
            Session("evBnkName") = StrEvBnkNm
            Session("evBrName") = StrEvBrNm
            Session("evPrdDesc") = StrEvPrdDsc
            Session("evCmpName") = StrEvCmpNm
            Session("evJobRole") = StrEvJbRole

            Session("evBrId") = StrEvBrId
            Session("evBrDefLangId") = StrEvBrDefLangId
            Session("evLogDt") = StrEvLogDt
            Session("evLogTime") = StrEvLogTime
            Session("evUsrBrwLang") = StrEvUsrBrwLang
            Session("evBusnsDt") = StrEvBusnsDt
            Session("evBrCyId") = StrEvBrCyId
            Session("evOprtnTag") = StrEvOprtnTag
            Session("evRecStatus") = StrEvRecStatus
            Session("evTaskName") = StrEvTaskName
            Session("evCusID") = StrEvCusID
        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

#Region "Return Page Hidden Values.."
    ''' <summary>
    ''' The position is 1-based against the "|" fields; with "M1|S5|Home|" position 2 returns "S5"
    ''' and position 5 returns "" because Split yields only four parts.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim strSplitArray(4) As String
            strSplitArray = Split(Value, "|")
            If strSplitArray.Length >= ForMenuOrScreenOrPathOrRights Then
                Return strSplitArray(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Reads five captions for the browser language from resources and applies each only when it is
    ''' non-blank, so the markup text stays otherwise.
    ''' </summary>
    Sub Fnspanis1()
        Dim stringTML As WELNONOFRW.FRW.TTDeveloper.StrManip = New WELNONOFRW.FRW.TTDeveloper.StrManip
        Dim val As String

        val = stringTML.FNReadResource("MainPage", Session("evUsrBrwLang"), "CAPTION")

        If val Is Nothing Then
            val = ""
        End If
        If val.Trim <> "" Then
            LTXTPGCaption.Text = val
        End If
        val = stringTML.FNReadResource("Main_Home", Session("evUsrBrwLang"), "CAPTION")

        If val Is Nothing Then
            val = ""
        End If
        If val.Trim <> "" Then
            BtnHome.Value = val
        End If
        val = stringTML.FNReadResource("Main_Logout", Session("evUsrBrwLang"), "CAPTION")

        If val Is Nothing Then
            val = ""
        End If
        If val.Trim <> "" Then
            BtnLogout.Value = val
        End If
        val = stringTML.FNReadResource("Main_Exit", Session("evUsrBrwLang"), "CAPTION")

        If val Is Nothing Then
            val = ""
        End If
        If val.Trim <> "" Then
            BtnExit.Value = val
        End If
        val = stringTML.FNReadResource("Main_Help", Session("evUsrBrwLang"), "CAPTION")

        If val Is Nothing Then
            val = ""
        End If
        If val.Trim <> "" Then
            BtnHelp.Value = val
        End If


    End Sub

End Class
