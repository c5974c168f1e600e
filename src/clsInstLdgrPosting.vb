#Region "Namespaces."

Imports System.Data
Imports System.Web.HttpServerUtility
Imports TTTools
Imports WELNONO.DALAppropriation
Imports TTCustomExceptionHandler

Imports TTDataAccess.FRW
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONO.BRValidation
Imports WELNONO.FAS
Imports System.Web
Imports System.Web.Services
#End Region 'References

#Region "Instmt_Ldg_Posting"

#Region "Class clsInstLdgrPosting."
Partial Public Class clsInstLdgrPosting

#Region "Declaring Global objects of other Classes."
    ''' <summary>
    ''' All working state lives in instance fields. FnInsertInstLdgrEntry and its recursive
    ''' calls share these fields on the same instance.
    ''' </summary>
    Dim objFAS As New clsDAL_VoucherEntry
    Dim objTxn As New DAComCon
    Dim objseq As New DAComCon_SeqCreator
    Dim objTdll As New StrManip
    Dim objEncodr As New Encoder
    Dim objBnkSys As New clsWELNONO
    Dim objXMLMsg As New clsXMLMessage
    Dim objUnAuth As New TTUnAuthorized
    Dim objBRVld As New ClsBRValidation
    Dim ObjApprptn As New WELNONO.DALAppropriation.clsDALAppropriation
    Dim ObjCtoLdgr As New clsCommonToLdgr
    Dim objDmdChrg As New clsDmdChrgCalc
    Dim ObjCSHilp As New clsCSHInstLdgrPosting
    Dim ObjBRSilp As New clsBRSInstLdgrPosting
    Dim ObjDEPilp As New clsDEPInstLdgrPosting
    Dim ObjLONilp As New clsLONInstLdgrPosting
    Dim ObjIDHilp As New clsIDHInstLdgrPosting
    Dim ObjIBTilp As New clsIBRInstLdgrPosting
    Dim ObjCUSilp As New clsCUSInstLdgrPosting
    Dim ObjINTilp As New clsINTInstLdgrPosting
    Dim ObjFAMilp As New clsDEPInstLdgrPosting
    Dim ObjINSilp As New clsLONInstLdgrPosting
#End Region

#Region "Declaring local Variables."

    Dim DTblDet As DataTable
    Dim dsDelHdr As New DataSet
    Dim dsHdrDet As New DataSet
    Dim DsFas As New DataSet
    Dim DsML As New DataSet
    Dim DsOppML As New DataSet
    Dim DsOppFAS As New DataSet
    Dim DsBO As New DataSet
    Dim dsGLHD As New DataSet
    Dim DsChrgXMlDS As DataSet
    Dim DsObj As DataSet
    Dim DsHdr As DataSet
    Dim DsDet As DataSet
    Dim DsODel As DataSet

    Dim colParam As Collection
    Dim colParamName As Collection
    Dim strOppBrID As String
    Dim intL, intInsGrpID, intBCInsGrpSlNo, intBCInsGrpID As Object
    Dim intInsGrpSlNo, intHdrRws As Object
    Dim intHdrID, intHdrUnqID, p_Result, intMnLdgr, intLdgrIdx, intIGrpSlNo, intIGrpIBT, intIGrpSNo As Integer
    Dim strMnFAS, strOppFAS, IsIBT, strIBTXml, strResApp, strIBTFAS, strIBTReg, strMnOrg, strFAS As String
    Dim strSetlmntID, strPrdID, strAutoCr, StrErrMsg, strTName, IsABB, strIBTNo, strBrID As String
    Dim strBrDate, strFASXML, strCrtdBy, strMsgs, strMsg As String
    Dim strActMnLdgr, StrActOprBrID As String
    Dim strIsFAS As String
    Dim strInstPost, strTmpVch, strOrgEntry, strResEntry, strOnTxnAmt, strIsApprove, strRealzd, strBaln As String
    Dim strShwToHO, strShwToResBr, strTFas, strJVNo As String

    Dim strOprBrID As String
    Dim StrOprTag, strUserID As String
    Dim strMnuId As String


    Dim strSchemaCaptn As String
    Dim strAPurp As String
    Dim IsExists, IsEntryAllowd, IsChlnPrnt As String
    Dim strIDHFetch, strTxnSrc As String
    Dim strLang As String
    Dim strIsCshEx As String
    Dim objApprval As String
    Dim strFASTxnID As String
    Dim strAppTag As String
    Dim strVchEntrystr As String
    Dim strLedgr As String
    Dim OLedgr As String
    Dim strBrXml, strOldOprID, strLogDt As String
    Dim strCyID As String
    Dim strBusnDt As String
    Dim strBOXml As String
    Dim strAppXml, strGLHeadXML As String
    Dim strGrdRecStatus As String

    Dim strOprID As String
    Dim strMnPrdID As String
    Dim StrHdrXML, strDetXML, strDelXML, strHdrFlds As String
    Dim strTxnID As String
    Dim strOldMnLdgr As String
    Dim strActLdgr(2), StrLclRet(2), strCshDet(2), StrRet(2), StrRst(3), StrRtnILP(4), StrRtnsILP(4), strMnLdgrDs(2) As String
    Dim txnamt As String
    Dim cul As New System.Globalization.CultureInfo("hi-IN", True)

    ''--Declaration of Variables for the IBT Sending Part in Corp Ldgr Posting---''
    Dim StrOppIBT As New Text.StringBuilder
    Dim IBTOPPFlag As Boolean
    ''-----------End of the IBT Part----------''
    ''-- Below Line added for Validation Purpose
    ''--- 02-Dec-2009
    Dim DsVw As New DataSet
    Dim DsVsel As New DataSet
    Dim StrVOprType As String

    Dim IntVi As Integer
    Dim StrRetV(2) As String
