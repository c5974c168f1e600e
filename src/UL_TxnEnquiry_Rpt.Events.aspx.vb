' Runs the page lifecycle and server-side control events of a transaction enquiry screen, passing
' shared page-level state such as dsFlds, the entity collection and objOMan from one step to the
' next. Page_Load checks that a user id is in session and that the menu is allowed, then restores
' the screen type, entity collection and field dataset. On first load it builds captions, schema
' and combos and runs the initialisation functions; on postback it reloads caption and schema from
' ViewState instead. Button and checkbox handlers run toolbar actions or OM event functions and
' show messages through FnShowMsgPage, and PreRender then registers the task and process-end
' scripts. Every handler publishes its exception, stores a message in Session("TTErrMsg") and
' redirects to the shared error page.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.SessionState
Imports System.Data.SqlClient
Imports System.Xml
Imports WELNONOFRW
Imports WELNONOFRW.FRW
Imports WELNONO.SAM
Imports TTSelector
Imports WELNONO.DAL_WELNONO
Imports System.Web.Services
Imports System.Web
Imports TTtext.TTText

Partial Public Class UL_TxnEnquiry_Rpt
    Inherits System.Web.UI.Page

#Region " Page Controls "

#End Region

#Region " Enquiry Screen Declarations "

    'Security Variables
    Dim ObjTHEMEPROCBS As clsWELNONO

    'Declare Page Level Variables for each Command and field in the screen
#End Region

