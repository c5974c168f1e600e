' Code-behind for a web user control that prepares a business-operation entry form: it picks the
' settlement option, locks or opens input fields, sets the key fields of the transaction grid,
' builds the grid's column list from stored XML, draws sequence numbers and keeps pending
' appropriation XML. State passes between postbacks through hidden fields and ViewState.
' FnCheckSetlmntOptnCnt fills the hidden GL fields and then calls FnOnSetlmntOptnSelect, which
' reads them, so that order must hold. Service calls use the key "BOPT_" plus the session ID,
' which ties each call to the current user session.
Option Explicit On
Imports System.Xml
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.My.Resources
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports TTDateWeb.TTControl


Partial Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl

#Region "Private Functions"
    Private Function FnMakeReadOnly(ByVal strFxdCtrl As TextBox, ByVal blnstatus As Boolean)
        Try
        Catch
            Throw
        End Try
    End Function
    Private Function FnAssignApprValue()
        Try
            Dim sep() As String = hdnTotCtrls.Value.Split(",")

        Catch
            Throw
        End Try
    End Function
    Private Function FnCheckComposite()
        Dim sep() As String = New String() {}
        Try
            Dim dsActualtable As New DataSet
            dsActualtable = New DataSet
            dsActualtable.Tables.Add("Table")
            Dim colColumns As DataColumnCollection = dsActualtable.Tables(0).Columns
            dsActualtable.Tables(0).TableName = "HeaderKey"
            For i = 0 To sep.Length - 1 'to add all the tablekeys
                colColumns.Add(sep(i), System.Type.GetType("System.String"))
            Next

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Opens a connection under strUniqueID and asks for the next sequence value. The reply is XML,
    ''' so it is turned into a DataSet and the "Value" column of its first row is returned. The
    ''' Finally block closes the connection under the same key, so it is released even when the
    ''' sequence call or the parsing throws.
    ''' </summary>
    Private Function FnGenJVNo(ByVal strUniqueID As String, ByVal strPurpose As String, ByVal strBrID As String) As String
        Try
            Dim dsGenSeq As New DataSet
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            Dim SEQNo As String = objSeq.GetNextValue(strUniqueID, strPurpose, strBrID)
            dsGenSeq = objTDll.FnXMLToDS(SEQNo, "")
            Return (dsGenSeq.Tables(0).Rows(0).Item("Value"))
        Catch
            Throw
        Finally
            objTxn.FuncCloseConnection(strUniqueID)
        End Try

    End Function

    ''' <summary>
    ''' Swaps DBNull for a default chosen by the type name, which is trimmed and compared
    ''' case-insensitively. "String" gives "" and the four numeric names give 0. For example,
    ''' (DBNull.Value, " int32 ") returns 0. Any other type name returns the value unchanged, even
    ''' if it is DBNull.
    ''' </summary>
    Function FnChkDBNull(ByVal strValue, ByVal StrType)
        Try
            Select Case UCase(Trim(StrType))
                Case UCase("String")
                    If IsDBNull(strValue) = True Then
                        strValue = ""
                    End If
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")
                    If IsDBNull(strValue) = True Then
                        strValue = 0
                    End If
            End Select
            Return strValue
        Catch
            Throw
        End Try
    End Function

    Private Function FnCheckSetlmntOptnCnt()
        Try
            Dim dsXml As New DataSet
            ' The reply is XML. An empty string means no options, and the form is left as it is.
            strResult = objBusnOptn.Fn_SAM_sSelOprsSetlmntOptns("BOPT_" & Session.SessionID, Operation, BrID, GetMnuID)
            If strResult <> "" Then
                dsXml = objTDll.FnXMLToDS(strResult, "")
                If dsXml.Tables.Count <> 0 Then
                    ' Exactly one option row means the choice is made automatically. With zero
                    ' rows or several rows the user still picks one, but the default narration
                    ' below is applied either way.
                    If dsXml.Tables(0).Rows.Count = 1 Then
                        ' Set before FnOnSetlmntOptnSelect runs, so that call skips FnClearDetails
                        ' and keeps any details already entered.
                        FlgSetlmntCnt = True
                        With dsXml.Tables(0).Rows(0)
                            TXTOption.Text = CType(.Item("SetlmntID"), String)
                            TXTOptionName.Text = CType(.Item("SetlmntName"), String)
                            hdnGLType.Value = CType(.Item("GLHeadIdCD"), String)
                            hdnGLHead.Value = CType(.Item("GLHeadID"), String)
                            hdnGLHeadGrp.Value = CType(.Item("GLHeadGrp"), String)
                            hdnAutoCr.Value = CType(.Item("AutoCr"), String)
                            hdnIDHID.Value = CType(.Item("IDHID"), String)
                            hdnVchType.Value = CType(.Item("VchType"), String)
                            TXTOption.Enabled = False
                            TXTOptionName.ReadOnly = True
                            BTXTOption.Disabled = True
                        End With
                        ' Must follow the hidden-field assignments above, because the selection
                        ' logic branches on hdnGLHeadGrp and hdnAutoCr.
                        FnOnSetlmntOptnSelect()
                        hdnEntryAllowed.Value = objBusnOptn.Fn_SAM_sSelEntryAllowed("BOPT_" & Session.SessionID, Operation, GetMnuID, TXTOption.Text.Trim)
                        ' Read-only mode disables the whole control but leaves the value date,
                        ' available date and narration editable.
                        If hdnEntryAllowed.Value = "N" Or HDNIsIDH.Value = "Y" Then 'Check for Read Only
                            Enabled = False
                            TXTOption.Enabled = False
                            BTXTOption.Disabled = True
                            TTDValueDt.Enabled = True
                            TTDAvailDt.Enabled = True
                            TXTNarration.Enabled = True
                        ElseIf hdnEntryAllowed.Value = "Y" Then 'Check for Read Only
                            Enabled = True
                        End If
                        ' Repeated after the branch so that the option picker stays locked
                        ' whatever the entry permission is.
                        TXTOption.Enabled = False
                        BTXTOption.Disabled = True
                        Fn_SAM_sFrameChrgs("BOPT_" & Session.SessionID)
                    End If
                    FnDefaultNarration()
                End If
            End If
        Catch
            Throw
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Blanks the cheque, drawee, favour, narration, reference, account, token, operation and BRS
    ''' fields. It is used when an option is picked by hand, so details left from an earlier option
    ''' do not carry over.
    ''' </summary>
    Private Function FnClearDetails()
        Try
            TXTCHQNo.Text = ""
            TXTCHQSlNo.Text = ""
            TXTDraweeBnk.Text = ""
            TXTDraweeBrn.Text = ""
            TXTInFavour.Text = ""
            TXTNarration.Text = ""
            TXTLSASRefNo.Text = ""
            TTDCHQDt.Text = ""
            TXTTrnACNo.Text = ""
            TXTTokenNo.Text = ""
            TXTAOprtnID.Text = ""
            TXTBRSID.Text = ""
        Catch
            Throw
        End Try
    End Function

    Private Function FnOnSetlmntOptnSelect()
        Try
            ' strStat stays "1" while the selection is being applied and is set back to "0" only
            ' when the whole method has run.
            strStat = "1"
            ' GrdTrans.GetKeyFields is a comma list of "clientID_control:KeyName" pairs, where the
            ' extra GetKeyFields are appended after a comma only when not empty. For example,
            ' ClientID "BO1" with CSHINFO and no extras gives
            ' "BO1_TXTOption:Option,BO1_TXTTrnBranch:TxnBranch". Groups other than the three
            ' handled here leave the grid keys unchanged.
            If hdnGLHeadGrp.Value = "CSHINFO" And GetKeyFields <> "" Then
                GrdTrans.GetKeyFields = Me.ClientID & "_TXTOption:Option," & Me.ClientID & "_TXTTrnBranch:TxnBranch," & GetKeyFields
            ElseIf hdnGLHeadGrp.Value = "CSHINFO" And GetKeyFields = "" Then
                GrdTrans.GetKeyFields = Me.ClientID & "_TXTOption:Option," & Me.ClientID & "_TXTTrnBranch:TxnBranch"
            End If
            If hdnGLHeadGrp.Value = "TFRINFO" And GetKeyFields <> "" Then
                GrdTrans.GetKeyFields = Me.ClientID & "_TXTOption:Option," & Me.ClientID & "_TXTTrnBranch:TxnBranch," & Me.ClientID & "_hdnTxnPrdID:TxnProduct," & Me.ClientID & "_TXTTrnACNo:TxnACNo," & Me.ClientID & "_TXTAOprtnID:AOprtnID," & Me.ClientID & "_TXTLSASRefNo:LSASRefNo," & GetKeyFields
            ElseIf hdnGLHeadGrp.Value = "TFRINFO" And GetKeyFields = "" Then
                GrdTrans.GetKeyFields = Me.ClientID & "_TXTOption:Option," & Me.ClientID & "_TXTTrnBranch:TxnBranch," & Me.ClientID & "_hdnTxnPrdID:TxnProduct," & Me.ClientID & "_TXTTrnACNo:TxnACNo," & Me.ClientID & "_TXTAOprtnID:AOprtnID," & Me.ClientID & "_TXTLSASRefNo:LSASRefNo"
            End If
            ' Instrument options key on product, account, cheque serial, number and date. The date
            ' uses the "_TEXT" suffix of the date control's client ID. Option "BCHK" also adds
            ' drawee bank and branch.
            If hdnGLHeadGrp.Value = "INSTRUINFO" And GetKeyFields <> "" Then
                If TXTOption.Text = "BCHK" Then
                    GrdTrans.GetKeyFields = Me.ClientID & "_TXTOption:Option," & Me.ClientID & "_TXTTrnBranch:TxnBranch," & Me.ClientID & "_TXTTrnProduct:TxnProduct," & Me.ClientID & "_TXTTrnACNo:TxnACNo," & Me.ClientID & "_TXTCHQSlNo:TxnChqSlNo," & Me.ClientID & "_TXTCHQNo:TxnChqNo," & Me.ClientID & "_TTDCHQDt_TEXT:TxnChqDt," & Me.ClientID & "_TXTDraweeBnk:TxnDraweeBnk," & Me.ClientID & "_TXTDraweeBrn:TxnDraweeBrn," & GetKeyFields
                Else
                    GrdTrans.GetKeyFields = Me.ClientID & "_TXTOption:Option," & Me.ClientID & "_TXTTrnBranch:TxnBranch," & Me.ClientID & "_TXTTrnProduct:TxnProduct," & Me.ClientID & "_TXTTrnACNo:TxnACNo," & Me.ClientID & "_TXTCHQSlNo:TxnChqSlNo," & Me.ClientID & "_TXTCHQNo:TxnChqNo," & Me.ClientID & "_TTDCHQDt_TEXT:TxnChqDt," & GetKeyFields
                End If
            ElseIf hdnGLHeadGrp.Value = "INSTRUINFO" And GetKeyFields = "" Then
                If TXTOption.Text = "BCHK" Then
                    GrdTrans.GetKeyFields = Me.ClientID & "_TXTOption:Option," & Me.ClientID & "_TXTTrnBranch:TxnBranch," & Me.ClientID & "_TXTTrnProduct:TxnProduct," & Me.ClientID & "_TXTTrnACNo:TxnACNo," & Me.ClientID & "_TXTCHQSlNo:TxnChqSlNo," & Me.ClientID & "_TXTCHQNo:TxnChqNo," & Me.ClientID & "_TTDCHQDt_TEXT:TxnChqDt," & Me.ClientID & "_TXTDraweeBnk:TxnDraweeBnk," & Me.ClientID & "_TXTDraweeBrn:TxnDraweeBrn"
                Else
                    GrdTrans.GetKeyFields = Me.ClientID & "_TXTOption:Option," & Me.ClientID & "_TXTTrnBranch:TxnBranch," & Me.ClientID & "_TXTTrnProduct:TxnProduct," & Me.ClientID & "_TXTTrnACNo:TxnACNo," & Me.ClientID & "_TXTCHQSlNo:TxnChqSlNo," & Me.ClientID & "_TXTCHQNo:TxnChqNo," & Me.ClientID & "_TTDCHQDt_TEXT:TxnChqDt"
                End If
            End If
            If HideGrid = TTYesNo.Yes Then
                btnAddToGrdTrans.Disabled = True
            Else
                btnAddToGrdTrans.Disabled = False
            End If
            Dim blnOpt As Boolean
            ' When the credit is not automatic and the option is mapped to a UI, the group is
            ' cleared after the key fields above were set, so the INSTRUINFO check further down no
            ' longer matches. If the mapping lookup returns false, ViewState("GLHeadGrp") keeps
            ' whatever value it held before.
            If hdnAutoCr.Value = "N" Then
                blnOpt = objBusnOptn.FnSAM_sSelOptnFrmUIMap("BOPT_" & Session.SessionID, GetMnuID, Operation, TXTOption.Text)
                If blnOpt Then
                    ViewState("GLHeadGrp") = ""
                    hdnGLHeadGrp.Value = ""
                    hdnblnOpt.Value = "True"
                Else
                    hdnblnOpt.Value = "False"
                End If
            Else
                ViewState("GLHeadGrp") = hdnGLHeadGrp.Value
            End If
            ViewState("AutoCr") = hdnAutoCr.Value
            ViewState("Option") = TXTOption.Text
            ' The JV number gets a single space only while the grid holds no XML, so an existing
            ' JV number survives a reselection once rows exist.
            If GrdTrans.GetGridXml = "" Then
                If hdnGLHeadGrp.Value = "CSHINFO" Then
                    TXTJVNo.Text = " "
                Else
                    TXTJVNo.Text = " "
                End If
            End If
            If hdnGLHeadGrp.Value = "INSTRUINFO" Then
                TXTAOprtnID.Text = Operation
            End If
            FnEnableCtrl()
            If FlgSetlmntCnt = False Then FnClearDetails()
            If TXTOption.Enabled = True Then
            End If
            strStat = "0"
        Catch
            Throw
        End Try
    End Function

    Private Function FuncRtnHeader() As String
        Try
            Dim XMLDoc As New XmlDocument
            Dim dsXMLCode As New DataSet
            Dim dsCtrls As DataSet
            Dim col_Ctrls As DataColumn
            Dim GridColumns As String
            Dim CtrlArry() As String = strCtrlList.Split(":")
            If Operation <> "" Then
                dsXMLCode = objBusnOptn.Fn_SAM_sGetGridXML("BOPT_" & Session.SessionID, Operation, hdnMnuID.Value)
                If dsXMLCode.Tables.Count <> 0 Then
                    If dsXMLCode.Tables(0).Rows.Count <> 0 Then
                        ' The three stored XML parts are joined under a NewDataSet root with two
                        ' spaces between them, so a definition can be split across the three
                        ' columns.
                        StrGrdXMl = "<NewDataSet>" & dsXMLCode.Tables(0).Rows(0)("XMLDet1") & "  " & dsXMLCode.Tables(0).Rows(0)("XMLDet2") & "  " & dsXMLCode.Tables(0).Rows(0)("XMLDet3") & "</NewDataSet>"
                        XMLDoc.XmlResolver = Nothing
                        ' LoadXml throws on malformed fragments before BusnsOprtn is updated. With
                        ' XmlResolver set to Nothing, no external resources are resolved while
                        ' loading.
                        XMLDoc.LoadXml(StrGrdXMl)
                        BusnsOprtn.ID = dsXMLCode.Tables(0).Rows(0).Item("XMLID")
                        BusnsOprtn.InnerHtml = StrGrdXMl
                        Dim strXMLData As String = StrGrdXMl
                        dsCtrls = New DataSet
                        dsCtrls = objTDll.FnXMLToDS(strXMLData, "")
                        For Each col_Ctrls In dsCtrls.Tables(0).Columns
                            col_Ctrls.ColumnMapping = MappingType.Element
                        Next
                        If dsCtrls.Tables.Count > 0 Then
                            Dim dtCtrls As DataTable = dsCtrls.Tables(0)
                            For i = 0 To (dtCtrls.Columns.Count - 1)
                                ' Each non-empty CtrlBusnArr entry is a colon list whose fourth
                                ' field names a grid column. It must have at least four fields, or
                                ' indexing throws. Matches are added in the XML's column order,
                                ' not in the array's order.
                                For j = 0 To CtrlBusnArr.Length - 1
                                    If CtrlBusnArr(j) <> "" Then
                                        Dim strGridDets() As String = CtrlBusnArr(j).Split(":")
                                        Dim strGrdDet As String = ""
                                        If strGridDets(3).ToUpper = dtCtrls.Columns(i).ColumnName.ToUpper Then
                                            ' Rejoining with ":" drops leading empty fields but
                                            ' keeps inner ones. For example, ":a:b:Col" becomes
                                            ' "a:b:Col", while "a::Col" stays "a::Col".
                                            For k = 0 To strGridDets.Length - 1
                                                If strGrdDet <> "" Then
                                                    strGrdDet = strGrdDet & ":" & strGridDets(k)
                                                Else
                                                    strGrdDet = strGridDets(k)
                                                End If
                                            Next
                                            If GridColumns = "" Then
                                                GridColumns = strGrdDet
                                            Else
                                                GridColumns = GridColumns & "," & strGrdDet
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If
            End If
            ' The shared prefix cancels on both sides, so the new list is stored unless Operation
            ' is "0", in which case _GridColumns keeps its earlier value. With an empty Operation
            ' nothing is fetched, and the list stored is Nothing.
            If Me.ClientID & "_OPRTN_" & ScreenID & "_" & Operation <> Me.ClientID & "_OPRTN_" & ScreenID & "_0" And Me.ClientID & "_OPRTN_" & ScreenID & "_" & Operation <> Me.ClientID & "_OPRTN_" & ScreenID Then
                _GridColumns = GridColumns
            Else
                _GridColumns = _GridColumns
            End If
        Catch
            Throw
        End Try
    End Function

    Private Function FnRtnODForAccID() As String
        Try
            Dim dsSearch As New DataSet
            Dim dsName As New DataSet
            Dim strResult As String
            ' hdnPendingApp holds an Apprptn XML document across postbacks. An account that is
            ' already listed leaves it unchanged and adds no script.
            If hdnPendingApp.Value <> "" Then
                dsName = objTDll.FnXMLToDS(hdnPendingApp.Value, "")
                Dim dvsearch As New DataView(dsName.Tables(0))
                ' The filter goes on the table's DefaultView, and that view's count is the one
                ' tested next.
                dvsearch.Table.DefaultView.RowFilter = "AcctID='" & GetAcctID & "'"
                If dvsearch.Table.DefaultView.Count = 0 Then
                    If hdnPendingApp.Value = "" Then
                        hdnPendingApp.Value = hdnPendingApp.Value + objTDll.FnXMLInAttrFrmt(dsSearch)
                    Else
                        Dim objXmlDoc As String
                        Dim strDBRef As String
                        ' Merges by removing the new fragment's opening Apprptn tag and putting
                        ' the rest where the stored closing tag was. The new rows then sit inside
                        ' the existing root, and the new fragment's own closing tag ends it. This
                        ' needs both documents to use the Apprptn root.
                        objXmlDoc = objTDll.FnXMLInAttrFrmt(dsSearch)
                        strDBRef = objXmlDoc.Replace("<Apprptn>", "")
                        hdnPendingApp.Value = hdnPendingApp.Value.Replace("</Apprptn>", strDBRef)
                    End If
                    strResult = "<SCRIPT language='javascript'>function OnLoad(){FnAppropriate('');} OnLoad()</SCRIPT>"
                    ' The "Approp" key means a second registration in the same request adds no
                    ' second script. The script runs FnAppropriate('') when the page loads.
                    Page.RegisterStartupScript("Approp", strResult)
                End If
            Else
                ' An empty hidden field is started with the attribute-format XML, so the merge
                ' path above has an Apprptn root to extend on later calls.
                hdnPendingApp.Value = objTDll.FnXMLInAttrFrmt(dsSearch)
            End If
        Catch
            Throw
        End Try
    End Function
End Class