#End Region '--------------------End of the Variables Declaration------------------------------------------------------------------------------------

    Public Property ScrXmlCaption() As String
        Get
            Return strSchemaCaptn
        End Get
        Set(ByVal value As String)
            strSchemaCaptn = value
        End Set
    End Property

#Region "FnInsertInstLdgrEntry function to insert data to MainLdgr table."
    '+++++++++++++++++++++++++++++Function to Insert data into INSTMAINLDGR table.++++++++++++++++++++++++++++++++++++++++++++++++++
    Dim PayFlg As Boolean = True '-- ((New Pair Scenario))
    Dim flag As Integer = 0
    ''' <summary>
    ''' Returns three elements. Element 0 is "-1" on success or "0" on failure with the message
    ''' in element 1. An empty strLdgrXml skips the ledger part and goes straight to vouchers.
    ''' </summary>
    Public Function FnInsertInstLdgrEntry(ByVal strUnqID As String, ByVal strLdgrXml As String, ByVal strDelLdgrXml As String, ByVal strFASXml As String, ByVal strDtlXml As String, ByVal strPurp As String, ByVal strLang As String, ByVal StrErrMsg As String, ByVal AllowOverride As Boolean, Optional ByVal StrMnuID As String = "", Optional ByVal Amount As String = Nothing) As String()
        Try
            ' New String(2) gives three elements, indices 0 to 2.
            Dim StrRets() As String = New String(2) {}
            Dim dsNewLdgr, dsCharges As DataSet
            Dim intLdgr As Integer
            Dim strLdgr As String 'to check whether the entry is a cash or instrument ledger
            Dim DRow As DataRow

            dsNewLdgr = New DataSet
            dsCharges = New DataSet

            StrRets(0) = "-1"

            If Not strLdgrXml = "" Then
                ' The fragment is wrapped in one root element so it parses as a single
                ' document.
                strLdgrXml = "<NewLdgrDS>" & strLdgrXml & "</NewLdgrDS>"
                Call ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                If StrRets(0) = "-1" Then
                    dsNewLdgr = objTdll.FnXMLToDS(strLdgrXml, "")

                    ' DetailLdgr is read at the same index as HeaderLdgr. Each header row
                    ' therefore needs a detail row at the same position.
                    For intLdgr = 0 To dsNewLdgr.Tables("HeaderLdgr").Rows.Count - 1

                        strAppTag = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("Approve")
                        strUserID = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("CrtdBy")

                        '----Function (ON TXN DEMAND CHARGE).
                        Dim strCharges As String

                        strCharges = objBnkSys.Fn_SAM_sGetChrgs(strUnqID, StrMnuID,
                                dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("OprID"),
                                dsNewLdgr.Tables("DetailLdgr").Rows(intLdgr)("SetlmntID"),
                                dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("BrID"),
                                dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("PrdID"),
                                dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("AcctID"), dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("BusnsDt"))
                        dsCharges = objTdll.FnXMLToDS(strCharges, "")
                        If (dsCharges.Tables.Count > 0) Then
                            If (dsCharges.Tables(0).Rows.Count > 0) Then
                                DRow = DsChrgXMlDS.Tables("ITEMDET").NewRow()
                                DsChrgXMlDS.Tables("ITEMDET").Rows.Add(DRow)
                                ' Row 0 is always the row just added, because the table is
                                ' cleared right after serialising below. Only the first charge
                                ' row returned by the lookup is used.
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("BrID") = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("BrID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdID") = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("PrdID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("AcctID") = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("AcctID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("CyID") = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("CyFK")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("TxnAmount") = dsCharges.Tables(0).Rows(0).Item("Amt")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdChrgID") = dsCharges.Tables(0).Rows(0).Item("PrdChrgID")
                                strCharges = objTdll.FnDSToXML(DsChrgXMlDS)
                                ' Clearing here keeps the next ledger row's charge from being
                                ' written over this one.
                                DsChrgXMlDS.Tables(0).Rows.Clear()
                                StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(strUnqID, dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("BrID"), dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("PrdID"), dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("AcctID"), strCharges, dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("BusnsDt"), strUserID, 0, 0, 0, 0, dsCharges.Tables(0).Rows(0).Item("PrdChrgID"), "")
                                ' A "0" from the charge insert stops the loop. It also empties
                                ' strLdgrXml, so the ledger save is skipped and the failure is
                                ' returned.
                                If (StrLclRet(0) = "0") Then
                                    strLdgrXml = ""
                                    StrRets(0) = StrLclRet(0)
                                    StrRets(1) = StrLclRet(1)
                                    Exit For
                                End If
                            End If
                        End If
                        strLdgr = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("Ldgr")

                        ' Approved entries outside a main ledger group, where both group
                        ' fields are "0", pass Amount, or "0" when Amount is Nothing. Offset
                        ' entries posted recursively with purpose "SEI" pass Amount as given.
                        ' Everything else passes "0".
                        If strAppTag = "Y" And dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("MnLdgrInsGrpID") = "0" And dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("MnLdgrInsGrpSlNo") = "0" Then
                            If Not Amount Is Nothing Then
                                strOnTxnAmt = Amount
                            Else
                                strOnTxnAmt = "0"
                            End If
                        ElseIf strPurp = "SEI" Then
                            strOnTxnAmt = Amount
                        Else
                            strOnTxnAmt = "0"
                        End If
                        StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(strUnqID, dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("OprType"), dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("BrID"), dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("PrdID"), dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("AcctID"), dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("BusnsDt"), dsNewLdgr.Tables("DetailLdgr").Rows(intLdgr)("ValueDt"), strUserID, strOnTxnAmt, strLang, intInsGrpID, 0)

                        If StrLclRet(0) = "0" Then
                            strLdgrXml = ""
                            StrRets(0) = StrLclRet(0)
                            StrRets(1) = StrLclRet(1)
                            Exit For
                        ElseIf Not StrLclRet(1) = "" Then
                            Dim dsOppLdgr, dsOppDet, dsOppBo As New DataSet
                            Dim strOppML, strOppFAS, strOppdet As String
                            ' The recursive call below runs on this same instance and
                            ' reassigns shared fields such as intInsGrpID, strAppTag and
                            ' strUserID. Only intInsGrpID is saved here and put back after the
                            ' call returns.
                            intBCInsGrpID = intInsGrpID
                            dsOppLdgr = objTdll.FnXMLToDS(StrLclRet(1), "")
                            ' Each builder gets its own copy, so nothing one of them does to
                            ' its dataset reaches the other.
                            dsOppDet = dsOppLdgr.Copy
                            dsOppBo = dsOppLdgr.Copy
                            strOppFAS = FnSetLdgrPost(dsOppLdgr)
                            strOppML = FnSetFASPost(dsOppDet)
                            strOppdet = strDtlXml
                            ' The result of FnSetLdgrPost is passed as the ledger XML and the
                            ' result of FnSetFASPost as the voucher XML. When the ledger part
                            ' is empty, no offset entry is posted.
                            If strOppFAS <> "" Then
                                StrRtnsILP = FnInsertInstLdgrEntry(strUnqID, strOppFAS, "", strOppML, strOppdet, "SEI", strLang, StrErrMsg, True)
                                ' A failed offset posting empties strLdgrXml, so this entry is
                                ' not saved. The "0" also reaches StrLclRet, so the failure is
                                ' returned. The loop stops there.
                                If StrRtnsILP(0) = "0" Then
                                    strLdgrXml = ""
                                    StrRets(0) = StrRtnsILP(0)
                                    StrLclRet(0) = StrRets(0)
                                    StrRets(1) = StrRtnsILP(1)
                                    Exit For
                                End If
                                ' Puts back the group ID that the recursive call's own save
                                ' step overwrote, so the entry being posted keeps its group.
                                intInsGrpID = intBCInsGrpID
                            End If
                        End If
                    Next

                    If Not strLdgrXml = "" Then
                        StrLclRet = objBnkSys.FnSAM_sGetAcctRVER(strUnqID, strLdgrXml, strPurp)

                        ' A "0" result does not stop posting. In that case rows keep the
                        ' RVersion they arrived with.
                        If StrLclRet(0) <> "0" Then
                            Dim dsODR As New DataSet
                            dsODR = objTdll.FnXMLToDS(StrLclRet(1), "")
                            For intLdgr = 0 To dsNewLdgr.Tables("HeaderLdgr").Rows.Count - 1
                                For intODR As Integer = 0 To dsODR.Tables.Count - 1
                                    ' Only the first row of each returned table is compared. A
                                    ' header row gets a new version only when TxnID, BrID,
                                    ' PrdID and AcctID all match.
                                    If dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("TxnID") = dsODR.Tables(intODR).Rows(0)("TxnID") And dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("BrID") = dsODR.Tables(intODR).Rows(0)("BrID") And dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("PrdID") = dsODR.Tables(intODR).Rows(0)("PrdID") And dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("AcctID") = dsODR.Tables(intODR).Rows(0)("AcctID") Then
                                        dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("RVersion") = dsODR.Tables(intODR).Rows(0)("RVersion")
                                    End If
                                Next
                            Next
                        End If

                        ' HeaderLdgr must have at least one row, because row 0 is read here
                        ' without a check. The XML is rebuilt in attribute format from
                        ' dsNewLdgr so the refreshed RVersion values are what gets posted.
                        ' Setting StrLclRet(0) to "-1" lets the save go ahead even when the
                        ' version lookup above returned "0".
                        intLdgr = 0 : strOprID = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("OprID") : strLdgr = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("Ldgr") : intInsGrpID = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("InsGrpID") : strLdgrXml = objTdll.FnXMLInAttrFrmt(dsNewLdgr) : strLogDt = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("CrtdDt") : strUserID = dsNewLdgr.Tables("HeaderLdgr").Rows(intLdgr)("CrtdBy") : StrLclRet(0) = "-1"
                    End If
                End If
                If StrLclRet(0) = "-1" Then
                    If strDelLdgrXml = "" Then
                        ' An empty delete list still gets the full wrapper with an empty
                        ' HeaderLdgr, so the post always receives the same structure.
                        strDelLdgrXml = "<NewLdgrDS><Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger></NewLdgrDS>"
                    Else
                        strDelLdgrXml = "<NewLdgrDS>" & strDelLdgrXml & "</NewLdgrDS>"
                    End If

                    StrRets = FnSAM_sInstLdgrPost(strUnqID, strLdgrXml, strDelLdgrXml, AllowOverride)
                    If StrRets(0) = "0" Then
                        ' On failure, the resource text for the returned code is appended to
                        ' the caller's BRExceptions message.
                        StrRets(1) = objXMLMsg.FuncAppendMessage(StrErrMsg, StrRets(1), "BRExceptions", objTdll.FNReadResource(StrRets(1), strLang, "MSG"), "")
                    End If
                Else
                    StrRets(0) = "0"
                End If
            End If

            ' Vouchers are written only after the ledger posted with "-1", or when no ledger
            ' XML was given. Branch, dates, user and FAS transaction ID come from the first
            ' row of the detail XML.
            If StrRets(0) = "-1" And Not strFASXml = "" Then
                DsFas = New DataSet
                DsFas = objTdll.FnXMLToDS(strDtlXml, "")
                strBrID = DsFas.Tables(0).Rows(0).Item("BrID")
                strBrDate = DsFas.Tables(0).Rows(0).Item("BusnDt")
                strCrtdBy = DsFas.Tables(0).Rows(0).Item("CrtdBy")
                strLogDt = DsFas.Tables(0).Rows(0).Item("CrtdDt")
                strFASTxnID = DsFas.Tables(0).Rows(0).Item("FASTxnID")
                StrRets = objFAS.FuncInsertVoucherEntry(strUnqID, strBrID, strBrDate, strFASXml, strCrtdBy, strLogDt, strFASTxnID)
                If StrRets(0) = "0" Then
                    StrErrMsg = StrRets(1)
                Else
                    ' Once the voucher is stored, its FAS transaction ID is linked to the
                    ' instrument group from the ledger save.
                    StrRets = FnSAM_sILFASTxnID_UPD(strUnqID, strFASXml, intInsGrpID, strBrDate, strFASTxnID)
                End If
            End If
            '--------------------------------IBT Part Added -----------------------------------''

            If StrRets(0) = "-1" Then
                ' dsNewLdgr is filled only from the ledger XML, so this check runs only when
                ' that XML was supplied. strAppTag holds the value from the last ledger row
                ' processed, or from a recursive call if one ran last.
                If dsNewLdgr.Tables.Contains("DetailLdgr") AndAlso FnIsIBTLedger(strUnqID, dsNewLdgr.Tables("DetailLdgr").Rows(0)("ContraOprtnID")) And strAppTag = "Y" Then
                    ''--Defaultly at Updation in this function IBT flag
                    '' being update to Delivery Flag.When we combined Insert
                    ''and updation this functionality gets stopped.So this 
                    ''functionality is added here.
                    ''''''----------------------------------------------------------''
                    strResApp = "N"
                    ' BRS posting builds its IBT register with its own framing routine.
                    If StrMnuID = "BRSMPost" Then
                        Call FnFrameIBTRegister_BRS(strUnqID, dsNewLdgr, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                    Else
                        Call FnFrameIBTRegister(strUnqID, dsNewLdgr, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                    End If
                    Dim dsIBTReg As New DataSet
                    ' The framed register must contain an IBTRegister row, because row 0 is
                    ' read without a check.
                    dsIBTReg = objTdll.FnXMLToDS(strIBTReg, "")
                    Dim stIBTNo As String = dsIBTReg.Tables("IBTRegister").Rows(0)("IBTNo")
                    StrRets = FnIBT_sOppRegister_INS(strUnqID, strIBTReg, "N")
                    ''*********************End of the newly added code on 30 Oct 2004*************************

                End If
            End If
            ' Nothing compares equal to "" in VB, so an unset number also becomes "0".
            If strIBTNo = "" Then
                strIBTNo = "0"
            End If
            ' On success, element 1 carries the instrument group ID. Element 2 carries the IBT
            ' number only for BRSMPost and "0" for every other menu.
            If StrMnuID = "BRSMPost" Then
                If StrRets(0) = "-1" Then
                    StrRets(1) = intInsGrpID
                    StrRets(2) = strIBTNo
                End If
            Else
                If StrRets(0) = "-1" Then
                    StrRets(1) = intInsGrpID
                    StrRets(2) = "0"
                End If
            End If
            Return StrRets
        Catch
            Throw
        End Try
    End Function
#End Region 'FnInsertInstLdgrEntry function to insert data to MainLdgr table.

#Region "Data calls."
    ''' <summary>
    ''' Posts the ledger XML and takes out the entries of the delete XML (SAM_sInstLdgrPost):
    ''' "-1", or "0" and the code of the business rule the posting breaks (a debit beyond the
    ''' balance) when AllowOverride is not set.
    ''' </summary>
    Private Function FnSAM_sInstLdgrPost(ByVal strUnqID As String, ByVal strLdgrXml As String, ByVal strDelXml As String, ByVal AllowOverride As Boolean) As String()
        Return FnRtnStatus(strUnqID, "SAM_sInstLdgrPost", strLdgrXml, strDelXml, IIf(AllowOverride, 1, 0))
    End Function

    ''' <summary>
    ''' Links the FAS transaction of the voucher to the posted group (SAM_sILFASTxnID_UPD).
    ''' </summary>
    Private Function FnSAM_sILFASTxnID_UPD(ByVal strUnqID As String, ByVal strFASXML As String, ByVal intInsGrpID As Object, ByVal strBrDate As String, ByVal strFASTxnID As String) As String()
        Return FnRtnStatus(strUnqID, "SAM_sILFASTxnID_UPD", strFASXML, intInsGrpID, strBrDate, strFASTxnID)
    End Function

    ''' <summary>
    ''' Takes out a posted group of a ledger, or only its unapproved entries when strUnAuth is
    ''' "Y" (SAM_sInstLdgr_DEL): "-1" and the number of entries, or "0" and the message code.
    ''' </summary>
    Private Function FnSAM_sInstLdgr_DEL(ByVal strUnqID As String, ByVal strOprBrID As String, ByVal intInsGrpID As Integer, ByVal strBusnDt As String, ByVal strMnLdgr As String, ByVal strUnAuth As String) As String()
        Return FnRtnStatus(strUnqID, "SAM_sInstLdgr_DEL", strOprBrID, intInsGrpID, strBusnDt, strMnLdgr, strUnAuth)
    End Function

    ''' <summary>
    ''' The product and account of ledger row intAcctSlNo of a posted group
    ''' (SAM_sMnInstLdgrDet_SEL).
    ''' </summary>
    Private Function FnSAM_sMnInstLdgrDet_SEL(ByVal strUnqID As String, ByVal strOprBrID As String, ByVal intInsGrpID As Object, ByVal strBusnDt As String, ByVal strMnLdgr As String, ByVal intAcctSlNo As Integer) As String()
        Return FnRtnRow(strUnqID, "SAM_sMnInstLdgrDet_SEL", strOprBrID, intInsGrpID, strBusnDt, strMnLdgr, intAcctSlNo)
    End Function

    ''' <summary>
    ''' True when an operation posts to the inter-branch (IBT) ledger (SAM_sIsIBTLedger).
    ''' </summary>
    Private Function FnIsIBTLedger(ByVal strUnqID As String, ByVal strOprID As String) As Boolean
        Return FnRtnRow(strUnqID, "SAM_sIsIBTLedger", strOprID)(1) = "Y"
    End Function

    ''' <summary>
    ''' Writes the IBT register rows of strIBTReg (IBT_sRegister_INS).
    ''' </summary>
    Private Function FnIBT_sRegister_INS(ByVal strUnqID As String, ByVal strIBTReg As String) As String()
        Return FnRtnStatus(strUnqID, "IBT_sRegister_INS", strIBTReg)
    End Function

    ''' <summary>
    ''' Writes the IBT register rows of strIBTReg for the opposite branch, as responded when
    ''' strResp is "Y" (IBT_sOppRegister_INS).
    ''' </summary>
    Private Function FnIBT_sOppRegister_INS(ByVal strUnqID As String, ByVal strIBTReg As String, ByVal strResp As String) As String()
        Return FnRtnStatus(strUnqID, "IBT_sOppRegister_INS", strIBTReg, strResp)
    End Function

    ''' <summary>
    ''' The category of a product and the ledger its accounts stand in (SAM_sGetPrdCatgy).
    ''' </summary>
    Private Function FnSAM_sGetPrdCatgy(ByVal strUnqID As String, ByVal strPrdID As String) As String()
        Return FnRtnRow(strUnqID, "SAM_sGetPrdCatgy", strPrdID)
    End Function

    ''' <summary>
    ''' "Y" when the operation is a cash exchange, which writes no voucher (SAM_sGetCshExBOID).
    ''' </summary>
    Private Function FnSAM_sGetCshExBOID(ByVal strUnqID As String, ByVal strOprID As String) As String
        Return FnRtnRow(strUnqID, "SAM_sGetCshExBOID", strOprID)(1)
    End Function

    ''' <summary>
    ''' The contra operation a product posts to automatically for an operation, or ""
    ''' (SAM_sGetAutoPost).
    ''' </summary>
    Private Function FnSAM_sGetAutoPost(ByVal strUnqID As String, ByVal strPrdID As String, ByVal strContraOprtnID As String) As String
        Return FnRtnRow(strUnqID, "SAM_sGetAutoPost", strPrdID, strContraOprtnID)(1)
    End Function

    ''' <summary>
    ''' The type of an operation (SAM_sSelOprtnType).
    ''' </summary>
    Private Function FnSAM_sSelOprtnType(ByVal strUnqID As String, ByVal strOprID As String) As String
        Return FnRtnRow(strUnqID, "SAM_sSelOprtnType", strOprID)(1)
    End Function

    ''' <summary>
    ''' The product and account that stand for a ledger's entries of a product
    ''' (SAM_sSelIDHAcctDet).
    ''' </summary>
    Private Function FnSAM_sSelIDHAcctDet(ByVal strUnqID As String, ByVal intNumLdgr As Object, ByVal strMnPrdID As String) As String()
        Return FnRtnRow(strUnqID, "SAM_sSelIDHAcctDet", intNumLdgr, strMnPrdID)
    End Function

    ''' <summary>
    ''' The cash account (account, product) of a cashier in a currency (CSH_sSelCashAcctDetl).
    ''' </summary>
    Private Function FnCSH_sSelCashAcctDetl(ByVal strUnqID As String, ByVal strOprBrID As String, ByVal strCshrID As String, ByVal strCyID As String) As String()
        Return FnRtnRow(strUnqID, "CSH_sSelCashAcctDetl", strOprBrID, strCshrID, strCyID)
    End Function

    ''' <summary>
    ''' The vault account (account, product) of the branch in a currency (CSH_sSelVaultAcctDetl).
    ''' </summary>
    Private Function FnCSH_sSelVaultAcctDetl(ByVal strUnqID As String, ByVal strOprBrID As String, ByVal strCyID As String) As String()
        Return FnRtnRow(strUnqID, "CSH_sSelVaultAcctDetl", strOprBrID, strCyID)
    End Function

    ''' <summary>
    ''' Whether the option of an operation is open for entry on the menu, and whether it prints
    ''' a challan (SAM_sSelEntryAllowed): "-1", "Y"/"N" and "Y"/"N".
    ''' </summary>
    Private Function Fn_SAM_sSelEntryAllowed(ByVal strUnqID As String, ByVal strOprID As String, ByVal strMnuID As String, ByVal strSetlmntID As String) As String()
        Return FnRtnRow(strUnqID, "SAM_sSelEntryAllowed", strOprID, strMnuID, strSetlmntID)
    End Function

    ''' <summary>
    ''' The settlement side of an operation's heads: the general-ledger head of the option, on
    ''' the other side of each head (SAM_sSelGLHeadDetls): "-1" and the XML of their rows.
    ''' </summary>
    Private Function Fn_SAM_sSelGLHeadDetls(ByVal strUnqID As String, ByVal strOprID As String, ByVal strSetlmntID As String, ByVal strPrdID As String) As String()
        Return FnRtnXml(strUnqID, "SAM_sSelGLHeadDetls", strOprID, strSetlmntID, strPrdID)
    End Function

    ''' <summary>
    ''' Whether the account branch must approve an operation's option at the operating branch
    ''' (SAM_sGetIBTAcctApprvl): "-1" and the XML of its row (AcctBrchApprvReqd).
    ''' </summary>
    Private Function Fn_SAM_sGetIBTAcctApprvl(ByVal strUnqID As String, ByVal strOprBrID As String, ByVal strOprID As String, ByVal strSetlmntID As String) As String()
        Return FnRtnXml(strUnqID, "SAM_sGetIBTAcctApprvl", strOprBrID, strOprID, strSetlmntID)
    End Function

    ''' <summary>
    ''' The voucher rows an automatic inter-branch operation posts at a branch
    ''' (SAM_sGetIBTFrmAutoBO): "-1" and their XML.
    ''' </summary>
    Private Function Fn_SAM_sGetIBTFrmAutoBO(ByVal StrUnqID As String, ByVal strLdgrAutoBO As String, ByVal strBrID As String) As String()
        Return FnRtnXml(StrUnqID, "SAM_sGetIBTFrmAutoBO", strLdgrAutoBO, strBrID)
    End Function

    ''' <summary>
    ''' The deposit ledger entries of a posted group (DEP_sInstLdgr_SEL): "-1" and their XML.
    ''' </summary>
    Private Function Func_DEP_sInstLdgr_SEL(ByVal strUnqID As String, ByVal strMnuID As String, ByVal strOprBrID As String, ByVal strOprID As String, ByVal strBusnDt As String, ByVal intInsGrpID As Object, ByVal strVchType As String, ByVal strJVNo As String, ByVal strApprv As String) As String()
        Return FnRtnXml(strUnqID, "DEP_sInstLdgr_SEL", strMnuID, strOprBrID, strOprID, strBusnDt, intInsGrpID, strVchType, strJVNo, strApprv)
    End Function

    ''' <summary>
    ''' Runs a procedure and returns "-1" and the columns of its first row, or "0" and "" when it
    ''' returns none.
    ''' </summary>
    Private Function FnRtnRow(ByVal strUnqID As String, ByVal strSPName As String, ByVal ParamArray objParams() As Object) As String()
        DsObj = FnRtnDS(strUnqID, strSPName, objParams)
        If DsObj.Tables.Count = 0 OrElse DsObj.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
        Dim strRow As New System.Collections.Generic.List(Of String)
        strRow.Add("-1")
        For Each objVal As Object In DsObj.Tables(0).Rows(0).ItemArray
            strRow.Add(If(IsDBNull(objVal), "", CStr(objVal)))
        Next
        If strRow.Count < 3 Then strRow.Add("")
        Return strRow.ToArray()
    End Function

    ''' <summary>
    ''' Runs a procedure that answers with its status first ("-1" or "0") and returns the
    ''' columns of its row.
    ''' </summary>
    Private Function FnRtnStatus(ByVal strUnqID As String, ByVal strSPName As String, ByVal ParamArray objParams() As Object) As String()
        Dim strRow() As String = FnRtnRow(strUnqID, strSPName, objParams)
        Return New String() {strRow(1), strRow(2), ""}
    End Function

    ''' <summary>
    ''' Runs a procedure and returns "-1" and the XML of its rows, or "0" and "" when it returns
    ''' none.
    ''' </summary>
    Private Function FnRtnXml(ByVal strUnqID As String, ByVal strSPName As String, ByVal ParamArray objParams() As Object) As String()
        DsObj = FnRtnDS(strUnqID, strSPName, objParams)
        If DsObj.Tables.Count = 0 OrElse DsObj.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
        Return New String() {"-1", DsObj.GetXml(), ""}
    End Function
#End Region


End Class


#End Region

#End Region
