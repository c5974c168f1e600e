#Region "Namespaces"

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports WELSAVO.AppLogic
Imports WELSAVO.ApplicationInterface
Imports WELSAVO.ExceptionMgmt
Imports WELSAVO.TTConstants
Imports WELSAVO.FrameWork
Imports WELSAVO.Web
Imports WELSAVO.SessionObjects
Imports WELSAVO.Security
Imports WELSAVO.Entities
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.Style
Imports WELNONOFRW
#End Region

Partial Public Class UL_QuerySelPage_View
    Inherits System.Web.UI.Page

#Region "Page Unload"

    ''' <summary>
    ''' Clears every page-level reference when the page unloads. If that fails, the exception is
    ''' published first, then turned into a message in the current language and stored in
    ''' Session("TTErrMsg"), and the user is sent to the shared error page.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

        Try
            objTdll = Nothing
            objUIFunctions = Nothing
            StrSeperator = Nothing
            objErr = Nothing
            strlang = Nothing
            dsXML = Nothing
            StrErrMsg = Nothing
            blnAllowOverride = Nothing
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
            blnHasChildPage = Nothing
            StrOpenPageName = Nothing
            StrAddPageName = Nothing
        Catch ex As Exception
            ' Publishing comes before the redirect, because Response.Redirect with its default
            ' arguments ends the response and nothing after it runs.
            FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try

    End Sub

#End Region

