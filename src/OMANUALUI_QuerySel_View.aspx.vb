Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports WELNONOFRW

Partial Public Class UL_QuerySelPage_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Init only runs InitializeComponent. Any exception is published, turned into a message
    ''' for the strlang language and stored in Session("TTErrMsg"), and then the browser is
    ''' redirected to the shared error page.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Try
            InitializeComponent()
        Catch ex As Exception
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Session.Timeout is in minutes, so it is converted to milliseconds: a 20-minute
            ' timeout schedules FnSessionEnded after 20*60*1000 = 1,200,000 ms. The script is
            ' registered on every request, so the client timer starts again with each round trip.
            Dim SessionScript As String = "<script language=javascript> window.setTimeout('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", SessionScript)
            ' With no user id in session, a startup script sends the browser to the login page and
            ' the rest of loading is skipped. The session-expiry script above is still registered.
            If Session("evUsrId") = "" Then
                Dim scriptstring As String = "<SCRIPT language='javascript'>FnLinkUp('/UI_login.aspx')</SCRIPT>"
                RegisterStartupScript("Login", scriptstring)
                Exit Sub
            End If
            Dim dsGrdValue As New DataSet
            ' On postbacks while Session("flg") is 3, the grid gets the dataset cached under
            ' "GrdValue". The "QryValue" dataset below can replace this DataSource.
            If Page.IsPostBack = True And Session("flg") = 3 Then
                If Not (Session("GrdValue") Is Nothing) Then
                    dsGrdValue = CType(Session("GrdValue"), DataSet)
                    TTSFieldDtls.DataSource = dsGrdValue
                End If
            End If
            ' On first load the child-page check and screen-session setup run. On postbacks
            ' IsChildPage is read back from ViewState instead.
            If IsPostBack = False Then
                Call FnVerifyChildPage()
                Call FnInitScrSessions()
            Else
                IsChildPage = Me.ViewState("IsChildPage")
                If Not Session("QryValue") Is Nothing Then
                    dsGrdValue = CType(Session("QryValue"), DataSet)
                    ' The hidden-column setting comes from the HDN query-string value. The grid is
                    ' rebound only when the cached query dataset holds at least one table.
                    TTSFieldDtls.Hidden = Request.QueryString("HDN")
                    If dsGrdValue.Tables.Count > 0 Then
                        TTSFieldDtls.DataSource = dsGrdValue
                        TTSFieldDtls.ExternalDataBind()
                    End If
                End If
            End If
            ' The session id is stored as UNQID, and it is passed later as the first argument of
            ' the audit insert.
            Session("UNQID") = Session.SessionID
            TTSFieldDtls.IsSeletion = TTSelector.TTSelector.IsSelect.CheckSelect
            TTSFieldDtls.GetFnName = "FnTTSelRowClick"
            ' A screen type passed in through session is copied into ViewState and the hidden
            ' field, then blanked in session. Only one request picks it up, and later postbacks
            ' keep it through ViewState.
            If Session("evScrType") <> Nothing And Not Trim(Session("evScrType")) = "" Then
                Me.ViewState("ScrType") = Trim(Session("evScrType"))
                Session("evScrType") = ""
                HdnScrType.Value = Trim(Me.ViewState("ScrType"))
            End If

            GetEntColFrmStorage()
            ProcRefreshSessions()
            If Me.ViewState("OMTaskGroup") <> Nothing Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"), False)
            End If
            ' An operation tag whose first letter is V loads the field dataset from session. Any
            ' other tag initializes a new dataset and entity variables.
            If IsPostBack = False Then
                If Not Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    Call FnInitDataset()
                    Call procInitEntVar()
                Else
                    Call GetDsfldsFrmSession()
                End If
                Call ProcAsgnEntValues()
                ' The caption XML is built, values are applied to it through an XmlDocument, and
                ' the result is kept on objOMan and in ViewState together with the dsFlds schema.
                ' The postback branch below restores both from ViewState instead of rebuilding
                ' them.
                StrXmlCaption = FnXMLforCaption()
                Dim xmldoucptn As System.Xml.XmlDocument
                xmldoucptn = New System.Xml.XmlDocument
                xmldoucptn.LoadXml(StrXmlCaption)
                Call ProcAsgnValToCaptn(xmldoucptn)
                StrXmlCaption = xmldoucptn.InnerXml
                objOMan.ScrXmlCaption = StrXmlCaption
                Me.ViewState("StrXmlCaption") = StrXmlCaption
                StrDetXmlSchema = dsFlds.GetXmlSchema
                objOMan.ScrXmlSchema = StrDetXmlSchema
                Me.ViewState("StrDetXmlSchema") = StrDetXmlSchema
                objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "PageLoad")
                If Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    Call ProcViewPgOpenAction()
                End If
                ' A button flag left in session is acted on once and then removed. For BtnParent
                ' or BtnUp, the toolbar action and field dataset are read from session keys
                ' prefixed with the second hidden-field value, the task is run again, and the
                ' saved toolbar action is replayed if it is not empty.
                If Not Session("BtnTriggered") Is Nothing Then
                    If Session("BtnTriggered") = "btnGetIt" Then
                        Session.Remove("BtnTriggered")
                        FnGetItAction()
                    ElseIf Session("BtnTriggered") = "BtnParent" Or Session("BtnTriggered") = "BtnUp" Then
                        Session.Remove("BtnTriggered")
                        Session.Remove("PrntIDs")
                        FnChangeColValues("evOprtnTag", Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN"), False)
                        GetEntColFrmStorage()
                        GetDsfldsFrmSession()
                        Session("Dsflds") = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "Dsflds")
                        FnExecuteTask(False)
                        FnRetriveFromDs()
                        ToolTxt.Value = Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "PrntTlBarAXN")
                        If Not ToolTxt.Value = "" Then
                            FnToolbarActions(ToolTxt.Value, True)
                            ' After the toolbar action, dsFlds is taken from Session("Dsflds") and
                            ' that key is removed, so the copied dataset is used only once.
                            dsFlds = Session("Dsflds")
                            Session.Remove("Dsflds")
                            FnRetriveFromDs()
                        End If
                    End If
                End If
                If Not Left(FnRtnColValue("evOprtnTag"), 1) = "V" Then
                    ' Child pages show BtnParent and restore session variables. Other pages show
                    ' BtnClose and run the cancel action when ToolTxt is "Z" or empty.
                    If IsChildPage = True Then
                        BtnParent.Visible = True
                        FnInitDataset()
                        FnRetSessionVar()
                    Else
                        BtnClose.Visible = True
                        If ToolTxt.Value = "Z" Or ToolTxt.Value = "" Then
                            Call ProcCancelAction()
                        End If
                    End If
                    Dim intrtnval
                    intrtnval = FnPageInitFuncs()
                    ' Any result other than "-1" shows the message page for the operation letter
                    ' and leaves the Sub. The session assignments at the end are then skipped for
                    ' this request.
                    If intrtnval <> "-1" Then
                        Me.ViewState("IsFromPostBack") = "True"
                        FnShowMsgPage(Left(FnRtnColValue("evOprtnTag"), 1), False)
                        Exit Sub
                    Else
                        Call FnRetriveFromDs()
                    End If
                    Me.ViewState("DefaultOMTask") = Me.ViewState("OMTaskGroup")
                End If
                Dim strtxnapprl As String = "<SCRIPT language='javascript'>FnLoadTxnApprl();</SCRIPT>"
                RegisterStartupScript("TxnApprl", strtxnapprl)
            Else
                ' On postback the caption and schema come back from ViewState, and the entity
                ' columns and field dataset are reloaded.
                StrDetXmlSchema = Me.ViewState("StrDetXmlSchema")
                StrXmlCaption = Me.ViewState("StrXmlCaption")
                objOMan.ScrXmlCaption = StrXmlCaption
                objOMan.ScrXmlSchema = StrDetXmlSchema
                GetEntColFrmStorage()
                GetDsfldsFrmSession()
            End If
            ' On every request that reaches this point, the combo inputs are re-enabled, and the
            ' entity columns, field dataset and several hidden-field values are written back into
            ' session.
            TXTCboSel.ReadOnly = False
            TTFTXTCboSel.Disabled = False
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
            Session("OPERATIONID") = HdnOperationId.Value
            Session("PRIMARYKEY") = HDN_HDU_PK_ID.Value
            Session("BUSINESSDATE") = HdnBusinessDate.Value
            Session("BRANCHID") = HdnBranchId.Value
            Session("ACRONYM") = HDNQryVUAcronym.Value
        Catch ex As Exception
            ' Failures follow the same publish-and-redirect handling as Page_Init.
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

End Class
