' Configures the transaction grid GrdTrans on this user control from the hidden GL head group
' value (TFRINFO, CSHINFO, INSTRUINFO or anything else) and from column and control lists set on
' the control. It builds a colon-separated map of "controlClientID.fieldName" pairs, a comma list
' of hidden columns and a comma list of column definitions, then hands them to the grid. ViewState
' carries the lists across postbacks. The base column and control lists are saved before the
' group-specific entries are appended, so each call re-adds those entries to the saved base. When
' strStat is "1", it also registers a startup script that calls the client-side gridLoad with the
' final control list.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports TT
Imports TT.BusinessRules
Imports TT.CommonButtons
Imports TT.Validations
Imports TTUtils
Imports TT.TTCommon

Partial Class TTBusnOptions
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Works only through side effects on the fields, ViewState and GrdTrans; no Return is reached,
    ''' so the value it gives back is always Nothing. Each of the four group branches assigns
    ''' strHdnCtrlFlds and _HiddenColumns, so both hold a non-empty list once the branch is done.
    ''' </summary>
    Public Function FnBuildGrdProp() As Object
        Try
            ' In every entry of the map, the part before the dot is the control's client id, built
            ' as ClientID plus "_" plus the server id, and the part after the dot is the grid
            ' field that control fills. For example, with ClientID "uc1" the first entry is
            ' "uc1_DTXTAOprtnID.DTXTAOprtnID".
            If (hdnGLHeadGrp.Value = "TFRINFO") Then
                ' When the host supplies _GrdHdnCtrlList, it is joined after a colon at the end,
                ' so it must use the same "id.field" form and must not begin with a colon.
                If _GrdHdnCtrlList <> "" Then
                    strHdnCtrlFlds = Me.ClientID + "_DTXTAOprtnID.DTXTAOprtnID:" + Me.ClientID + "_DLTXTTrnProduct.DLTXTTrnProduct:" + Me.ClientID + "_DLTXTTrnACNo.DLTXTTrnACNo:" + Me.ClientID + "_DLTXTTrnBranchName.DLTXTTrnBranchName:" + Me.ClientID + "_TXTJVNo.TxnJVNo:" + Me.ClientID + "_TXTCHQSlNo.TxnChqSlNo:" + Me.ClientID + "_TXTCHQNo.TxnChqNo:" + Me.ClientID + "_TTDCHQDt_TEXT.TxnChqDt:" + Me.ClientID + "_TXTDraweeBnk.TxnDraweeBnk:" + Me.ClientID + "_TXTDraweeBrn.TxnDraweeBrn:" + Me.ClientID + "_TXTInFavour.TxnInFavour:" + Me.ClientID + "_hdnGLType.GLType:" + Me.ClientID + "_hdnGLHead.GLHead:" + Me.ClientID + "_TTDValueDt_Text.ValueDt:" + Me.ClientID + "_TTDAvailDt_Text.AvailDt:" + Me.ClientID + "_TXTNarration.Narration:" + Me.ClientID + "_TXTOption.Option:" + Me.ClientID + "_hdnPKID.PKID:" + Me.ClientID + "_hdnIDHID.IDHID:" + Me.ClientID + "_hdnAutoCr.AutoCr:" + Me.ClientID + "_hdnGLHeadGrp.GLHeadGrp:" + Me.ClientID + "_hdnVchType.VchType:" + Me.ClientID + "_hdnHdrUnqID.HdrUnqID:" + Me.ClientID + "_hdnInsGrpSlNo.InsGrpSlNo:" + Me.ClientID + "_HDNIsIDH.IsIDH:" + "hdnGrdRecStatus.GrdRecStatus:" + Me.ClientID + "_TXTTokenNo.TokenNo:" + Me.ClientID + "_hdnTmpVch.TmpVch:" + Me.ClientID + "_hdnPurpose.Purpose:" + Me.ClientID + "_TXTBRSID.BRSID:" + _GrdHdnCtrlList
                Else
                    strHdnCtrlFlds = Me.ClientID + "_DTXTAOprtnID.DTXTAOprtnID:" + Me.ClientID + "_DLTXTTrnProduct.DLTXTTrnProduct:" + Me.ClientID + "_DLTXTTrnACNo.DLTXTTrnACNo:" + Me.ClientID + "_DLTXTTrnBranchName.DLTXTTrnBranchName:" + Me.ClientID + "_TXTJVNo.TxnJVNo:" + Me.ClientID + "_TXTCHQSlNo.TxnChqSlNo:" + Me.ClientID + "_TXTCHQNo.TxnChqNo:" + Me.ClientID + "_TTDCHQDt_TEXT.TxnChqDt:" + Me.ClientID + "_TXTDraweeBnk.TxnDraweeBnk:" + Me.ClientID + "_TXTDraweeBrn.TxnDraweeBrn:" + Me.ClientID + "_TXTInFavour.TxnInFavour:" + Me.ClientID + "_hdnGLType.GLType:" + Me.ClientID + "_hdnGLHead.GLHead:" + Me.ClientID + "_TTDValueDt_Text.ValueDt:" + Me.ClientID + "_TTDAvailDt_Text.AvailDt:" + Me.ClientID + "_TXTNarration.Narration:" + Me.ClientID + "_TXTOption.Option:" + Me.ClientID + "_hdnPKID.PKID:" + Me.ClientID + "_hdnIDHID.IDHID:" + Me.ClientID + "_hdnAutoCr.AutoCr:" + Me.ClientID + "_hdnGLHeadGrp.GLHeadGrp:" + Me.ClientID + "_hdnVchType.VchType:" + Me.ClientID + "_hdnHdrUnqID.HdrUnqID:" + Me.ClientID + "_hdnInsGrpSlNo.InsGrpSlNo:" + Me.ClientID + "_HDNIsIDH.IsIDH:" + "hdnGrdRecStatus.GrdRecStatus:" + Me.ClientID + "_TXTTokenNo.TokenNo:" + Me.ClientID + "_hdnTmpVch.TmpVch:" + Me.ClientID + "_hdnPurpose.Purpose:" + Me.ClientID + "_TXTBRSID.BRSID"
                End If
                ' Extra hidden column names from _BusnHdnColumns are added after a comma. The
                ' transfer list hides the contra operation, branch and account fields under their
                ' DL-prefixed names only.
                If _BusnHdnColumns <> "" Then
                    _HiddenColumns = "DTXTAOprtnID,DLTXTTrnProduct,DLTXTTrnACNo,DLTXTTrnBranchName,TxnJVNo,TxnChqSlNo,TxnCHQNo,TxnCHQDt,TxnDraweeBnk,TxnDraweeBrn,TxnInFavour,GLType,GLHead,ValueDt,AvailDt,Narration,Option,PKID,IDHID,AutoCr,GLHeadGrp,VchType,HdrUnqID,InsGrpSlNo,IsIDH,GrdRecStatus,TokenNo,TmpVch,Purpose,TxnID,FASTxnID," + _BusnHdnColumns
                Else
                    _HiddenColumns = "DTXTAOprtnID,DLTXTTrnProduct,DLTXTTrnACNo,DLTXTTrnBranchName,TxnJVNo,TxnChqSlNo,TxnCHQNo,TxnCHQDt,TxnDraweeBnk,TxnDraweeBrn,TxnInFavour,GLType,GLHead,ValueDt,AvailDt,Narration,Option,PKID,IDHID,AutoCr,GLHeadGrp,VchType,HdrUnqID,InsGrpSlNo,IsIDH,GrdRecStatus,TokenNo,TmpVch,Purpose,TxnID,FASTxnID"
                End If
            ElseIf (hdnGLHeadGrp.Value = "CSHINFO") Then
                ' The cash group also maps the operation, branch, product and account controls to
                ' AOprtnID, TxnBranch, TxnProduct and TxnACNo, and adds all four to the hidden
                ' columns.
                If _GrdHdnCtrlList <> "" Then
                    strHdnCtrlFlds = Me.ClientID + "_DTXTAOprtnID.DTXTAOprtnID:" + Me.ClientID + "_DLTXTTrnProduct.DLTXTTrnProduct:" + Me.ClientID + "_DLTXTTrnACNo.DLTXTTrnACNo:" + Me.ClientID + "_TXTAOprtnID.AOprtnID:" + Me.ClientID + "_DLTXTTrnBranchName.DLTXTTrnBranchName:" + Me.ClientID + "_TXTTrnBranch.TxnBranch:" + Me.ClientID + "_hdnTxnPrdID.TxnProduct:" + Me.ClientID + "_TXTTrnACNo.TxnACNo:" + Me.ClientID + "_TXTJVNo.TxnJVNo:" + Me.ClientID + "_TXTCHQSlNo.TxnChqSlNo:" + Me.ClientID + "_TXTCHQNo.TxnChqNo:" + Me.ClientID + "_TTDCHQDt_TEXT.TxnChqDt:" + Me.ClientID + "_TXTDraweeBnk.TxnDraweeBnk:" + Me.ClientID + "_TXTDraweeBrn.TxnDraweeBrn:" + Me.ClientID + "_TXTInFavour.TxnInFavour:" + Me.ClientID + "_hdnGLType.GLType:" + Me.ClientID + "_hdnGLHead.GLHead:" + Me.ClientID + "_TTDValueDt_Text.ValueDt:" + Me.ClientID + "_TTDAvailDt_Text.AvailDt:" + Me.ClientID + "_TXTNarration.Narration:" + Me.ClientID + "_TXTOption.Option:" + Me.ClientID + "_hdnPKID.PKID:" + Me.ClientID + "_hdnIDHID.IDHID:" + Me.ClientID + "_hdnAutoCr.AutoCr:" + Me.ClientID + "_hdnGLHeadGrp.GLHeadGrp:" + Me.ClientID + "_hdnVchType.VchType:" + Me.ClientID + "_hdnHdrUnqID.HdrUnqID:" + Me.ClientID + "_hdnInsGrpSlNo.InsGrpSlNo:" + Me.ClientID + "_HDNIsIDH.IsIDH:" + "hdnGrdRecStatus.GrdRecStatus:" + Me.ClientID + "_TXTTokenNo.TokenNo:" + Me.ClientID + "_hdnTmpVch.TmpVch:" + Me.ClientID + "_hdnPurpose.Purpose:" + Me.ClientID + "_TXTBRSID.BRSID:" + _GrdHdnCtrlList
                Else
                    strHdnCtrlFlds = Me.ClientID + "_DTXTAOprtnID.DTXTAOprtnID:" + Me.ClientID + "_DLTXTTrnProduct.DLTXTTrnProduct:" + Me.ClientID + "_DLTXTTrnACNo.DLTXTTrnACNo:" + Me.ClientID + "_TXTAOprtnID.AOprtnID:" + Me.ClientID + "_DLTXTTrnBranchName.DLTXTTrnBranchName:" + Me.ClientID + "_TXTTrnBranch.TxnBranch:" + Me.ClientID + "_hdnTxnPrdID.TxnProduct:" + Me.ClientID + "_TXTTrnACNo.TxnACNo:" + Me.ClientID + "_TXTJVNo.TxnJVNo:" + Me.ClientID + "_TXTCHQSlNo.TxnChqSlNo:" + Me.ClientID + "_TXTCHQNo.TxnChqNo:" + Me.ClientID + "_TTDCHQDt_TEXT.TxnChqDt:" + Me.ClientID + "_TXTDraweeBnk.TxnDraweeBnk:" + Me.ClientID + "_TXTDraweeBrn.TxnDraweeBrn:" + Me.ClientID + "_TXTInFavour.TxnInFavour:" + Me.ClientID + "_hdnGLType.GLType:" + Me.ClientID + "_hdnGLHead.GLHead:" + Me.ClientID + "_TTDValueDt_Text.ValueDt:" + Me.ClientID + "_TTDAvailDt_Text.AvailDt:" + Me.ClientID + "_TXTNarration.Narration:" + Me.ClientID + "_TXTOption.Option:" + Me.ClientID + "_hdnPKID.PKID:" + Me.ClientID + "_hdnIDHID.IDHID:" + Me.ClientID + "_hdnAutoCr.AutoCr:" + Me.ClientID + "_hdnGLHeadGrp.GLHeadGrp:" + Me.ClientID + "_hdnVchType.VchType:" + Me.ClientID + "_hdnHdrUnqID.HdrUnqID:" + Me.ClientID + "_hdnInsGrpSlNo.InsGrpSlNo:" + Me.ClientID + "_HDNIsIDH.IsIDH:" + "hdnGrdRecStatus.GrdRecStatus:" + Me.ClientID + "_TXTTokenNo.TokenNo:" + Me.ClientID + "_hdnTmpVch.TmpVch:" + Me.ClientID + "_hdnPurpose.Purpose:" + Me.ClientID + "_TXTBRSID.BRSID"
                End If
                If _BusnHdnColumns <> "" Then
                    _HiddenColumns = "DTXTAOprtnID,DLTXTTrnProduct,DLTXTTrnACNo,AOprtnID,DLTXTTrnBranchName,TxnBranch,TxnProduct,TxnACNo,TxnJVNo,TxnChqSlNo,TxnCHQNo,TxnCHQDt,TxnDraweeBnk,TxnDraweeBrn,TxnInFavour,GLType,GLHead,ValueDt,AvailDt,Narration,Option,PKID,IDHID,AutoCr,GLHeadGrp,VchType,HdrUnqID,InsGrpSlNo,IsIDH,GrdRecStatus,TokenNo,TmpVch,Purpose,TxnID,FASTxnID,BRSID," + _BusnHdnColumns
                Else
                    _HiddenColumns = "DTXTAOprtnID,DLTXTTrnProduct,DLTXTTrnACNo,AOprtnID,DLTXTTrnBranchName,TxnBranch,TxnProduct,TxnACNo,TxnJVNo,TxnChqSlNo,TxnCHQNo,TxnCHQDt,TxnDraweeBnk,TxnDraweeBrn,TxnInFavour,GLType,GLHead,ValueDt,AvailDt,Narration,Option,PKID,IDHID,AutoCr,GLHeadGrp,VchType,HdrUnqID,InsGrpSlNo,IsIDH,GrdRecStatus,TokenNo,TmpVch,Purpose,TxnID,FASTxnID,BRSID"
                End If
            ElseIf (hdnGLHeadGrp.Value = "INSTRUINFO") Then
                ' The instrument group maps no cheque-detail controls here, because they are
                ' appended to the control list further down. Its hidden list leaves out the cheque
                ' fields.
                If _GrdHdnCtrlList <> "" Then
                    strHdnCtrlFlds = Me.ClientID + "_DTXTAOprtnID.DTXTAOprtnID:" + Me.ClientID + "_DLTXTTrnProduct.DLTXTTrnProduct:" + Me.ClientID + "_DLTXTTrnACNo.DLTXTTrnACNo:" + Me.ClientID + "_TXTAOprtnID.AOprtnID:" + Me.ClientID + "_DLTXTTrnBranchName.DLTXTTrnBranchName:" + Me.ClientID + "_TXTTrnBranch.TxnBranch:" + Me.ClientID + "_TXTTrnProduct.TxnProduct:" + Me.ClientID + "_TXTTrnACNo.TxnACNo:" + Me.ClientID + "_TXTJVNo.TxnJVNo:" + Me.ClientID + "_hdnGLType.GLType:" + Me.ClientID + "_hdnGLHead.GLHead:" + Me.ClientID + "_TTDValueDt_Text.ValueDt:" + Me.ClientID + "_TTDAvailDt_Text.AvailDt:" + Me.ClientID + "_TXTNarration.Narration:" + Me.ClientID + "_TXTOption.Option:" + Me.ClientID + "_hdnPKID.PKID:" + Me.ClientID + "_hdnIDHID.IDHID:" + Me.ClientID + "_hdnAutoCr.AutoCr:" + Me.ClientID + "_hdnGLHeadGrp.GLHeadGrp:" + Me.ClientID + "_hdnVchType.VchType:" + Me.ClientID + "_hdnHdrUnqID.HdrUnqID:" + Me.ClientID + "_hdnInsGrpSlNo.InsGrpSlNo:" + Me.ClientID + "_HDNIsIDH.IsIDH:" + "hdnGrdRecStatus.GrdRecStatus:" + Me.ClientID + "_TXTTokenNo.TokenNo:" + Me.ClientID + "_hdnTmpVch.TmpVch:" + Me.ClientID + "_hdnPurpose.Purpose:" + Me.ClientID + "_TXTBRSID.BRSID:" + _GrdHdnCtrlList
                Else
                    strHdnCtrlFlds = Me.ClientID + "_DTXTAOprtnID.DTXTAOprtnID:" + Me.ClientID + "_DLTXTTrnProduct.DLTXTTrnProduct:" + Me.ClientID + "_DLTXTTrnACNo.DLTXTTrnACNo:" + Me.ClientID + "_TXTAOprtnID.AOprtnID:" + Me.ClientID + "_DLTXTTrnBranchName.DLTXTTrnBranchName:" + Me.ClientID + "_TXTTrnBranch.TxnBranch:" + Me.ClientID + "_TXTTrnProduct.TxnProduct:" + Me.ClientID + "_TXTTrnACNo.TxnACNo:" + Me.ClientID + "_TXTJVNo.TxnJVNo:" + Me.ClientID + "_hdnGLType.GLType:" + Me.ClientID + "_hdnGLHead.GLHead:" + Me.ClientID + "_TTDValueDt_Text.ValueDt:" + Me.ClientID + "_TTDAvailDt_Text.AvailDt:" + Me.ClientID + "_TXTNarration.Narration:" + Me.ClientID + "_TXTOption.Option:" + Me.ClientID + "_hdnPKID.PKID:" + Me.ClientID + "_hdnIDHID.IDHID:" + Me.ClientID + "_hdnAutoCr.AutoCr:" + Me.ClientID + "_hdnGLHeadGrp.GLHeadGrp:" + Me.ClientID + "_hdnVchType.VchType:" + Me.ClientID + "_hdnHdrUnqID.HdrUnqID:" + Me.ClientID + "_hdnInsGrpSlNo.InsGrpSlNo:" + Me.ClientID + "_HDNIsIDH.IsIDH:" + "hdnGrdRecStatus.GrdRecStatus:" + Me.ClientID + "_TXTTokenNo.TokenNo:" + Me.ClientID + "_hdnTmpVch.TmpVch:" + Me.ClientID + "_hdnPurpose.Purpose:" + Me.ClientID + "_TXTBRSID.BRSID"
                End If
                If _BusnHdnColumns <> "" Then
                    _HiddenColumns = "DTXTAOprtnID,DLTXTTrnProduct,DLTXTTrnACNo,AOprtnID,DLTXTTrnBranchName,TxnBranch,TxnProduct,TxnACNo,TxnJVNo,GLType,GLHead,ValueDt,AvailDt,Narration,Option,PKID,IDHID,AutoCr,GLHeadGrp,VchType,HdrUnqID,InsGrpSlNo,IsIDH,GrdRecStatus,TokenNo,TmpVch,Purpose,TxnID,FASTxnID,BRSID," + _BusnHdnColumns
                Else
                    _HiddenColumns = "DTXTAOprtnID,DLTXTTrnProduct,DLTXTTrnACNo,AOprtnID,DLTXTTrnBranchName,TxnBranch,TxnProduct,TxnACNo,TxnJVNo,GLType,GLHead,ValueDt,AvailDt,Narration,Option,PKID,IDHID,AutoCr,GLHeadGrp,VchType,HdrUnqID,InsGrpSlNo,IsIDH,GrdRecStatus,TokenNo,TmpVch,Purpose,TxnID,FASTxnID,BRSID"
                End If
            Else
                ' With a host control list, the default group maps both TXTTrnProduct and
                ' hdnTxnPrdID to TxnProduct and appends LSASRefNo. It also includes the cheque
                ' type and MICR controls.
                If _GrdHdnCtrlList <> "" Then
                    strHdnCtrlFlds = Me.ClientID + "_DTXTAOprtnID.DTXTAOprtnID:" + Me.ClientID + "_DLTXTTrnProduct.DLTXTTrnProduct:" + Me.ClientID + "_DLTXTTrnACNo.DLTXTTrnACNo:" + Me.ClientID + "_TXTAOprtnID.AOprtnID:" + Me.ClientID + "_DLTXTTrnBranchName.DLTXTTrnBranchName:" + Me.ClientID + "_TXTTrnBranch.TxnBranch:" + Me.ClientID + "_TXTTrnProduct.TxnProduct:" + Me.ClientID + "_hdnTxnPrdID.TxnProduct:" + Me.ClientID + "_TXTTrnACNo.TxnACNo:" + Me.ClientID + "_TXTJVNo.TxnJVNo:" + Me.ClientID + "_TXTCHQSlNo.TxnChqSlNo:" + Me.ClientID + "_TXTCHQNo.TxnChqNo:" + Me.ClientID + "_TTDCHQDt_TEXT.TxnChqDt:" + Me.ClientID + "_CBOChequeType.CBOChequeType:" + Me.ClientID + "_TXTMICRNO.TXTMICRNO:" + Me.ClientID + "_TXTDraweeBnk.TxnDraweeBnk:" + Me.ClientID + "_TXTDraweeBrn.TxnDraweeBrn:" + Me.ClientID + "_TXTInFavour.TxnInFavour:" + Me.ClientID + "_hdnGLType.GLType:" + Me.ClientID + "_hdnGLHead.GLHead:" + Me.ClientID + "_TTDValueDt_Text.ValueDt:" + Me.ClientID + "_TTDAvailDt_Text.AvailDt:" + Me.ClientID + "_TXTNarration.Narration:" + Me.ClientID + "_TXTOption.Option:" + Me.ClientID + "_hdnPKID.PKID:" + Me.ClientID + "_hdnIDHID.IDHID:" + Me.ClientID + "_hdnAutoCr.AutoCr:" + Me.ClientID + "_hdnGLHeadGrp.GLHeadGrp:" + Me.ClientID + "_hdnVchType.VchType:" + Me.ClientID + "_hdnHdrUnqID.HdrUnqID:" + Me.ClientID + "_hdnInsGrpSlNo.InsGrpSlNo:" + Me.ClientID + "_HDNIsIDH.IsIDH:" + "hdnGrdRecStatus.GrdRecStatus:" + Me.ClientID + "_TXTTokenNo.TokenNo:" + Me.ClientID + "_hdnTmpVch.TmpVch:" + Me.ClientID + "_hdnPurpose.Purpose:" + Me.ClientID + "_TXTBRSID.BRSID:" + Me.ClientID + "_TXTLSASRefNo.LSASRefNo:" + _GrdHdnCtrlList
                Else
                    strHdnCtrlFlds = Me.ClientID + "_DTXTAOprtnID.DTXTAOprtnID:" + Me.ClientID + "_DLTXTTrnProduct.DLTXTTrnProduct:" + Me.ClientID + "_DLTXTTrnACNo.DLTXTTrnACNo:" + Me.ClientID + "_TXTAOprtnID.AOprtnID:" + Me.ClientID + "_DLTXTTrnBranchName.DLTXTTrnBranchName:" + Me.ClientID + "_TXTTrnBranch.TxnBranch:" + Me.ClientID + "_hdnTxnPrdID.TxnProduct:" + Me.ClientID + "_TXTTrnACNo.TxnACNo:" + Me.ClientID + "_TXTJVNo.TxnJVNo:" + Me.ClientID + "_TXTCHQSlNo.TxnChqSlNo:" + Me.ClientID + "_TXTCHQNo.TxnChqNo:" + Me.ClientID + "_TTDCHQDt_TEXT.TxnChqDt:" + Me.ClientID + "_CBOChequeType.CBOChequeType:" + Me.ClientID + "_TXTMICRNO.TXTMICRNO:" + Me.ClientID + "_TXTDraweeBnk.TxnDraweeBnk:" + Me.ClientID + "_TXTDraweeBrn.TxnDraweeBrn:" + Me.ClientID + "_TXTInFavour.TxnInFavour:" + Me.ClientID + "_hdnGLType.GLType:" + Me.ClientID + "_hdnGLHead.GLHead:" + Me.ClientID + "_TTDValueDt_Text.ValueDt:" + Me.ClientID + "_TTDAvailDt_Text.AvailDt:" + Me.ClientID + "_TXTNarration.Narration:" + Me.ClientID + "_TXTOption.Option:" + Me.ClientID + "_hdnPKID.PKID:" + Me.ClientID + "_hdnIDHID.IDHID:" + Me.ClientID + "_hdnAutoCr.AutoCr:" + Me.ClientID + "_hdnGLHeadGrp.GLHeadGrp:" + Me.ClientID + "_hdnVchType.VchType:" + Me.ClientID + "_hdnHdrUnqID.HdrUnqID:" + Me.ClientID + "_hdnInsGrpSlNo.InsGrpSlNo:" + Me.ClientID + "_HDNIsIDH.IsIDH:" + "hdnGrdRecStatus.GrdRecStatus:" + Me.ClientID + "_TXTTokenNo.TokenNo:" + Me.ClientID + "_hdnTmpVch.TmpVch:" + Me.ClientID + "_hdnPurpose.Purpose:" + Me.ClientID + "_TXTBRSID.BRSID"
                End If
                ' Only the list built without _BusnHdnColumns ends with LSASRefNo.
                If _BusnHdnColumns <> "" Then
                    _HiddenColumns = "DTXTAOprtnID,DLTXTTrnProduct,DLTXTTrnACNo,AOprtnID,DLTXTTrnBranchName,TxnBranch,TxnProduct,TxnACNo,TxnJVNo,TxnChqSlNo,TxnCHQNo,TxnCHQDt,TXTMICRNO,CBOChequeType,TxnDraweeBnk,TxnDraweeBrn,TxnInFavour,GLType,GLHead,ValueDt,AvailDt,Narration,Option,PKID,IDHID,AutoCr,GLHeadGrp,VchType,HdrUnqID,InsGrpSlNo,IsIDH,GrdRecStatus,TokenNo,TmpVch,Purpose,TxnID,FASTxnID," + _BusnHdnColumns
                Else
                    _HiddenColumns = "DTXTAOprtnID,DLTXTTrnProduct,DLTXTTrnACNo,AOprtnID,DLTXTTrnBranchName,TxnBranch,TxnProduct,TxnACNo,TxnJVNo,TxnChqSlNo,TxnCHQNo,TxnCHQDt,TXTMICRNO,CBOChequeType,TxnDraweeBnk,TxnDraweeBrn,TxnInFavour,GLType,GLHead,ValueDt,AvailDt,Narration,Option,PKID,IDHID,AutoCr,GLHeadGrp,VchType,HdrUnqID,InsGrpSlNo,IsIDH,GrdRecStatus,TokenNo,TmpVch,Purpose,TxnID,FASTxnID,LSASRefNo"
                End If
            End If
            If Not (Me.ViewState("CtrlList") Is Nothing) Then strCtrlList = Me.ViewState("CtrlList")

            ' A value kept in ViewState from an earlier request replaces _DisplayFlds, so that
            ' request's display fields win over whatever the host set this time. The grid property
            ' set here is overwritten again further down.
            If Me.ViewState("DisplayFld") Is Nothing Then GrdTrans.DisplayValueFld = _DisplayFlds Else GrdTrans.DisplayValueFld = Me.ViewState("DisplayFld") : _DisplayFlds = Me.ViewState("DisplayFld")

            ' On a postback, _GridColumns is taken from the saved base list. That base never holds
            ' the group-specific columns appended below.
            If Me.ViewState("GrdColumns") Is Nothing Then GrdTrans.Columns = _GridColumns Else _GridColumns = Me.ViewState("GrdColumns")

            If Me.ViewState("TotColumns") Is Nothing Then GrdTrans.TotalColumns = _TotalColumns Else _TotalColumns = Me.ViewState("TotColumns")

            ' A saved hidden list replaces the one just built from the group. For example, if the
            ' first request ran with TFRINFO and a later postback runs with CSHINFO, the grid
            ' keeps TFRINFO's hidden columns.
            If Me.ViewState("HdnColumns") Is Nothing Then GrdTrans.HiddenColumns = _HiddenColumns Else _HiddenColumns = Me.ViewState("HdnColumns")

            If Me.ViewState("DataSrc") Is Nothing Then
                GrdTrans.DataSrc = "#" + Me.ClientID + "_OPRTN_" + ScreenID + "_" + Operation
            Else
                GrdTrans.DataSrc = Me.ViewState("DataSrc")
            End If

            ' Only one trailing separator is removed. For example, "TxnAmount," becomes
            ' "TxnAmount", while "TxnAmount,," keeps a comma.
            If _TotalColumns <> "" Then
                If _TotalColumns.EndsWith(",") Then
                    _TotalColumns = _TotalColumns.Remove(_TotalColumns.Length - 1, 1)
                End If
            End If
            ' _DynColumns is colon-separated like the control map, because it is spliced into
            ' strCtrlList with colons.
            If _DynColumns <> "" Then
                If _DynColumns.EndsWith(":") Then
                    _DynColumns = _DynColumns.Remove(_DynColumns.Length - 1, 1)
                End If
            End If
            ' The list is saved before the group columns are added, so the next postback restores
            ' the base and appends them once, rather than adding them again on each round trip.
            Me.ViewState("GrdColumns") = _GridColumns
            ' The trailing comma is stripped first so the group entries, which start with a comma,
            ' don't produce an empty column between them.
            If hdnGLHeadGrp.Value <> "" Then
                If _GridColumns.EndsWith(",") Then
                    _GridColumns = _GridColumns.Remove(_GridColumns.Length - 1, 1)
                End If
                If hdnGLHeadGrp.Value = "CSHINFO" Then
                    ' Each column definition has four colon-separated parts: caption, width,
                    ' alignment and bound field, as in the default below. For example,
                    ' "Amt:100px:Right:TxnAmount," with CSHINFO becomes
                    ' "Amt:100px:Right:TxnAmount" plus ",Branch:100px:Left:TxnBranch,", and that
                    ' trailing comma is removed next.
                    _GridColumns = _GridColumns + ",Branch:100px:Left:TxnBranch,"
                ElseIf hdnGLHeadGrp.Value = "TFRINFO" Then
                    _GridColumns = _GridColumns + ",Branch:100px:Left:TxnBranch,Product:100px:Left:TxnProduct,AcctID:100px:Left:TxnAcNo,ContraOprtnID:100px:Left:AOprtnID,"
                ElseIf hdnGLHeadGrp.Value = "INSTRUINFO" Then
                    _GridColumns = _GridColumns + ",BRSID:100px:Left:BRSID,ChequeSlNo.:100px:Left:TxnChqSlNo,ChequeNo.:100px:Left:TxnChqNo,ChequeDate:100px:Left:TxnChqDt,TXTMICRNO:100px:Left:CBOChequeType,DraweeBank:200px:Left:TxnDraweeBnk,DraweeBr:100px:Left:TxnDraweeBrn,InFavourOf:200px:Left:TxnInFavour,"
                End If
            End If
            ' If _GridColumns was empty and a group is set, the result starts with a comma and is
            ' not empty, so the default below is not used.
            If _GridColumns <> "" Then
                If _GridColumns.EndsWith(",") Then
                    _GridColumns = _GridColumns.Remove(_GridColumns.Length - 1, 1)
                End If
            Else
                ' The two-column default applies only when no group is set and the host supplied
                ' no columns.
                _GridColumns = "Option:50%:Left:HeadName,TxnAmount:50%:Right:TxnAmount"
            End If
            ' The list always starts with the option-name control bound to HeadName, then the host
            ' controls, the dynamic columns and the hidden-field map, joined by colons. For
            ' example, with _GridCtrlList "uc1_TXTAmt.TxnAmount" and no dynamic columns, the
            ' result is
            ' "uc1_TXTOptionName.HeadName:uc1_TXTAmt.TxnAmount:uc1_TXTLSASRefNo.LSASRefNo:"
            ' followed by the map.
            If _GridCtrlList <> "" Then
                If _DynColumns <> "" Then
                    If strHdnCtrlFlds <> "" Then
                        strCtrlList = Me.ClientID + "_TXTOptionName.HeadName:" + _GridCtrlList + ":" + _DynColumns + ":" + strHdnCtrlFlds
                    Else
                        strCtrlList = Me.ClientID + "_TXTOptionName.HeadName:" + _GridCtrlList + ":" + _DynColumns
                    End If
                Else
                    If strHdnCtrlFlds <> "" Then
                        strCtrlList = Me.ClientID + "_TXTOptionName.HeadName:" + _GridCtrlList + ":" + Me.ClientID + "_TXTLSASRefNo.LSASRefNo:" + strHdnCtrlFlds
                    Else
                        strCtrlList = Me.ClientID + "_TXTOptionName.HeadName:" + _GridCtrlList
                    End If
                End If
            Else
                If _DynColumns <> "" Then
                    If strHdnCtrlFlds <> "" Then
                        strCtrlList = Me.ClientID + "_TXTOptionName.HeadName:" + _DynColumns + ":" + strHdnCtrlFlds
                    Else
                        strCtrlList = Me.ClientID + "_TXTOptionName.HeadName:" + _DynColumns
                    End If
                Else
                    If strHdnCtrlFlds <> "" Then
                        strCtrlList = Me.ClientID + "_TXTOptionName.HeadName:" + strHdnCtrlFlds
                    Else
                        strCtrlList = Me.ClientID + "_TXTOptionName.HeadName"
                    End If
                End If
            End If
            ' The list is saved before the group controls are appended, for the same reason as the
            ' saved column list: a restored list won't carry them twice.
            Me.ViewState("CtrlList") = strCtrlList
            If hdnGLHeadGrp.Value <> "" Then
                If hdnGLHeadGrp.Value = "CSHINFO" Then
                    ' These controls are added only to the list passed to the client script. They
                    ' are not part of the saved list.
                    strCtrlList = strCtrlList + ":" + Me.ClientID + "_TXTTrnBranch.TxnBranch"
                ElseIf hdnGLHeadGrp.Value = "TFRINFO" Then
                    strCtrlList = strCtrlList + ":" + Me.ClientID + "_TXTAOprtnID.AOprtnID:" + Me.ClientID + "_TXTTrnBranch.TxnBranch:" + Me.ClientID + "_hdnTxnPrdID.TxnProduct:" + Me.ClientID + "_TXTTrnACNo.TxnACNo:" + Me.ClientID + "_TXTLSASRefNo.LSASRefNo"
                ElseIf hdnGLHeadGrp.Value = "INSTRUINFO" Then
                    ' The instrument group gets its cheque, product, drawee, payee and BRSID
                    ' controls here, which are left out of its hidden-field map above.
                    strCtrlList = strCtrlList + ":" + Me.ClientID + "_TXTCHQSlNo.TxnChqSlNo:" + Me.ClientID + "_TXTCHQNo.TxnChqNo:" + Me.ClientID + "_TTDCHQDt_TEXT.TxnChqDt:" + Me.ClientID + "_TXTTrnProduct.TxnProduct:" + Me.ClientID + "_TXTDraweeBnk.TxnDraweeBnk:" + Me.ClientID + "_TXTDraweeBrn.TxnDraweeBrn:" + Me.ClientID + "_TXTInFavour.TxnInFavour:" + Me.ClientID + "_TXTBRSID.BRSID"
                End If
            End If

            ' strKeyFlds loses one trailing comma before it is saved under KeyFields.
            If strKeyFlds <> "" Then
                If strKeyFlds.EndsWith(",") Then
                    strKeyFlds = strKeyFlds.Remove(strKeyFlds.Length - 1, 1)
                End If
            End If
            ' This fixed list of control ids, joined by commas, replaces any display field set
            ' earlier. _DisplayFlds is appended last, so any trailing comma it carries stays in
            ' the result.
            GrdTrans.DisplayValueFld = Me.ClientID + "_HdnHdrUnqID," + Me.ClientID + "_TXTTokenNo," + Me.ClientID + "_TXTOptionName," + Me.ClientID + "_TXTOption," + Me.ClientID + "_TXTJVNo," + Me.ClientID + "_TXTNarration," + Me.ClientID + "_TXTTrnBranch," + Me.ClientID + "_hdnGLType," + Me.ClientID + "_hdnOptID," + Me.ClientID + "_hdnGLHeadGrp," + Me.ClientID + "_hdnAutoCr," + Me.ClientID + "_hdnIDHID," + Me.ClientID + "_hdnVchType," + Me.ClientID + "_TXTCurrID," + Me.ClientID + "_TTDValueDt_TEXT," + Me.ClientID + "_hdnTxnPrdID," + _DisplayFlds

            ' When FnCheckCy returns "0", the grid shows no totals. The total columns are still
            ' saved to ViewState below.
            If FnCheckCy() = "0" Then
                GrdTrans.TotalColumns = ""
            Else
                GrdTrans.TotalColumns = _TotalColumns
            End If
            GrdTrans.HiddenColumns = _HiddenColumns
            ' The data source is always rebuilt from ClientID, ScreenID and Operation, whatever
            ' was restored earlier. The leading "#" is not used in the id that is passed to
            ' gridLoad.
            GrdTrans.DataSrc = "#" + Me.ClientID + "_OPRTN_" + ScreenID + "_" + Operation
            ' The unique column binds the header unique-id control to the HdrUnqID field.
            GrdTrans.GetUniClmn = Me.ClientID + "_HDNHdrUnqID.HdrUnqID"
            ' These values are read back near the top on the next postback, so they must be saved
            ' after the final lists are built.
            Me.ViewState("DisplayFld") = _DisplayFlds
            Me.ViewState("TotColumns") = _TotalColumns
            Me.ViewState("HdnColumns") = _HiddenColumns
            Me.ViewState("DataSrc") = GrdTrans.DataSrc
            Me.ViewState("KeyFields") = strKeyFlds
            ' Both strings share the same prefix, so this test is true exactly when Operation is
            ' not "0".
            If Me.ClientID + "_OPRTN_" + ScreenID + "_" + Operation <> Me.ClientID + "_OPRTN_" + ScreenID + "_0" Then
                ' The trailing comma has already been removed, so Split gives one element per
                ' column definition with no empty last element. FuncRtnHeader is called after
                ' CtrlBusnArr is filled.
                CtrlBusnArr = _GridColumns.Split(",")
                FuncRtnHeader()
            End If
            ' The columns are assigned last so the grid gets the list that includes the group
            ' entries and has no trailing comma.
            GrdTrans.Columns = _GridColumns

            ' The script is registered only when strStat is "1". Because it is registered under
            ' the key "GrdLoad", a second registration with that key on the same page is ignored.
            If strStat = "1" Then
                Dim strVar As String
                ' gridLoad receives the grid's client id, the data source id without "#", the full
                ' control list, the add-button id and the flag 'Y'. The control list is placed
                ' inside single quotes without escaping.
                strVar = "<SCRIPT language='javascript'>function OnLoad(){gridLoad('" + Me.ClientID + "_GrdTrans'," + "'" + Me.ClientID + "_OPRTN_" + ScreenID + "_" + Operation + "'" + ",'" + strCtrlList + "','" + Me.ClientID + "_btnAddToGrdTrans','Y'); }" + " OnLoad() </SCRIPT>"
                Page.RegisterStartupScript("GrdLoad", strVar)
            End If
        Catch
            ' Any exception is rethrown unchanged, so the caller sees the original exception and
            ' its stack trace.
            Throw
        End Try
    End Function

End Class