#Region "Initialising Entiry Variables"

    ''' <summary>
    ''' Builds ColnEntVar, the array of entity variables for this screen. Each slot is a Collection
    ''' holding two keyed items: "NAME" is the variable name and "INNERTEXT" is its value. Other
    ''' code finds a slot by comparing "NAME", so slot order does not matter, but each name should
    ''' appear only once. Most values come from Session; menu, screen and access rights come from
    ''' HdnPageQryStrVal.
    ''' </summary>
    Private Sub procInitEntVar()

        Try
            ' ReDim with bound 20 gives indices 0 through 20, one for each of the 21 blocks below.
            ' A new variable needs this bound raised, or the next assignment throws
            ' IndexOutOfRangeException.
            ReDim ColnEntVar(20)

            ColnEntVar(0) = New Collection
            ColnEntVar(0).Add(Session("evUsrId"), "INNERTEXT")
            ColnEntVar(0).Add("evUsrId", "NAME")

            ColnEntVar(1) = New Collection
            ColnEntVar(1).Add(Session("evJobRole"), "INNERTEXT")
            ColnEntVar(1).Add("evJobRole", "NAME")

            ColnEntVar(2) = New Collection
            ColnEntVar(2).Add(Session("evLogDt"), "INNERTEXT")
            ColnEntVar(2).Add("evLogDt", "NAME")

            ColnEntVar(3) = New Collection
            ColnEntVar(3).Add(Session("evLogTime"), "INNERTEXT")
            ColnEntVar(3).Add("evLogTime", "NAME")

            ColnEntVar(4) = New Collection
            ' Menu id, screen id and access rights are parts 1, 2 and 4 of the pipe-separated
            ' HdnPageQryStrVal, the same order ProcBtnUp writes.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")

            ColnEntVar(6) = New Collection
            ' The operation tag starts as "Z". GetEntColFrmStorage replaces it with the posted
            ' toolbar action whenever a saved collection is restored.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")

            ColnEntVar(7) = New Collection
            ' Record status, task name and the two OM values start empty and are set later by
            ' name, for example ProcCancelAction resets evTaskName.
            ColnEntVar(7).Add("", "INNERTEXT")
            ColnEntVar(7).Add("evRecStatus", "NAME")

            ColnEntVar(8) = New Collection
            ColnEntVar(8).Add("", "INNERTEXT")
            ColnEntVar(8).Add("evTaskName", "NAME")

            ColnEntVar(9) = New Collection
            ColnEntVar(9).Add(Session("evBrId"), "INNERTEXT")
            ColnEntVar(9).Add("evBrId", "NAME")

            ColnEntVar(10) = New Collection
            ColnEntVar(10).Add(Session("evBrName"), "INNERTEXT")
            ColnEntVar(10).Add("evBrName", "NAME")

            ColnEntVar(11) = New Collection
            ColnEntVar(11).Add(Session("evBusnsDt"), "INNERTEXT")
            ColnEntVar(11).Add("evBusnsDt", "NAME")

            ColnEntVar(12) = New Collection
            ColnEntVar(12).Add(Session("evBrCyId"), "INNERTEXT")
            ColnEntVar(12).Add("evBrCyId", "NAME")

            ColnEntVar(13) = New Collection
            ColnEntVar(13).Add(Session("evBrDefLangId"), "INNERTEXT")
            ColnEntVar(13).Add("evBrDefLangId", "NAME")

            ColnEntVar(14) = New Collection
            ColnEntVar(14).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 4), "INNERTEXT")
            ColnEntVar(14).Add("evAccessRights", "NAME")


            ColnEntVar(15) = New Collection
            ColnEntVar(15).Add(Session("evDateTime"), "INNERTEXT")
            ColnEntVar(15).Add("evDateTime", "NAME")

            ColnEntVar(16) = New Collection
            ColnEntVar(16).Add(Session("evUsrBrwLang"), "INNERTEXT")
            ColnEntVar(16).Add("evUsrBrwLang", "NAME")

            ColnEntVar(17) = New Collection
            ' The session id serves as the unique id, so it stays the same for every request in
            ' one browser session.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection
            ColnEntVar(18).Add("", "INNERTEXT")
            ColnEntVar(18).Add("evOMSplValue", "NAME")

            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSessionValue", "NAME")

            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(20).Add("evCmpName", "NAME")
        Catch ex As Exception
            Throw
        End Try


    End Sub

#End Region

#Region "Enable Querys Top"

    ''' <summary>
    ''' Moves the page to the parent ("up") menu entry. It asks ObjOmMgr for that entry and rewrites
    ''' HdnPageQryStrVal with the entry's four parts. It then registers a client script that calls
    ''' FnLinkUp with the target link. If no table or no row comes back, nothing changes and no
    ''' script is registered.
    ''' </summary>
    Private Sub ProcBtnUp()
        Try
            Dim ds As DataSet
            Dim strLink As String
            Dim drMnuDet As DataRow
            Dim strAlertScript As String
            ' The empty DataSet created here is replaced by the result on the next line.
            ds = New DataSet
            ' The first argument joins screen id, user id and the current time of day into one
            ' string, so it differs on each call. The others are menu id, user id and job role.
            ds = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))

            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                drMnuDet = ds.Tables(0).Rows(0)
                ' Rebuilt in the order menu|screen|path|rights, so later reads of positions 1 to 4
                ' in this request see the parent entry. Example: MId "M10", ScrId "S20", MenuPath
                ' "Home>Dep", AccessRights "AE" give "M10|S20|Home>Dep|AE".
                HdnPageQryStrVal.Value = FnChkDBNull(drMnuDet("MId"), "String").Trim() + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drMnuDet("ScrId"), "String").Trim() + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drMnuDet("MenuPath"), "String").Trim() + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(drMnuDet("AccessRights"), "String").Trim()

                Dim strForwardURL As String
                Dim strMnuType As String
                strForwardURL = FnChkDBNull(drMnuDet("link"), "String").Trim()
                strMnuType = FnChkDBNull(drMnuDet("MnuType"), "String").Trim()

                ' A menu type of "M" uses the link as it stands. Any other type gets the four
                ' parts appended as the ACR, MID, SCR and MPT parameters, the same names
                ' FnInitScrSessions reads back.
                If strMnuType = "M" Then
                    strLink = strForwardURL
                Else
                    ' With the example above this gives link?ACR=AE&MID=M10&SCR=S20&MPT=Home>Dep.
                    strLink = strForwardURL & "?ACR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) & "&MID=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) & "&SCR=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) & "&MPT=" & FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                drMnuDet = Nothing

                strAlertScript = "<SCRIPT language='javascript'>FnLinkUp('" + strLink + "')</SCRIPT>"
                ' The fixed key "UpMenu" allows only one such script per request; a later
                ' registration with the same key is ignored.
                RegisterStartupScript("UpMenu", strAlertScript)


            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Storage Functions"

    ''' <summary>
    ''' Saves ColnEntVar in Session under the screen id plus "EntColl", so the entity variables
    ''' carry over between postbacks. Because the key includes the screen id, each screen in one
    ''' session keeps its own copy. Example: screen "S20" uses "S20EntColl".
    ''' </summary>
    Private Sub AsgnEntColintoStorage()

        Try
            Dim strScrId As String
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(strScrId & "EntColl") Is Nothing Then
                Session.Add(strScrId & "EntColl", ColnEntVar)
            Else
                Session(strScrId & "EntColl") = ColnEntVar
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Restores the entity variables saved by AsgnEntColintoStorage, or builds new ones with
    ''' procInitEntVar when none are saved for this screen. Only the restored path copies the posted
    ''' toolbar action (ToolTxt) into evOprtnTag; a new set keeps "Z". HdnPageQryStrVal must already
    ''' hold the screen id, or the key becomes just "EntColl".
    ''' </summary>
    Private Sub GetEntColFrmStorage()

        Try
            Dim strScrId As String
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not Session(strScrId & "EntColl") Is Nothing Then
                ColnEntVar = Session(strScrId & "EntColl")

                ' Append is False, so the posted action replaces the old tag instead of being
                ' added to it.
                FnChangeColValues("evOprtnTag", ToolTxt.Value, False)

            Else
                procInitEntVar()
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Saves dsFlds the same way, under the screen id plus "Dsflds".
    ''' </summary>
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim strScrId As String
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Session(strScrId & "Dsflds") Is Nothing Then
                Session.Add(strScrId & "Dsflds", dsFlds)
            Else
                Session(strScrId & "Dsflds") = dsFlds
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' When nothing is saved for this screen, dsFlds keeps whatever value it already had.
    ''' </summary>
    Private Sub GetDsfldsFrmSession()
        Try
            Dim strScrId As String
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            If Not Session(strScrId & "Dsflds") Is Nothing Then
                dsFlds = Session(strScrId & "Dsflds")
            End If
        Catch ex As Exception
            Throw
        End Try


    End Sub

