' Works out how an entered transaction amount is spread across an account's overdue rows. It
' builds charge rows for transfer entries and writes startup scripts that call client-side
' functions by this control's ClientID. State passes between requests through hidden inputs.
' hdnPendingApp holds the overdue rows as XML, GetXML holds the grid rows, and hdnCurrency,
' hdnHdrUnqID, hdnInitSlNo and hdnTxnAmount keep their values across postbacks. FnInitChrgDS must
' run before FnFrameChrgRows, which adds one row to the shared dsCharge set per call and fills its
' fields through FnAssignToDS. Every method catches and rethrows, so failures always reach the
' caller.
Imports System.Data
Imports TTTextControl.TTIDHText
Imports TTDateWeb.TTControl
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Partial Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl


#Region "Functions"
    ''' <summary>
    ''' Reads the overdue rows for the account from hdnPendingApp and the grid rows from GetXML,
    ''' then sets OptnAmt and PendAmt on each overdue row. It works in one of three ways: a grid row
    ''' is selected, there is a grid but no selection, or there is no grid. It writes the overdue
    ''' rows back to hdnPendingApp and registers a script that runs FnAssignAppropAmt for this
    ''' control.
    ''' </summary>
    Private Function FnAppropriate() As String
        Try
            Dim DSrc As New DataSet
            Dim dsPend As New DataSet
            Dim dblAmountBal As Double
            Dim k, l As Integer

            ' CDbl throws on empty or non-numeric text, so the amount box must hold a number
            ' before this runs.
            dblAmountBal = CDbl(Me.TXTTxnAmount.Text)


            ' If hdnPendingApp is empty, DSrc stays a DataSet with no tables, and any later loop
            ' that indexes Tables(0) throws.
            If Not (Me.hdnPendingApp.Value = "") Then
                DSrc = objTDll.FnXMLToDS(Me.hdnPendingApp.Value, "")
            End If
            If Not (Me.GetXML = "") Then
                dsPend = objTDll.FnXMLToDS(Me.GetXML, "")
            End If

            If Not (Me.GetXML = "") Then
                ' GetRecNo is treated as a 1-based grid position, so record 1 matches pending row
                ' j = 0.
                If Not (Me.GrdTrans.GetRecNo = "") Then
                    For j As Integer = 0 To (dsPend.Tables(0).Rows.Count - 1)
                        If CInt(Me.GrdTrans.GetRecNo) = (j + 1) Then
                            ' The selected row is spread again only when the entered amount
                            ' differs from the last one stored in hdnTxnAmount.
                            If Me.hdnTxnAmount.Value <> Me.TXTTxnAmount.Text Then
                                dblAmountBal = CDbl(Me.TXTTxnAmount.Text)
                                For k = 0 To DSrc.Tables(0).Rows.Count - 1
                                    If GetAcctID = dsPend.Tables(0).Rows(j).Item("AcctNo") And GetAcctID = DSrc.Tables(0).Rows(k).Item("AcctID") Then
                                        ' The overdue rows are filled in order. For 150 against
                                        ' rows of 100, 80 and 40: the first gets OptnAmt 100 with
                                        ' 50 left, the second gets OptnAmt 50 and PendAmt 30, and
                                        ' the third gets OptnAmt 0 and PendAmt 40. An amount equal
                                        ' to OverDueAmt takes the Else branch and leaves PendAmt
                                        ' 0.
                                        If dblAmountBal > DSrc.Tables(0).Rows(k).Item("OverDueAmt") Then
                                            dblAmountBal = dblAmountBal - DSrc.Tables(0).Rows(k).Item("OverDueAmt")
                                            DSrc.Tables(0).Rows(k).Item("OptnAmt") = DSrc.Tables(0).Rows(k).Item("OverDueAmt")
                                        Else
                                            DSrc.Tables(0).Rows(k).Item("PendAmt") = DSrc.Tables(0).Rows(k).Item("OverDueAmt") - dblAmountBal
                                            DSrc.Tables(0).Rows(k).Item("OptnAmt") = dblAmountBal
                                            dblAmountBal = 0
                                        End If
                                    End If
                                Next
                            Else
                                ' An unchanged amount leaves the whole grid loop, so pending rows
                                ' after the selected one are not spread again on this call.
                                Exit For
                            End If
                        Else
                            If Not (CInt(Me.GrdTrans.GetRecNo) = (j + 1)) _
                                       And GetAcctID = dsPend.Tables(0).Rows(j).Item("AcctNo") Then
                                ' For every other grid row of the same account, the balance
                                ' restarts at that row's own TxnAmount.
                                dblAmountBal = dsPend.Tables(0).Rows(j).Item("TxnAmount")
                                For l = 0 To DSrc.Tables(0).Rows.Count - 1
                                    If GetAcctID = DSrc.Tables(0).Rows(l).Item("AcctID") Then
                                        ' Only overdue rows that still have a pending amount take
                                        ' part. The part used is written into the grid row's
                                        ' column named by that overdue row's GLHeadName, and it is
                                        ' taken off PendAmt.
                                        If DSrc.Tables(0).Rows(l).Item("PendAmt") <> 0 Then
                                            If dblAmountBal > DSrc.Tables(0).Rows(l).Item("PendAmt") Then
                                                dblAmountBal = dblAmountBal - DSrc.Tables(0).Rows(l).Item("PendAmt")
                                                dsPend.Tables(0).Rows(j).Item(DSrc.Tables(0).Rows(l).Item("GLHeadName")) = DSrc.Tables(0).Rows(l).Item("PendAmt")
                                                DSrc.Tables(0).Rows(l).Item("PendAmt") = 0
                                            Else
                                                DSrc.Tables(0).Rows(l).Item("PendAmt") = DSrc.Tables(0).Rows(l).Item("PendAmt") - dblAmountBal
                                                dsPend.Tables(0).Rows(j).Item(DSrc.Tables(0).Rows(l).Item("GLHeadName")) = dblAmountBal
                                                dblAmountBal = 0
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next
                    ' The changed grid rows are saved back to GetXML. hdnTxnAmount then stores the
                    ' new amount so that the next call can tell whether it has changed.
                    Me.GetXML = objTDll.FnXMLInAttrFrmt(dsPend)
                    hdnTxnAmount.Value = TXTTxnAmount.Text
                Else
                    ' There is a grid but no row is selected. The entered amount first clears
                    ' overdue rows that are not touched yet, then reduces pending amounts on rows
                    ' that already have one.
                    dblAmountBal = Me.TXTTxnAmount.Text
                    For k = 0 To DSrc.Tables(0).Rows.Count - 1
                        If GetAcctID = DSrc.Tables(0).Rows(k).Item("AcctID") Then
                            ' A row with both PendAmt and OptnAmt at zero has not been touched
                            ' yet, so it is filled against OverDueAmt as in the other branches.
                            If DSrc.Tables(0).Rows(k).Item("PendAmt") = 0 And _
                            DSrc.Tables(0).Rows(k).Item("OptnAmt") = 0 Then
                                If dblAmountBal > DSrc.Tables(0).Rows(k).Item("OverDueAmt") Then
                                    dblAmountBal = dblAmountBal - DSrc.Tables(0).Rows(k).Item("OverDueAmt")
                                    DSrc.Tables(0).Rows(k).Item("OptnAmt") = DSrc.Tables(0).Rows(k).Item("OverDueAmt")
                                Else
                                    DSrc.Tables(0).Rows(k).Item("PendAmt") = DSrc.Tables(0).Rows(k).Item("OverDueAmt") - dblAmountBal
                                    DSrc.Tables(0).Rows(k).Item("OptnAmt") = dblAmountBal
                                    dblAmountBal = 0
                                End If
                            Else
                                ' The test reads the fifth column by position rather than by name.
                                If Not DSrc.Tables(0).Rows(k).Item(4) = 0 Then
                                    ' This branch uses >=, so an amount equal to PendAmt clears it
                                    ' to 0 and moves the whole pending value into OptnAmt.
                                    If dblAmountBal >= DSrc.Tables(0).Rows(k).Item("PendAmt") Then
                                        dblAmountBal = dblAmountBal - DSrc.Tables(0).Rows(k).Item("PendAmt")
                                        DSrc.Tables(0).Rows(k).Item("OptnAmt") = DSrc.Tables(0).Rows(k).Item("PendAmt")
                                        DSrc.Tables(0).Rows(k).Item("PendAmt") = 0
                                    Else
                                        DSrc.Tables(0).Rows(k).Item("PendAmt") = DSrc.Tables(0).Rows(k).Item("PendAmt") - dblAmountBal
                                        DSrc.Tables(0).Rows(k).Item("OptnAmt") = dblAmountBal
                                        dblAmountBal = 0
                                    End If
                                Else
                                    ' A touched row whose pending amount is already zero has
                                    ' OptnAmt reset to 0.
                                    If DSrc.Tables(0).Rows(k).Item("PendAmt") = 0 Then
                                        DSrc.Tables(0).Rows(k).Item("OptnAmt") = 0
                                    End If
                                End If

                            End If
                        End If
                    Next
                End If
            Else
                ' With no grid XML, the amount read at the start is spread across the account's
                ' overdue rows with the same overdue-first rule.
                For j As Integer = 0 To (DSrc.Tables(0).Rows.Count - 1)
                    If GetAcctID = DSrc.Tables(0).Rows(j).Item("AcctID") Then
                        If dblAmountBal > DSrc.Tables(0).Rows(j).Item("OverDueAmt") Then
                            dblAmountBal = dblAmountBal - DSrc.Tables(0).Rows(j).Item("OverDueAmt")
                            DSrc.Tables(0).Rows(j).Item("OptnAmt") = DSrc.Tables(0).Rows(j).Item("OverDueAmt")
                        Else
                            DSrc.Tables(0).Rows(j).Item("PendAmt") = DSrc.Tables(0).Rows(j).Item("OverDueAmt") - dblAmountBal
                            DSrc.Tables(0).Rows(j).Item("OptnAmt") = dblAmountBal
                            dblAmountBal = 0
                        End If
                    End If
                Next
            End If
            ' Every branch ends here. The updated overdue rows are saved as XML for the next
            ' postback, and the client script reads them to show the amounts.
            Me.hdnPendingApp.Value = objTDll.FnXMLInAttrFrmt(DSrc)
            Dim ScriptStr As String = "<SCRIPT language='javascript'>" & _
                      "function OnLoad()" & _
                      "{FnAssignAppropAmt('" & Me.ClientID & "');} OnLoad() </SCRIPT>"
            ' The key "AppropAmt" ties this script to the page; registering the same key again in
            ' one request does not add it a second time.
            Page.RegisterStartupScript("AppropAmt", ScriptStr)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds the current Currency to the pipe-separated list in hdnCurrency, then checks every entry
    ''' against the first one. For "INR|INR|USD", the third entry differs and "0" is returned. When
    ''' all entries match, no Return is reached, so the caller gets Nothing.
    ''' </summary>
    Private Function FnCheckCy() As String
        Try

            If Not (Me.hdnCurrency.Value = "") Then
                ' hdnCurrency keeps its value across postbacks, so the list grows by one entry on
                ' each call.
                Me.hdnCurrency.Value = Me.hdnCurrency.Value & "|" & Currency
            Else
                Me.hdnCurrency.Value = Currency
            End If


            If Not (Me.hdnCurrency.Value = "") Then
                Dim CycnSt() As String = Me.hdnCurrency.Value.Split("|")
                For k As Integer = 0 To CycnSt.Length - 1
                    If Not CycnSt(0) = CycnSt(k) Then
                        Return "0"
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' When HideGrid is Yes, the detail cell is shown, the add button is disabled, and FnHideDetail
    ''' runs on the client. Otherwise the cell is hidden and FnShowInDetail runs. The two cases
    ''' register different script keys.
    ''' </summary>
    Private Function FnHideGrid()
        Try
            If HideGrid = TTYesNo.Yes Then
                Me.TDDetail.Visible = True
                Me.btnAddToGrdTrans.Disabled = True

                Dim _ScriptGrdropdown As String = "<SCRIPT language='javascript'>function OnLoad()" & _
                         "{FnHideDetail('" & ClientID & "');} OnLoad() </SCRIPT>"
                Page.RegisterStartupScript("HideGrd", _ScriptGrdropdown)
            Else
                Me.TDDetail.Visible = False
                Dim _Script1Grdropdown As String = "<SCRIPT language='javascript'>function OnLoad()" & _
                         "{FnShowInDetail('" & ClientID & "');} OnLoad() </SCRIPT>"
                Page.RegisterStartupScript("ShowGrd", _Script1Grdropdown)
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills the narration from the fields that match the GL head group. For CSHINFO or any
    ''' unlisted group, the narration text is left as it is.
    ''' </summary>
    Private Function FnDefaultNarration()
        Try
            ''''''''''''cash''''''''''''''''''''''''''''''''''''
            If Me.hdnGLHeadGrp.Value = "CSHINFO" Then

            ElseIf Me.hdnGLHeadGrp.Value = "INSTRUINFO" Then
                ' Entries are joined with tab characters: the cheque label, then the cheque
                ' number.
                Me.TXTNarration.Text = Me.LTXTCHQNo.Text & vbTab & Me.TXTCHQNo.Text
            ElseIf Me.hdnGLHeadGrp.Value = "TFRINFO" Then
                ' For transfers, the operation label, operation ID and transfer account number are
                ' joined with tabs.
                Me.TXTNarration.Text = Me.LBLAOprtnID.Text & vbTab & Me.TXTAOprtnID.Text & vbTab & Me.TXTTrnACNo.Text
            End If

        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Copies the first Purpose element found in the XML in HdnActualApp into hdnPurpose, or clears
    ''' hdnPurpose when there is none. An empty HdnActualApp leaves hdnPurpose unchanged, and
    ''' malformed XML throws from LoadXml.
    ''' </summary>
    Private Function FnGetPurpose()
        Try
            Dim xDoc As New XmlDocument
            ' With no resolver, LoadXml does not fetch any external resource the XML refers to.
            xDoc.XmlResolver = Nothing
            Dim nList As XmlNodeList
            If Not (Me.HdnActualApp.Value = "") Then
                xDoc.LoadXml(Me.HdnActualApp.Value)
                nList = xDoc.GetElementsByTagName("Purpose")
                If nList.Count > 0 Then
                    ' InnerXml keeps any child markup inside Purpose, not only its text.
                    Me.hdnPurpose.Value = nList(0).InnerXml
                Else
                    Me.hdnPurpose.Value = ""
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Appends one charge row to dsCharge and fills it through FnAssignToDS at index intChrg. That
    ''' index is the new row only if calls run in order 0, 1, 2… after FnInitChrgDS. Any exception
    ''' is passed on to the caller.
    ''' </summary>
    Private Function FnFrameChrgRows(ByVal StrUnqID As String, ByVal DsChrg As DataSet, ByVal intChrg As Integer) As DataSet
        Dim i As Integer
        Dim dblNetAmt As Double
        Dim drNew As DataRow
        Dim DSdet As String
        Dim DtTable() As String

        Try

            Dim dsChrgnform As New DataSet
            Dim AccVal As String

            Dim LnAmt As Object = Me.Parent.FindControl("LBLLnAmt")

            ' The charge amount comes from the first row of the first table FnChrgRoutine returns.
            ' The arguments are taken from row intChrg of the charge list.
            dsChrgnform = FnChrgRoutine(StrUnqID, Me.GetPrdID, DsChrg.Tables(0).Rows(intChrg)("PrdChrgID"), _
            DsChrg.Tables(0).Rows(intChrg)("Amt"), DsChrg.Tables(0).Rows(intChrg)("Yrs"), _
            DsChrg.Tables(0).Rows(intChrg)("Mnths"), DsChrg.Tables(0).Rows(intChrg)("Days"), _
            DsChrg.Tables(0).Rows(intChrg)("CalcDays"))

            ' The new row is the last row, and the With block works on that row.
            drNew = dsCharge.Tables(0).NewRow           'Adding Empty Row
            dsCharge.Tables(0).Rows.Add(drNew)
            With dsCharge.Tables(0).Rows(dsCharge.Tables(0).Rows.Count - 1)
                .Item("HeadName") = "To A/C Transfer"
                .Item("BrID") = BrID
                .Item("AcctID") = GetAcctID
                .Item("PrdID") = GetPrdID
                .Item("TxnAmount") = dsChrgnform.Tables(0).Rows(0).Item("ChrgAmt")


                ' Each header detail row adds or fills a column named by its GLHeadName. The main
                ' head ("Y") carries the charge amount and every other head gets "0".
                For CtrlCount As Integer = 0 To dsHdrDet.Tables(0).Rows.Count - 1

                    If dsHdrDet.Tables(0).Rows(CtrlCount).Item("MainHead") = "Y" Then
                        Call FnAssignToDS(dsCharge, _
                                        dsHdrDet.Tables(0).Rows(CtrlCount).Item("GLHeadName"), _
                                        dsChrgnform.Tables(0).Rows(0).Item("ChrgAmt"), intChrg)
                    Else
                        Call FnAssignToDS(dsCharge, _
                                        dsHdrDet.Tables(0).Rows(CtrlCount).Item("GLHeadName"), _
                                        "0", intChrg)
                    End If
                Next


                .Item("AOprtnID") = DsChrg.Tables(0).Rows(intChrg)("ChrgBOID")
                .Item("TxnBranch") = BrID
                .Item("TxnProduct") = DsChrg.Tables(0).Rows(intChrg)("PrdID")
                .Item("TxnACNo") = DsChrg.Tables(0).Rows(intChrg)("AcctID")
                .Item("TxnJVNo") = Me.TXTJVNo.Text
                .Item("TxnChqSlNo") = " "
                .Item("TxnChqNo") = " "
                .Item("TxnChqDt") = " "
                .Item("TxnDraweeBnk") = " "
                .Item("TxnDraweeBrn") = " "
                .Item("TxnInFavour") = " "

                .Item("GLType") = Me.hdnGLType.Value
                .Item("GLHead") = Me.hdnGLHead.Value

                .Item("ValueDt") = Me.GetBusnsDt
                .Item("AvailDt") = Me.GetBusnsDt
                .Item("Narration") = Me.TXTNarration.Text
                .Item("Option") = "TTFR"
                .Item("PKID") = " "
                .Item("IDHID") = "N"
                .Item("AutoCr") = Me.hdnAutoCr.Value
                .Item("GLHeadGrp") = "TFRINFO"
                .Item("VchType") = "JV"
                .Item("TXTLSASRefNo") = Me.TXTLSASRefNo.Text
                ' For example, if hdnHdrUnqID is 1, this row gets 1 and the field becomes 2. On
                ' the next call this row gets 3 and the field becomes 3.
                If CDbl(Me.hdnHdrUnqID.Value) = 1 Then
                    .Item("HdrUnqID") = Me.hdnHdrUnqID.Value
                Else
                    .Item("HdrUnqID") = CDbl(Me.hdnHdrUnqID.Value) + 1
                End If

                ' Both serial counters go up on every framed row, and the group serial number is
                ' kept equal to the new initial serial number.
                Me.hdnHdrUnqID.Value = (CDbl(Me.hdnHdrUnqID.Value) + 1)
                Me.hdnInitSlNo.Value = (CDbl(Me.hdnInitSlNo.Value) + 1)
                Me.hdnInsGrpSlNo.Value = Me.hdnInitSlNo.Value

                ' hdnChargeID ends up holding the charge ID of the last row framed.
                hdnChargeID.Value = DsChrg.Tables(0).Rows(intChrg)("PrdChrgID")
                .Item("InsGrpSlNo") = Me.hdnInsGrpSlNo.Value

                .Item("IsIDH") = " "
                .Item("GrdRecStatus") = "NI"

                .Item("TokenNo") = 0

                .Item("TmpVch") = " "
                .Item("Purpose") = "Auto"
                .Item("AcctName") = " "

                .Item("ChargeID") = DsChrg.Tables(0).Rows(intChrg)("PrdChrgID")
                .Item("DTXTAOprtnID") = DsChrg.Tables(0).Rows(intChrg)("OprtnName")

                .Item("DLTXTTrnProduct") = ""
                .Item("DLTXTTrnACNo") = ""
                .Item("DLTXTTrnBranchName") = ""

                ' Format is "ControlID.ColumnName" entries separated by ":". Any "_suffix" on the
                ' control ID is dropped before the lookup in the parent. An entry with no "." or
                ' an unknown control ID fails here and is passed on by the catch below.
                Dim val As String = GrdHdnCtrlList
                Dim ItmsCtrlList() As String = val.Split(":")
                For ListCnt As Integer = 0 To ItmsCtrlList.Length - 1
                    DtTable = ItmsCtrlList(ListCnt).Split(".")
                    Dim Parts() As String = DtTable(0).Split("_")
                    If Parts.Length > 1 Then
                        DtTable(0) = Parts(0)
                    End If
                    Dim objCtrl As Object = Me.Parent.FindControl(DtTable(0))
                    ' The match is on the exact runtime type name, so a subclass of one of these
                    ' controls falls through to the TextBox cast.
                    DSdet = objCtrl.GetType().Name
                    If DSdet = "DropDownList" Then
                        DtTable(0) = CType(objCtrl, DropDownList).SelectedValue
                    ElseIf DSdet = "TTDateWeb" Then
                        DtTable(0) = CType(objCtrl, TTDateWeb.TTControl.TTDateWeb).Text
                    ElseIf DSdet = "CheckBox" Then
                        If Not CType(objCtrl, CheckBox).Checked Then
                            DtTable(0) = "N"
                        Else
                            DtTable(0) = "Y"
                        End If
                    ElseIf DSdet = "HtmlInputHidden" Then
                        DtTable(0) = CType(objCtrl, HtmlInputHidden).Value
                    Else
                        ' Any control type not listed above is cast to TextBox, and a control that
                        ' is not a TextBox throws here.
                        DtTable(0) = CType(objCtrl, TextBox).Text
                    End If

                    ' DtTable(0) now holds the control's value and DtTable(1) the target column.
                    ' For example, a checked box in the entry "ChkX_1.Flag" writes "Y" into column
                    ' Flag.
                    Call FnAssignToDS(dsCharge, DtTable(1), DtTable(0), intChrg)
                Next
            End With
            ' intcntch counts the rows framed. The method returns the shared dsCharge set, not the
            ' DsChrg argument.
            intcntch += 1
            Return dsCharge
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Writes one string value into a cell of the first table, and adds the column as a String
    ''' column first if it does not exist yet. This lets GL head and control-list names become
    ''' columns when they are first used.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, _
                                  ByVal ItmVal As String, ByVal RowID As Integer)

        Try
            If Not (DSet.Tables(0).Columns.Contains(ItmName)) Then
                DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            End If
            ' RowID must already exist in the table, and a Nothing value throws when ToString is
            ' called on it.
            DSet.Tables(0).Rows(RowID).Item(ItmName) = ItmVal.ToString
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces dsCharge with a new set holding one table, ITEMDET, with the fixed columns that
    ''' FnFrameChrgRows fills. Any rows or dynamic columns from earlier calls are dropped.
    ''' </summary>
    Private Function FnInitChrgDS()

        Try
            Dim arrlist(2) As String

            Dim DCnch As System.Data.DataColumnCollection

            dsCharge = New DataSet

            dsCharge.Tables.Add("ITEMDET")

            DCnch = dsCharge.Tables(0).Columns

            With DCnch
                .Add("HeadName", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))

                .Add("TxnAmount", Type.GetType("System.String"))
                .Add("AOprtnID", Type.GetType("System.String"))
                .Add("TxnBranch", Type.GetType("System.String"))

                .Add("TxnProduct", Type.GetType("System.String"))
                .Add("TxnACNo", Type.GetType("System.String"))
                .Add("TxnJVNo", Type.GetType("System.String"))
                .Add("TxnChqSlNo", Type.GetType("System.String"))
                .Add("TxnChqNo", Type.GetType("System.String"))
                .Add("TxnChqDt", Type.GetType("System.String"))
                .Add("TxnDraweeBnk", Type.GetType("System.String"))
                .Add("TxnDraweeBrn", Type.GetType("System.String"))
                .Add("TxnInFavour", Type.GetType("System.String"))

                .Add("GLType", Type.GetType("System.String"))
                .Add("GLHead", Type.GetType("System.String"))
                .Add("ValueDt", Type.GetType("System.String"))

                .Add("AvailDt", Type.GetType("System.String"))
                .Add("Narration", Type.GetType("System.String"))
                .Add("Option", Type.GetType("System.String"))
                .Add("PKID", Type.GetType("System.String"))
                .Add("IDHID", Type.GetType("System.String"))

                .Add("AutoCr", Type.GetType("System.String"))
                .Add("GLHeadGrp", Type.GetType("System.String"))
                .Add("VchType", Type.GetType("System.String"))

                .Add("HdrUnqID", Type.GetType("System.String"))

                .Add("InsGrpSlNo", Type.GetType("System.String"))
                .Add("IsIDH", Type.GetType("System.String"))

                .Add("GrdRecStatus", Type.GetType("System.String"))

                ' TokenNo is the only column that is not a String, and FnFrameChrgRows sets it to
                ' the integer 0.
                .Add("TokenNo", Type.GetType("System.Int32"))
                .Add("TmpVch", Type.GetType("System.String"))

                .Add("Purpose", Type.GetType("System.String"))
                ' FnFrameChrgRows does not fill TxnID, FASTxnID or BRSID, so new rows leave them
                ' as DBNull.
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))

                .Add("ChargeID", Type.GetType("System.String"))
                .Add("AcctName", Type.GetType("System.String"))

                .Add("DTXTAOprtnID", Type.GetType("System.String"))

                .Add("DLTXTTrnProduct", Type.GetType("System.String"))
                .Add("DLTXTTrnACNo", Type.GetType("System.String"))
                .Add("DLTXTTrnBranchName", Type.GetType("System.String"))
                .Add("BRSID", Type.GetType("System.String"))
                .Add("TXTLSASRefNo", Type.GetType("System.String"))

            End With

        Catch
            Throw
        End Try
    End Function
#End Region
  ''' <summary>
  ''' Registers a startup script under the key "SetFocus" that calls the client function
  ''' SetlmntFocus when the page loads.
  ''' </summary>
  Public Function Focus()
        Try

            Dim _ScriptGrdropdown As String = "<SCRIPT language='javascript'>function OnLoad()" & _
                                           "{SetlmntFocus();} OnLoad() </SCRIPT>"
            Page.RegisterStartupScript("SetFocus", _ScriptGrdropdown)

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Looks up the product type for the current Operation and writes a balance table into DivPend.
    ''' Each cell span names a field with dataFld: OverDueAmt, PendAmt and the other fields of the
    ''' overdue rows.
    ''' </summary>
    Private Function FnBuildPendingTable()
        Try
            Dim sGrid As String
            Dim PrdType As String
            dsBusn = New DataSet
            If Not (Me.Operation = "") Then
                ' The lookup is keyed with "BOPT_" plus the session ID. It is skipped when
                ' Operation is empty, and PrdType is then left unset.
                dsBusn = objBusnOptn.Fn_SAM_sSelOprtnPrdID("BOPT_" & Session.SessionID, Me.Operation, "")
                If Not (dsBusn.Tables.Count = 0) Then
                    If Not (dsBusn.Tables(0).Rows.Count = 0) Then
                        PrdType = dsBusn.Tables(0).Rows(0).Item("PrdType")
                    End If
                End If
            End If
            sGrid = "<TABLE class='THTMLTbl' dataSrc='#PendApprop' cellSpacing='1' border='1'>" & _
                        "<thead class='THTMLHdr'>" & _
                        "<tr><th align='center' colSpan='4'>Balance Detail</th>" & _
                        "</tr><TR>" & _
                        "<th>OptnType</th>" & _
                        "<th>"
            ' Only DEP changes the headings. LON, any other type and an unset type all get the Due
            ' and Proposed Due headings.
            If PrdType = "LON" Then
                sGrid &= "Due</th><th>Proposed Due</th>"
            ElseIf PrdType = "DEP" Then
                sGrid &= "Clear</th><th>Proposed</th>"
            Else
                sGrid &= "Due</th><th>Proposed Due</th>"

            End If

            ' The Due or Clear heading shows OverDueAmt and the Proposed heading shows PendAmt,
            ' the two values FnAppropriate sets.
            sGrid &= _
                        "<th>O/S Amt</th>" & _
                        "<th>AdvColln</th>" & _
                        "<th>Others</th></TR>" & _
                        "</thead>" & _
                        "<TBODY>" & _
                        "<tr>" & _
                        "<td><span dataFld='OptnType'></span></td>" & _
                        "<td align='right'><span dataFld='OverDueAmt'></span></td>" & _
                        "<td align='right'><span dataFld='PendAmt'></span></td>" & _
                        "<td align='right'><span dataFld='OSAmt'></span></td>" & _
                        "<td align='right'><span dataFld='AdvColln'></span></td>" & _
                        "<td align='right'><span dataFld='Others'></span></td>" & _
                        "</tr>" & _
                        "</TBODY>" & _
                        "<tfoot>" & _
                        "</tfoot>" & _
                   "</TABLE>"
            ' The markup replaces the whole content of DivPend on each call.
            DivPend.InnerHtml = sGrid
        Catch
            Throw
        End Try
    End Function
End Class