#Region " Page Events "

    ''' <summary>
    ''' InitializeComponent runs here, before any Page_Load logic, so a failure goes straight to the
    ''' error page.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        Try
            InitializeComponent()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            ' Err.Number and Err.Description are filled by the VB Err object when the Catch runs,
            ' and the message is built for strlang. It is passed through session because
            ' Response.Redirect ends the current response.
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Put user code to initialize the page here
            TTSFieldDtls.Hidden = 0

            Dim objdsGrid As New DataSet
            Dim arrRes() As String
            ' When a postback arrives with Session("flg") = 3, the grid is rebound from the
            ' dataset cached in Session("GrdValue") so its rows survive the round trip. If nothing
            ' is cached, the grid keeps whatever source it had.
            If Me.Page.IsPostBack = True And Session("flg") = 3 Then
                If Not Session("GrdValue") Is Nothing Then
                    objdsGrid = CType(Session("GrdValue"), DataSet)
                    TTSFieldDtls.DataSource = objdsGrid
                End If
            End If

            Dim authen As String
            ' Session.Timeout is in minutes, so the client timer needs milliseconds: a 20 minute
            ' timeout becomes 20*60*1000 = 1,200,000 ms before FnSessionEnded fires.
            authen = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"

            Me.RegisterStartupScript("SessionExp", authen)
            Dim strScrLogin As String
            ' With no logged-in user id, a login redirect script is registered and loading stops,
            ' so none of the later steps run.
            If Session("evUsrId") = "" Then
                strScrLogin = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", strScrLogin)
                Exit Sub
            End If

            If IsPostBack = False Then
                Call FnInitScrSessions()
            End If
            Session("UNQID") = Session.SessionID
            ' The security check gets the session id, the user, the page id (second part of the
            ' hidden query value), the current date and time, the branch and the job role. Only an
            ' arrRes(0) of "-1" lets the load go on.
            arrRes = objSecurity.FuncisMnuValid(CStr(Session("UNQID")), Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, Session("evBrId"), Session("evJobRole"), StrErrMsg)
            If arrRes(0) <> "-1" Then
                ' On the first refusal the message from arrRes(1) is shown and IsFromPostBack is
                ' marked. On the next pass, and also in btnHdnErrMsg, ProcBtnUp is called instead.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Exit Sub
                Else
                    Me.ViewState("IsFromPostBack") = "True"
                    StrRtnErrMsg = arrRes(1)
                    Call FnShowMsgPage("PB", False)
                    Exit Sub
                End If
            End If

            'Set Scrtype from Session to ViewSTate only at Screen Load
            If Session("evScrType") <> Nothing And Trim(CStr(Session("evScrType"))) <> "" Then
                ' The screen type moves from session to ViewState and the session copy is cleared,
                ' so it is read once per screen load and later postbacks keep it in ViewState and
                ' HdnScrType.
                Me.ViewState("ScrType") = Trim(CStr(Session("evScrType")))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(CStr(Me.ViewState("ScrType")))
            End If

            ' The entity collection and sessions are restored before either branch, so both first
            ' load and postback work on current values.
            Call GetEntColFrmStorage()
            Call ProcRefreshSessions()

            If IsPostBack = False Then
                Call FnInitDataset()
                Call procInitEntVar()
                Call ProcAsgnEntValues()
                StrXmlCaption = FnXMLforCaption()   'Get the Xml screen caption values 
                Dim xmlDoc As New XmlDocument

                ' The caption XML is loaded into an XmlDocument so ProcAsgnValToCaptn can edit it,
                ' then read back through InnerXml.
                xmlDoc.LoadXml(StrXmlCaption)
                Call ProcAsgnValToCaptn(xmlDoc)
                StrXmlCaption = xmlDoc.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                ' Caption and schema are kept in ViewState because the postback branch below
                ' reloads objOMan from there rather than rebuilding them.
                Me.ViewState("StrXmlCaption") = StrXmlCaption
                StrDetXmlSchema = dsFlds.GetXmlSchema  'Get the XML schema of detail block of the screen
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema
                ' Writes a "PageLoad" audit entry using the first part of the hidden query value.
                objAudTrl.FnCallFrmUIInsertAudit(CStr(Session("UNQID")), "Screen",
                                                Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1),
                                                Format(Now.Date, Global_asax.DateFormat), "PageLoad")

                ' Each combo is filled from the lookup key passed as the second argument.
                Call FnFillcombo(CBOAccSta, "ACS")
                Call FnFillcombo(CBOCrDr, "TXNTYP")
                Dim strdata As String

                strdata = Format(TTDStrtDt.Text, Global_asax.DateFormat)
                strdata = Format(TTDEndDt.Text, Global_asax.DateFormat)
                Call FnFillcombo(CBOInstType, "INSTTYPE")
                Call FnFillcombo(CBOLedger, "LEDGER")
                ' AutoPostBack makes a click on CHKTdyTxn post back at once and raise
                ' CHKTdyTxn_CheckedChanged.
                CHKTdyTxn.AutoPostBack = True


                ' A handler such as BtnParent_ServerClick sets BtnTriggered. It is removed before
                ' acting so the action runs only once.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")

                        Call FnGetItAction()

                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        ' The parent's toolbar action is keyed by page id, e.g. page id "P1" reads
                        ' "P1PrntTlBarAXN". An empty value ends the load here, skipping
                        ' FnPageInitFuncs and the storage writes at the end.
                        Dim StrValue As String = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"))
                        If StrValue = "" Then
                            Exit Sub
                        Else
                            ' The operation tag is set first, the collection and dataset are
                            ' reloaded, and the page's stored dataset is copied into
                            ' Session("Dsflds") before the task runs. After the toolbar action is
                            ' replayed, dsFlds is taken back from Session("Dsflds") and that key
                            ' is removed.
                            Call FnChangeColValues("evOprtnTag", StrValue, False)
                            Call GetEntColFrmStorage()
                            Call GetDsfldsFrmSession()
                            Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                            Call FnExecuteTask(False)
                            Call FnRetriveFromDs()
                            ToolTxt.Value = CStr(Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"))
                            Call FnToolbarActions(ToolTxt.Value, True)
                            dsFlds = CType(Session("Dsflds"), DataSet)
                            Session.Remove("Dsflds")
                            Call FnRetriveFromDs()
                        End If


                    End If
                End If


                Dim oRtnfn As Object
                ' Any result other than "-1" shows a message keyed by the first character of
                ' evOprtnTag (a tag "AB" passes "A"), marks IsFromPostBack and stops.
                oRtnfn = FnPageInitFuncs() 'Call the Initialisation functions of Page
                If oRtnfn <> "-1" Then
                    Me.ViewState("IsFromPostBack") = "True"
                    Call FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                    Exit Sub
                Else
                    Call FnRetriveFromDs() 'Retrieve values from Dataset to respective Control of the Page
                    ' Prefixes the current toolbar action, so ToolTxt "S" and an existing value
                    ' "X" give "S#X".
                    HdnDynTlBrChange.Value = ToolTxt.Value + "#" + HdnDynTlBrChange.Value

                    ' Remembers the task group set during initialisation as the default.
                    Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                    Call FnFocusToFirstCtl()
                End If
            Else
                ' On postback, caption and schema come from the ViewState saved on first load.
                StrDetXmlSchema = CStr(Me.ViewState("StrDetXmlSchema"))
                StrXmlCaption = CStr(Me.ViewState("StrXmlCaption"))
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Call GetEntColFrmStorage()
                Call GetDsfldsFrmSession()
            End If
            ' The collection and dataset are written back last so the next request sees this
            ' request's changes.
            Call AsgnEntColintoStorage()
            Call AsgnDsfldsintoSession()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim sScript As String
            Dim PgID As String

            PgID = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If IsPostBack = False Then
                ' On first load only, the parent action and CALLED keys for this page id are
                ' cleared after Page_Load has used them, so they do not replay on a later load.
                If Not Session(PgID & "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(PgID & "PrntTlBarAXN")
                End If
                If Not Session(PgID & "CALLED") Is Nothing Then
                    Session.Remove(PgID & "CALLED")
                End If
            End If
            ' FnExecuteTask(True) runs only if no "ExecuteTask" script was registered earlier in
            ' this request.
            If Not IsStartupScriptRegistered("ExecuteTask") Then
                Call FnExecuteTask(True)
            End If

            If Me.ViewState("OMTaskGroup") <> Nothing Then
                Call ProcRegStartOMTask(Me.ViewState("OMTaskGroup"), False)
            End If

            ' fnOnProcessEnd is registered on each PreRender that completes, after the task
            ' scripts.
            sScript = "<script language=JavaScript>"
            sScript += "fnOnProcessEnd();<"
            sScript += "/script>"
            RegisterStartupScript("OnProcessEnd", sScript)
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region
#Region "Page Controls Events "


    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Dim ToolBarAction As String
        Try
            ' ToolTxt holds the action chosen on the client toolbar. It is trimmed and run with
            ' False, unlike the replays in Page_Load and btnHdnErrMsg, which pass True.
            ToolBarAction = ToolTxt.Value.Trim

            'Call these functions to Save, Delete and so.
            Call FnToolbarActions(ToolBarAction, False)
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub


    Private Sub btnHidden_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnHidden.ServerClick
        Dim ochk As Object
        Dim strMsg1 As String
        Try
            btnHidden.Attributes.Add("OnServerClick", "fnOnProcessStart();")
            ' A result other than "-1" means the OM event raised a message. IsFromEvent is then
            ' set to "True#btnHidden", which btnHdnErrMsg later splits into the flag and the
            ' control to refocus.
            ochk = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            'Let a message raised via OM out of the ON-Event show up at page level without chopping off the page.

            If ochk <> "-1" Then
                Me.ViewState("IsFromEvent") = "True#btnHidden"
                'Call this function to show the Error message to End User via MessageBox Page.
                Call FnShowMsgPage(ToolTxt.Value.Trim, False)
                Call FnGetOMTaskGroup(dsFlds)
                Exit Sub
            Else
                ' On success the controls are refreshed and session values are taken from OM, and
                ' any evOMSplValue is registered as a startup script.
                Call FnRetriveFromDs()
                Call FnAssgnSessValFrmOM()      'Call this function to take all values from USERINTERFACE collection and inset into Session Variable
                'If the forbidden message is raised from the ON event then register it here.

                If FnRtnColValue("evOMSplValue") <> "" Then
                    strMsg1 = FnRtnColValue("evOMSplValue")
                    RegisterStartupScript("btnHidden", strMsg1)

                End If
            End If
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ' ProcBtnUp runs first. BtnTriggered is then left for Page_Load to pick up on a later
            ' non-postback load.
            ProcBtnUp()
            Session("BtnTriggered") = "BtnParent"
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnClose()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            Call FnGetIt()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim strValue As String
        Dim arrEvent() As String
        Try
            strValue = HdnErrMsgvalue.Value
            ' "Y" means the user accepted the message. blnAllowOverride is set, the previous
            ' action in PreTBAction is restored and replayed, and the field is cleared so a later
            ' click is not read as "Y".
            If strValue = "Y" Then
                blnAllowOverride = True
                Call FnChangeColValues("evOprtnTag", CStr(Me.ViewState("PreTBAction")), False)
                Call FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                ' IsFromPostBack set by a refused menu or a failed initialisation sends the user
                ' up and resets the flag.
                If Me.ViewState("IsFromPostBack") = "True" Then
                    ProcBtnUp()
                    Me.ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If

                If Not IsNothing(Me.ViewState("IsFromEvent")) Then
                    ' "True#CHKTdyTxn" splits into two parts, so the flag becomes "True" and focus
                    ' returns to CHKTdyTxn. A value without "#" is kept as it is.
                    arrEvent = Me.ViewState("IsFromEvent").Split("#")
                    If arrEvent.Length = 0 Then
                        Me.ViewState("IsFromEvent") = "False"                  'To set it false as it is in loop and it should be false always
                    ElseIf arrEvent.Length = 1 Then
                        Me.ViewState("IsFromEvent") = arrEvent(0)
                    ElseIf arrEvent.Length = 2 Then                               'Add here for error if we get OMEvent from clientfocus
                        Me.ViewState("IsFromEvent") = arrEvent(0)
                        SetFocus(arrEvent(1))
                    End If
                End If
                ' When the message did not come from an event, the previous toolbar action is
                ' restored in the dataset, the operation tag and ToolTxt. Otherwise the flag is
                ' reset to "False" so the next message is not treated as coming from an event.
                If Me.ViewState("IsFromEvent") <> "True" Then

                    FnRetriveFromDs() 'Update the Controls value to dataset before Executing toolbar action
                    Call FnChangeColValues("evOprtnTag", CStr(Me.ViewState("PreTBAction")), False)  'Update the present Toolbar Action value
                    ToolTxt.Value = CStr(Me.ViewState("PreTBAction")) ' and also Hidden Toolbar Action
                    Call FnChangeToPreTBAction() 'Change Toobar Action to the Previous Value if Error Message is not Forbidden type
                Else
                    Me.ViewState("IsFromEvent") = "False"
                End If


            End If
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Try
            ' Page-level references are cleared and the flags are set back to False at the end of
            ' each request, so blnAllowOverride and blnHasChildPage do not carry into the next
            ' one.
            objOMan = Nothing
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
            objErr = Nothing
            strlang = Nothing
            dsXML = Nothing
            StrErrMsg = Nothing
            blnAllowOverride = False
            StrRtnErrMsg = Nothing
            StrXmlCaption = Nothing
            StrDetXmlSchema = Nothing
            dsFlds = Nothing
            objAudTrl = Nothing
            objSecurity = Nothing
            ObjTHEMEPROCBS = Nothing
            objXmlMsg = Nothing
            ObjOmMgr = Nothing
            ColnEntVar = Nothing
            blnHasChildPage = False
            StrOpenPageName = Nothing
            StrAddPageName = Nothing

        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
#End Region
    Private Sub CHKTdyTxn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHKTdyTxn.CheckedChanged
        Dim ochk As Object
        Dim strMsg1 As String
        Try
            CHKTdyTxn.Attributes.Add("OnCheckedChanged", "fnOnProcessStart();")
            ' Follows the same pattern as btnHidden_ServerClick. The error path exits before
            ' SetFocus, so focus returns to the checkbox only on the success path.
            ochk = FnUIEventRtnFuncs("CHKTdyTxn", "CheckedChanged")

            If ochk <> "-1" Then
                Me.ViewState("IsFromEvent") = "True#CHKTdyTxn"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Call FnGetOMTaskGroup(dsFlds)
                Exit Sub
            Else
                Call FnRetriveFromDs()

                Call FnAssgnSessValFrmOM()
                If FnRtnColValue("evOMSplValue") <> "" Then
                    strMsg1 = FnRtnColValue("evOMSplValue")
                    RegisterStartupScript("CHKTdyTxn", strMsg1)
                End If

            End If
            SetFocus("CHKTdyTxn")
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

End Class