#End Region

#Region "Refresh Sessions"

    ''' <summary>
    ''' Chooses the language for later resource and message lookups. The user's browser language
    ''' wins when the session has one; otherwise the branch default is used. It also refreshes the
    ''' two date panels.
    ''' </summary>
    Private Sub ProcRefreshSessions()

        Try

            'To set the language in case of Change of Language

            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If

            tdBusDt.InnerText = Session("evBusnsDt")
            ' This is the server's calendar date. The business date above comes from the session
            ' and can differ from it.
            sbDatePnl.InnerText = Date.Now.Date


        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Assigning Values to Entity Variables"

    ''' <summary>
    ''' Fills the page header from HdnPageQryStrVal and Session. Example: bank "XBank" and branch
    ''' "Main" display as "XBank-Main", and user "U1" with role "TLR" as "U1[TLR]".
    ''' </summary>
    Private Sub ProcAsgnEntValues()

        Try
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)

            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"

            ' The query-view acronym is looked up by objOMan using the session's UNQID and the
            ' menu id just stored.
            HDNQryVUAcronym.Value = objOMan.Fn_OM_sFetchAcronym(Session("UNQID"), HdnMenuID.Value)


        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Save Action Buttons"

    ''' <summary>
    ''' Draft, approve, reject and confirm all follow this flow. FnSaveValues returns "-1" on
    ''' success. Any other result shows the message page for the current toolbar action and stops.
    ''' On success the data is reloaded, both clear flags are set for ProcClearAction to act on,
    ''' HdnErrMsgTxt is marked "-1", and the message page is shown with action "N" and AfterTbAction
    ''' True.
    ''' </summary>
    Private Sub ProcDraftAction()

        Try
            ' The result is an Object, so comparing it with "-1" happens at run time.
            Dim strSaveCheck As Object

            strSaveCheck = FnSaveValues()

            If strSaveCheck <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True

                Me.ViewState("ClrNonKeyFlds") = True
                HdnErrMsgTxt.Value = "-1"

                FnShowMsgPage("N", True)
                Exit Sub
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Get Data ActionButtons"

    ''' <summary>
    ''' Loads history through FnGetHistoryValues. On success both clear flags are False, so the
    ''' loaded values stay on screen. Non-key fields are shown with arguments (False, True) and the
    ''' buttons are enabled.
    ''' </summary>
    Private Sub ProcGetHistoryAction()
        Try
            Dim objRetVal As Object
            objRetVal = FnGetHistoryValues()
            If objRetVal <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(False, True)
                Me.FnEnableBtnCtls(True)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Like ProcGetHistoryAction, but loads the draft and shows non-key fields with (True, True).
    ''' </summary>
    Private Sub ProcGetDraftAction()
        Try
            Dim strDraftCheck As Object

            strDraftCheck = FnGetDraftValues()
            If strDraftCheck <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = False

                FnShowNonKeyFlds(True, True)
                Me.FnEnableBtnCtls(True)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Like the other loaders, but it also disables the key and sub-key controls and shows non-key
    ''' fields with (False, False).
    ''' </summary>
    Private Sub ProcGetUnauthorised()
        Try
            Dim strCheckAuth As Object
            strCheckAuth = FnGetUnauthorised()
            If strCheckAuth <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()

                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = False
                FnShowNonKeyFlds(False, False)
                FnEnableKeyCtls(False)
                FnEnableSubKeyCtls(False)
                Me.FnEnableBtnCtls(True)
            End If
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Approval Action Buttons"

    ''' <summary>
    ''' Approve uses FnSaveValues, the same routine as draft; only the flow around it is repeated.
    ''' </summary>
    Private Sub ProcApprovalAction()

        Try
            Dim strApproveCheck As Object


            strApproveCheck = FnSaveValues()

            If strApproveCheck <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True

                HdnErrMsgTxt.Value = "-1"

                FnShowMsgPage("N", True)


                Exit Sub
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Reject Action Buttons"

    ''' <summary>
    ''' Reject also goes through FnSaveValues, followed by the reload, clear flags and "N" message
    ''' used after saving.
    ''' </summary>
    Private Sub ProcRejectAction()

        Try
            Dim strRejectCheck As Object


            strRejectCheck = FnSaveValues()

            If strRejectCheck <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()

                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True

                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
                Exit Sub
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Confirm Action Buttons"

    ''' <summary>
    ''' Confirm also goes through FnSaveValues with the same success steps.
    ''' </summary>
    Private Sub ProcConfirmAction()

        Try
            Dim strConfirmCheck As Object


            strConfirmCheck = FnSaveValues()

            If strConfirmCheck <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()

                Me.ViewState("ClrKeyFlds") = True
                Me.ViewState("ClrNonKeyFlds") = True

                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
                Exit Sub
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Execute Action Buttons"

    ''' <summary>
    ''' Unlike the save actions, a successful execute does not reload from the dataset or change the
    ''' clear flags. It only marks HdnErrMsgTxt and shows the "N" message.
    ''' </summary>
    Private Sub ProcExecuteAction()

        Try
            Dim objExecuteCheck As Object

            objExecuteCheck = FnExecuteValues()

            If objExecuteCheck <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
                Exit Sub
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Delete Action Buttons"

    ''' <summary>
    ''' A successful delete reloads and shows the "N" message, but leaves the clear flags as earlier
    ''' actions set them.
    ''' </summary>
    Private Sub ProcDeleteAction()

        Try
            Dim strDeleteCheck As Object

            strDeleteCheck = FnDeleteValues()

            If strDeleteCheck <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()
                HdnErrMsgTxt.Value = "-1"
                FnShowMsgPage("N", True)
                Exit Sub
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Cancel Action Buttons"

    ''' <summary>
    ''' Resets the screen. Parent-form controls are cleared only when this is not a child page. Both
    ''' clear flags are set and the pending focus target is dropped. The parent toolbar action saved
    ''' for this screen is removed from Session. The default OM task group is restored and its
    ''' script registered again. The task name is emptied, and the controls and dataset are cleared.
    ''' </summary>
    Private Sub ProcCancelAction()

        Try
            If Not IsChildPage Then
                FnClearParentFrmCtls()
                FnClearParentFrmKeyCtls()
            End If

            Me.ViewState("ClrKeyFlds") = True
            Me.ViewState("ClrNonKeyFlds") = True
            Me.ViewState("FocusToCtrl") = Nothing

            Session(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "PrntTlBarAXN") = Nothing

            Me.ViewState("OMTaskGroup") = Me.ViewState("DefaultOMTask")
            ' Comparing with Nothing treats a missing and an empty task group alike, so either one
            ' skips the registration.
            If (Me.ViewState("OMTaskGroup") <> Nothing) Then
                ProcRegStartOMTask(Me.ViewState("OMTaskGroup"), True)
            End If
            FnChangeColValues("evTaskName", "", False)

            FnClearCtls()
            FnClearDataset()
            FnClearKeyCtls()
            FnShowNonKeyFlds(False, True)

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "ClearAction"
    ''' <summary>
    ''' Applies the clear flags that earlier action handlers left in ViewState. Key and non-key
    ''' controls are cleared separately, together with the matching parent-form controls unless this
    ''' is a child page. Focus moves to a first control only when no "focus" script has been
    ''' registered yet in this request, the key SetFocus uses, so an earlier focus request is kept.
    ''' </summary>
    Private Sub ProcClearAction()

        Try


            If Me.ViewState("ClrKeyFlds") = True Then
                FnClearKeyCtls()
                If Not IsChildPage Then
                    FnClearParentFrmKeyCtls()
                End If
                If Not IsStartupScriptRegistered("focus") Then FnFocusToFirstKCtl()
            End If


            If Me.ViewState("ClrNonKeyFlds") = True Then
                FnClearCtls()
                If Not IsChildPage Then
                    FnClearParentFrmCtls()
                End If
                If Not IsStartupScriptRegistered("focus") Then FnFocusToFirstCtl()
            End If

            ' The dataset is cleared whatever the flags are.
            FnClearDataset()
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Edit Action Buttons"

    ''' <summary>
    ''' Loads the record through FnRetValues. On success the fields stay on screen (both flags
    ''' False) and non-key fields are shown with (True, True).
    ''' </summary>
    Private Sub ProcEditAction()

        Try
            Dim strEditCheck As Object

            strEditCheck = FnRetValues()
            If strEditCheck <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                FnRetriveFromDs()

                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = False

                FnShowNonKeyFlds(True, True)
                Me.FnEnableBtnCtls(True)
                Exit Sub
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Add Action Buttons"

    ''' <summary>
    ''' Also uses FnRetValues. On success the non-key controls, and the parent-form controls on a
    ''' non-child page, are cleared before FnRetriveFromDs fills them again. Only the non-key clear
    ''' flag is set True.
    ''' </summary>
    Private Sub ProcAddAction()
        Try

            Dim strAddCheck As Object

            strAddCheck = FnRetValues()

            If strAddCheck <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim(), False)
                Exit Sub
            Else
                If Not IsChildPage Then
                    FnClearParentFrmCtls()
                End If
                FnClearCtls()
                FnRetriveFromDs()
                Me.ViewState("ClrKeyFlds") = False
                Me.ViewState("ClrNonKeyFlds") = True
                FnShowNonKeyFlds(True, True)
                Me.FnEnableBtnCtls(True)
                Exit Sub
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Main Page Open"

    ''' <summary>
    ''' Opens the main query page by filling the query view through FnFillQryVw.
    ''' </summary>
    Private Sub ProcMainPgOpenAction()
        Dim strMenuId As String
        Dim strScrId As String
        Dim strMPT As String
        Dim strAccessRights As String
        Dim objRetVal As Object
        Try
            strMenuId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            strScrId = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            strMPT = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            strAccessRights = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            FnFillQryVw()

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "View Page Open"
    ''' <summary>
    ''' Opens the record read-only. The toolbar action is forced to "V" and the client toolbar
    ''' rebuilt, then the data is reloaded. Controls and sub-controls are disabled while the buttons
    ''' stay enabled.
    ''' </summary>
    Private Sub ProcViewPgOpenAction()

        Try

            ToolTxt.Value = "V"
            FnChangeToPreTBAction()
            FnRetriveFromDs()
            Me.ViewState("ClrKeyFlds") = False
            Me.ViewState("ClrNonKeyFlds") = False
            FnShowNonKeyFlds(True, False)
            FnEnableCtls(False)
            FnEnableSubCtls(False)

            FnEnableBtnCtls(True)
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "FnChangeToPreTBAction"
    ''' <summary>
    ''' Rebuilds the client toolbar for the screen type. ViewState("ScrType") wins when it is set;
    ''' otherwise the type is "Y" if the page has a child page and "N" if not. The type is copied to
    ''' HdnScrType for client use. Example: no ScrType and a child page give the script
    ''' objTB.Build('Y');objTB.fnChangeTBBtn('Y');.
    ''' </summary>
    Private Sub FnChangeToPreTBAction()

        Try
            Dim strStartupScript As String
            Dim strScrType As String

            If Me.ViewState("ScrType") <> Nothing Then
                strScrType = Me.ViewState("ScrType")
            Else
                If blnHasChildPage Then
                    strScrType = "Y"
                Else
                    strScrType = "N"
                End If
            End If
            HdnScrType.Value = Trim(strScrType)

            strStartupScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(strScrType) & "');objTB.fnChangeTBBtn('" & Trim(strScrType) & "');" & "</SCRIPT>"

            RegisterStartupScript("ChangeToPreTBAction", strStartupScript)
        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region

#Region " Set Focus "

    ''' <summary>
    ''' Focuses a control by its client id in the browser. It registers under the key "focus", which
    ''' ProcClearAction checks so it does not replace a focus request already made.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As String)

        Try
            Dim strScript As String
            strScript = "<SCRIPT language='javascript'>document.getElementById('" + ctrl + "').focus() </SCRIPT>"
            RegisterStartupScript("focus", strScript)
        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region " Registering JS to execute the method which starts OM Task "

    ''' <summary>
    ''' strTaskGroup is itself script text and is only wrapped in script tags. Separate keys let the
    ''' default task ("DefaultOMTask") and another task ("OMTask") both run in one request. A second
    ''' call with the same key in that request is ignored.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)

        Try
            Dim strStartupScript As String

            strStartupScript = "<SCRIPT language='javascript'>" + strTaskGroup + "</SCRIPT>"
            If Not IsFromPB Then
                RegisterStartupScript("OMTask", strStartupScript)
            Else
                RegisterStartupScript("DefaultOMTask", strStartupScript)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region


End Class
