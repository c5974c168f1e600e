' Keeps the page's filter controls and a three-table DataSet in step, and turns server-supplied
' task rows into client script. FnInitDataset builds dsFlds with tables TBLCONTROL, TBLCONTROLDEF
' and TBLOMTASK. FnAssignToDataset copies control values into it, and FnRetriveFromDs copies them
' back. FnRetriveFromDs then hands TBLOMTASK to FnGetOMTaskGroup, which builds FnTaskGroupsProp
' calls and registers them as a startup script. Dropdowns are refilled through FnFillcombo, and
' session values keyed by the page operation decide which toolbar action runs.
#Region "Namespaces"
Imports System
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports TTSelector.Selector
Imports TTMultiSelector.MultiSelector
Imports System.Xml
#End Region

Partial Public Class UL_TxnEnquiry_Rpt
    Inherits System.Web.UI.Page

#Region "Page Events"
#Region "OM Functions"
    ''' <summary>
    ''' Acts only when both session entries for this page operation exist. It first records the
    ''' parent toolbar action in evOprtnTag, then passes the CALLED value to ProcRetKeyFldValFrmSes.
    ''' </summary>
    Private Function FnGetItAction()
        Try
            ' The value read from the hidden query-string field prefixes the session keys, so
            ' "<op>PrntTlBarAXN" and "<op>CALLED" are looked up per operation.
            Dim strPgOprtn As String = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If (Session(strPgOprtn & "PrntTlBarAXN") IsNot Nothing) Then
                If (Session(strPgOprtn & "CALLED") IsNot Nothing) Then
                    ' The operation tag is set before ProcRetKeyFldValFrmSes runs, because that
                    ' call goes on to FnToolbarActions.
                    FnChangeColValues("evOprtnTag", CStr(Session(strPgOprtn & "PrntTlBarAXN")), False)

                    ProcRetKeyFldValFrmSes(CStr(Session(strPgOprtn & "CALLED")))
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds one script line per TBLOMTASK row that has a control ID and returns them joined. For
    ''' example, a row with CTLID "TXTBrId", ENABLE " True " and VISIBLE "false", with the other
    ''' columns empty, gives FnTaskGroupsProp('TXTBrId','true','false','','','') followed by CRLF.
    ''' Rows with an empty CTLID add nothing, so an empty table returns an empty string.
    ''' </summary>
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim drTmp As DataRow
            Dim intCntr As Integer
            Dim strFocusCtrl, strCtlID, strEnable, strVisible, strReadOnly, strRowHide, strClearCtl As String

            For intCntr = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                drTmp = dsFlds.Tables("TBLOMTASK").Rows(intCntr)
                strCtlID = ""
                ' The control ID keeps its case because it names a control, while the flag columns
                ' are trimmed and lower-cased so the script receives them in one form.
                strCtlID = Trim(FnChkDBNull(drTmp.Item("CTLID"), "String"))
                strEnable = LCase(Trim(FnChkDBNull(drTmp.Item("ENABLE"), "String")))
                strVisible = LCase(Trim(FnChkDBNull(drTmp.Item("VISIBLE"), "String")))
                strReadOnly = LCase(Trim(FnChkDBNull(drTmp.Item("READONLY"), "String")))
                strRowHide = LCase(Trim(FnChkDBNull(drTmp.Item("ROWHIDE"), "String")))
                strClearCtl = LCase(Trim(FnChkDBNull(drTmp.Item("CLEARCTL"), "String")))
                strFocusCtrl = Trim(FnChkDBNull(drTmp.Item("FOCUSTOCTRL"), "String"))
                If strCtlID <> "" Then
                    FnOMTaskGroupsProp &= "FnTaskGroupsProp('" & strCtlID & "','" _
                                                                          & strEnable & "','" _
                                                                          & strVisible & "','" _
                                                                          & strReadOnly & "','" _
                                                                          & strRowHide & "','" _
                                                                          & strClearCtl & "')" & vbCrLf

                    ' Focus is set for each row that names a focus control. ViewState therefore
                    ' ends up holding the last such row's value.
                    If strFocusCtrl <> "" Then
                        ViewState("FocusToCtrl") = strFocusCtrl
                        SetFocus(strFocusCtrl)
                    End If
                End If
                drTmp = Nothing
            Next
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Stores the built script in ViewState("OMTaskGroup") and passes it to ProcRegStartOMTask.
    ''' Nothing is stored or registered when no row produced a script line.
    ''' </summary>
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim strTask As String = FnOMTaskGroupsProp(dsFlds)
            If strTask <> "" Then
                ' Both branches store the same script. They differ only in the flag passed: False
                ' when the "OMTask" startup script is not yet registered, True when it already is.
                If Not IsStartupScriptRegistered("OMTask") Then
                    ViewState("OMTaskGroup") = strTask
                    ProcRegStartOMTask(strTask, False)
                Else
                    ViewState("OMTaskGroup") = strTask
                    ProcRegStartOMTask(strTask, True)
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks for the first DETAIL/Table element whose PageCtlName equals StrName. It overwrites
    ''' that element's first PageCtlCaption with ResValue, changing xmlDoc in place. The return
    ''' value is ResValue only if that write happened, otherwise the caption passed in is returned
    ''' unchanged.
    ''' </summary>
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim StrXpath As String
            Dim xmlNodeLst As XmlNodeList
            Dim xmlNode As XmlNode
            Dim blnReqFlg As Boolean = False

            ' With VB string comparison, both Nothing and "" equal Nothing, so an empty ResValue
            ' leaves the document alone and returns strCaptn.
            If Not ResValue = Nothing Then

                StrXpath = "DETAIL/Table[PageCtlName='" & StrName & "']/PageCtlName"
                xmlNode = xmlDoc.SelectSingleNode(StrXpath)

                If Not IsNothing(xmlNode) Then
                    ' Moving to the parent lets the sibling PageCtlCaption of the matched
                    ' PageCtlName be selected.
                    xmlNodeLst = xmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If xmlNodeLst.Count > 0 Then
                        xmlNodeLst.Item(0).InnerText = ResValue
                        blnReqFlg = True
                    End If
                End If
            End If
            If blnReqFlg = True Then
                Return ResValue
            Else
                Return strCaptn
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Parses evOMSessionValue as comma-separated key|value pairs into Session. For example,
    ''' "CUST|42,BR|001" sets Session("CUST")="42" and Session("BR")="001".
    ''' </summary>
    Private Function FnAssgnSessValFrmOM()
        Try
            Dim inti, intcnt As Integer
            Dim strData(), strKeyVal() As String

            ' Whether OM Returning Page Session Value.
            If FnRtnColValue("evOMSessionValue") <> "" Then
                strData = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                intcnt = strData.Length - 1

                For inti = 0 To intcnt
                    ' Empty segments, such as one after a trailing comma, are skipped, and so are
                    ' pairs whose key part is empty.
                    If strData(inti) <> "" Then
                        ReDim strKeyVal(2)
                        strKeyVal = FnSplit(strData(inti), "|")
                        If strKeyVal(0) <> "" Then
                            Session(strKeyVal(0)) = strKeyVal(1)
                        End If
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Wraps the VB Split function, so a value without the splitter comes back as a one-element
    ''' array holding the whole value.
    ''' </summary>
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Return Split(Value, Splitter)
        Catch
            Throw
        End Try
    End Function
    ''This function will get call from OM
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        ' Maps each known combo ID to the purpose code its list is fetched with. Any other ID does
        ' nothing.
        Try
            Select Case CtlID
                Case "CBOAccSta"
                    FnFillcombo(CBOAccSta, "ACS")

                Case "CBOCrDr"
                    FnFillcombo(CBOCrDr, "TXNTYP")

                Case "CBOInstType"
                    FnFillcombo(CBOInstType, "INSTTYPE")

                Case "CBOLedger"
                    FnFillcombo(CBOLedger, "LEDGER")

            End Select
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Rebuilds a dropdown from the list returned for strPurpose and then re-selects the value it
    ''' held before. A "&lt;Select&gt;" entry with an empty value always comes first, so a list with
    ''' no previous selection, or an empty result, ends on that placeholder.
    ''' </summary>
    Private Function FnFillcombo(ByVal ctrlName As DropDownList, ByVal strPurpose As String)
        Try

            Dim dsListItem As DataSet
            Dim drwListItem As DataTable
            Dim i, j As Integer
            Dim oldcodedesc As String = "<Select>"
            Dim oldcodevalue As String = ""

            ' evDateTime is stamped with the current date in the application's date format plus
            ' the time of day, before the list request is serialized from ColnEntVar and dsFlds.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            dsListItem = objTdll.FnXMLToDS(objOMan.FnRtnListItem(strPurpose, objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)), "")
            ' The current selection is captured before Items.Clear wipes it, so it can be restored
            ' after the refill.
            If Not IsNothing(ctrlName.SelectedItem) Then
                oldcodedesc = ctrlName.SelectedItem.Text
                oldcodevalue = ctrlName.SelectedItem.Value
            End If

            ctrlName.Items.Clear()
            ctrlName.Items.Add(New ListItem("<Select>", ""))
            If dsListItem.Tables.Count > 0 Then
                drwListItem = dsListItem.Tables(0)
                If drwListItem.Rows.Count > 0 Then
                    j = drwListItem.Rows.Count - 1
                    For i = 0 To j
                        ' With two or more columns, column 0 is the text and column 1 the value,
                        ' so a row ("Active","A") becomes text Active with value A. With a single
                        ' column that column serves as both.
                        If drwListItem.Columns.Count > 1 Then
                            ctrlName.Items.Add(New ListItem(CStr(drwListItem.Rows(i).Item(0)), CStr(drwListItem.Rows(i).Item(1))))
                        Else
                            ctrlName.Items.Add(New ListItem(CStr(drwListItem.Rows(i).Item(0)), CStr(drwListItem.Rows(i).Item(0))))
                        End If
                    Next
                End If
                drwListItem = Nothing
            End If
            ' Restores the earlier selection by value. The earlier value therefore has to be
            ' present in the refreshed list.
            ctrlName.Items.FindByValue(FnChkDBNull(oldcodevalue, "String")).Selected = True
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Splits KeyWords on StrSeperator and picks the toolbar action from the third part: "E" stays
    ''' "E", and any other value becomes "L". The chosen action is then run through
    ''' FnToolbarActions.
    ''' </summary>
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        'To Strore the selected Primary Key and Values to the Data Set and Xml on SelectBtn PostBack
        Try

            Dim inti, intcnt As Integer
            Dim strCry() As String

            'If KeyWords have "|" character than It means it is calling from
            'Fn Key

            strCry = Split(KeyWords, StrSeperator)
            intcnt = strCry.Length - 1

            For inti = 3 To intcnt
                Dim v_cnt As Integer = inti
            Next
            If strCry.Length > 1 Then
                Dim v_TxnTag As String = strCry(2)
                If v_TxnTag = "E" Then
                    ToolTxt.Value = strCry(2)
                Else
                    ToolTxt.Value = "L"
                End If
                FnToolbarActions(ToolTxt.Value, True)
            Else
                ' A value that does not split into more than one part sets ToolTxt to "Z" and runs
                ' no toolbar action.
                ToolTxt.Value = "Z"
            End If

        Catch
            Throw
        End Try
    End Function
