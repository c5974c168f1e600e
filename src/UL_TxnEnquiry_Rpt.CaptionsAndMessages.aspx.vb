Imports System.Xml
Imports System.Xml.XPath
Imports System.DirectoryServices
Imports System.Security.Principal
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Web.HttpServerUtility
Imports System.Web.HttpRequest
Imports System.Security.Cryptography
Imports Microsoft.Security.Application

Partial Class UL_TxnEnquiry_Rpt
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Sets each label's caption through FnAsgnCaptn. Each call passes the XML document, the
    ''' English default text, a short field key, and the resource text found under the screen id
    ''' plus "_" plus the key in the current language. The screen id here is part 1 of
    ''' HdnPageQryStrVal, which FnInitScrSessions fills from MID. Example: part 1 "R05" gives the
    ''' resource key "R05_TranId".
    ''' </summary>
    Private Sub ProcAsgnValToCaptn(ByRef xmlDoc As System.Xml.XmlDocument)
        Try

            Dim StrScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)


            LTXTPGCaption.Text = FnAsgnCaptn(xmlDoc, "Transaction Enquiry", "PGCaption", objTdll.FNReadResource(StrScrId & "_PGCaption", strlang, "CAPTION"))
            LCHKTdyTxn.Text = FnAsgnCaptn(xmlDoc, "Todays Transaction", "TdyTxn", objTdll.FNReadResource(StrScrId & "_TdyTxn", strlang, "CAPTION"))
            LTXTTranId.Text = FnAsgnCaptn(xmlDoc, "Transaction Id", "TranId", objTdll.FNReadResource(StrScrId & "_TranId", strlang, "CAPTION"))
            LTXTBrId.Text = FnAsgnCaptn(xmlDoc, "Branch Id", "BrId", objTdll.FNReadResource(StrScrId & "_BrId", strlang, "CAPTION"))
            LTXTPrdId.Text = FnAsgnCaptn(xmlDoc, "Product Id", "PrdId", objTdll.FNReadResource(StrScrId & "_PrdId", strlang, "CAPTION"))
            LTXTAcctId.Text = FnAsgnCaptn(xmlDoc, "Account Id", "AcctId", objTdll.FNReadResource(StrScrId & "_AcctId", strlang, "CAPTION"))
            LTXTBO.Text = FnAsgnCaptn(xmlDoc, "Business Operation", "BO", objTdll.FNReadResource(StrScrId & "_BO", strlang, "CAPTION"))
            LTXTSO.Text = FnAsgnCaptn(xmlDoc, "Settlement Options", "SO", objTdll.FNReadResource(StrScrId & "_SO", strlang, "CAPTION"))
            LCBOAccSta.Text = FnAsgnCaptn(xmlDoc, "Account Status", "AccSta", objTdll.FNReadResource(StrScrId & "_AccSta", strlang, "CAPTION"))
            LCHKIBT.Text = FnAsgnCaptn(xmlDoc, "IBT Only", "IBT", objTdll.FNReadResource(StrScrId & "_IBT", strlang, "CAPTION"))
            LTTDStrtDt_TEXT.Text = FnAsgnCaptn(xmlDoc, "Start Date", "StrtDt", objTdll.FNReadResource(StrScrId & "_StrtDt", strlang, "CAPTION"))
            LTTDEndDt_TEXT.Text = FnAsgnCaptn(xmlDoc, "End Date", "EndDt", objTdll.FNReadResource(StrScrId & "_EndDt", strlang, "CAPTION"))
            LTTNLowAmt.Text = FnAsgnCaptn(xmlDoc, "Lower Amt", "LowAmt", objTdll.FNReadResource(StrScrId & "_LowAmt", strlang, "CAPTION"))
            LTTNUpAmt.Text = FnAsgnCaptn(xmlDoc, "Upper Amount", "UpAmt", objTdll.FNReadResource(StrScrId & "_UpAmt", strlang, "CAPTION"))
            LTXTEntBy.Text = FnAsgnCaptn(xmlDoc, "Entered By", "EntBy", objTdll.FNReadResource(StrScrId & "_EntBy", strlang, "CAPTION"))
            LCHKDelTxns.Text = FnAsgnCaptn(xmlDoc, "Deleted Transactions", "DelTxns", objTdll.FNReadResource(StrScrId & "_DelTxns", strlang, "CAPTION"))
            LCHKUnauthTxns.Text = FnAsgnCaptn(xmlDoc, "Unauthorized Transactions", "UnauthTxns", objTdll.FNReadResource(StrScrId & "_UnauthTxns", strlang, "CAPTION"))
            LCBOInstType.Text = FnAsgnCaptn(xmlDoc, "Instrument Type", "InstType", objTdll.FNReadResource(StrScrId & "_InstType", strlang, "CAPTION"))
            LTXTInstId.Text = FnAsgnCaptn(xmlDoc, "Instrument Id", "InstId", objTdll.FNReadResource(StrScrId & "_InstId", strlang, "CAPTION"))
            LTXTAuthBy.Text = FnAsgnCaptn(xmlDoc, "Authorised By", "AuthBy", objTdll.FNReadResource(StrScrId & "_AuthBy", strlang, "CAPTION"))
            LCBOLedger.Text = FnAsgnCaptn(xmlDoc, "Ledger", "Ledger", objTdll.FNReadResource(StrScrId & "_Ledger", strlang, "CAPTION"))
            LCBOCrDr.Text = FnAsgnCaptn(xmlDoc, "Credit/Debit", "CrDr", objTdll.FNReadResource(StrScrId & "_CrDr", strlang, "CAPTION"))

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs a toolbar action: "L" clears, "P" prints, "E" executes; any other action only saves
    ''' state. First the last character of the current operation tag is kept in
    ''' ViewState("PreTBAction"). Each handled action writes an audit row unless the call comes from
    ''' the message page. Print and execute set the tag to the action only while their handler runs,
    ''' then restore it; clear leaves it as "L". The entity collection and dsFlds are always saved
    ''' to Session at the end.
    ''' </summary>
    Private Function FnToolbarActions(ByVal Action As String, Optional ByVal blnFrmShowMsg As Boolean = False)
        Try
            ' Right(..., 1) keeps only the last character, so a tag such as "ZV" gives "V".
            Me.ViewState("PreTBAction") = Right(FnRtnColValue("evOprtnTag"), 1)
            Dim PgFromUrl As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            Select Case Action
                Case "L"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Clear")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcClearAction()
                Case "P"
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Print")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcPrintAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
                Case "E" 'Execute
                    If Not blnFrmShowMsg Then
                        objAudTrl.FnCallFrmUIInsertAudit(Session("UNQID"), "Screen", Session("evUsrId"), FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Format(Now.Date, Global_asax.DateFormat), "Execute")
                    End If
                    FnChangeColValues("evOprtnTag", Action)
                    ProcExecuteAction()
                    FnChangeColValues("evOprtnTag", Me.ViewState("PreTBAction"))
            End Select
            AsgnEntColintoStorage()
            AsgnDsfldsintoSession()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Jumps to the screen code typed in txtGetIt, converted to upper case. FnGetItCommon returning
    ''' Nothing puts focus back on the box. When it reports HasValues = -1, the target's four parts
    ''' are written into HdnPageQryStrVal for the moment. Session receives the target's acronym,
    ''' type, mode and key fields under the target screen id plus "CALLED", and its mode under plus
    ''' "PrntTlBarAXN". The target then opens, and the caller's HdnPageQryStrVal is put back.
    ''' </summary>
    Private Function FnGetIt()
        Try
            Dim StrItVal = Request.Form("txtGetIt").ToUpper
            Dim hshRtnVal As Collection
            Dim StrCallFrm As String
            hshRtnVal = New Collection

            hshRtnVal = objUIFunctions.FnGetItCommon(StrItVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(hshRtnVal) Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            Session("BtnTriggered") = "btnGetIt" ''CTI2242
            If hshRtnVal("HasValues") = -1 Then
                StrCallFrm = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = hshRtnVal("MnuId") + "|"
                HdnPageQryStrVal.Value += hshRtnVal("ScreenId") + "|"
                HdnPageQryStrVal.Value += hshRtnVal("MenuPath") + "|"
                HdnPageQryStrVal.Value += hshRtnVal("AccessRights")
                Session(hshRtnVal("ScreenId") & "CALLED") = hshRtnVal("ScrAcronym") + StrSeperator
                Session(hshRtnVal("ScreenId") & "CALLED") += hshRtnVal("ScrType") + StrSeperator
                Session(hshRtnVal("ScreenId") & "CALLED") += hshRtnVal("Mode") + StrSeperator
                Session(hshRtnVal("ScreenId") & "CALLED") += hshRtnVal("KeyFields")
                Session(hshRtnVal("ScreenId") & "PrntTlBarAXN") = hshRtnVal("Mode")

                ' With SplitLength above 1, types "EV" and "N" register PageType as a startup
                ' script, so in those cases PageType carries script text. Every other type, and
                ' SplitLength of 1 or less, redirects to PageType as a URL.
                If hshRtnVal("SplitLength") > 1 Then
                    Select Case UCase(hshRtnVal("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            RegisterStartupScript("OpenNewWindow", hshRtnVal("PageType"))
                        Case "N"
                            RegisterStartupScript("OpenNewWindow", hshRtnVal("PageType"))
                        Case Else
                            ' Passing False to Response.Redirect keeps the response going, so the
                            ' restore of HdnPageQryStrVal below still runs.
                            Response.Redirect(hshRtnVal("PageType"), False)
                    End Select
                Else
                    Response.Redirect(hshRtnVal("PageType"), False)
                End If
                HdnPageQryStrVal.Value = StrCallFrm
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets the value of every entry whose "NAME" matches ItemName; with no match nothing changes.
    ''' A VB Collection cannot update an item in place, so "INNERTEXT" is removed and added again,
    ''' which is why key lookup is used and not position. Example: evTaskName "AB" with ItemValue
    ''' "C" and Append True becomes "ABC"; with Append False it becomes "C".
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim iCnt As Integer
            Dim strtbVal As Object
            For iCnt = 0 To UBound(ColnEntVar)
                If ColnEntVar(iCnt).Item("NAME") = ItemName Then
                    strtbVal = ColnEntVar(iCnt).Item("INNERTEXT")
                    ColnEntVar(iCnt).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(iCnt).Add((strtbVal + ItemValue), "INNERTEXT")
                    Else
                        ColnEntVar(iCnt).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the "INNERTEXT" of the first entry whose "NAME" matches. It returns "" when nothing
    ''' matches or ColnEntVar has not been built yet.
    ''' </summary>
    Public Function FnRtnColValue(ByVal ItemName As String) As String
        Try
            Dim iCnt As Integer
            FnRtnColValue = ""
            If Not IsNothing(ColnEntVar) Then
                For iCnt = 0 To UBound(ColnEntVar)
                    If ColnEntVar(iCnt).Item("NAME") = ItemName Then
                        FnRtnColValue = ColnEntVar(iCnt).Item("INNERTEXT")
                        Exit For
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses StrXML and counts the children of the root ERRMSG element named MsgType. It returns
    ''' True for one or more and the default False otherwise. Callers upper-case both the XML and
    ''' the type, which makes the match case-insensitive. A root not named ERRMSG leaves ndIsBase as
    ''' Nothing, and the next line throws.
    ''' </summary>
    Private Function FnIsMsgTypeExist(ByVal StrXML As String, ByVal MsgType As String) As Boolean
        Dim xmlFnDoc As System.Xml.XmlDocument
        Dim ndIsBase, ndIsiCnt As System.Xml.XmlNode
        Dim iCnt As Integer

        Try
            xmlFnDoc = New System.Xml.XmlDocument
            xmlFnDoc.LoadXml(StrXML)

            ndIsBase = xmlFnDoc.SelectSingleNode("ERRMSG")
            iCnt = ndIsBase.SelectNodes(MsgType).Count
            If iCnt > 0 Then FnIsMsgTypeExist = True
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies BTNTYPE, DEFFOCUS and DEFEVENT from ERRMSG/MSGBOXSET into the ByRef parameters. All
    ''' three elements must exist, or reading InnerText throws.
    ''' </summary>
    Private Function FnMsgBoxSettings(ByVal XDoc As System.Xml.XmlDocument, ByRef StrBtnType As String, ByRef StrDefFocus As String, ByRef StrDefEvent As String)
        Try
            Dim ndFnBase As System.Xml.XmlElement

            ndFnBase = XDoc.SelectSingleNode("ERRMSG")("MSGBOXSET")
            StrBtnType = ndFnBase("BTNTYPE").InnerText
            StrDefFocus = ndFnBase("DEFFOCUS").InnerText
            StrDefEvent = ndFnBase("DEFEVENT").InnerText

            ndFnBase = Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the client call that shows StrRtnErrMsg. Button settings come from MSGBOXSET when
    ''' present; otherwise actions "E", "PB" and "Z" get "ok", and any other action leaves them
    ''' Nothing, which joins in as empty text. A PROCESS element after a toolbar action appends
    ''' FnAfterTBaction. Otherwise a VALIDATIONS element puts ToolTxt back to the previous action
    ''' and rebuilds the toolbar.
    ''' </summary>
    Private Function FnShowMsgPage(ByVal Action As String, Optional ByVal AfterTbAction As Boolean = False)
        Try
            Dim ndMsgBase As System.Xml.XmlNode
            Dim StrMsgXML, StrChangeTBBtn As String

            Dim XMDoc As System.Xml.XmlDocument
            XMDoc = New System.Xml.XmlDocument
            XMDoc.LoadXml(StrRtnErrMsg)
            ndMsgBase = XMDoc.SelectSingleNode("ERRMSG")

            Dim strbtnType As String
            Dim strdefFocus As String
            Dim strdefEvent As String

            If ndMsgBase.SelectNodes("MSGBOXSET").Count > 0 Then
                FnMsgBoxSettings(XMDoc, strbtnType, strdefFocus, strdefEvent)
            Else
                Select Case Action
                    Case "E", "PB", "Z"
                        strbtnType = "ok"
                        strdefFocus = "ok"
                        strdefEvent = "ok"
                End Select
            End If
            ' Backslashes are doubled first so the escapes added next are not doubled again.
            ' Quotes, CR and LF are then escaped so the XML fits in one single-quoted JavaScript
            ' string. Example: It's becomes It\'s, and a\b becomes a\\b.
            StrMsgXML = "<SCRIPT language='javascript'>FnDispMsg('" & Replace(Replace(Replace(Replace(StrRtnErrMsg, "\", "\\"), "'", "\'"), vbCr, "\r"), vbLf, "\n") & "','','','" & strbtnType & "', 'Alert',true,'" & strdefFocus & "','" & strdefEvent & "');"

            If AfterTbAction And FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Process")) Then
                Dim strScrType As String
                If Me.ViewState("ScrType") <> Nothing Then
                    strScrType = Me.ViewState("ScrType")
                Else
                    strScrType = "N"
                End If
                HdnScrType.Value = Trim(strScrType)

                StrMsgXML &= "FnAfterTBaction('" & Trim(strScrType) & "');"

            ElseIf FnIsMsgTypeExist(UCase(StrRtnErrMsg), UCase("Validations")) Then
                ToolTxt.Value = Me.ViewState("PreTBAction")
                Dim strScrType As String
                If Me.ViewState("ScrType") <> Nothing Then
                    strScrType = Me.ViewState("ScrType")
                Else
                    strScrType = "N"
                End If
                HdnScrType.Value = Trim(strScrType)
                StrMsgXML &= "objTB.Build('" & Trim(strScrType) & "');objTB.fnChangeTBBtn('" & Trim(strScrType) & "');"
            End If
            StrMsgXML &= "</SCRIPT>"
            RegisterStartupScript("ErrorMsg", StrMsgXML)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns part N (1-based) of a pipe-separated value, or "" when the value has fewer parts.
    ''' Example: "M10|S20|Home|AE" with 2 gives "S20"; "M10|S20" with 4 gives "". An empty Value
    ''' splits into one empty part, so position 1 gives "".
    ''' </summary>
    Private Function FnRetPageHdnVal(ByVal Value As String, ByVal ForMenuOrScreenOrPathOrRights As Integer) As String
        Try
            Dim StrfnMenScrPathRights(4) As String
            'ForMenuOrScreenOrPathOrRights -->1=Menu 2=Screen 3=IsPath 4=Add/Edit/Delete Rights
            StrfnMenScrPathRights = Split(Value, "|")
            If StrfnMenScrPathRights.Length >= ForMenuOrScreenOrPathOrRights Then
                Return StrfnMenScrPathRights(ForMenuOrScreenOrPathOrRights - 1)
            Else
                Return ""
            End If
        Catch
            Throw
        End Try
    End Function

    'Added to initialise the hidden value for restricting the querystring wrongly for entry screen - CTI424 - Starts
    Private Function FnInitScrSessions()
        ' Rebuilds HdnPageQryStrVal as MID|SCR|MPT|ACR. A query-string parameter that is missing
        ' or empty falls back to the same part already in the hidden field, so postbacks without a
        ' query string keep their values. Example: only SCR=S9 with a stored "M1|S2|P|AE" gives
        ' "M1|S9|P|AE". Non-empty rights are also copied to HdnStrTag, and a ReportId goes into
        ' Session("evRptCode").
        Try
            Dim StrScrId, StrRestrcUrl As String
            StrRestrcUrl = HdnPageQryStrVal.Value
            'Hidden Field fro restricting the querystring
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = (Request.QueryString("MID")) & "|"
            Else
                HdnPageQryStrVal.Value = (FnRetPageHdnVal(StrRestrcUrl, 1)) & "|"

            End If
            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value &= (Request.QueryString("SCR")) & "|"
            Else
                HdnPageQryStrVal.Value &= (FnRetPageHdnVal(StrRestrcUrl, 2)) & "|"
            End If
            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value &= (Request.QueryString("MPT")) & "|"
            Else
                HdnPageQryStrVal.Value &= (FnRetPageHdnVal(StrRestrcUrl, 3)) & "|"
            End If
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value &= (Request.QueryString("ACR"))
            Else
                HdnPageQryStrVal.Value &= (FnRetPageHdnVal(StrRestrcUrl, 4))
            End If
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then

                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)

            End If
            If Request.QueryString("ReportId") <> "" Then
                StrScrId = Request.QueryString("ReportId")
                Session("evRptCode") = StrScrId
            End If

        Catch

            Throw
        End Try

    End Function
    'Ended

    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        ' Reads Checked through late binding, so any control with that property works. It returns
        ' "Y" or "N".
        Try
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only an exact "Y" ticks the control; "y", "" or any other value clears it.
    ''' </summary>
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns DBNull into "" for "String" and into 0 for the listed numeric types; other types are
    ''' left alone. Line breaks are then removed and the text trimmed, so the result comes back as
    ''' text: a null Int32 returns "0", and " AB" followed by CR LF returns "AB".
    ''' </summary>
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object) As Object
        Try
            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) Then strValue = 0
            End Select
            strValue = Replace(strValue, vbCrLf, "")
            strValue = Replace(strValue, vbCr, "")
            strValue = Replace(strValue, vbLf, "")
            Return Trim(strValue)
        Catch
            Throw
        End Try
    End Function

End Class
