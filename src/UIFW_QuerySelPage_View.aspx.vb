' Dispatches a one-letter toolbar action code by writing an audit row and then either handing the
' action off to another page or running the matching Proc handler on this page. The page's current
' mode is the "evOprtnTag" column, which FnRtnColValue reads and FnChangeColValues writes. A tag
' of "V" makes most actions redirect to the add page, leaving the action letter in Session under
' the screen id plus "CALLED". Otherwise the local handler runs. The hidden field HdnPageQryStrVal
' supplies the menu, screen, main page and action ids that are carried into every redirect query
' string. At the end of the method, entity columns and dataset fields are copied into storage and
' session so the next request can see them.
Imports System.Web.UI
Imports WELNONOFRW.FRW
Imports THEMEPROCBSRULES.RULES
Imports THEMEPROCBSENTITES.ENTITES
Imports System.Web

Partial Public Class UL_QuerySelPage_View
    Inherits System.Web.UI.Page




    ''' <summary>
    ''' Action is the toolbar letter. Each case writes its audit row only when blnFrmShowMsg is
    ''' False, so passing True runs the same branch with no audit entry. Codes with no Case fall
    ''' through to the storage copy at the end and change nothing else.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)

        Try

            If blnFrmShowMsg = False And Right(FnRtnColValue("evOprtnTag"), 1) = Action Then
            End If

            ' This captures the last character of the tag before any case rewrites it. Only the
            ' "E" branch reads it back, to restore the mode after executing. For example, a tag of
            ' "N" stores "N" here.
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)

            ' Values 1 to 4 from the hidden field feed the redirect URLs as MID, SCR, MPT and ACR.
            ' Value 1 is also passed again straight to each audit call.
            Dim strMenuId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim strscreenID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim strMainpage As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim strActionId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            Select Case Action

                ' Draft. In view mode it hands off like the other actions. Otherwise it sets the
                ' tag with True as the third argument, as only "F" and "C" do here, and then runs
                ' ProcDraftAction.
                Case "F"
                    If blnFrmShowMsg = False Then
                        ' The audit arguments are the session UNQID, the literal "Screen", the
                        ' user id, the menu id, today's date formatted with
                        ' Global_asax.DateFormat, and a label per action. The labels are F Draft,
                        ' V View, D Delete, N Add, M Modify, Z Cancel, C Confirm, A Approval, R
                        ' Reject, L Clear, P Print, H History, G GetDraft, U GetUnauthorised and E
                        ' Execute.
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Draft")
                    End If
                    ' This is the view-mode handoff pattern that most cases repeat. It records the
                    ' action letter for the screen, switches the tag to the action, and copies
                    ' entity and dataset state before redirecting. The copy must happen first,
                    ' because the target page gets only ids in its query string. Child pages add
                    ' CHILD=YES to the URL.
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        ' HttpSessionState.Add replaces an existing item with the same key, so
                        ' repeated clicks leave only the latest letter.
                        Session.Add(strscreenID & "CALLED", "F")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            ' Passing False to Redirect does not end the response. The method
                            ' therefore goes on past End Select and runs the storage copy again.
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If

                    Else
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcDraftAction()
                    End If

                ' View has no mode check. It always sets the tag to "V" and reopens the main page
                ' through ProcMainPgOpenAction.
                Case "V"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "View")
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)
                    ProcMainPgOpenAction()
                ' Delete follows the handoff pattern in view mode. Otherwise it runs
                ' ProcDeleteAction with the tag set to "D".
                Case "D"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Delete")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "D")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcDeleteAction()
                    End If

                ' Add follows the same pattern, with ProcAddAction as the local handler.
                Case "N"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Add")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "N")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcAddAction()
                    End If
                ' Modify follows the same pattern, with ProcEditAction as the local handler.
                Case "M"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Modify")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "M")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If

                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcEditAction()
                    End If
                ' Cancel differs from the other cases because both branches record "Z" and copy
                ' state before redirecting. In view mode a non-child page is sent to the add page.
                ' In any other mode it is sent to the open page.
                Case "Z"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Cancel")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = False Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                            ' Exiting here skips the final storage copy, which already ran just
                            ' above.
                            Exit Function
                        End If
                    Else
                        ' Outside view mode the cancel is still handed off, but to StrOpenPageName
                        ' rather than the add page.
                        Session.Add(strscreenID & "CALLED", "Z")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = False Then
                            Response.Redirect(StrOpenPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                            Exit Function
                        End If
                    End If
                    ' A child page is never redirected on cancel. It runs ProcBtnUp instead and
                    ' sets Session("BtnTriggered") to "BtnUp", then exits, so the final storage
                    ' copy does not run for it.
                    If IsChildPage = True Then

                        ProcBtnUp()
                        Session("BtnTriggered") = "BtnUp"
                        Exit Function
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)
                    ProcCancelAction()
                ' Confirm passes True to FnChangeColValues outside view mode, as Draft does,
                ' before running ProcConfirmAction.
                Case "C"

                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Confirm")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "C")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If

                    Else
                        FnChangeColValues("evOprtnTag", Action, True)
                        ProcConfirmAction()
                    End If

                ' Approval uses the handoff pattern in view mode and ProcApprovalAction otherwise.
                Case "A"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Approval")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "A")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcApprovalAction()
                    End If

                ' Reject uses the handoff pattern in view mode and ProcRejectAction otherwise.
                Case "R"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Reject")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "R")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()

                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcRejectAction()
                    End If
                ' Clear uses the handoff pattern in view mode.
                Case "L"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "L")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If
                    Else

                        ' Unlike the sibling cases, this branch calls ProcClearAction without
                        ' changing the tag, so the page keeps its previous mode.
                        ProcClearAction()
                    End If


                ' Print only writes the audit row and sets the tag to "P". It has no handler or
                ' redirect here, so only the final storage copy follows.
                Case "P"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action, False)

                ' History uses the handoff pattern in view mode and ProcGetHistoryAction
                ' otherwise.
                Case "H"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "H")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetHistoryAction()
                    End If
                ' GetDraft uses the handoff pattern in view mode and ProcGetDraftAction otherwise.
                Case "G"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "G")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If


                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetDraftAction()
                    End If

                ' GetUnauthorised uses the handoff pattern in view mode and ProcGetUnauthorised
                ' otherwise.
                Case "U"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "U")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcGetUnauthorised()
                    End If

                ' Execute uses the handoff pattern in view mode. Otherwise the tag is "E" only
                ' while ProcExecuteAction runs.
                Case "E"
                    If blnFrmShowMsg = False Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    If FnRtnColValue("evOprtnTag") = "V" Then
                        Session.Add(strscreenID & "CALLED", "E")
                        FnChangeColValues("evOprtnTag", Action, False)
                        AsgnEntColintoStorage()
                        AsgnDsfldsintoSession()
                        If IsChildPage = True Then
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage & "&CHILD=YES", False)
                        Else
                            Response.Redirect(StrAddPageName & "?ACR=" & strActionId & "&MID=" & strMenuId & "&SCR=" & strscreenID & "&MPT=" & strMainpage, False)
                        End If
                    Else
                        FnChangeColValues("evOprtnTag", Action, False)
                        ProcExecuteAction()
                        ' This puts back the mode captured at the top of the method. For example,
                        ' a tag of "N" becomes "E" for the call and then "N" again, so Execute
                        ' does not leave the page in the "E" mode.
                        FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"), False)
                    End If
            End Select

            ' This copy runs for every path that does not exit early, including the redirect
            ' branches, because their redirects do not stop execution. Those branches therefore
            ' copy twice, and the second copy reflects any changes the local handlers made.
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try


    End Function

End Class
