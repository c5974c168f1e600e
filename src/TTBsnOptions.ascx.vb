' Builds a form of one labelled amount text box per option head that the business layer returns
' for this session and operation, then records those boxes' client ids and the grid column layouts
' in hidden fields and ViewState for the page's client scripts. FnCreateCtrls builds the boxes and
' layout strings, and FnInitResultDS builds a result table whose middle columns follow the same
' head list. FnIDHFetch fills the form from a stored record and pushes each head's amount into the
' matching dynamic box by client id. Clear, FnFillCtrls and the smaller helpers reset or fill
' fields and queue startup scripts. The methods share state through fields such as dsBusn,
' _GridColumns, _TotalColumns, _DynColumns and hdnTotCtrls.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Web
Imports System.Web.UI.ScriptManager
Imports VB = Microsoft.VisualBasic
Partial Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl
#Region "Function"
    ''' <summary>
    ''' The body runs once on a first request, while strStatus is not "1", and on every postback.
    ''' Dynamic controls have to be recreated on each postback so that ASP.NET can restore their
    ''' posted values and view state. Each Catch rethrows the exception unchanged.
    ''' </summary>
    Public Function FnCreateCtrls()
        Try
            FnBuildPendingTable()
            Dim intj As Integer
            Dim Ctr As Integer
            If strStatus <> "1" Or Page.IsPostBack = True Then
                dsBusn = New DataSet
                FnCheckSetlmntOptnCnt()
                ' The "BOPT_" & SessionID key is also used by FnInitResultDS, FnIDHFetch and
                ' FnFillCtrls, so all of them read option data for the same session.
                dsBusn = objBusnOptn.Fn_SAM_sSelOprsOptions("BOPT_" & Session.SessionID, Operation)
                GetGLHeadXML = objTDll.FnDSToXML(dsBusn)
                If dsBusn.Tables(0).Rows.Count <> 0 Then
                    ' intj is never assigned, so it is 0 here and intCnt becomes 100 divided by
                    ' the row count; for example, 4 rows gives 25.
                    intCnt = dsBusn.Tables(0).Rows.Count + intj
                    intCnt = 100 / intCnt
                    Dim result As String
                    Dim resultant As String
                    Dim ctrllabel As Label
                    Dim ctrltxtbox As TextBox
                    Dim strscript As String
                    Dim Srcbox As String
                    If _BusnColumns <> "" Then
                        ' Each grid column entry has the form header:width:alignment:field and
                        ' ends with a comma, and _BusnColumns entries are inserted between the
                        ' Option and TxnAmount columns.
                        _GridColumns = "Option:100px:Left:HeadName," & FnBuildClmStr(intCnt) & "TxnAmount:200px:Right:TxnAmount,"
                    Else
                        _GridColumns = "Option:100px:Left:HeadName,TxnAmount:200px:Right:TxnAmount,"
                    End If
                    strStat = "1"
                    hdnTotCtrls.Value = ""
                    For i = 0 To dsBusn.Tables(0).Rows.Count - 1
                        ctrlRow = New HtmlTableRow
                        ctrllabel = New Label
                        ' The label's ID uses the raw head name, while its text swaps underscores
                        ' for spaces, so "Service_Tax" is shown as "Service Tax".
                        result = dsBusn.Tables(0).Rows(i).Item("GLHeadName")
                        resultant = result.Replace("_", " ")
                        ctrlCell = New HtmlTableCell
                        ctrlCell.Width = "20%"
                        ctrlCell.BgColor = "#D5E2F3"
                        ctrlCell.Controls.Add(ctrllabel)
                        ctrlCell.Controls(0).ID = "LBL" & result
                        ctrllabel.Text = resultant
                        ctrllabel.CssClass = "mandatorylabel"
                        ctrlRow.Cells.Add(ctrlCell)

                        ctrltxtbox = New TextBox
                        result = dsBusn.Tables(0).Rows(i).Item("GLHeadName")
                        ctrlCell = New HtmlTableCell
                        ctrlCell.BgColor = "#ffefd5"
                        ctrlCell.Width = "80%"
                        ctrlCell.Controls.Add(ctrltxtbox)
                        ' The client handlers keep entry numeric, and the 15-character limit caps
                        ' how large an amount can be typed.
                        ctrltxtbox.MaxLength = 15
                        ctrltxtbox.EnableViewState = True
                        ctrltxtbox.Attributes.Add("onfocus", "fnOnFocusTTBsn(this,event);")
                        ctrltxtbox.Attributes.Add("onblur", "fnOnLostFocus(this,'F',event);")
                        ctrltxtbox.Attributes.Add("onkeypress", "fnNumkeypress(this,2,1,1000000000000,'Y',event);")
                        ctrltxtbox.Attributes.Add("onpropertychange", "fnNumonly(this,'N',event);")

                        ctrltxtbox.CssClass = "textfocusout"
                        ctrltxtbox.TabIndex = 0
                        ' A head whose WaiveAllowed is "N" gets a read-only box, so its amount
                        ' cannot be typed over.
                        If dsBusn.Tables(0).Rows(i).Item("WaiveAllowed") = "N" Then
                            ctrltxtbox.ReadOnly = True
                        End If
                        ctrlCell.Controls(0).ID = "TXT" & result
                        ctrlRow.Cells.Add(ctrlCell)
                        CtrlTable.Rows.Add(ctrlRow)
                        ' The id the hide script names; an ID "TR1" would clash with the markup's Tr1.
                        ctrlRow.Attributes.Add("id", Me.ClientID & "_TR" & i)

                        ' Heads with Default "N" and a blank or zero box are hidden in the browser
                        ' by id, so the id in this script has to match the row's id attribute set
                        ' just above.
                        If dsBusn.Tables(0).Rows(i).Item("Default") = "N" And (ctrltxtbox.Text = "" Or ctrltxtbox.Text = "0") Then
                            Srcbox = "<SCRIPT language='javascript'>function OnLoad(){eval(document.getElementById('" & Me.ClientID & "_TR" & i & "')).style.display='none';} OnLoad() </SCRIPT>"
                            Page.RegisterStartupScript("Style", Srcbox)
                        End If
                        ' For heads A and B in a control whose ClientID is "uc", hdnTotCtrls grows
                        ' to "uc_TXTA,uc_TXTB," before the trailing comma is removed after the
                        ' loop.
                        hdnTotCtrls.Value = hdnTotCtrls.Value & Me.ClientID & "_TXT" & result & ","
                        If _DynColumns = "" Then
                            ' _DynColumns holds controlId.field pairs, each ending in ':'. The
                            ' first pair always maps the TxnAmount box, giving
                            ' "uc_TXTTxnAmount.TxnAmount:uc_TXTA.A:".
                            _DynColumns = Me.ClientID & "_TXTTxnAmount.TxnAmount:" & Me.ClientID & "_TXT" & result & "." & result & ":"
                        Else
                            _DynColumns = _DynColumns & Me.ClientID & "_TXT" & result & "." & result & ":"
                        End If
                        ' This is rebuilt on every pass, so after heads A and B it is
                        ' "uc_TXTTxnAmount,uc_TXTA,uc_TXTB,". It keeps its trailing comma, unlike
                        ' hdnTotCtrls.
                        _TotalColumns = Me.ClientID & "_TXTTxnAmount," & hdnTotCtrls.Value
                        _GridColumns = _GridColumns & resultant & ":200px:Right:" & result & ","
                    Next
                    ' This strips the final comma, giving "uc_TXTA,uc_TXTB". It runs only when at
                    ' least one row exists, so the value is never empty here.
                    hdnTotCtrls.Value = hdnTotCtrls.Value.Remove(hdnTotCtrls.Value.Length - 1, 1)
                Else
                    If _BusnColumns <> "" Then
                        _GridColumns = "Option:100px:Left:HeadName," & FnBuildClmStr(Ctr) & "TxnAmount:200px:Right:TxnAmount,"
                    Else
                        _GridColumns = "Option:100px:Left:HeadName,TxnAmount:200px:Right:TxnAmount,"
                    End If
                    ' With no option heads, the TxnAmount box is prefixed to whatever
                    ' _TotalColumns already held, and hdnTotCtrls is left empty. Clear and
                    ' FnIDHFetch test hdnTotCtrls to skip their amount-field scripts.
                    _TotalColumns = Me.ClientID & "_TXTTxnAmount," & _TotalColumns
                    hdnTotCtrls.Value = ""
                End If
                strStatus = "1"
                ' The layout strings are saved in ViewState and hdnDynColumns so that later
                ' requests and client scripts see the same columns that were built here.
                Me.ViewState("DisplayFld") = _DisplayFlds
                Me.ViewState("GrdColumns") = _GridColumns
                Me.ViewState("TotColumns") = _TotalColumns
                Me.ViewState("HdnColumns") = _HiddenColumns
                Me.ViewState("DataSrc") = GrdTrans.DataSrc
                Me.ViewState("CtrlList") = strCtrlList
                Me.ViewState("KeyFields") = GetKeyFields

                hdnDynColumns.Value = _DynColumns
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Resets the grid, the fixed text boxes and the hidden state fields. Dynamic amount boxes are
    ''' cleared by the client-side FnClearAmtFlds, and only when hdnTotCtrls shows that
    ''' FnCreateCtrls built some.
    ''' </summary>
    Public Function Clear()
        Try
            GrdTrans.ClearGrid()
            TXTOption.Text = ""
            TXTOptionName.Text = ""
            TXTCHQSlNo.Text = ""
            TXTCHQNo.Text = ""
            TXTDraweeBnk.Text = ""
            TXTDraweeBrn.Text = ""
            TXTInFavour.Text = ""
            TXTJVNo.Text = ""
            TXTNarration.Text = ""
            TTDCHQDt.Text = ""
            TXTTrnACNo.Text = ""
            TXTLSASRefNo.Text = ""
            TXTTxnAmount.Text = ""
            TXTTokenNo.Text = ""
            TXTAOprtnID.Text = ""
            TXTBRSID.Text = ""


            Dim strscript As String
            Dim Srcbox As String
            Dim value As Boolean = False
            hdnHdrVal.Value = ""
            hdnFLG.Value = ""
            hdnAutoPost.Value = ""
            hdnTxnAmount.Value = ""
            If Not hdnHdrVal.Value = "" Then
                Srcbox = "<SCRIPT language='javascript'>StrCtrlName='" & Me.ClientID & "'; FnLockHdrCtrl('" & value & "')</SCRIPT>"
                Page.RegisterStartupScript("EnbHdrCtrl", Srcbox)
            End If
            ' The transaction selector is left with a single selected item "1". FillCBONewTxn
            ' rebuilds it with the full list.
            With CBONewTxn
                .ClearSelection()
                .Items.Clear()
                .Items.Add("1")
                .Items(0).Selected = True
                hdnGenUnqID.Value = 1
                hdnHdrUnqID.Value = 1
            End With
            hdnUnqID.Value = 0
            hdnGenUnqID.Value = 0
            hdnInitSlNo.Value = 0
            GetAcctID = ""
            GetActualApp = ""
            GetPendingApp = ""
            If Not hdnTotCtrls.Value = "" Then
                strscript = "<SCRIPT language='javascript'>function OnLoad(){FnClearAmtFlds('" & Me.ClientID & "');} OnLoad() </SCRIPT>"
                Page.RegisterStartupScript("ClearCtrl", strscript)
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Queues the client gridLoad call with the grid id, an id built from ScreenID and Operation,
    ''' the control list and the add button id. Every value is placed inside single-quoted script
    ''' strings.
    ''' </summary>
    Public Function FnGridLoad()
        Try
            Dim strscript As String
            strscript = "<SCRIPT language='javascript'>function OnLoad(){gridLoad('" & Me.ClientID & "_GrdTrans','" & Me.ClientID & "_OPRTN_" & ScreenID & "_" & Operation & "','" & strCtrlList & "','" & Me.ClientID & "_btnAddToGrdTrans','Y'); '" & StrGrdXMl & "'} OnLoad() </SCRIPT>"

            Page.RegisterStartupScript("GrdLoad", strscript)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' The list is "New Txn" followed by 1 to GetHdrCnt, so position n holds the text n; with
    ''' GetHdrCnt = 3 the items are New Txn, 1, 2, 3. When GetHdrCnt is 0 the list is left as it
    ''' was.
    ''' </summary>
    Public Function FillCBONewTxn()
        Try
            Dim cnt As Integer
            If GetHdrCnt <> 0 Then
                With CBONewTxn
                    .ClearSelection()
                    .Items.Clear()
                    .Items.Add("New Txn")
                    For i = 1 To GetHdrCnt
                        CBONewTxn.Items.Add(i)
                    Next
                    If Not hdnNewTxn.Value = "N" Then
                        ' hdnGenUnqID is used as a list position, so it must lie between 0 and
                        ' GetHdrCnt. Position 0 selects "New Txn", and a value beyond the list
                        ' throws.
                        .Items(hdnGenUnqID.Value).Selected = True
                    Else
                        CBONewTxn.Items.FindByValue("New Txn").Selected = True
                    End If
                End With
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Loads a stored record: it looks up the header keys for HDNIDHPK, fetches that record's
    ''' detail rows, and copies them into the fixed fields and the dynamic amount boxes, which are
    ''' then disabled.
    ''' </summary>
    Public Function FnIDHFetch()
        Try
            Dim dsdisplay As New DataSet
            Dim drResult As DataRow
            Dim dsIDHResult As DataSet
            Dim intSNo As Integer = 0
            Dim strHdrID, strInsGrpID, strInsGrpSlNo, strAcctID As String
            Dim txnresult As Double
            Dim strResult As String
            dsIDHResult = New DataSet
            If Not HDNIDHPK.Value = "" Then
                HDNIsIDH.Value = "Y"
            End If
            Enabled = False
            ' If the lookup returns no table or no row, strHdrID, strInsGrpID and strInsGrpSlNo
            ' stay Nothing and are passed to the detail fetch that way.
            dsIDHResult = objBusnOptn.Fn_SAM_sSelIDHParam(strAcctID, HDNIDHPK.Value)
            If dsIDHResult.Tables.Count <> 0 Then
                If dsIDHResult.Tables(0).Rows.Count <> 0 Then
                    Dim drIDHFetch As DataRow = dsIDHResult.Tables(0).Rows(0)

                    strHdrID = drIDHFetch.Item("HdrPK")
                    strInsGrpID = drIDHFetch.Item("InsGrpID")
                    strInsGrpSlNo = drIDHFetch.Item("InsGrpSlNo")
                End If
            End If
            dsdisplay = objTDll.FnXMLToDS(objBusnOptn.Fn_SAM_sSelIDHDetails("BOPT_" & Session.SessionID, GetMnuID, Operation, strHdrID, strInsGrpID, strInsGrpSlNo, GetAcctID), "")

            Dim strscript As String

            ' Rebuilds dsResult with a fresh schema and one empty row.
            FnInitResultDS()

            drResult = dsResult.Tables(0).NewRow
            dsResult.Tables(0).Rows.Add(drResult)

            Dim drrow As DataRow
            drrow = dsResult.Tables(0).Rows(intSNo)
            ' Header fields come from the first detail row alone, so the fetch must return at
            ' least one row. Most columns are read without a null check.
            TXTTrnBranch.Text = dsdisplay.Tables(0).Rows(0).Item("TxnBrID")
            TXTLSASRefNo.Text = dsdisplay.Tables(0).Rows(0).Item("TXTLSASRefNo")
            hdnTxnPrdID.Value = dsdisplay.Tables(0).Rows(0).Item("TxnPrdID")
            TXTTrnACNo.Text = dsdisplay.Tables(0).Rows(0).Item("TxnAcctNo")
            TXTAOprtnID.Text = dsdisplay.Tables(0).Rows(0).Item("AOprtnID")
            TXTJVNo.Text = dsdisplay.Tables(0).Rows(0).Item("TxnJVNo")
            TXTCHQSlNo.Text = dsdisplay.Tables(0).Rows(0).Item("instrslno")
            TXTCHQNo.Text = dsdisplay.Tables(0).Rows(0).Item("InstrNo")
            ' Only InstrDt, ValueDt and AvailDt are checked for DBNull, and they become empty text
            ' when null.
            If Not dsdisplay.Tables(0).Rows(0).IsNull("InstrDt") Then
                TTDCHQDt.Text = dsdisplay.Tables(0).Rows(0).Item("InstrDt")
            Else
                TTDCHQDt.Text = ""
            End If
            TXTDraweeBnk.Text = dsdisplay.Tables(0).Rows(0).Item("DrawnBnk")
            TXTDraweeBrn.Text = dsdisplay.Tables(0).Rows(0).Item("DrawnBr")
            TXTInFavour.Text = ""
            hdnGLType.Value = dsdisplay.Tables(0).Rows(0).Item("GLHeadIdCD")
            hdnGLHead.Value = dsdisplay.Tables(0).Rows(0).Item("GLHead")
            If Not dsdisplay.Tables(0).Rows(0).IsNull("ValueDt") Then
                TTDValueDt.Text = dsdisplay.Tables(0).Rows(0).Item("ValueDt")
            Else
                TTDValueDt.Text = ""
            End If
            If Not dsdisplay.Tables(0).Rows(0).IsNull("AvailDt") Then
                TTDAvailDt.Text = dsdisplay.Tables(0).Rows(0).Item("AvailDt")
            Else
                TTDAvailDt.Text = ""
            End If
            TXTNarration.Text = dsdisplay.Tables(0).Rows(0).Item("Narration")
            TXTOption.Text = dsdisplay.Tables(0).Rows(0).Item("SetGLHeadID")
            hdnPKID.Value = dsdisplay.Tables(0).Rows(0).Item("PK_ID")
            HDNIsIDH.Value = "Y"
            hdnIDHID.Value = dsdisplay.Tables(0).Rows(0).Item("IDHID")
            hdnAutoCr.Value = dsdisplay.Tables(0).Rows(0).Item("AutoCr")
            hdnGLHeadGrp.Value = dsdisplay.Tables(0).Rows(0).Item("GLHeadGrp")
            hdnVchType.Value = dsdisplay.Tables(0).Rows(0).Item("VchType")
            hdnHdrUnqID.Value = 1
            hdnInsGrpSlNo.Value = dsdisplay.Tables(0).Rows(0).Item("InsGrpSlNo")
            TXTTokenNo.Text = dsdisplay.Tables(0).Rows(0).Item("TokenNo")
            hdnTmpVch.Value = dsdisplay.Tables(0).Rows(0).Item("TmpVch")
            ' Each detail row carries one head's amount. TXTTxnAmount shows the running sum, so
            ' rows of 100 and 50.5 leave it at 150.5.
            For j As Integer = 0 To dsdisplay.Tables(0).Rows.Count - 1
                Dim ctrltxtbox As New TextBox
                ' The throwaway TextBox only supplies an id string. That string follows the
                ' ClientID_TXT<GLHeadName> pattern that FnCreateCtrls records in hdnTotCtrls, so
                ' the script can find the rendered box.
                ctrltxtbox.ID = Me.ClientID & "_TXT" & dsdisplay.Tables(0).Rows(j).Item("GLHeadName")
                txnresult = txnresult + dsdisplay.Tables(0).Rows(j).Item("TxnAmt")
                TXTTxnAmount.Text = txnresult
                ' Assigning True to a String gives "True", and ToLower turns it into the script
                ' literal true, so each filled box is disabled.
                Dim j1 As String = True
                Dim strScript1 As String = "<script language='javascript'>"
                strScript1 &= "document.getElementById('" & ctrltxtbox.ID & "').value = " & dsdisplay.Tables(0).Rows(j).Item("TxnAmt")
                strScript1 += ";document.getElementById('" + ctrltxtbox.ID + "').disabled = " + j1.ToLower
                strScript1 += "</script>"
                ' These scripts are appended inline to CtrlVal's markup rather than registered, so
                ' they run where CtrlVal renders and need the amount boxes to be in the page by
                ' then.
                CtrlVal.InnerHtml += vbCrLf + strScript1
            Next
            If hdnTotCtrls.Value <> "" Then
                strscript = "<SCRIPT language='javascript'>function OnLoad(){FnEnableAmtFlds('" & Me.ClientID & "',true);} OnLoad() </SCRIPT>"
                Page.RegisterStartupScript("DisCtrl", strscript)
            End If
            drrow = Nothing
            txnresult = 0
            intSNo = intSNo + 1
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Defines the ITEMDET result table: five fixed leading columns, then one column per option
    ''' head from the same session fetch that FnCreateCtrls uses, then the fixed trailing columns.
    ''' Every column holds strings.
    ''' </summary>
    Private Function FnInitResultDS()
        Dim ucolResult As DataColumnCollection
        Try
            Dim strdate(2) As String
            Dim utype As Type
            dsResult = New DataSet
            dsResult.Tables.Add("ITEMDET")
            ucolResult = dsResult.Tables(0).Columns

            Dim dsBusn As DataSet
            dsBusn = New DataSet
            dsBusn = objBusnOptn.Fn_SAM_sSelOprsOptions("BOPT_" & Session.SessionID, Operation)
            With ucolResult
                .Add("HeadName", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("TxnAmount", Type.GetType("System.String"))
                ' DataColumnCollection.Add throws on a duplicate name, so a repeated GLHeadName,
                ' or one equal to a fixed column such as Narration, makes this fail.
                For i As Integer = 0 To dsBusn.Tables(0).Rows.Count - 1
                    .Add(dsBusn.Tables(0).Rows(i).Item("GLHeadName"), Type.GetType("System.String"))
                Next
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
                .Add("TokenNo", Type.GetType("System.String"))
                .Add("TmpVch", Type.GetType("System.String"))
                .Add("CyID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("TXTLSASRefNo", Type.GetType("System.String"))
            End With

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' With Visible = False these rows are not rendered at all, so client script cannot show them
    ''' again.
    ''' </summary>
    Private Function FnDisableTableRows()
        Try
            trACTRN.Visible = False
            trBrn.Visible = False
            trCash.Visible = False
            trCQEDRF.Visible = False
            trDate.Visible = False
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Adds the TxnAmount box to _TotalColumns and replaces the grid with two half-width columns,
    ''' Option and TXNAMOUNT. The result is saved straight to ViewState.
    ''' </summary>
    Private Function FnCreateAmtFld()
        Try
            _TotalColumns = _TotalColumns & Me.ClientID & "_TXTTxnAmount,"
            _GridColumns = "Option:50%:Left:Option,TXNAMOUNT:50%:Right:TXNAMOUNT,"
            Me.ViewState("GrdColumns") = _GridColumns
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns each name:width entry of _BusnColumns into a left-aligned grid column. For example,
    ''' "Chq:80px,Bank:120px" gives "Chq:80px:Left:Chq,Bank:120px:Left:Bank,". Every entry needs a
    ''' colon, and a trailing comma in _BusnColumns yields an entry without one, which throws.
    ''' </summary>
    Private Function FnBuildClmStr(ByVal intk As Integer) As String
        Try
            Dim strColumnArray(), strSetlmnt As String
            strColmnList = ""
            strColumnList = _BusnColumns.Split(",")
            For i = 0 To UBound(strColumnList)
                strColumnArray = strColumnList(i).Split(":")
                strColmnList = strColmnList & strColumnArray(0) & ":" & strColumnArray(1) & ":Left:" & strColumnArray(0) & ","
            Next
            Return strColmnList
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Registers under the key "focus", which FnFillCtrls also uses. Page.RegisterStartupScript
    ''' keeps only the first script registered under a key in a request.
    ''' </summary>
    Private Function SetFocus(ByVal ctrl As String)
        Try
            Dim strscript As String
            strscript = "<SCRIPT language='javascript'>document.getElementById('" & ctrl & "').focus() </SCRIPT>"
            Page.RegisterStartupScript("focus", strscript)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Looks up the option typed into TXTOption and, when found, copies its id, name and GL
    ''' settings into the form before the client shows its pending details.
    ''' </summary>
    Private Function FnFillCtrls()
        Try
            Dim strscript As String
            dsBusn = New DataSet
            strResult = objBusnOptn.Func_SAM_sSelOptionName("BOPT_" & Session.SessionID, TXTOption.Text, Operation, GetMnuID)
            ' An empty lookup result registers no script, so neither validation nor the
            ' pending-detail display runs.
            If strResult <> "" Then
                dsBusn = objTDll.FnXMLToDS(strResult, "")
                If dsBusn.Tables.Count <> 0 Then
                    If dsBusn.Tables(0).Rows.Count <> 0 Then
                        Dim drBusn As DataRow = dsBusn.Tables(0).Rows(0)
                        TXTOption.Text = drBusn.Item("SetlmntID")
                        TXTOptionName.Text = drBusn.Item("SetlmntName")
                        hdnGLType.Value = drBusn.Item("GLHeadIdCD")
                        hdnGLHead.Value = drBusn.Item("GLHeadID")
                        hdnGLHeadGrp.Value = drBusn.Item("GLHeadGrp")
                        hdnAutoCr.Value = drBusn.Item("AutoCr")
                        hdnIDHID.Value = drBusn.Item("IDHID")
                        hdnVchType.Value = drBusn.Item("VchType")
                        drBusn = Nothing
                        strscript = "<SCRIPT language='javascript'>function OnLoad(){strClick='Y';FnShowPendingDet('" & Me.ClientID & "');} OnLoad()  </SCRIPT>"
                        Page.RegisterStartupScript("focus", strscript)
                    Else
                        ' When the XML holds no matching row, FnSetlmntVald runs before the
                        ' pending-detail display.
                        strscript = "<SCRIPT language='javascript'>function OnLoad(){FnSetlmntVald('" & Me.ClientID & "');strClick='Y';FnShowPendingDet('" & Me.ClientID & "');} OnLoad()  </SCRIPT>"
                        Page.RegisterStartupScript("focus", strscript)
                    End If
                Else
                    strscript = "<SCRIPT language='javascript'>function OnLoad(){FnSetlmntVald('" & Me.ClientID & "');strClick='Y';FnShowPendingDet('" & Me.ClientID & "');} OnLoad()  </SCRIPT>"
                    Page.RegisterStartupScript("focus", strscript)
                End If

            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Registers the client-side FnEnableCtrls call for this control's id.
    ''' </summary>
    Private Function FnEnableCtrl()
        Try
            Dim strscript As String
            strscript = "<SCRIPT language='javascript'>function OnLoad(){FnEnableCtrls('" & Me.ClientID & "');} OnLoad() </SCRIPT>"
            Page.RegisterStartupScript("EnCtrl", strscript)
        Catch
            Throw
        End Try
    End Function
#End Region


End Class
