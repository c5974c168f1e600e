' Frames charges for a transaction option into a grid and exposes the control's settings, most of
' them kept in hidden fields so they survive postbacks and can be read by client script.
' Fn_SAM_sFrameChrgs fetches the charges for the current option, branch, product, account and
' business date. Each non-adjustment charge is framed into rows and appended to the grid XML
' behind GetXML. Each adjustment charge is merged by FnAppendChrgs into the actual-applied XML
' held in HdnActualApp. Several properties do more than store a value: GetPrdID calls a service,
' GetHdrCnt refills a combo, and GetActualApp calls FnGetPurpose on every read.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports System.Web.SessionState
Imports System.Security.Cryptography
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW

Partial Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl

#Region "Private Function"

    ''' <summary>
    ''' Returns no value on any path, so callers get Nothing. If an exception is thrown, the loop
    ''' stops where it is and the exception is discarded, but anything already written to GetXML or
    ''' HdnActualApp stays written.
    ''' </summary>
    Private Function Fn_SAM_sFrameChrgs(ByVal StrUnqID As String) As String
        Try
            ' Each variable in this list gets its own new DataSet. If the service returns an empty
            ' string, dsChrg stays an empty DataSet with no tables, and the check below skips all
            ' work. dsActChrgs also starts empty, so the row-count check further down is safe even
            ' when no charge has been framed yet.
            Dim dsChrg, dsUpdChrg, dsActChrgs, DsTxnChrgs, DsAllChrgs As New DataSet
            Dim DvActChrgs As DataView
            Dim blnAddNewRow As Boolean = False
            Dim intInit, intTotRows As Integer
            Dim StrActFil As String
            FnInitChrgDS()
            ' strResult is a class-level field, so it keeps this service result after the method
            ' returns.
            strResult = objBusnOptn.Fn_SAM_sGetChrgs(StrUnqID, hdnMnuID.Value, Operation, TXTOption.Text, BrID, GetPrdID, GetAcctID, GetBusnsDt, "")
            If strResult <> "" Then
                dsChrg = objTDll.FnXMLToDS(strResult, "")
            End If

            ' The method does nothing when the service gave no charge table or the table has no
            ' rows.
            If dsChrg.Tables.Count > 0 Then
                If dsChrg.Tables(0).Rows.Count > 0 Then
                    dsHdrDet = New DataSet
                    ' The options lookup is keyed by "BOPT_" plus the session ID, so each user
                    ' session reads its own data; the New on the line above is replaced at once.
                    dsHdrDet = objBusnOptn.Fn_SAM_sSelOprsOptions("BOPT_" & Session.SessionID, Operation)
                    ' When the grid already holds rows, the framed rows for each charge are merged
                    ' in and the grid is reloaded inside the loop. When the grid is empty, rows
                    ' are built in the loop and appended once after it.
                    If GetXML <> "" Then
                        For intInit = 0 To dsChrg.Tables(0).Rows.Count - 1
                            ' IsAdjChrg = "N" marks a non-adjustment charge; AllowSingleTime = "Y"
                            ' means the charge is added only if the grid has no row for it yet.
                            If dsChrg.Tables(0).Rows(intInit).Item("IsAdjChrg") = "N" Then
                                If dsChrg.Tables(0).Rows(intInit).Item("AllowSingleTime") = "Y" Then
                                    ' The grid XML is parsed again on each pass because the merge
                                    ' below changes GetXML between passes.
                                    dsUpdChrg = objTDll.FnXMLToDS(GetXML, "")
                                    Dim DvExChrgs As DataView
                                    DvExChrgs = New DataView(dsUpdChrg.Tables(0))
                                    ' For example, AcctID A1, BrID 01, PrdID P2 and PrdChrgID 7
                                    ' give "AcctID='A1' and BrID='01' And PrdID='P2' And
                                    ' ChargeID='7'".
                                    StrActFil = "AcctID='" & GetAcctID & "' and BrID='" & BrID & "' And PrdID='" & GetPrdID & "' And  ChargeID='" & dsChrg.Tables(0).Rows(intInit).Item("PrdChrgID") & "'"
                                    ' The filter is applied to the table's DefaultView, and that
                                    ' view's count decides whether the charge is already in the
                                    ' grid.
                                    DvExChrgs.Table.DefaultView.RowFilter = StrActFil
                                    If DvExChrgs.Table.DefaultView.Count = 0 Then
                                        dsActChrgs = FnFrameChrgRows(StrUnqID, dsChrg, intInit)
                                    Else
                                        ' When the charge already exists, only the grid's last row
                                        ' is checked. If that row belongs to the current branch,
                                        ' product and account, its AutoCr is set from hdnAutoCr
                                        ' and the grid XML is rewritten.
                                        If dsUpdChrg.Tables(0).Rows(dsUpdChrg.Tables(0).Rows.Count - 1).Item("BrID") = BrID And dsUpdChrg.Tables(0).Rows(dsUpdChrg.Tables(0).Rows.Count - 1).Item("PrdID") = GetPrdID And dsUpdChrg.Tables(0).Rows(dsUpdChrg.Tables(0).Rows.Count - 1).Item("AcctID") = GetAcctID Then
                                            dsUpdChrg.Tables(0).Rows(dsUpdChrg.Tables(0).Rows.Count - 1).Item("AutoCr") = hdnAutoCr.Value
                                            GetXML = objTDll.FnXMLInAttrFrmt(dsUpdChrg)
                                        End If
                                    End If
                                Else
                                    ' A charge without AllowSingleTime = "Y" is framed on every
                                    ' call, even if the grid already has a row for it.
                                    dsActChrgs = FnFrameChrgRows(StrUnqID, dsChrg, intInit)
                                End If
                            Else
                                ' An adjustment charge is merged into the actual-applied XML only
                                ' when AllowSingleTime is "Y". Setting GetActualApp writes the
                                ' same hidden field again.
                                If dsChrg.Tables(0).Rows(intInit).Item("AllowSingleTime") = "Y" Then
                                    DsTxnChrgs = FnAppendChrgs(StrUnqID, dsChrg, intInit)
                                    HdnActualApp.Value = objTDll.FnDSToXML(DsTxnChrgs)
                                    GetActualApp = HdnActualApp.Value
                                    blnAddNewRow = True
                                End If
                            End If
                            ' The grid XML and the new rows are two separate documents. The
                            ' NewDataSet tags are stripped from both and one pair is put back
                            ' around the result. For example, "<NewDataSet><R
                            ' a='1'/></NewDataSet>" plus "<NewDataSet><R a='2'/></NewDataSet>"
                            ' become "<NewDataSet><R a='1'/><R a='2'/></NewDataSet>".
                            If dsChrg.Tables(0).Rows(intInit).Item("IsAdjChrg") = "N" Then
                                If dsActChrgs.Tables.Count > 0 Then
                                    If dsActChrgs.Tables(0).Rows.Count > 0 Then
                                        Dim structure_Renamed As String
                                        structure_Renamed = GetXML & objTDll.FnXMLInAttrFrmt(dsActChrgs)
                                        structure_Renamed = Replace(structure_Renamed, "<NewDataSet>", "")
                                        structure_Renamed = Replace(structure_Renamed, "</NewDataSet>", "")
                                        structure_Renamed = Replace(structure_Renamed, "&quot; ", " &quot;&quot; ")
                                        structure_Renamed = "<NewDataSet>" & structure_Renamed & "</NewDataSet>"
                                        GetXML = structure_Renamed
                                        FnGridLoad()
                                        ' The reset stops the next pass from appending these rows
                                        ' again when that pass frames nothing, for example when it
                                        ' only updates AutoCr.
                                        dsActChrgs = New DataSet
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' Runs when the grid held no XML at the start of the call.
                        For intInit = 0 To dsChrg.Tables(0).Rows.Count - 1
                            If dsChrg.Tables(0).Rows(intInit).Item("IsAdjChrg") = "N" Then
                                If dsChrg.Tables(0).Rows(intInit).Item("AllowSingleTime") = "Y" Then
                                    If GetXML <> "" Then
                                        dsUpdChrg = objTDll.FnXMLToDS(GetXML, "")
                                        Dim DvExChrgs As DataView
                                        DvExChrgs = New DataView(dsUpdChrg.Tables(0))
                                        StrActFil = "AcctID='" & GetAcctID & "' and BrID='" & BrID & "' And PrdID='" & GetPrdID & "' And  ChargeID='" & dsChrg.Tables(0).Rows(intInit).Item("PrdChrgID") & "'"
                                        DvExChrgs.Table.DefaultView.RowFilter = StrActFil
                                        If DvExChrgs.Table.DefaultView.Count = 0 Then
                                            dsActChrgs = FnFrameChrgRows(StrUnqID, dsChrg, intInit)
                                        Else
                                            If dsUpdChrg.Tables(0).Rows(dsUpdChrg.Tables(0).Rows.Count - 1).Item("BrID") = BrID And dsUpdChrg.Tables(0).Rows(dsUpdChrg.Tables(0).Rows.Count - 1).Item("PrdID") = GetPrdID And dsUpdChrg.Tables(0).Rows(dsUpdChrg.Tables(0).Rows.Count - 1).Item("AcctID") = GetAcctID Then
                                                dsUpdChrg.Tables(0).Rows(dsUpdChrg.Tables(0).Rows.Count - 1).Item("AutoCr") = hdnAutoCr.Value
                                            End If
                                        End If

                                    Else
                                        dsActChrgs = FnFrameChrgRows(StrUnqID, dsChrg, intInit)
                                    End If
                                Else
                                    dsActChrgs = FnFrameChrgRows(StrUnqID, dsChrg, intInit)
                                End If
                            Else
                                ' In this branch, an adjustment charge is merged whatever its
                                ' AllowSingleTime value is.
                                DsTxnChrgs = FnAppendChrgs(StrUnqID, dsChrg, intInit)
                                blnAddNewRow = True
                            End If
                            ' blnAddNewRow is never reset, so after the first adjustment charge,
                            ' HdnActualApp is rewritten on every later pass with the most recent
                            ' FnAppendChrgs result.
                            If blnAddNewRow Then
                                HdnActualApp.Value = objTDll.FnDSToXML(DsTxnChrgs)
                                GetActualApp = HdnActualApp.Value
                            End If
                        Next intInit
                        ' dsActChrgs holds only the rows from the last FnFrameChrgRows call, since
                        ' each call replaces it; if no call ran, it is the empty DataSet from the
                        ' start. Nothing is added to the grid if any adjustment charge was seen.
                        If Not blnAddNewRow Then
                            GetXML = GetXML & objTDll.FnXMLInAttrFrmt(dsActChrgs)
                            FnGridLoad()
                        End If
                    End If
                End If
            End If
        Catch expErrSave As Exception
        End Try
    End Function
    ''' <summary>
    ''' Works out one charge from the selected row's PrdChrgID, Amt, Yrs, Mnths, Days and CalcDays,
    ''' then adds its amount to the matching rows of the previously applied charges. Only the first
    ''' row of the computed set is used, for its ChrgAmt and OptnTypeID.
    ''' </summary>
    Private Function FnAppendChrgs(ByVal StrUnqID As String, ByVal DsChrg As DataSet, intChrg As Integer) As DataSet
        Try
            Dim DsTxnChrgs As New DataSet
            Dim DsFlowChrgs As New DataSet
            Dim DsUpdChrgs As New DataSet
            Dim intSelUpdRow As Integer
            Dim StrPrvActFil As String
            Dim DvPrvActAppl As DataView
            Dim StrGetPrvChrg As String
            Dim intAcc As Integer
            ' Reading GetActualApp also runs FnGetPurpose.
            StrGetPrvChrg = GetActualApp
            DsTxnChrgs = FnChrgRoutine(StrUnqID, GetPrdID, DsChrg.Tables(0).Rows(intChrg).Item("PrdChrgID"), DsChrg.Tables(0).Rows(intChrg).Item("Amt"), DsChrg.Tables(0).Rows(intChrg).Item("Yrs"), DsChrg.Tables(0).Rows(intChrg).Item("Mnths"), DsChrg.Tables(0).Rows(intChrg).Item("Days"), DsChrg.Tables(0).Rows(intChrg).Item("CalcDays"))
            DsUpdChrgs = objTDll.FnXMLToDS(StrGetPrvChrg, "")
            For intSelUpdRow = 0 To DsUpdChrgs.Tables(0).Rows.Count - 1
                DvPrvActAppl = New DataView(DsUpdChrgs.Tables(0))
                ' The filter matches the whole table, not just this row. A row is updated only
                ' when no row for the same account, branch and product already has an OverDueAmt
                ' equal to the new charge amount with the same OptnTypeID.
                StrPrvActFil = "AcctID='" & DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("AcctID") & "' and BrID='" & DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("BrID") & "' And PrdID='" & DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("PrdID") & "' AND OverDueAmt='" & CDbl(DsTxnChrgs.Tables(0).Rows(0).Item("ChrgAmt")) & "' AND OptnTypeID='" & DsTxnChrgs.Tables(0).Rows(0).Item("OptnTypeID") & "'"
                DvPrvActAppl.Table.DefaultView.RowFilter = StrPrvActFil
                If DvPrvActAppl.Table.DefaultView.Count = 0 Then
                    ' Example: a row with OverDueAmt 100, PendAmt 100, PrevDueAmt 50 and
                    ' PrevPendingAmt 50, plus a matching ChrgAmt of 25, becomes 125, 125, 75 and
                    ' 75, with OptnAmt set to 0.
                    If DsTxnChrgs.Tables(0).Rows(0).Item("OptnTypeID") = DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("OptnTypeID") Then
                        DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("OptnAmt") = 0
                        DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("OverDueAmt") = CDbl(DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("OverDueAmt")) + CDbl(DsTxnChrgs.Tables(0).Rows(0).Item("ChrgAmt"))
                        DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("PendAmt") = CDbl(DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("PendAmt")) + CDbl(DsTxnChrgs.Tables(0).Rows(0).Item("ChrgAmt"))
                        DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("PrevDueAmt") = CDbl(DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("PrevDueAmt")) + CDbl(DsTxnChrgs.Tables(0).Rows(0).Item("ChrgAmt"))
                        DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("PrevPendingAmt") = CDbl(DsUpdChrgs.Tables(0).Rows(intSelUpdRow).Item("PrevPendingAmt")) + CDbl(DsTxnChrgs.Tables(0).Rows(0).Item("ChrgAmt"))
                    End If
                End If
            Next
            ' Returns the previously applied set with its amounts updated. After an exception, the
            ' function ends without a Return and yields Nothing.
            Return DsUpdChrgs
        Catch ex As Exception
        Finally
        End Try
    End Function
