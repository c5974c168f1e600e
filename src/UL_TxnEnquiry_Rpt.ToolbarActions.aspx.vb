' Supports the toolbar and menu navigation of a report enquiry page. Much of the page state lives
' in the pipe-delimited hidden field HdnPageQryStrVal, and FnRetPageHdnVal reads its positions 1
' to 4 as menu id, screen id, menu path and access rights. Session keys, labels and navigation
' URLs are built from those positions. procInitEntVar builds ColnEntVar, and the storage routines
' keep it and dsFlds in Session under keys that start with the screen id, so they carry across
' round trips. Navigation, focus, toolbar and report actions work by registering startup scripts
' that run in the browser after the response loads, and every routine rethrows any error to its
' caller.
Imports System.Xml
Imports System.Data
Partial Public Class UL_TxnEnquiry_Rpt
    Inherits System.Web.UI.Page

    Private Sub procInitEntVar()
        Try
            ' Bound 24 gives 25 slots, and each one is filled below. Each slot holds a Collection
            ' with two keyed items: "INNERTEXT" is the value and "NAME" is the entry name. Adding
            ' an entry means raising this bound as well.
            ReDim ColnEntVar(24)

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
            ' Menu id, screen id (below) and access rights come from the hidden field, not from
            ' Session, so they describe the screen currently shown.
            ColnEntVar(4).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), "INNERTEXT")
            ColnEntVar(4).Add("evMnuId", "NAME")

            ColnEntVar(5) = New Collection
            ColnEntVar(5).Add(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), "INNERTEXT")
            ColnEntVar(5).Add("evScrId", "NAME")


            ColnEntVar(6) = New Collection
            ' The operation tag starts as the fixed "Z", and the status and modification entries
            ' start as empty strings.
            ColnEntVar(6).Add("Z", "INNERTEXT")
            ColnEntVar(6).Add("evOprtnTag", "NAME")


            ColnEntVar(7) = New Collection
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
            ' The session id serves as the unique id, so it stays the same for every request from
            ' one browser session.
            ColnEntVar(17).Add(Session.SessionID, "INNERTEXT")
            ColnEntVar(17).Add("evGenUniqueID", "NAME")

            ColnEntVar(18) = New Collection
            ColnEntVar(18).Add(Session("evRptCode"), "INNERTEXT")
            ColnEntVar(18).Add("evRptCode", "NAME")

            ColnEntVar(19) = New Collection
            ColnEntVar(19).Add("", "INNERTEXT")
            ColnEntVar(19).Add("evOMSplValue", "NAME")

            ColnEntVar(20) = New Collection
            ColnEntVar(20).Add("", "INNERTEXT")
            ColnEntVar(20).Add("evOMSessionValue", "NAME")

            ColnEntVar(21) = New Collection
            ColnEntVar(21).Add(Session("evCmpName"), "INNERTEXT")
            ColnEntVar(21).Add("evCmpName", "NAME")

            ColnEntVar(22) = New Collection
            ColnEntVar(22).Add("", "INNERTEXT")
            ColnEntVar(22).Add("evRecModifiedStatus", "NAME")

            ColnEntVar(23) = New Collection
            ColnEntVar(23).Add("", "INNERTEXT")
            ColnEntVar(23).Add("evModifiedBy", "NAME")

            ColnEntVar(24) = New Collection
            ColnEntVar(24).Add("", "INNERTEXT")
            ColnEntVar(24).Add("evModifiedDate", "NAME")
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Finds the parent menu entry for the current screen and sends the browser there through the
    ''' client function FnLinkUp.
    ''' </summary>
    Private Sub ProcBtnUp()
        Dim ds As New DataSet
        Dim dr As DataRow
        Dim RegStrup As String
        Dim UpMenuPath, LnkUpMenuPath, MnuTyp, AccrRNg As String
        Try
            ' The first argument joins screen id, user id and the time of day, so it differs on
            ' each call.
            ds = ObjOmMgr.FnGetUpMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            ' When no table or no row comes back, nothing is registered and the page stays where
            ' it is.
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                ' Both the table count and the row count of the first table are checked before
                ' Rows(0) is read.
                dr = ds.Tables(0).Rows(0)
                ' The hidden field is overwritten for a moment so that FnRetPageHdnVal reads the
                ' parent row's fields. The saved copy is put back further down.
                AccrRNg = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId").ToString.Trim, "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId").ToString.Trim, "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath").ToString.Trim, "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights").ToString.Trim, "String")

                UpMenuPath = FnChkDBNull(dr("link").ToString.Trim, "String")
                MnuTyp = FnChkDBNull(dr("MnuType").ToString.Trim, "String")
                ' A menu of type "M" is linked to as it is. Otherwise the parent's fields are
                ' added as a query string, for example link "Rpt.aspx" with MId 12, ScrId S5,
                ' MenuPath "A>B" and AccessRights "RW" gives
                ' "Rpt.aspx?ACR=RW&MID=12&SCR=S5&MPT=A>B".
                If MnuTyp = "M" Then
                    LnkUpMenuPath = UpMenuPath
                Else
                    LnkUpMenuPath = UpMenuPath + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                ' The original value is restored so that the rest of this postback still works
                ' with the current screen's fields.
                HdnPageQryStrVal.Value = AccrRNg

                dr = Nothing
                RegStrup = "<SCRIPT language='javascript'>FnLinkUp('" + LnkUpMenuPath + "')</SCRIPT>"
                ' A startup script key registers only once per response, so a second call in the
                ' same request has no effect.
                RegisterStartupScript("UpMenu", RegStrup)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same steps as ProcBtnUp, but it asks FnGetTopMenuDetl for the top menu entry and uses its
    ''' own script key "CloseMenu".
    ''' </summary>
    Private Sub ProcBtnClose()
        Dim ds As New DataSet
        Dim dr As DataRow
        Dim RegStrup As String
        Dim UpMenuPath, LnkUpMenuPath, MnuTyp, AccrRNg As String
        Try
            ds = ObjOmMgr.FnGetTopMenuDetl(FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + Session("evUsrId") + Now.TimeOfDay.ToString, FnRetPageHdnVal(HdnPageQryStrVal.Value, 1), Session("evUsrId"), Session("evJobRole"))
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                dr = ds.Tables(0).Rows(0)
                AccrRNg = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = FnChkDBNull(dr("MId").ToString.Trim, "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("ScrId").ToString.Trim, "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("MenuPath").ToString.Trim, "String") + "|"
                HdnPageQryStrVal.Value += FnChkDBNull(dr("AccessRights").ToString.Trim, "String")

                UpMenuPath = FnChkDBNull(dr("link").ToString.Trim, "String")
                MnuTyp = FnChkDBNull(dr("MnuType").ToString.Trim, "String")
                If MnuTyp = "M" Then
                    LnkUpMenuPath = UpMenuPath
                Else
                    LnkUpMenuPath = UpMenuPath + "?ACR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) + "&MID=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 1) + "&SCR=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 2) + "&MPT=" + FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
                End If

                HdnPageQryStrVal.Value = AccrRNg

                dr = Nothing
                RegStrup = "<SCRIPT language='javascript'>FnLinkUp('" + LnkUpMenuPath + "')</SCRIPT>"
                RegisterStartupScript("CloseMenu", RegStrup)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    'Procedure to Assign ColnEntVar values to storage variable of parent screen(menu navigation)
    Private Sub AsgnEntColintoStorage()
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' Both branches store the same ColnEntVar under "<screen id>EntColl". For screen id
            ' "S5" the key is "S5EntColl".
            If (Session(strScrId & "EntColl") Is Nothing) Then
                Session.Add(strScrId & "EntColl", ColnEntVar)
            Else
                Session(strScrId & "EntColl") = ColnEntVar
            End If
        Catch
            Throw
        End Try
    End Sub
    'Procedure to get ColnEntVar values from storage variable of parent screen(menu navigation)
    Private Sub GetEntColFrmStorage()
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' When nothing is stored for this screen, a fresh set is built from the current
            ' Session and hidden field values.
            If Not (Session(strScrId & "EntColl") Is Nothing) Then
                ColnEntVar = Session(strScrId & "EntColl")
            Else
                procInitEntVar()
            End If

        Catch
            Throw
        End Try
    End Sub
    'Procedure to Assign DsFlds value to session variable
    Private Sub AsgnDsfldsintoSession()
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If (Session(strScrId & "Dsflds") Is Nothing) Then
                Session.Add(strScrId & "Dsflds", dsFlds)
            Else
                Session(strScrId & "Dsflds") = dsFlds
            End If
        Catch
            Throw
        End Try
    End Sub
    'Procedure to get Dsflds value from session variable
    Private Sub GetDsfldsFrmSession()
        Try
            Dim strScrId As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            ' When nothing is stored, dsFlds keeps whatever value it already had.
            If (Not Session(strScrId & "Dsflds") Is Nothing) Then
                dsFlds = Session(strScrId & "Dsflds")
            End If
        Catch
            Throw
        End Try
    End Sub
    'Procedure to refresh Session variables
    Private Sub ProcRefreshSessions()
        Try
            ' The browser language is preferred, and the branch default language is used only when
            ' no browser language is in Session.
            If Not IsNothing(Session("evUsrBrwLang")) Then
                strlang = Session("evUsrBrwLang")
            Else
                strlang = Session("evBrDefLangId")
            End If
            tdBusDt.InnerText = Session("evBusnsDt")
            ' This shows the server's current calendar date, which can differ from the business
            ' date shown just above.
            sbDatePnl.InnerText() = Now.Date
        Catch
            Throw
        End Try
    End Sub
    'Procedure to Assign the XML collection variable values
    Private Sub ProcAsgnEntValues()
        Try
            HdnMenuID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 1)
            HdnScreenID.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            tdMenuPath.InnerText = FnRetPageHdnVal(HdnPageQryStrVal.Value, 3)
            ' Bank name and branch name are joined with a hyphen, for example "Bank-Main".
            tdBankName.InnerText = Session("evBnkName") & "-" & Session("evBrName")
            LBLCmpName.Text = Session("evCmpName")
            tdPrdDesc.InnerText = Session("evPrdDesc")
            sbUsrPnl.InnerText() = Session("evUsrId") & "[" & Session("evJobRole") & "]"
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcPrintAction()
        Try
            ' Only the return value "-1" lets the print go ahead. Any other value shows the text
            ' in ToolTxt and stops.
            If FnPrintValues() <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            Dim dr As DataRow
            ' The report URL is read from the first row of TBLCONTROLDEF, so that table needs at
            ' least one row here.
            dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            ProcGenerateRpt(dr("URL"))
            dr = Nothing
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcExecuteAction()
        Try
            ' Same rule as printing: any return value other than "-1" shows the ToolTxt message
            ' and skips the refocus.
            If FnExecuteValues() <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                Exit Sub
            End If
            Dim dr As DataRow
            dr = dsFlds.Tables("TBLCONTROLDEF").Rows(0)
            dr = Nothing
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcClearAction()
        Try
            ' The dataset is cleared before the controls, and focus then goes back to the first
            ' control.
            FnClearDataset()
            FnClearCtls()
            FnFocusToFirstCtl()
        Catch
            Throw
        End Try
    End Sub
    Private Sub FnChangeToPreTBAction()
        Try
            Dim MyScript As String
            Dim STOrPreTB As String
            ' The screen type kept in ViewState is used when present, with "N" as the default.
            If Me.ViewState("ScrType") <> Nothing Then
                STOrPreTB = CType(Me.ViewState("ScrType"), String)
            Else
                STOrPreTB = "N"
            End If
            HdnScrType.Value = Trim(STOrPreTB)
            ' The same trimmed type goes to both objTB.Build and objTB.fnChangeTBBtn, and is also
            ' kept in HdnScrType for the client.
            MyScript = "<SCRIPT language='javascript'>objTB.Build('" & Trim(STOrPreTB) & "');objTB.fnChangeTBBtn('" + Trim(STOrPreTB) + "');</SCRIPT>"
            RegisterStartupScript("ChangeToPreTBAction", MyScript)
        Catch
            Throw
        End Try
    End Sub
    Private Sub SetFocus(ByVal ctrl As String)
        Try
            Dim strFocus As String
            ' ctrl is the client-side element id. The script moves focus only when that element is
            ' not disabled.
            strFocus = "<SCRIPT language='javascript'>if (document.getElementById('" + ctrl + "').disabled == false){document.getElementById('" + ctrl + "').focus()};</SCRIPT>"
            RegisterStartupScript("focus", strFocus)
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' strTaskGroup is taken as raw JavaScript and wrapped in script tags. IsFromPB picks between
    ''' two keys, so one script of each kind can be registered in a single response.
    ''' </summary>
    Private Sub ProcRegStartOMTask(ByVal strTaskGroup As String, Optional ByVal IsFromPB As Boolean = False)
        Try
            Dim RegStrup As String
            RegStrup = "<SCRIPT language='javascript'>" + strTaskGroup + "</SCRIPT>"
            If IsFromPB = False Then
                RegisterStartupScript("OMTask", RegStrup)
            Else
                RegisterStartupScript("DefaultOMTask", RegStrup)
            End If
        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The ByRef parameter hides the page's own dsFlds inside this routine.
    ''' </summary>
    Private Sub ProcClearOMTaskDS(ByRef dsFlds As DataSet)
        Try
            Dim intCnt As Integer
            ' Each row of TBLOMTASK keeps its place, but its seven task columns are set to empty
            ' strings.
            For intCnt = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim dr As DataRow
                dr = dsFlds.Tables("TBLOMTASK").Rows(intCnt)
                dr("CTLID") = ""
                dr("ENABLE") = ""
                dr("VISIBLE") = ""
                dr("READONLY") = ""
                dr("ROWHIDE") = ""
                dr("CLEARCTL") = ""
                dr("FOCUSTOCTRL") = ""
                dr = Nothing
            Next
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal DView As DataView)
        Dim strPrefix As String = "LS09"
        Try
            Dim intCnt As Integer
            Dim Nod As XmlNode
            Dim strXPath As String
            Dim XNod As XmlNodeList
            For intCnt = 0 To DView.Count - 1
                ' Mid starts at prefix length + 2 = 6, which skips "LS09" and one separator
                ' character. For example, Name "LS09_txtAmt" gives "txtAmt", and that value is
                ' matched against PageCtlName.
                strXPath = "DETAIL/Table[PageCtlName='" + Mid(DView(intCnt)("Name"), strPrefix.Length + 2) + "']/PageCtlName"
                Nod = xmlDoc.SelectSingleNode(strXPath)
                If Not IsNothing(Nod) Then
                    ' The caption is written into the first PageCtlCaption of the matched Table
                    ' node. Rows with no matching node are skipped.
                    XNod = Nod.ParentNode.SelectNodes("PageCtlCaption")
                    If XNod.Count > 0 Then
                        XNod.Item(0).InnerText = DView(intCnt)("Value")
                    End If
                End If
            Next
        Catch
            Throw
        End Try
    End Sub
    Private Sub ProcGenerateRpt(ByVal StrReportPath As String)
        Try
            ' Backslashes are doubled so that they come through the JavaScript string literal
            ' unchanged: "C:\Rpt\a.pdf" becomes "C:\\Rpt\\a.pdf", which the browser reads back as
            ' the original path.
            StrReportPath = StrReportPath.Replace("\", "\\")
            Dim strScript As String
            ' The fixed window name "OpenReport" means that later reports load into the same named
            ' window.
            strScript = "<script language='javascript'>window.open('" & StrReportPath & "','OpenReport','width=450,height=400,menubar=yes,resizable=yes,status=no,location=no,titlebar=no,scrollbars=yes,modal=yes')</script>"
            RegisterStartupScript("OpenReport", strScript)
        Catch
            Throw
        End Try
    End Sub
End Class
