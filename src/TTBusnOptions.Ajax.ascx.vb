' Sets the control's captions from language resources and answers its AJAX calls with XML
' fragments built by joining strings around results from the objBusnOptn and objTDll helpers. The
' charge path goes through Fn_SAM_sFrameChrgsForAJAX: it fetches the charge rows, then sends each
' one either to FnChrgRoutineForAJAX, which frames a charge routine, or to FnAppendChrgsForAJAX,
' which merges the charge into the applied-amount XML. Replies also use class-level state:
' strResult, strStat, dsCharge, dsHdrDet, StrGrdXMl and FlgSetlmntCnt. FnInitChrgDS is called
' before any row is added to dsCharge, and the charge reply serializes dsCharge at the end.
Imports System.Data
Imports TTDataAccess
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls
Imports System.Xml.XPath
Imports System.Web.HttpServerUtility
Imports Microsoft.Reporting.WebForms
Imports System.Web
Imports System.Web.UI
Imports System.Math
Imports THEMEPROCBS.TTBusnOptions

Partial Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl

#Region "  Set Control Caption As Per Language Selected "

    ''' <summary>
    ''' Each block looks up one resource key for the browser language held in the session and writes
    ''' the text onto one control. A missing or blank resource leaves the control's existing caption
    ''' in place.
    ''' </summary>
    Private Sub FnSpanCation()

        Dim StrValue As String

        StrValue = objTDll.FNReadResource("BG_LTXTOption", CStr(Session("evUsrBrwLang")), "CAPTION")
        ' A missing resource comes back as Nothing, so it is turned into an empty string first;
        ' otherwise the Trim on the next test would throw.
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTOption.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTTxnAmount", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTTxnAmount.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LBLAOprtnID", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LBLAOprtnID.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTTrnBranch", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTTrnBranch.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTBRSID", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTBRSID.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTCHQNo", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTCHQNo.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTCHQSlNo", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTCHQSlNo.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTTDChqDt", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTTDChqDt.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTDraweeBnk", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTDraweeBnk.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTInFavour", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTInFavour.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTTrnProduct", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTTrnProduct.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTTrnACNo", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTTrnACNo.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTJVNo", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTJVNo.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTTokenNo", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTTokenNo.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTValueDt", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTValueDt.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTAvailDt", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTAvailDt.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_LTXTDetail", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            LTXTDetail.Text = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_btnAddToGrdTrans", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        ' The buttons are set through Value rather than Text, so these controls take their caption
        ' from their value attribute.
        If StrValue.Trim <> "" Then
            btnAddToGrdTrans.Value = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_BtnNewTxn", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            BtnNewTxn.Value = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_BTNShowPen", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            BTNShowPen.Value = StrValue
        End If

        ' The section headings go into InnerHtml, so the resource text is placed into the cell as
        ' markup, not as encoded text.
        StrValue = objTDll.FNReadResource("BG_AmounDetails", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            Td3.InnerHtml = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_OtherDetails", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            Td4.InnerHtml = StrValue
        End If

        StrValue = objTDll.FNReadResource("BG_AccTransDetails", CStr(Session("evUsrBrwLang")), "CAPTION")
        If StrValue Is Nothing Then
            StrValue = ""
        End If
        If StrValue.Trim <> "" Then
            Td2.InnerHtml = StrValue
        End If
    End Sub

#End Region

#Region " Function to fill Controls For AJAX "
    ''' <summary>
    ''' Wraps the option-name lookup for the given operation, menu and settlement option in a
    ''' FillCtrlsChk element for the client script. The result is also kept in the strResult field.
    ''' </summary>
    Public Function FnFillCtrlsForAJAX(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String, ByVal StlOption As String)
        Try
            Dim strFillCtrlsChk As String = ""
            dsBusn = New DataSet
            strResult = objBusnOptn.Func_SAM_sSelOptionName(StrSessionID, StlOption, Operation, GetMnuID)
            strFillCtrlsChk = "<FillCtrlsChk>" & strResult & "</FillCtrlsChk>"
            Return strFillCtrlsChk
        Catch
            ' The bare Throw passes the original exception on to the caller with its stack trace
            ' intact.
            Throw
        End Try
    End Function
#End Region

#Region " Function to Call On Settlement Option Select For AJAX "
    ''' <summary>
    ''' Returns three sibling elements with no root element: the UI-map check, the settlement count
    ''' flag and the status.
    ''' </summary>
    Public Function FnOnSetlmntOptnSelectForAJAX(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String, ByVal StlOption As String, ByVal AutoCr As String) As String
        Try
            ' strStat is set to 1 before the lookup and reset to 0 only after it. If the lookup
            ' throws, the shared field keeps 1 when the exception leaves the method.
            strStat = "1"
            Dim blnOptnFrmUIMap As Boolean
            Dim SetlmntOptn As String = ""
            ' Only a non-auto-credit request ("N") asks whether the option is mapped to the UI.
            ' Any other value, including an empty one, sends an empty element so the client always
            ' receives the same element names.
            If AutoCr = "N" Then
                blnOptnFrmUIMap = objBusnOptn.FnSAM_sSelOptnFrmUIMap(StrSessionID, GetMnuID, Operation, StlOption)
                ' Joining a Boolean to a string writes "True" or "False" into the element.
                SetlmntOptn = SetlmntOptn & "<blnOptnFrmUIMap>" & blnOptnFrmUIMap & "</blnOptnFrmUIMap>"
            Else
                SetlmntOptn = SetlmntOptn & "<blnOptnFrmUIMap></blnOptnFrmUIMap>"
            End If
            strStat = "0"
            ' FlgSetlmntCnt is a class field that this method reads but does not set.
            SetlmntOptn = SetlmntOptn & "<blnFlgSetlmntCnt>" & FlgSetlmntCnt & "</blnFlgSetlmntCnt>"
            SetlmntOptn = SetlmntOptn & "<blnSetlmntStat>" & strStat & "</blnSetlmntStat>"
            Return SetlmntOptn
        Catch
            Throw
        End Try
    End Function
#End Region
#Region " Function to  Get Charges for AJAX"
    ''' <summary>
    ''' Builds the charges reply from the raw charge XML, the operation header, the framed charge
    ''' rows and, for adjusted charges, the updated application XML. Any exception is passed on
    ''' to the caller.
    ''' </summary>
    Public Function Fn_SAM_sFrameChrgsForAJAX(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String, ByVal StlOption As String, ByVal BrID As String, ByVal GetPrdID As String, ByVal GetAcctID As String, ByVal GetBusnsDt As String, ByVal GetXML As String, ByVal AutoCr As String, ByVal GetActualApp As String, ByVal TxnAmount As String) As String
        Try
            Dim dsChrgs As DataSet = New DataSet
            Dim dsRtn As DataSet = New DataSet
            Dim strFrameChrgs As String
            Dim ChrgDet As DataRow
            Dim AppDet As DataRow

            Dim dvConChrg As DataView
            Dim strXMLTmp As String

            Dim filter As String
            Dim charge_det As String
            Dim consolidated_Cur_det As String
            Dim StrActuaAppXml As String = ""
            Dim dsapplDet As DataSet = New DataSet
            Dim dsapplDet1 As DataSet = New DataSet
            Dim intAlowSingleTime As Integer

            Dim strHdrDet As String = ""
            Dim IsChgExst As Boolean = False
            Dim strondet As String = ""
            Dim dsConChrg As DataSet
            Dim FlgAdjChrg As Boolean = False
            Dim i As Integer
            Dim FirstTime As Boolean = True
            Dim dsApp As DataSet

            charge_det = ""
            ' Runs before any charge row is added, because every branch below calls NewRow and
            ' Rows.Add on dsCharge.Tables(0).
            FnInitChrgDS()

            ' Product 2011 with a supplied amount uses the amount-based charge query. Every other
            ' case, including product 2011 with an empty amount, uses the general query. Both
            ' receive the same arguments.
            If (TxnAmount <> "" And GetPrdID = "2011") Then
                strResult = objBusnOptn.Fn_SAM_sGetChrgs1(StrSessionID, GetMnuID, Operation, StlOption, BrID, GetPrdID, GetAcctID, GetBusnsDt, TxnAmount)
            Else
                strResult = objBusnOptn.Fn_SAM_sGetChrgs(StrSessionID, GetMnuID, Operation, StlOption, BrID, GetPrdID, GetAcctID, GetBusnsDt, TxnAmount)
            End If
            ' The raw charge XML is echoed back even when it is empty, so the client always gets a
            ' GetChrgs element.
            charge_det = charge_det & "<GetChrgs>" & strResult & "</GetChrgs>"

            ' An empty result is not parsed. dsChrgs then stays a DataSet with no tables, the
            ' check below fails, and the reply carries only the header-free parts.
            If (strResult <> "") Then
                dsChrgs = objTDll.FnXMLToDS(strResult, "")
            End If

            If (dsChrgs.Tables.Count > 0) Then
                If (dsChrgs.Tables(0).Rows.Count > 0) Then

                    ' The operation header is fetched only when there is at least one charge row,
                    ' so HdrDet is missing from the reply when there are no charges.
                    dsHdrDet = New DataSet
                    dsHdrDet = objBusnOptn.Fn_SAM_sSelOprsOptions(StrSessionID, Operation)
                    charge_det = charge_det & "<HdrDet>" & dsHdrDet.GetXml & "</HdrDet>"
                    ' When applied XML was sent, single-time charges are checked against it so the
                    ' same charge is not framed twice for the same account, branch and product.
                    If (GetXML <> "") Then
                        For i = 0 To dsChrgs.Tables(0).Rows.Count - 1
                            ' IsAdjChrg "N" marks a charge that is framed into a charge routine.
                            ' Any other value is treated as an adjusted charge and merged into the
                            ' applied-amount XML instead.
                            If dsChrgs.Tables(0).Rows(i).Item("IsAdjChrg") = "N" Then
                                If dsChrgs.Tables(0).Rows(i).Item("AllowSingleTime") = "Y" Then
                                    ' The applied XML is parsed again for each single-time charge,
                                    ' so changes made to dsApp on an earlier pass are not seen on
                                    ' the next one.
                                    dsApp = objTDll.FnXMLToDS(GetXML, "")
                                    Dim dvCharge As DataView = New DataView(dsApp.Tables(0))
                                    'this is Added because in case of PrintAddress only single chage can be there,and during modify response time goes high after click save button

                                    Dim strPrdChrdID As String = "AcctID='" & GetAcctID & "' and BrID='" & BrID & "' And PrdID='" & GetPrdID & "' And  ChargeID='" & dsChrgs.Tables(0).Rows(i).Item("PrdChrgID") & "'"
                                    ' The filter is set only when all four key columns exist.
                                    ' Without them the default view stays unfiltered, so any
                                    ' non-empty applied table counts as a match. For example, two
                                    ' applied rows with no ChargeID column give Count 2, and the
                                    ' charge is not framed.
                                    If dvCharge.Table.DataSet.Tables(0).Columns.Contains("BrID") And dvCharge.Table.DataSet.Tables(0).Columns.Contains("PrdID") And dvCharge.Table.DataSet.Tables(0).Columns.Contains("AcctID") And dvCharge.Table.DataSet.Tables(0).Columns.Contains("ChargeID") Then
                                        dvCharge.Table.DefaultView.RowFilter = strPrdChrdID
                                    End If
                                    ' Count 0 means the applied XML has no row for this account,
                                    ' branch, product and charge, so the charge is framed now.
                                    If (dvCharge.Table.DefaultView.Count = 0) Then
                                        ChrgDet = dsCharge.Tables(0).NewRow()
                                        dsCharge.Tables(0).Rows.Add(ChrgDet)
                                        ' Framing gets the charge ID, the amount and the year,
                                        ' month, day and calc-day terms from the charge row, plus
                                        ' the branch and account of this request.
                                        dsConChrg = FnChrgRoutineForAJAX(StrSessionID, GetPrdID, dsChrgs.Tables(0).Rows(i).Item("PrdChrgID"), dsChrgs.Tables(0).Rows(i).Item("Amt"), dsChrgs.Tables(0).Rows(i).Item("Yrs"), dsChrgs.Tables(0).Rows(i).Item("Mnths"), dsChrgs.Tables(0).Rows(i).Item("Days"), dsChrgs.Tables(0).Rows(i).Item("CalcDays"), BrID, GetAcctID)
                                        strondet = strondet & objTDll.FnDSToXML(dsConChrg)
                                        ' strondet gathers every routine framed so far. Each pass
                                        ' rebuilds the ChrgRoutine wrapper around the whole
                                        ' gathered text.
                                        consolidated_Cur_det = "<ChrgRoutine>" & strondet & "</ChrgRoutine>"
                                    Else
                                        ' The auto-credit flag is copied only when the last
                                        ' applied row belongs to this branch, product and account.
                                        If (dsApp.Tables(0).Rows(dsApp.Tables(0).Rows.Count - 1).Item("BrID") = BrID And dsApp.Tables(0).Rows(dsApp.Tables(0).Rows.Count - 1).Item("PrdID") = GetPrdID And dsApp.Tables(0).Rows(dsApp.Tables(0).Rows.Count - 1).Item("AcctID") = GetAcctID) Then
                                            dsApp.Tables(0).Rows(dsApp.Tables(0).Rows.Count - 1).Item("AutoCr") = AutoCr
                                        End If

                                    End If

                                Else
                                    ' A charge that is not single-time is framed on every call,
                                    ' whatever the applied XML already holds.
                                    ChrgDet = dsCharge.Tables(0).NewRow()
                                    dsCharge.Tables(0).Rows.Add(ChrgDet)
                                    dsConChrg = FnChrgRoutineForAJAX(StrSessionID, GetPrdID, dsChrgs.Tables(0).Rows(i).Item("PrdChrgID"), dsChrgs.Tables(0).Rows(i).Item("Amt"), dsChrgs.Tables(0).Rows(i).Item("Yrs"), dsChrgs.Tables(0).Rows(i).Item("Mnths"), dsChrgs.Tables(0).Rows(i).Item("Days"), dsChrgs.Tables(0).Rows(i).Item("CalcDays"), BrID, GetAcctID)
                                    ' Renaming the routine table to ITEMDET controls the element
                                    ' name under which its rows are serialized.
                                    dsConChrg.Tables(0).TableName = "ITEMDET"

                                    strondet = strondet & objTDll.FnDSToXML(dsConChrg)

                                    consolidated_Cur_det = "<ChrgRoutine>" & strondet & "</ChrgRoutine>"


                                End If
                            Else
                                ' Adjusted charges are merged only when they are single-time.
                                ' Other adjusted charges are skipped in this branch.
                                If dsChrgs.Tables(0).Rows(i).Item("AllowSingleTime") = "Y" Then
                                    dsapplDet1 = FnAppendChrgsForAJAX(StrSessionID, GetMnuID, dsChrgs, i, GetActualApp, GetPrdID, TxnAmount)
                                    dsapplDet1.Tables(0).TableName = "ITEMDET"
                                    StrActuaAppXml = objTDll.FnDSToXML(dsapplDet1)
                                    ' Feeding the merged XML back into GetActualApp makes each
                                    ' later adjusted charge build on the amounts already added.
                                    GetActualApp = StrActuaAppXml
                                    IsChgExst = True
                                    ' This assignment replaces consolidated_Cur_det, so a
                                    ' ChrgRoutine block built earlier is dropped from the reply.
                                    ' Whichever block was assigned last is the one that is sent.
                                    consolidated_Cur_det = "<ActualApp>" & StrActuaAppXml & "</ActualApp>"
                                    consolidated_Cur_det = "<FrameChrgs>" & consolidated_Cur_det & "</FrameChrgs>"
                                End If

                            End If
                        Next

                    Else
                        ' With no applied XML there is nothing to match against, so every
                        ' single-time non-adjusted charge is framed.
                        For i = 0 To dsChrgs.Tables(0).Rows.Count - 1
                            If dsChrgs.Tables(0).Rows(i).Item("IsAdjChrg") = "N" Then
                                If dsChrgs.Tables(0).Rows(i).Item("AllowSingleTime") = "Y" Then
                                    If (GetXML <> "") Then
                                        dsApp = objTDll.FnXMLToDS(GetXML, "")
                                        Dim dvCharge As DataView = New DataView(dsApp.Tables(0))
                                        'this is Added because in case of PrintAddress only single chage can be there,and during modify response time goes high after click save button

                                        Dim strPrdChrdID As String = "AcctID='" & GetAcctID & "' and BrID='" & BrID & "' And PrdID='" & GetPrdID & "' And  ChargeID='" & dsChrgs.Tables(0).Rows(i).Item("PrdChrgID") & "'"
                                        dvCharge.Table.DefaultView.RowFilter = strPrdChrdID
                                        If (dvCharge.Table.DefaultView.Count = 0) Then
                                            ChrgDet = dsCharge.Tables(0).NewRow()
                                            dsCharge.Tables(0).Rows.Add(ChrgDet)
                                            dsConChrg = FnChrgRoutineForAJAX(StrSessionID, GetPrdID, dsChrgs.Tables(0).Rows(i).Item("PrdChrgID"), dsChrgs.Tables(0).Rows(i).Item("Amt"), dsChrgs.Tables(0).Rows(i).Item("Yrs"), dsChrgs.Tables(0).Rows(i).Item("Mnths"), dsChrgs.Tables(0).Rows(i).Item("Days"), dsChrgs.Tables(0).Rows(i).Item("CalcDays"), BrID, GetAcctID)
                                            strondet = strondet & objTDll.FnDSToXML(dsConChrg)
                                            consolidated_Cur_det = "<ChrgRoutine>" & strondet & "</ChrgRoutine>"
                                        Else
                                            If (dsApp.Tables(0).Rows(dsApp.Tables(0).Rows.Count - 1).Item("BrID") = BrID And dsApp.Tables(0).Rows(dsApp.Tables(0).Rows.Count - 1).Item("PrdID") = GetPrdID And dsApp.Tables(0).Rows(dsApp.Tables(0).Rows.Count - 1).Item("AcctID") = GetAcctID) Then
                                                dsApp.Tables(0).Rows(dsApp.Tables(0).Rows.Count - 1).Item("AutoCr") = AutoCr
                                            End If
                                        End If
                                    Else
                                        ' AppDet serves the same purpose as ChrgDet: an empty row
                                        ' that keeps dsCharge's row count in step with the framed
                                        ' charges.
                                        AppDet = dsCharge.Tables(0).NewRow()
                                        dsCharge.Tables(0).Rows.Add(AppDet)
                                        dsConChrg = FnChrgRoutineForAJAX(StrSessionID, GetPrdID, dsChrgs.Tables(0).Rows(i).Item("PrdChrgID"), dsChrgs.Tables(0).Rows(i).Item("Amt"), dsChrgs.Tables(0).Rows(i).Item("Yrs"), dsChrgs.Tables(0).Rows(i).Item("Mnths"), dsChrgs.Tables(0).Rows(i).Item("Days"), dsChrgs.Tables(0).Rows(i).Item("CalcDays"), BrID, GetAcctID)
                                        dsConChrg.Tables(0).TableName = "ITEMDET"
                                        strondet = strondet & objTDll.FnDSToXML(dsConChrg)
                                        consolidated_Cur_det = "<ChrgRoutine>" & strondet & "</ChrgRoutine>"
                                    End If

                                End If

                            Else
                                ' In this branch every adjusted charge is merged, whether or not
                                ' it is single-time.
                                dsapplDet = FnAppendChrgsForAJAX(StrSessionID, GetMnuID, dsChrgs, i, GetActualApp, GetPrdID, TxnAmount)
                                ' Here the merged table is named ApprRec and serialized with
                                ' GetXml, while the branch above names it ITEMDET and uses
                                ' FnDSToXML, so the two branches send differently shaped ActualApp
                                ' content.
                                dsapplDet.Tables(0).TableName = "ApprRec"
                                GetActualApp = dsapplDet.GetXml
                                IsChgExst = True
                                consolidated_Cur_det = "<ActualApp>" & GetActualApp & "</ActualApp>"
                                consolidated_Cur_det = "<FrameChrgs>" & consolidated_Cur_det & "</FrameChrgs>"
                            End If
                        Next
                    End If
                End If
            End If

            ' dsCharge holds one row per framed charge, added blank before each framing call.
            charge_det = charge_det & "<dsCharge>" & dsCharge.GetXml & "</dsCharge>"
            ' StrGrdXMl is a class field sent back unchanged by this method.
            charge_det = charge_det & "<GrdXml>" & StrGrdXMl & "</GrdXml>"
            ' Sent as "True" when at least one adjusted charge was merged into the applied XML,
            ' otherwise "False".
            charge_det = charge_det & "<FlgAdjChrg>" & IsChgExst & "</FlgAdjChrg>"
            ' consolidated_Cur_det is Nothing when no charge was framed or merged, and joining
            ' Nothing adds no text, so the reply then ends after FlgAdjChrg.
            charge_det = charge_det & consolidated_Cur_det
            Return charge_det


        Catch ex As Exception
            Throw
        End Try

        ' Not reached: the Try either returns or rethrows.
        Return Nothing
    End Function