#End Region

#Region "Public Property"
    ''' <summary>
    ''' Operation
    ''' </summary>
    Public Property Operation() As String
        Get
            ' Kept in a hidden field, so the value survives postbacks and is passed to the charge
            ' service as the operation.
            Operation = hdnOperation.Value
        End Get
        Set(ByVal value As String)
            hdnOperation.Value = value
        End Set
    End Property
    Public Property UserID() As String
        Get
            ' Kept only in a class field, so it must be set again on each request.
            Return _UserID
        End Get
        Set(ByVal Value As String)
            _UserID = Value
        End Set
    End Property
    ''' <summary>
    ''' BrID
    ''' </summary>
    Public Property BrID() As String
        Get
            Return hdnBrID.Value
        End Get
        Set(ByVal value As String)
            hdnBrID.Value = value
        End Set
    End Property
    Public Property Currency() As String
        Get
            ' The getter returns only the field; the hidden field copy is for the page and client
            ' script.
            Return _Currency
        End Get
        Set(ByVal Value As String)
            _Currency = Value
            hdnCyProp.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' ScreenID
    ''' </summary>
    Public Property ScreenID() As String
        Get
            ScreenID = hdnScreenID.Value
        End Get
        Set(ByVal value As String)
            hdnScreenID.Value = value
        End Set
    End Property
    ''' <summary>
    ''' GridValues
    ''' </summary>
    Public Property GetXML() As String
        Get
            ' Delegates to the grid. Fn_SAM_sFrameChrgs reads and replaces the grid's rows through
            ' this property.
            Return GrdTrans.GetGridXml
        End Get
        Set(ByVal value As String)
            GrdTrans.GetGridXml = value
        End Set
    End Property
    Public Property BusnColumns() As String
        Get
            Dim strBusnColumns As String
            strBusnColumns = hdnBusnColumns.Value
            ' The posted hidden value wins. The field is used only while the hidden field is
            ' empty, for example on the request where the value was set in code.
            If hdnBusnColumns.Value = "" Then
                strBusnColumns = _BusnColumns
            End If
            Return strBusnColumns
        End Get
        Set(ByVal Value As String)
            _BusnColumns = Value
            hdnBusnColumns.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Business Hidden Control Columns
    ''' </summary>
    Public Property BusnHdnColumns() As String
        Get
            Dim strBusnHdnColumns As String
            strBusnHdnColumns = hdnBusnHdnColumns.Value
            ' Same fallback as BusnColumns: the hidden field first, then the field.
            If hdnBusnHdnColumns.Value = "" Then
                strBusnHdnColumns = _BusnHdnColumns
            End If
            Return strBusnHdnColumns
        End Get
        Set(ByVal Value As String)
            _BusnHdnColumns = Value
            hdnBusnHdnColumns.Value = Value
        End Set
    End Property
    Public Property GrdHdnCtrlList() As String
        Get
            Return _GrdHdnCtrlList
        End Get
        Set(ByVal Value As String)
            _GrdHdnCtrlList = Value
            hdnGrdHdnCtrlList.Value = Value
        End Set
    End Property
    Public Property GridCtrlList() As String
        Get
            ' The getter returns the field, not hdnGridCtrl, so after a postback it is empty
            ' unless set again.
            Return _GridCtrlList
        End Get
        Set(ByVal Value As String)
            _GridCtrlList = Value
            hdnGridCtrl.Value = Value
        End Set
    End Property
    Public Property DisplayFlds() As String
        Get
            Dim strDisplayFlds As String
            strDisplayFlds = hdnDisplayFlds.Value
            ' Same fallback as BusnColumns: the hidden field first, then the field.
            If hdnDisplayFlds.Value = "" Then
                strDisplayFlds = _DisplayFlds
            End If
            Return strDisplayFlds
        End Get
        Set(ByVal Value As String)
            hdnDisplayFlds.Value = Value
            _DisplayFlds = Value
        End Set
    End Property
    ''' <summary>
    ''' GLHEAD
    ''' </summary>
    Public Property GetGLHeadXML() As String
        Get
            Return hdnGLFXML.Value
        End Get
        Set(ByVal value As String)
            hdnGLFXML.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Dynamic Control List
    ''' </summary>
    Public Property GetHdrFields() As String
        Get
            Return hdnHdrKeyCtrl.Value
        End Get
        Set(ByVal value As String)
            hdnHdrKeyCtrl.Value = value
        End Set
    End Property
    Public Property OprtnTag() As String
        Get
            Return _OprtnTag
        End Get
        Set(ByVal Value As String)
            _OprtnTag = Value
        End Set
    End Property
    ''' <summary>
    ''' Getting the First Key Field of the Operation
    ''' </summary>
    Public Property GetFirstKeyFld() As String
        Get
            Return hdnFrstKeyFld.Value
        End Get
        Set(ByVal value As String)
            hdnFrstKeyFld.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Enabling New Transaction
    ''' </summary>
    Public Property GetHdrCnt() As Integer
        Get
            ' CInt throws if the hidden field is empty or not numeric, so the value must be set
            ' before it is read.
            Return CInt(hdnGenUnqID.Value)
        End Get
        Set(ByVal value As Integer)
            hdnGenUnqID.Value = value
            ' The combo is refilled after the new count is stored, so FillCBONewTxn sees the
            ' updated value.
            FillCBONewTxn()
        End Set
    End Property
    ''' <summary>
    ''' Getting IsDescr property
    ''' </summary>
    Public Property GetDescrFld() As String
        Get
            Return hdnIsDescr.Value
        End Get
        Set(ByVal value As String)
            hdnIsDescr.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Getting the List of Find Buttons
    ''' </summary>
    Public Property GetFindBtnList() As String
        Get
            Return hdnFindBtn.Value
        End Get
        Set(ByVal value As String)
            hdnFindBtn.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Totals
    ''' </summary>
    Public Property GetTotalXML() As String
        Get
            Return GrdTrans.GetTotXml
        End Get
        Set(ByVal value As String)
            GrdTrans.GetTotXml = value
        End Set
    End Property
    Public Property GetKeyFields() As String
        Get
            Return HDNKeyFlds.Value
        End Get
        Set(ByVal Value As String)
            ' The getter reads the hidden field, so _GetKeyFields is only ever written here.
            _GetKeyFields = Value
            HDNKeyFlds.Value = Value
        End Set
    End Property
    Public Property UniqueKey() As String
        Get
            Return _UniqueKey
        End Get
        Set(ByVal Value As String)
            _UniqueKey = Value
            hdnUniqueKey.Value = Value
        End Set
    End Property
    Public Property CompositeKey() As String
        Get
            Return _CompositeKey
        End Get
        Set(ByVal Value As String)
            _CompositeKey = Value
            hdnCompositeKey.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Control Enable Disable
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
        End Get
        Set(ByVal value As Boolean)
            ' Header Part
            TXTOption.Enabled = value
            TXTCHQSlNo.Enabled = value
            TXTCHQNo.Enabled = value
            TXTDraweeBnk.Enabled = value
            TXTDraweeBrn.Enabled = value
            TXTInFavour.Enabled = value
            TXTJVNo.Enabled = value
            TXTNarration.Enabled = value
            TXTOptionName.Enabled = value
            TTDAvailDt.Enabled = value
            ' The cheque date stays disabled whatever value is passed.
            TTDCHQDt.Enabled = False
            TXTLSASRefNo.Enabled = value
            TTDValueDt.Enabled = value
            TXTTrnACNo.Enabled = value
            TXTTrnBranch.Enabled = value
            TXTTrnProduct.Enabled = value
            TXTTxnAmount.Enabled = value
            CBONewTxn.Enabled = value
            TXTAOprtnID.Enabled = value
            TXTTokenNo.Enabled = value
            TXTBRSID.Enabled = value
            ' blnDisable is the inverse of value and also drives the find buttons and the client
            ' script below.
            If value = True Then
                blnDisable = False
            Else
                blnDisable = True
            End If
            ' Find buttons get the "find" or "finddisabled" CSS class to match their disabled
            ' state.
            If Not blnDisable Then
                BTXTOption.Attributes.Add("Class", "find")
                BTXTTrnACNo.Attributes.Add("Class", "find")
                BTXTTrnBranch.Attributes.Add("Class", "find")
                BTXTBrsId.Attributes.Add("Class", "find")
                BTXTAOprtnID.Attributes.Add("Class", "find")
            Else
                BTXTOption.Attributes.Add("Class", "finddisabled")
                BTXTTrnACNo.Attributes.Add("Class", "finddisabled")
                BTXTTrnBranch.Attributes.Add("Class", "finddisabled")
                BTXTBrsId.Attributes.Add("Class", "finddisabled")
                BTXTAOprtnID.Attributes.Add("Class", "finddisabled")
            End If
            BTXTOption.Disabled = blnDisable
            BTXTTrnACNo.Disabled = blnDisable
            BTXTTrnBranch.Disabled = blnDisable
            BTXTTrnProduct.Disabled = blnDisable
            BTXTBrsId.Disabled = blnDisable
            BTXTAOprtnID.Disabled = blnDisable
            ' The script passes the control's client ID and a lowercase "true" or "false"
            ' JavaScript literal. The key "DisCtrl" does not include the client ID, so with
            ' several instances on one page only the first registration is rendered.
            If hdnTotCtrls.Value <> "" Then
                Dim structure_Renamed As String
                structure_Renamed = "<SCRIPT language='javascript'>" & "function OnLoad(){FnEnableAmtFlds('" & Me.ClientID & "'," & blnDisable.ToString.ToLower & ");} OnLoad() " & "</SCRIPT>"
                Me.Page.RegisterStartupScript("DisCtrl", structure_Renamed)
            End If
        End Set
    End Property
    Public Property EnableGrid() As Boolean
        Get
        End Get
        Set(ByVal value As Boolean)
            GrdTrans.Enabled = value
            If value = True Then
                blnDisable = False
            ElseIf value = False Then
                blnDisable = True
            End If

            ' BtnNewTxn follows the grid's state only when AllowMultiAC is Yes; otherwise it keeps
            ' the state the AllowMultiAC setter gave it.
            If AllowMultiAC = TTBusnOptions.TTYesNo.Yes Then
                BtnNewTxn.Disabled = blnDisable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Deleted Rows
    ''' </summary>
    Public Property GetDeletedRec() As String
        Get
            Return GrdTrans.GetDelRows
        End Get
        Set(ByVal value As String)
            GrdTrans.GetDelRows = value
        End Set
    End Property
    ''' <summary>
    ''' Getting AcctID
    ''' </summary>
    Public Property GetAcctID() As String
        Get
            Return hdnAcctID.Value
        End Get
        Set(ByVal value As String)
            hdnAcctID.Value = value
        End Set
    End Property
    Public Property GetPrdID() As String
        Get
            Return hdnPrdID.Value
        End Get
        Set(ByVal value As String)
            hdnPrdID.Value = value
            ' An empty product ID leaves hdnBalnType unchanged; any other value fetches the
            ' balance type for this session's "BOPT_" key.
            If value <> "" Then
                hdnBalnType.Value = objBusnOptn.Fn_SAM_sSelPrdBalnType("BOPT_" & Session.SessionID, value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Show Pending Transactions when Auth TXN
    ''' </summary>
    Public Property ShowPending() As String
        Get
            Return hdnShowPending.Value
        End Get
        Set(ByVal value As String)
            hdnShowPending.Value = value
            ' Only "Y" makes the button visible; other values do not hide it again.
            If value = "Y" Then
                BTNShowPen.Attributes.Add("Style", "visibility:visible")
            Else
            End If
        End Set
    End Property
    ''' <summary>
    ''' Actual Applied Charges
    ''' </summary>
    Public Property GetActualApp() As String
        Get
            Dim ActualApp As String
            ' The value is read before FnGetPurpose runs, so the getter returns the field as it
            ' was on entry.
            ActualApp = HdnActualApp.Value
            FnGetPurpose()
            Return ActualApp
        End Get
        Set(ByVal value As String)
            HdnActualApp.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Getting Pending Applied Charges
    ''' </summary>
    Public Property GetPendingApp() As String
        Get
            Return hdnPendingApp.Value
        End Get
        Set(ByVal value As String)
            hdnPendingApp.Value = value
        End Set
    End Property
    Public Property GetGridRowsCnt() As Integer
        Get
            ' CInt throws on an empty hidden field.
            Return CInt(hdnInitSlNo.Value)
        End Get
        Set(ByVal value As Integer)
            hdnInitSlNo.Value = value
        End Set
    End Property
    Public Property GetBusnsDt() As String
        Get
            Return _GetBusnsDt
        End Get
        Set(ByVal value As String)
            _GetBusnsDt = value
            hdnBusnDate.Value = value
        End Set
    End Property
    Public Property GetMnuID() As String
        Get
            Return hdnMnuID.Value
        End Get
        Set(ByVal value As String)
            hdnMnuID.Value = value
        End Set
    End Property
    Public Property AllowMultiAC() As TTYesNo
        Get
            Return _AllowMultiAC
        End Get
        Set(ByVal value As TTYesNo)
            _AllowMultiAC = value
            ' Yes enables BtnNewTxn and No disables it; EnableGrid later changes it only when this
            ' is Yes.
            If AllowMultiAC = TTBusnOptions.TTYesNo.Yes Then
                BtnNewTxn.Disabled = False
            ElseIf AllowMultiAC = TTBusnOptions.TTYesNo.No Then
                BtnNewTxn.Disabled = True
            End If
        End Set
    End Property
    Public Property HideGrid() As TTYesNo
        Get
            Return _HideGrid
        End Get
        Set(ByVal value As TTYesNo)
            _HideGrid = value
            hdnHideGrid.Value = value
        End Set
    End Property
    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(ByVal value As String)
            _Language = value
        End Set
    End Property
    Public Property HideSetlmnt() As TTYesNo
        Get
            Return _HideSetlmnt
        End Get
        Set(ByVal value As TTYesNo)
            _HideSetlmnt = value
        End Set
    End Property
    Public Property IsDenomReq() As TTYesNo
        Get
            ' The hidden field must hold numeric text; CInt throws if it is empty.
            Return CInt(hdnIsDenomReq.Value)
        End Get
        Set(ByVal value As TTYesNo)
            hdnIsDenomReq.Value = value
        End Set
    End Property
    Public Property GetDenomID() As String
        Get
            Return hdnDenomID.Value
        End Get
        Set(ByVal value As String)
            hdnDenomID.Value = value
        End Set
    End Property
    Public Property GetOprBrID() As String
        Get
            Return hdnOprBrID.Value
        End Get
        Set(ByVal value As String)
            hdnOprBrID.Value = value
        End Set
    End Property
    Public Property GetNextAc() As String
        Get
            Return hdnNewClk.Value
        End Get
        Set(ByVal value As String)
            hdnNewClk.Value = value
        End Set
    End Property
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim jscript As String
        ' The script key includes the client ID, so each instance of the control on a page
        ' registers its own call to FnBOHdrFldsPB.
        jscript = "<SCRIPT language='javascript'>" & "function HdrFldsPB(){FnBOHdrFldsPB('" & Me.ClientID & "');} HdrFldsPB()" & "</SCRIPT>"
        Me.Page.RegisterStartupScript("HdrFlds" & Me.ClientID, jscript)
    End Sub
#End Region

End Class
