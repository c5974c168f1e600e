Partial Public Class UL_QuerySelPage_View
    Inherits System.Web.UI.Page


#Region "Private Procedures & Functions"

    ''' <summary>
    ''' Blanks the seven control-task columns of every row in TBLOMTASK but keeps the rows
    ''' themselves. A table with zero rows is left as it is. FnClearDataset calls this after it has
    ''' made sure at least one row exists. A missing table or column raises an exception, which is
    ''' rethrown unchanged.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim FrmVar As Integer
            For FrmVar = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                With dsFlds.Tables("TBLOMTASK").Rows(FrmVar)
                    .Item("CTLID") = ""
                    .Item("ENABLE") = ""
                    .Item("VISIBLE") = ""
                    .Item("READONLY") = ""
                    .Item("ROWHIDE") = ""
                    .Item("CLEARCTL") = ""
                    .Item("FOCUSTOCTRL") = ""
                End With
            Next

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Matches each DataView row to a caption entry in xmlDoc. The row's Name, with its prefix
    ''' removed, is looked up as a PageCtlName, and the row's Value replaces the text of the first
    ''' PageCtlCaption in the same Table element. Rows without a matching name, or whose Table has
    ''' no PageCtlCaption, are skipped without error. Because xmlDoc is changed in place, later
    ''' reads of the same document see the new captions.
    ''' </summary>
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As System.Xml.XmlDocument, ByVal DView As DataView)
        Try
            Dim FrmCntrlVar As Integer
            Dim PName As String = "LS09"
            Dim XMLXP As String
            Dim XCaptnNode As System.Xml.XmlNode
            Dim XMLCapNodeColl As System.Xml.XmlNodeList

            For FrmCntrlVar = 0 To DView.Count - 1
                ' Mid is 1-based, so starting at PName.Length + 2 = 6 skips the four characters of
                ' "LS09" and the separator after them. For example, a Name of "LS09_CboSel" gives
                ' "CboSel", which is then used inside the XPath predicate.
                XMLXP = "DETAIL/Table[PageCtlName='" & Mid(DView(FrmCntrlVar)("Name"), PName.Length + 2) & "']/PageCtlName"
                XCaptnNode = xmlDoc.SelectSingleNode(XMLXP)
                If Not IsNothing(XCaptnNode) Then
                    ' Moves up to the parent Table element, so the caption is found as a sibling
                    ' of the matched PageCtlName rather than underneath it.
                    XMLCapNodeColl = XCaptnNode.ParentNode.SelectNodes("PageCtlCaption")
                    If XMLCapNodeColl.Count > 0 Then
                        XMLCapNodeColl.Item(0).InnerText = DView(FrmCntrlVar)("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Sets the page title literal and the query-selector label. The resource key is built from the
    ''' first |-separated field of HdnPageQryStrVal (the slot FnGetIt fills with the menu id) plus a
    ''' control suffix, such as "&lt;id&gt;_PGCaption". FnAsgnCaptn receives the XML document, a
    ''' fallback caption, the control name and the resource text, and its return value becomes the
    ''' label text.
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As System.Xml.XmlDocument)
        Try
            Dim EventScreenID As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Query List", "PGCaption", objTdll.FNReadResource(EventScreenID & "_PGCaption", strlang, "CAPTION"))
            LTXTCboSel.Text = FnAsgnCaptn(xmlDoc, "Select Query", "CboSel", objTdll.FNReadResource(EventScreenID & "_CboSel", strlang, "CAPTION"))
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds a string column named ItmName to the first table and writes ItmVal into that column on
    ''' every row. If ItmVal is empty, the new column stays DBNull in every row. If a column with
    ''' that name already exists, Columns.Add throws and the exception is rethrown, so each name can
    ''' be added only once per dataset.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            For CtlRowCnt As Integer = 0 To DSet.Tables(0).Rows.Count - 1
                If (ItmVal <> "") Then
                    DSet.Tables(0).Rows(CtlRowCnt).Item(ItmName) = ItmVal.ToString
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Handles the Get Draft ("G"), History ("H") and Get Unauthorised ("U") toolbar actions. The
    ''' action letter is read from ToolTxt, not from the Action argument. Each branch follows the
    ''' same steps: it may write an audit record, then sets evOprtnTag to the action letter and
    ''' calls AsgnEntColintoStorage and AsgnDsfldsintoSession. What happens next depends on whether
    ''' the page was in view mode. Any other ToolTxt value does nothing.
    ''' </summary>
    Private Function FnGHUToolBarAction(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ' Reads the four fields packed by FnGetIt: menu id, screen id, menu path and access
            ' rights. They are sent on as MID, SCR, MPT and ACR. A missing field comes back as "".
            Dim StrMnuId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Dim StrScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            Dim StrScrType As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            Dim StrAcr As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            If ToolTxt.Value.Trim = "G" Then
                ' When blnFrmShowMsg is True, the audit insert is skipped. Otherwise one
                ' "GetDraft" record is written with the session's unique id, the user id, the menu
                ' id and today's date in Global_asax.DateFormat.
                If Not blnFrmShowMsg Then 'Audit Trial
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetDraft")
                End If
                ' In view mode ("V") the draft action is not run on this page. Instead, the letter
                ' is stored in Session under "<screenId>CALLED", and the browser is redirected to
                ' StrAddPageName with the same four values, plus CHILD=YES on a child page.
                ' Passing False to Redirect does not end the response, so the method still returns
                ' normally after the redirect is issued.
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrScrId & "CALLED", "G")
                    FnChangeColValues("evOprtnTag", "G")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrScrType, False)
                    End If
                Else
                    ' Outside view mode, the tag is switched to "G" before ProcGetDraftAction is
                    ' called. The entity collection and dataset are handed to the storage routines
                    ' only after that action has run.
                    FnChangeColValues("evOprtnTag", "G")
                    ProcGetDraftAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf ToolTxt.Value.Trim = "H" Then
                If Not blnFrmShowMsg Then 'Audit Trial
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "History")
                End If
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrScrId & "CALLED", "H")
                    FnChangeColValues("evOprtnTag", "H")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrScrType, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "H")
                    ProcGetHistoryAction()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            ElseIf ToolTxt.Value.Trim = "U" Then
                If Not blnFrmShowMsg Then 'Audit Trial
                    objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "GetUnauthorised")
                End If
                If FnRtnColValue("evOprtnTag") = "V" Then
                    Session.Add(StrScrId & "CALLED", "U")
                    FnChangeColValues("evOprtnTag", "U")
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                    If IsChildPage Then
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrScrType & "&CHILD=YES", False)
                    Else
                        Response.Redirect(StrAddPageName & "?ACR=" & StrAcr & "&MID=" & StrMnuId & "&SCR=" & StrScrId & "&MPT=" & StrScrType, False)
                    End If
                Else
                    FnChangeColValues("evOprtnTag", "U")
                    ProcGetUnauthorised()
                    AsgnEntColintoStorage()
                    AsgnDsfldsintoSession()
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Jumps to another screen by code. The upper-cased txtGetIt form value is resolved by
    ''' FnGetItCommon, along with the current screen id and the user's id and job role. Only when
    ''' HasValues is -1 (VB's True) does the page retarget itself: it rewrites the hidden
    ''' query-string value and the session keys for the new screen, then navigates. Any other result
    ''' leaves the page unchanged.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrGetItVal As String = (Request.Form("txtGetIt")).ToUpper
            Dim colResult As New Microsoft.VisualBasic.Collection
            colResult = objUIFunctions.FnGetItCommon(StrGetItVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If colResult("HasValues") = -1 Then
                ' Rebuilds the hidden value in the order FnRetPageHdnVal reads it back: field 1
                ' menu id, 2 screen id, 3 menu path, 4 access rights.
                HdnPageQryStrVal.Value = colResult("MnuId") + "|"
                HdnPageQryStrVal.Value += colResult("ScreenId") + "|"
                HdnPageQryStrVal.Value += colResult("MenuPath") + "|"
                HdnPageQryStrVal.Value += colResult("AccessRights")
                ' For the target screen, "<ScreenId>CALLED" holds the acronym, screen type, mode
                ' and key fields joined by StrSeperator. The same key holds a single action letter
                ' when FnGHUToolBarAction sets it.
                Session(colResult("ScreenId") & "CALLED") = colResult("ScrAcronym") + StrSeperator
                Session(colResult("ScreenId") & "CALLED") += colResult("ScrType") + StrSeperator
                Session(colResult("ScreenId") & "CALLED") += colResult("Mode") + StrSeperator
                Session(colResult("ScreenId") & "CALLED") += colResult("KeyFields")
                Session(colResult("ScreenId") & "PrntTlBarAXN") = colResult("Mode")
                ' Only SplitLength above 1 with screen type "EV" differs from the rest. In that
                ' case the PageType text is emitted unchanged as the "OpenNewWindow" startup
                ' script instead of being used as a redirect target. Every other combination
                ' redirects to PageType.
                If colResult("SplitLength") > 1 Then
                    If colResult("ScrType") = "E" Then
                        Response.Redirect(colResult("PageType"), False)
                    ElseIf colResult("ScrType") = "EV" Then
                        Session("evScrType") = "EV"
                        RegisterStartupScript("OpenNewWindow", colResult("PageType"))
                    Else
                        Response.Redirect(colResult("PageType"), False)
                    End If
                Else
                    Response.Redirect(colResult("PageType"), False)
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Updates every ColnEntVar entry whose NAME equals ItemName; there is no early exit, unlike
    ''' FnRtnColValue. A Collection item cannot be reassigned, so INNERTEXT is removed and added
    ''' again under the same key. With Append, the new text is concatenated onto the old one: "AB"
    ''' plus "C" gives "ABC". A name with no match changes nothing.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim CtrlEvntVar As Integer
            Dim TmpInnerText As Object
            ' ColnEntVar is a zero-based array whose elements are Collections keyed "NAME" and
            ' "INNERTEXT". UBound makes the loop cover the last element as well.
            For CtrlEvntVar = 0 To UBound(ColnEntVar)
                If ColnEntVar(CtrlEvntVar)("NAME") = ItemName Then
                    TmpInnerText = ColnEntVar(CtrlEvntVar)("INNERTEXT")
                    ColnEntVar(CtrlEvntVar).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(CtrlEvntVar).Add(TmpInnerText + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(CtrlEvntVar).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the INNERTEXT of the first entry whose NAME matches, or "" when none does.
    ''' FnGHUToolBarAction uses it to test evOprtnTag for "V", and FnExecuteTask uses it to read
    ''' evTaskName.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Dim CtrlEvntVar As Integer
        Try
            FnRtnColValue = ""
            For CtrlEvntVar = 0 To UBound(ColnEntVar)
                If ColnEntVar(CtrlEvntVar)("NAME") = ItemName Then
                    FnRtnColValue = ColnEntVar(CtrlEvntVar)("INNERTEXT")
                    Exit Function
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses StrXML, takes the root ERRMSG element and returns True if it has at least one child
    ''' element named MsgType; otherwise it returns the default False. XPath names are
    ''' case-sensitive, so callers upper-case both the XML and the name to make the match ignore
    ''' case. A document without a root ERRMSG makes SelectNodes throw, and the exception is
    ''' rethrown.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Try
            Dim xmlDoc As New System.Xml.XmlDocument
            Dim xeActions As System.Xml.XmlNode
            Dim NdCount As Integer
            xmlDoc.LoadXml(StrXML)
            xeActions = xmlDoc.SelectSingleNode("ERRMSG")
            NdCount = xeActions.SelectNodes(MsgType).Count
            If (NdCount > 0) Then
                FnIsMsgTypeExist = True
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies BTNTYPE, DEFFOCUS and DEFEVENT from ERRMSG/MSGBOXSET into the three ByRef arguments.
    ''' FnShowMsgPage calls it only after it has found MSGBOXSET. A missing child element leaves
    ''' Item returning Nothing, so reading InnerText throws.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim xeMsgBoxSet As System.Xml.XmlElement
            xeMsgBoxSet = XDoc.SelectSingleNode("ERRMSG").Item("MSGBOXSET")
            StrBtnType = xeMsgBoxSet.Item("BTNTYPE").InnerText
            StrDefFocus = xeMsgBoxSet.Item("DEFFOCUS").InnerText
            StrDefEvent = xeMsgBoxSet.Item("DEFEVENT").InnerText
            xeMsgBoxSet = Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the client script that displays StrRtnErrMsg through FnDispMsg and registers it as a
    ''' startup script. Button type, focus and default event come from MSGBOXSET when the message
    ''' provides one, and otherwise from the action letter. Extra toolbar calls are appended when
    ''' the message contains Process or Validations entries. The message is kept in ViewState for
    ''' later postbacks.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Dim BtnType As String = Nothing
        Dim DefFocus As String = Nothing
        Dim DefEvent As String = Nothing
        Try
            Dim StrScrType As String
            Dim xmlDoc As New System.Xml.XmlDocument
            xmlDoc.LoadXml(StrRtnErrMsg)
            Dim xeActions As System.Xml.XmlNode
            xeActions = xmlDoc.SelectSingleNode("ERRMSG")
            Dim StrMsg As String
            If xeActions.SelectNodes("MSGBOXSET").Count > 0 Then
                Call FnMsgBoxSettings(xmlDoc, BtnType, DefFocus, DefEvent)
            Else
                ' The listed D, F, V, R, M, N, PB, E, H, G, U and Z actions all get a single OK
                ' button. "C" and "A" get a yes/no box, with focus on yes and no as the default
                ' event, but only when the message contains BRExceptions. An action letter not
                ' listed leaves all three values Nothing, and they join the script as empty
                ' strings.
                Select Case Action
                    Case "D", "F", "V"
                        BtnType = "ok"
                        DefFocus = "ok"
                        DefEvent = "ok"
                    Case "R", "M", "N"
                        BtnType = "ok"
                        DefFocus = "ok"
                        DefEvent = "ok"
                    Case "PB", "E", "H", "G", "U", "Z"
                        BtnType = "ok"
                        DefFocus = "ok"
                        DefEvent = "ok"
                    Case "C", "A"
                        If FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("BRExceptions")) Then
                            BtnType = "yesno"
                            DefFocus = "yes"
                            DefEvent = "no"
                        Else
                            BtnType = "ok"
                            DefFocus = "ok"
                            DefEvent = "ok"
                        End If
                End Select
            End If
            ' Escaping order matters here. Backslashes are doubled first, so the backslashes added
            ' afterwards for quotes and line breaks are not doubled again. For example, it's
            ' becomes it\'s and a CR LF pair becomes \r\n, keeping the text a valid single-quoted
            ' JavaScript literal.
            StrMsg = "<SCRIPT language='javascript'>" & _
                          "FnDispMsg('" & Replace(Replace(Replace(Replace(StrRtnErrMsg, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "','','','" & BtnType & "', 'Alert',true,'" & DefFocus & "','" & DefEvent & "');"
            ' When AfterTbAction is True and the message has a Process entry, FnAfterTBaction is
            ' called. Otherwise, a Validations entry restores ToolTxt to the action saved in
            ' PreTBAction and rebuilds the toolbar. The branches are exclusive, so Process wins
            ' when both kinds are present.
            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                ' A screen type already held in ViewState wins. Without one, the type is "Y" when
                ' the page has a child page and "N" otherwise. The result is also copied into
                ' HdnScrType.
                If ViewState("ScrType") <> Nothing Then
                    StrScrType = ViewState("ScrType")
                Else
                    If blnHasChildPage Then
                        StrScrType = "Y"
                    Else
                        StrScrType = "N"
                    End If
                End If
                HdnScrType.Value = Trim(StrScrType)
                StrMsg = StrMsg + _
                        "FnAfterTBaction('" & Trim(StrScrType) & "');"
            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = ViewState("PreTBAction")
                If ViewState("ScrType") <> Nothing Then
                    StrScrType = ViewState("ScrType")
                Else
                    If blnHasChildPage Then
                        StrScrType = "Y"
                    Else
                        StrScrType = "N"
                    End If
                End If
                HdnScrType.Value = Trim(StrScrType)
                StrMsg = StrMsg + _
                            "objTB.Build('" & Trim(StrScrType) & "');" & _
                            "objTB.fnChangeTBBtn('" & Trim(StrScrType) & "');"
            End If
            StrMsg = StrMsg + _
                    "</SCRIPT>"
            ' Registered under the key "ErrorMsg". A second registration with the same key in the
            ' same request is ignored, so only the first message of a request reaches the browser.
            RegisterStartupScript("ErrorMsg", StrMsg)
            ViewState("StrRtnErrMsg") = StrRtnErrMsg
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Splits Value on "|" and returns the field at the given 1-based position, or "" when there
    ''' are fewer fields. With "M1|S1|P|R", position 2 gives "S1" and position 5 gives "". Split
    ''' replaces the declared four-element array entirely, so that declared size never limits the
    ''' count.
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrHdnVal(4) As String
            StrHdnVal = Split(Value, "|")
            If StrHdnVal.Length >= ForMenuOrScreenOrPathOrRights Then
                Return StrHdnVal(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the per-session table name "QRYP_" plus the session's UNQID and returns whatever
    ''' objUIFunctions.FnGetUnAuthorizedId gives for that table, the screen id and the key fields.
    ''' </summary>
    Private Function FnGetUnAuthorizedId(ByVal ScrId As String, ByVal KeyFields As String)
        Try
            Dim StrTFrom(2) As String
            Dim StrTblName As String

            StrTblName = "QRYP_" & Session("UNQID")
            StrTFrom = objUIFunctions.FnGetUnAuthorizedId(StrTblName, ScrId, KeyFields)
            Return StrTFrom
        Catch
            Throw
        End Try
    End Function

#End Region

End Class