#End Region


    ''' <summary>
    ''' Frames the charge with branch 0 and an empty account, then adds its amount to the matching
    ''' rows of the applied XML. It returns the updated DataSet, and any exception is passed on.
    ''' </summary>
    Public Function FnAppendChrgsForAJAX1(ByVal StrUnqID As String, ByVal DsChrg As DataSet, ByVal intChrg As Integer, ByVal GetActualApp As String, ByVal GetPrdID As String) As DataSet
        Try
            'Add Charge Amount to Corrosponding Rows in UI  For AJAX
            Dim FnTmpChrgDs As New DataSet
            Dim dsT As New DataSet
            Dim dsRtn As New DataSet
            Dim dvConChrg As DataView
            Dim i As Integer
            Dim tmpActualApplDet As String
            Dim strFilterChrg As String


            tmpActualApplDet = GetActualApp

            ' The charge row chosen by intChrg supplies the routine's inputs. Only the first row
            ' of the framed result is read below, for ChrgAmt and OptnTypeID.
            FnTmpChrgDs = FnChrgRoutineForAJAX(StrUnqID, GetPrdID, DsChrg.Tables(0).Rows(intChrg).Item("PrdChrgID"), DsChrg.Tables(0).Rows(intChrg).Item("Amt"), DsChrg.Tables(0).Rows(intChrg).Item("Yrs"), DsChrg.Tables(0).Rows(intChrg).Item("Mnths"), DsChrg.Tables(0).Rows(intChrg).Item("Days"), DsChrg.Tables(0).Rows(intChrg).Item("CalcDays"), 0, "")

            ' The applied XML must hold at least one table, because Tables(0) is read without a
            ' check.
            dsT = objTDll.FnXMLToDS(tmpActualApplDet, "")


            ' Each applied row is tested on its own, and the filter is rebuilt for every row from
            ' that row's account, branch and product.
            For i = 0 To dsT.Tables(0).Rows.Count - 1
                dvConChrg = New DataView(dsT.Tables(0))

                ' The filter looks for a row with the same keys whose OverDueAmt already equals
                ' the charge amount and whose option type matches. Finding one means the charge
                ' was added before, so nothing is added again. For example, a charge of 25
                ' searches for OverDueAmt='25'.
                strFilterChrg = "AcctID='" & dsT.Tables(0).Rows(i).Item("AcctID") & "' and BrID='" & dsT.Tables(0).Rows(i).Item("BrID") & "' And PrdID='" & dsT.Tables(0).Rows(i).Item("PrdID") & "' AND OverDueAmt='" & CDbl(FnTmpChrgDs.Tables(0).Rows(0).Item("ChrgAmt")) & "' AND OptnTypeID='" & FnTmpChrgDs.Tables(0).Rows(0).Item("OptnTypeID") & "'"
                dvConChrg.Table.DefaultView.RowFilter = strFilterChrg
                ' For option type 15 with an amount already overdue, the charge amount is set to
                ' 0. The framed row is shared across the whole loop, so every later row then also
                ' receives 0.
                If dsT.Tables(0).Rows(i).Item("OptnTypeID") = "15" Then
                    If dsT.Tables(0).Rows(i).Item("OverDueAmt") <> "0" Then
                        FnTmpChrgDs.Tables(0).Rows(0).Item("ChrgAmt") = 0
                    End If
                End If
                ' The filter is applied to the table's default view and replaced on each pass, so
                ' Count reflects only this row's test. Later tests also see amounts already raised
                ' on earlier rows.
                If (dvConChrg.Table.DefaultView.Count = 0) Then
                    ' Only rows of the same option type as the framed charge are changed. Rows of
                    ' other types pass through untouched.
                    If FnTmpChrgDs.Tables(0).Rows(0).Item("OptnTypeID") = dsT.Tables(0).Rows(i).Item("OptnTypeID") Then
                        dsT.Tables(0).Rows(i).Item("OptnAmt") = 0
                        ' The charge is added to all four running amounts, and OptnAmt is cleared.
                        ' For example, OverDueAmt 100 and PendAmt 100 with a charge of 25 become
                        ' 125 and 125.
                        dsT.Tables(0).Rows(i).Item("OverDueAmt") = CDbl(dsT.Tables(0).Rows(i).Item("OverDueAmt")) + CDbl(FnTmpChrgDs.Tables(0).Rows(0).Item("ChrgAmt"))
                        dsT.Tables(0).Rows(i).Item("PendAmt") = CDbl(dsT.Tables(0).Rows(i).Item("PendAmt")) + CDbl(FnTmpChrgDs.Tables(0).Rows(0).Item("ChrgAmt"))
                        dsT.Tables(0).Rows(i).Item("PrevDueAmt") = CDbl(dsT.Tables(0).Rows(i).Item("PrevDueAmt")) + CDbl(FnTmpChrgDs.Tables(0).Rows(0).Item("ChrgAmt"))
                        dsT.Tables(0).Rows(i).Item("PrevPendingAmt") = CDbl(dsT.Tables(0).Rows(i).Item("PrevPendingAmt")) + CDbl(FnTmpChrgDs.Tables(0).Rows(0).Item("ChrgAmt"))
                    End If
                End If
            Next

            ' The caller receives the parsed applied XML with the charge added in place, still
            ' under its parsed table name.
            Return dsT
        Catch ex As Exception
            Throw
        End Try

        ' Not reached: the Try either returns dsT or rethrows.
        Return Nothing
    End Function


End Class