#End Region
#Region "DataSet"
    ''' <summary>
    ''' Creates a fresh dsFlds named DETAIL, replacing any earlier one. Its column names are the
    ''' keys FnAssignToDataset and FnRetriveFromDs read and write, so all three methods must keep
    ''' the same names.
    ''' </summary>
    Public Function FnInitDataset()
        Try

            Dim drwPageCtls As DataRow
            Dim dblColumns As DataColumnCollection

            dsFlds = New DataSet
            dsFlds.DataSetName = "DETAIL"
            dsFlds.Tables.Add("TBLCONTROL")
            ' Each table gets its single row before its columns are defined. The columns added
            ' afterwards still apply to that row, with DBNull values.
            drwPageCtls = dsFlds.Tables("TBLCONTROL").NewRow
            dsFlds.Tables("TBLCONTROL").Rows.Add(drwPageCtls)

            dblColumns = dsFlds.Tables("TBLCONTROL").Columns
            With dblColumns
                .Add("TdyTxn", Type.GetType("System.String"))
                .Add("TranId", Type.GetType("System.String"))
                .Add("DBrId", Type.GetType("System.String"))
                .Add("BrId", Type.GetType("System.String"))
                .Add("DPrdId", Type.GetType("System.String"))
                .Add("PrdId", Type.GetType("System.String"))
                .Add("AcctId", Type.GetType("System.String"))
                .Add("DBO", Type.GetType("System.String"))
                .Add("BO", Type.GetType("System.String"))
                .Add("DSO", Type.GetType("System.String"))
                .Add("SO", Type.GetType("System.String"))
                .Add("AccSta", Type.GetType("System.String"))
                .Add("CrDr", Type.GetType("System.String"))
                .Add("IBT", Type.GetType("System.String"))
                .Add("StrtDt", Type.GetType("System.String"))
                .Add("EndDt", Type.GetType("System.String"))
                ' Only the two amount bounds are typed Double, and every other column is String.
                .Add("LowAmt", Type.GetType("System.Double"))
                .Add("UpAmt", Type.GetType("System.Double"))
                .Add("DEntBy", Type.GetType("System.String"))
                .Add("EntBy", Type.GetType("System.String"))
                .Add("DAuthBy", Type.GetType("System.String"))
                .Add("AuthBy", Type.GetType("System.String"))
                .Add("DelTxns", Type.GetType("System.String"))
                .Add("UnauthTxns", Type.GetType("System.String"))
                .Add("InstType", Type.GetType("System.String"))
                .Add("InstId", Type.GetType("System.String"))
                .Add("Ledger", Type.GetType("System.String"))
                .Add("DSet", Type.GetType("System.String"))
            End With

            dsFlds.Tables.Add("TBLCONTROLDEF")
            drwPageCtls = dsFlds.Tables("TBLCONTROLDEF").NewRow
            dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drwPageCtls)
            dblColumns = dsFlds.Tables("TBLCONTROLDEF").Columns
            With dblColumns
                .Add("HDU_PK_ID", Type.GetType("System.String"))
                .Add("URL", Type.GetType("System.String"))
                .Add("DynTlBrChange", Type.GetType("System.String"))
                .Add("DisableAll", Type.GetType("System.String"))
            End With
            dsFlds.Tables.Add("TBLOMTASK")
            drwPageCtls = dsFlds.Tables("TBLOMTASK").NewRow
            dsFlds.Tables("TBLOMTASK").Rows.Add(drwPageCtls)
            dblColumns = dsFlds.Tables("TBLOMTASK").Columns
            With dblColumns
                .Add("CTLID", Type.GetType("System.String"))
                .Add("ENABLE", Type.GetType("System.String"))
                .Add("VISIBLE", Type.GetType("System.String"))
                .Add("READONLY", Type.GetType("System.String"))
                .Add("ROWHIDE", Type.GetType("System.String"))
                .Add("CLEARCTL", Type.GetType("System.String"))
                .Add("FOCUSTOCTRL", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Writes every filter control, hidden field and checkbox into row 0 of the tables, creating
    ''' that row when a table is empty. dsFlds must already hold the three tables built by
    ''' FnInitDataset.
    ''' </summary>
    Public Function FnAssignToDataset()
        'Here assign the page 
        Try

            Dim drwTblCntrl, drwTblCntrlDef, drwTblOMTask As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drwTblCntrl = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drwTblCntrl)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                ' Checkboxes are stored through FnRtnBlnValue, and FnRetriveFromDs reads them back
                ' through FnSetBlnValue as strings.
                .Item("TdyTxn") = FnRtnBlnValue(CHKTdyTxn)
                .Item("TranId") = CType(TXTTranId, TextBox).Text.ToString
                .Item("DBrId") = DTXTBrId.Text.ToString
                .Item("BrId") = CType(TXTBrId, TextBox).Text.ToString
                .Item("DPrdId") = DTXTPrdId.Text.ToString
                .Item("PrdId") = CType(TXTPrdId, TextBox).Text.ToString
                .Item("AcctId") = CType(TXTAcctId, TextBox).Text.ToString
                .Item("DBO") = DTXTBO.Text.ToString
                .Item("BO") = CType(TXTBO, TextBox).Text.ToString
                .Item("DSO") = DTXTSO.Text.ToString
                .Item("SO") = CType(TXTSO, TextBox).Text.ToString
                ' Combos are read through SelectedItem, so each one must have an item selected,
                ' which the "<Select>" entry from FnFillcombo provides.
                .Item("AccSta") = CBOAccSta.SelectedItem.Value.ToString
                .Item("CrDr") = CBOCrDr.SelectedItem.Value.ToString
                .Item("IBT") = FnRtnBlnValue(CHKIBT)
                .Item("StrtDt") = TTDStrtDt.Text.ToString
                .Item("EndDt") = TTDEndDt.Text.ToString
                ' The amount controls supply NumericValue to match the Double columns. Text fields
                ' supply their raw text.
                .Item("LowAmt") = TTNLowAmt.NumericValue
                .Item("UpAmt") = TTNUpAmt.NumericValue
                .Item("DEntBy") = DTXTEntBy.Text.ToString
                .Item("EntBy") = CType(TXTEntBy, TextBox).Text.ToString
                .Item("DAuthBy") = DTXTAuthBy.Text.ToString
                .Item("AuthBy") = CType(TXTAuthBy, TextBox).Text.ToString
                .Item("DelTxns") = FnRtnBlnValue(CHKDelTxns)
                .Item("UnauthTxns") = FnRtnBlnValue(CHKUnauthTxns)
                .Item("InstType") = CBOInstType.SelectedItem.Value.ToString
                .Item("InstId") = CType(TXTInstId, TextBox).Text.ToString
                .Item("Ledger") = CBOLedger.SelectedItem.Value.ToString
                .Item("DSet") = CStr(HdnDSet.Value.ToString)
            End With
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drwTblCntrlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drwTblCntrlDef)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
                .Item("URL") = HDN_URL.Value.ToString
                .Item("DynTlBrChange") = HdnDynTlBrChange.Value.ToString
                .Item("DisableAll") = HDNDisableAll.Value.ToString
            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drwTblOMTask = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drwTblOMTask)
            End If
            ' TBLOMTASK is given a row and then passed to ProcClearOMTaskDS, so task instructions
            ' are not copied back from the page.
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Mirrors FnAssignToDataset in the other direction, filling the status labels, controls and
    ''' hidden fields from row 0. It then runs the task rows through FnGetOMTaskGroup so their
    ''' script is registered for this response.
    ''' </summary>
    Public Function FnRetriveFromDs()
        Try


            ' The status labels come from entity column values, not from dsFlds.
            sbRecStatus.InnerText = FnRtnColValue("evRecStatus")
            sbRecModifiedStatus.InnerText = FnRtnColValue("evRecModifiedStatus")
            sbModifiedBy.InnerText = FnRtnColValue("evModifiedBy")
            sbModifiedDate.InnerText = FnRtnColValue("evModifiedDate")

            Dim drwTblCntrl, drwTblCntrlDef As DataRow
            Dim drwTblOMTask As DataRow

            If dsFlds.Tables("TBLCONTROL").Rows.Count <= 0 Then
                drwTblCntrl = dsFlds.Tables("TBLCONTROL").NewRow
                dsFlds.Tables("TBLCONTROL").Rows.Add(drwTblCntrl)
            End If
            With dsFlds.Tables("TBLCONTROL").Rows(0)
                FnSetBlnValue(CHKTdyTxn, FnChkDBNull(.Item("TdyTxn"), "String"))
                CType(TXTTranId, TextBox).Text = FnChkDBNull(.Item("TranId"), "String")
                DTXTBrId.Text = FnChkDBNull(.Item("DBrId"), "String")
                CType(TXTBrId, TextBox).Text = FnChkDBNull(.Item("BrId"), "String")
                DTXTPrdId.Text = FnChkDBNull(.Item("DPrdId"), "String")
                CType(TXTPrdId, TextBox).Text = FnChkDBNull(.Item("PrdId"), "String")
                CType(TXTAcctId, TextBox).Text = FnChkDBNull(.Item("AcctId"), "String")
                DTXTBO.Text = FnChkDBNull(.Item("DBO"), "String")
                CType(TXTBO, TextBox).Text = FnChkDBNull(.Item("BO"), "String")
                DTXTSO.Text = FnChkDBNull(.Item("DSO"), "String")
                CType(TXTSO, TextBox).Text = FnChkDBNull(.Item("SO"), "String")
                ' A DropDownList may not have two selected items, so each combo's selection is
                ' cleared before the stored value is marked selected.
                CBOAccSta.ClearSelection()
                CBOAccSta.Items.FindByValue(FnChkDBNull(.Item("AccSta"), "String")).Selected = True
                CBOCrDr.ClearSelection()
                CBOCrDr.Items.FindByValue(FnChkDBNull(.Item("CrDr"), "String")).Selected = True
                FnSetBlnValue(CHKIBT, FnChkDBNull(.Item("IBT"), "String"))
                TTDStrtDt.Text = FnChkDBNull(.Item("StrtDt"), "String")
                TTDEndDt.Text = FnChkDBNull(.Item("EndDt"), "String")
                ' Amounts are converted with the "Double" mode of FnChkDBNull and written as text
                ' into the amount boxes.
                CType(TTNLowAmt, TextBox).Text = FnChkDBNull(.Item("LowAmt"), "Double")
                CType(TTNUpAmt, TextBox).Text = FnChkDBNull(.Item("UpAmt"), "Double")
                DTXTEntBy.Text = FnChkDBNull(.Item("DEntBy"), "String")
                CType(TXTEntBy, TextBox).Text = FnChkDBNull(.Item("EntBy"), "String")
                DTXTAuthBy.Text = FnChkDBNull(.Item("DAuthBy"), "String")
                CType(TXTAuthBy, TextBox).Text = FnChkDBNull(.Item("AuthBy"), "String")
                FnSetBlnValue(CHKDelTxns, FnChkDBNull(.Item("DelTxns"), "String"))
                FnSetBlnValue(CHKUnauthTxns, FnChkDBNull(.Item("UnauthTxns"), "String"))
                CBOInstType.ClearSelection()
                CBOInstType.Items.FindByValue(FnChkDBNull(.Item("InstType"), "String")).Selected = True
                CType(TXTInstId, TextBox).Text = FnChkDBNull(.Item("InstId"), "String")
                CBOLedger.ClearSelection()
                CBOLedger.Items.FindByValue(FnChkDBNull(.Item("Ledger"), "String")).Selected = True
                HdnDSet.Value = FnChkDBNull(.Item("DSet"), "String")
            End With


            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                drwTblCntrlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(drwTblCntrlDef)
            End If
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                HDN_HDU_PK_ID.Value = FnChkDBNull(.Item("HDU_PK_ID"), "String")
                HDN_URL.Value = FnChkDBNull(.Item("URL"), "String")
                HdnDynTlBrChange.Value = FnChkDBNull(.Item("DynTlBrChange"), "String")
                HDNDisableAll.Value = FnChkDBNull(.Item("DisableAll"), "String")
            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                drwTblOMTask = dsFlds.Tables("TBLOMTASK").NewRow
                dsFlds.Tables("TBLOMTASK").Rows.Add(drwTblOMTask)
            End If
            ' Task script registration comes after the control values are restored, so the
            ' client-side property changes apply to controls that already hold their values.
            FnGetOMTaskGroup(dsFlds)
        Catch
            Throw
        End Try

    End Function

#End Region

#End Region

End Class
