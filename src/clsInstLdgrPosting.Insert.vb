' Posts a batch of instrument ledger entries. For each header row derived from the business-object
' XML, it builds a main ledger dataset (HeaderLdgr plus DetailLdgr), resolves cash, vault, IDH and
' inter-branch accounts, and runs business-rule validation. It then collects per-ledger detail
' entries, opposite-branch entries and charge entries into one NewLdgrDS document, which
' FnSAM_sInstLdgrPost posts. The gathered FAS voucher XML is inserted afterwards and its
' transaction id written back, and an IBT registration is stored when the entry crosses branches.
' Almost all state passes through class fields such as DsBO, DsML, DsOppML, strFASXML, intInsGrpID
' and intIGrpSlNo, so the helper calls must keep the order shown. Status arrays use "-1" for
' success and "0" for failure, with the message in the second element.
Imports System.Data.SqlClient
Imports TTDataAccessRef.TTDataAccess
Imports TTXmlDataRef.XMLDS
Imports TTXMLMessageRef.XMLMessage
Imports TTBizCore
Imports TTBizCoreDEP
Imports WELNONOFRW


Partial Public Class clsInstLdgrPosting


    'AV-2561
    Public Function FnInsertInstLdgrEntry(ByVal strUnqID As String, ByVal strXml As String, ByVal strMnLdgr As String, ByVal strPurp As String, ByVal AllowOverride As Boolean, Optional ByVal IntCshInsGrpSlNo As Integer = 0) As String()
        Dim intHdrUnqID As Integer, wobjLdgr As Collection(), ldgr As Integer
        Dim drCh As DataRow, drRow As DataRow, DrVRow As DataRow, drDR As DataRow
        Dim DtCHDR As New DataTable
        Dim DsIBTDet As New DataSet
        Dim ObjGenSP As New WELNONOGEN.clsWELNONOGEN
        Dim ObjInputTxnHdrDet As New DataSet
        Dim strMICRParts As String() = New String(10) {}
        ' strArrMnACC is reused for several lookups: IDH main account, IDH detail account, and the
        ' entry-allowed and challan flags. Element 0 is "-1" when a row was found, and elements 1
        ' and 2 hold product and account, or the two flags.
        Dim strArrMnACC As String() = New String(2) {}
        Dim STBOXml As String, strDmdXml As String, strPostLdgr As String
        Dim StrTmp As String
        ' These arrays are indexed by the ledger index that FnGetLdgr returns. DSChq collects the
        ' instrument-ledger rows for each ledger, DSTRANORG keeps an unconverted copy, and
        ' DSChqConv receives the converted form passed to FnCallInsLdgrDetl.
        Dim DSChq() As DataSet, DSTRANORG() As DataSet, DSChqConv() As DataSet
        Dim DrDsFas As DataSet, DrDsFas1 As DataSet, DsChrgRMML As DataSet
        Dim StrFasRtn As String, StrLdgrRtn As String, StrFasHdr As String
        Dim DsPayVer As DataSet, DsLclhdr As DataSet
        Dim dtcolumn As DataColumnCollection

        Try
            ' strOldMnLdgr keeps the caller's ledger code. strMnLdgr may be replaced per header by
            ' a product category's ledger, and it is reset from this copy at the start of every
            ' header.
            strOldMnLdgr = strMnLdgr
            strAPurp = strPurp
            DsHdr = New DataSet
            DsDet = New DataSet

            StrRet(0) = "0"
            strCshDet(0) = "0"

            ' Clearing the group id forces a fresh IGRP number below. StrActOprBrID is cleared
            ' before the per-header logic records any differing entry branch in it.
            intInsGrpID = 0
            intInsGrpSlNo = 0
            StrActOprBrID = ""

            ' This runs before strBOXml is tested. The checks that follow read class fields rather
            ' than this method's arguments, so this call must come first.
            FnAsgnXMLToStrVar(strUnqID, strXml, strMnLdgr, strPurp)

            ' Each BO row belongs to one header through HdrUnqID and carries its own InsGrpSlNo,
            ' Option, IsIDH and TmpVch values, which are read again in the collection loop.
            If strBOXml <> "" Then
                DsBO = objTdll.FnXMLToDS(strBOXml, "")
                intBCInsGrpSlNo = DsBO.Tables(0).Rows(DsBO.Tables(0).Rows.Count - 1).Item("InsGrpSlNo")

                'Add for Teller Forex START
                If (IntCshInsGrpSlNo > intBCInsGrpSlNo) Then
                    ' The larger serial wins. For example, a last BO serial of 3 and an
                    ' IntCshInsGrpSlNo of 5 give 5, and intIGrpSlNo, the counter later bumped for
                    ' charge, interest and ABB rows, then starts at twice that, 10. The serial is
                    ' taken from the last BO row, not the maximum, so row order decides the seed.
                    intBCInsGrpSlNo = IntCshInsGrpSlNo
                End If
                'Add for Teller Forex END


                intIGrpSlNo = intBCInsGrpSlNo * 2
            End If


            ' This fills dsHdrDet with one row per header, holding HdrUnqID, BrID, PrdID, CyFk,
            ' IsIDH and, where present, CshrID and RepayAmt. The main loop walks these rows in
            ' order.
            FnGenHdrDetails(dsHdrDet, strBOXml, strHdrFlds, strOprBrID, strBusnDt, strLogDt, strUserID, strMnLdgr)

            ' The group id is drawn once per call, unless FnGenHdrDetails has already set it. It
            ' is numbered against StrActOprBrID only when that value is non-empty and differs from
            ' the operating branch; otherwise it uses strOprBrID.
            If intInsGrpID = 0 Then
                If StrActOprBrID <> "" And StrActOprBrID <> strOprBrID Then
                    intInsGrpID = FnSetAutoNum(strUnqID, "IGRP", StrActOprBrID)
                Else
                    intInsGrpID = FnSetAutoNum(strUnqID, "IGRP", strOprBrID)
                End If
            End If

            ' The approval check decides strAppTag for the whole batch. Its status array stays in
            ' StrRet, so if no later step replaces it, this is the status the method returns.
            StrRet = objUnAuth.FnChkApprvTXN(strUnqID, FnRtnXMLForApprvl())
            If StrRet(0) = "0" Then
                strAppTag = "Y"
                ' With approval, the group id doubles as the FAS transaction id for two cases:
                ' auto-credit entries that are not IDH, and non-auto-credit entries that are IDH.
                ' An id already set is kept. IsExists here still holds its value from entry,
                ' because it is refreshed only inside the loop.
                If (strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y") Then
                    If strFASTxnID = "" Then  'added for uniqueness of FASTxnID  
                        strFASTxnID = intInsGrpID
                    End If
                Else
                    strFASTxnID = ""
                End If
            Else
                strAppTag = "N"
                strFASTxnID = ""
            End If

            ' This is one pass per header row. An Exit For taken after a failed charge, interest
            ' or nested charge posting ends the whole batch with StrRet(0) = "0". A failed
            ' validation or detail posting returns at once, and headers already posted stay
            ' posted.
            For intHdrRws = 0 To dsHdrDet.Tables(0).Rows.Count - 1

                intHdrUnqID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID")

                strCyID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("CyFk")
                ' The full input XML is reparsed for every header so the entry branch (EVBRID) is
                ' read fresh. This undoes any switch of strOprBrID to an account branch made for
                ' the previous header.
                objXMLMsg.FuncGetXMLString(strXml, wobjLdgr, ObjInputTxnHdrDet, StrErrMsg, "")

                StrActOprBrID = ""

                strOprBrID = ObjGenSP.FnRtnEntColValue(wobjLdgr, "EVBRID")
                strOppBrID = ""
                ' The first BO row with this header's HdrUnqID supplies the settlement id. If no
                ' row matches, strSetlmntID keeps whatever the previous header left.
                For intIndex As Integer = 0 To DsBO.Tables(0).Rows.Count - 1
                    If DsBO.Tables(0).Rows(intIndex).Item("HdrUnqID") = intHdrUnqID Then
                        strSetlmntID = DsBO.Tables(0).Rows(intIndex).Item("Option")
                        Exit For
                    End If
                Next


                ' When the entry branch differs from the header's account branch, the entry branch
                ' is saved in StrActOprBrID. Cash ledgers keep posting under the entry branch.
                ' Other ledgers switch strOprBrID to the header branch for auto-credit non-IDH
                ' entries, non-auto-credit IDH entries, and unapproved non-auto-credit non-IDH
                ' entries.
                If strOprBrID <> dsHdrDet.Tables(0).Rows(intHdrRws).Item("BrID") Then
                    StrActOprBrID = strOprBrID                                              'AV-1645; Maintaining the actual Operating BrID
                    If (strMnLdgr = "CSH") Then
                    ElseIf (strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y") Or (strAutoCr = "N" And IsExists = "N" And strAppTag <> "Y") Then
                        strOprBrID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("BrID")
                    End If
                End If
                strPrdID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("PrdID")

                strActMnLdgr = strOldMnLdgr
                strMnLdgr = strOldMnLdgr
                '01Oct2012 Not Fetches the Account Number for TCSH and BCSH
                If (strOldMnLdgr <> "CSH" And strOldMnLdgr <> "SUN") Or (strOldMnLdgr = "CSH" And strSetlmntID <> "TCSH" And strSetlmntID <> "BCSH") Then
                    strActLdgr = FnSAM_sGetPrdCatgy(strUnqID, strPrdID)  'AV-1645; strActMnLdgr is used for Main Cash based Account(TTD); and strMnLdgr is used for Intermediate Ledger(MBW?) based account
                    If strActLdgr(0) = "-1" Then
                        strMnLdgr = strActLdgr(2)
                    End If
                End If
                strOprID = strOldOprID
                'End of 01Oct2012 Not Fetches the Account Number for TCSH and BCSH 

                FnGetLdgrXml(strTxnID, strLedgr, StrHdrXML, strDetXML, strFASXML, intHdrRws, dsHdrDet, strUnqID, strOprBrID, strBusnDt, strMnLdgr)
                ' Each header gets fresh buckets with slots 0 to 10. Slot 0 is never posted,
                ' because the posting loop starts at index 1.
                ReDim DSChq(10)
                ReDim DSTRANORG(10)
                ReDim DSChqConv(10)
                If StrHdrXML <> "" Then
                    DsHdr = objTdll.FnXMLToDS(StrHdrXML, "")
                    ' These header values (operation, branch, business date and creator) feed the
                    ' charge header, the FAS header XML and the voucher insert later in this pass.
                    strOprID = DsHdr.Tables(0).Rows(0).Item("OprID")
                    strBrID = DsHdr.Tables(0).Rows(0).Item("OprBrID")
                    strBrDate = DsHdr.Tables(0).Rows(0).Item("BusnsDt")
                    strCrtdBy = DsHdr.Tables(0).Rows(0).Item("CrtdBy")
                    ' OprBrID in the stored header is replaced by the entry branch, so the record
                    ' shows where the entry was made even when strOprBrID now holds the account
                    ' branch.
                    If StrActOprBrID <> "" And StrActOprBrID <> strOprBrID Then
                        DsHdr.Tables(0).Rows(0).Item("OprBrID") = StrActOprBrID       'AV-1645; To Uncomment code on 18Apr2012
                    End If
                    DsHdr.Tables(0).Rows(0).Item("GrdRecStatus") = "I"

                    ' HdrUnqID is blanked and FrmIDH receives the IDH flag, before DsML is copied
                    ' from this header.
                    FnAssignToDS(DsHdr, "HdrUnqID", "", 0, "N")
                    FnAssignToDS(DsHdr, "FrmIDH", IsExists, 1, "N")
                End If

                ''api-55
                If strDetXML <> "" Then
                    ' Details are marked for insert. For cash, FnMnLdgrXml adjusts header and
                    ' details together, and only then is the header product read as strMnPrdID,
                    ' which FnGetLdgr and the IDH account lookup use.
                    DsDet = objTdll.FnXMLToDS(strDetXML, "")
                    FnAssignToDS(DsDet, "GrdRecStatus", "I", 1, "N")
                    If strMnLdgr = "CSH" Then
                        FnMnLdgrXml(DsHdr, DsDet)
                    End If
                    strMnPrdID = DsHdr.Tables(0).Rows(0).Item("PrdID")
                End If
                If strBOXml <> "" Then
                    ' strTxnID, produced by FnGetLdgrXml, is stamped into DsBO so the BO rows
                    ' later copied into instrument-ledger details carry this transaction id.
                    FnAssignToDS(DsBO, "TxnID", strTxnID, 0, "N")
                End If
                ' For an operation flagged as cash exchange, the main FAS voucher is dropped. The
                ' same check is repeated for each converted ledger below.
                If FnSAM_sGetCshExBOID(strUnqID, strOprID) = "Y" Then
                    strIsCshEx = "Y"
                    strFASXML = ""
                End If
                If strFASXML <> "" Then

                    ' The FAS fragment has no single root, so it is wrapped in NewDS before
                    ' conversion. Every later rewrite unwraps it again with GetTagValue.
                    strTFas = "<NewDS>" & strFASXML & "</NewDS>"
                    DsFas = objTdll.FnXMLToDS(strTFas, "")
                Else
                    DsFas = New DataSet
                End If

                DsML = New DataSet
                ' DsML starts as a copy of the header, renamed HeaderLdgr. The adjusted detail
                ' table is added as DetailLdgr later, and this pair is what gets validated and
                ' posted.
                DsML = DsHdr.Copy
                DsML.Tables(0).TableName = "HeaderLdgr"
                '''----------Added for Main ledger header fetch on IDH realised accouting update scenarios 
                'The below code is added for IDH Realize Entered Branch UnRealise Accounting related changes. Date:27-08-2021
                If strIDHFetch = "Y" Then
                    ' For IDH realisation, the main ledger's own account (product in element 1,
                    ' account in element 2) replaces the header account in DsML and in the first
                    ' FAS row, and the FAS XML is rebuilt.
                    strArrMnACC = FnSAM_sMnInstLdgrDet_SEL(strUnqID, strOprBrID, intInsGrpID, strBusnDt, strMnLdgr, 0)
                    If strArrMnACC(0) = "-1" Then
                        DsML.Tables(0).Rows(0).Item("AcctID") = strArrMnACC(2)
                        DsML.Tables(0).Rows(0).Item("PrdID") = strArrMnACC(1)
                        If DsFas.Tables.Count <> 0 Then
                            If DsFas.Tables(0).Rows.Count <> 0 Then
                                DsFas.Tables(0).Rows(0).Item("AcctID") = strArrMnACC(2)
                                DsFas.Tables(0).Rows(0).Item("PrdID") = strArrMnACC(1)
                                strFASXML = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                            End If
                        End If
                    End If
                End If
                ' Vault purpose selects the branch vault account for the currency, and cash
                ' purpose selects the cashier's till account. Any other purpose re-dimensions
                ' strCshDet to empty elements, which never equal "-1", so the account override
                ' below is skipped.
                If UCase(strPurp) = "VAULT" And UCase(strMnLdgr) = "CSH" Then
                    strCshDet = FnCSH_sSelVaultAcctDetl(strUnqID, strOprBrID, strCyID)
                ElseIf UCase(strPurp) = "CSH" And UCase(strMnLdgr) = "CSH" Then
                    strCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("CshrID"), strCyID)
                Else
                    ReDim strCshDet(2)
                End If

                'Added on 22Aug2014 For Teller Forex Req
                If (strOldMnLdgr = "INT" And strMnuId = "HM18") Then
                    ' For teller forex (INT ledger, HM18 menu), a "Y" in element 1 turns the
                    ' status into "0" so the header and FAS accounts are not overridden.
                    If strCshDet(1) = "Y" Then
                        strCshDet(0) = 0
                    End If
                End If
                ' A found cash or vault account replaces the header branch, account and product.
                ' It also replaces the matching fields of the FAS voucher rows, keeping ledger and
                ' voucher on the same account.
                If strCshDet(0) = "-1" Then

                    DsML.Tables(0).Rows(0).Item("BrID") = strOprBrID
                    DsML.Tables(0).Rows(0).Item("AcctID") = strCshDet(1)
                    DsML.Tables(0).Rows(0).Item("PrdID") = strCshDet(2)
                    If DsFas.Tables.Count <> 0 Then
                        If DsFas.Tables(0).Rows.Count <> 0 Then
                            FnAssignToDS(DsFas, "AcctBrID", strOprBrID, 1, "N")
                            FnAssignToDS(DsFas, "AcctID", strCshDet(1), 1, "N")
                            FnAssignToDS(DsFas, "PrdID", strCshDet(2), 1, "N")
                        End If
                    End If
                End If

                DtCHDR = New DataTable

                ' Details are worked on as a copy, so the adjustments below do not touch DsDet.
                ' The copy becomes the DetailLdgr table of DsML.
                DtCHDR = DsDet.Tables(0).Copy
                DtCHDR.TableName = "DetailLdgr"

                If (strOldMnLdgr = "INT" And strMnuId = "HM18") Then
                    ' The flag field makes sure the CshrID column is added to dsHdrDet only once
                    ' per instance, because adding it again would throw. Each forex header then
                    ' records the current user as cashier.
                    If flag = 0 Then
                        dsHdrDet.Tables(0).Columns.Add("CshrID")
                        flag = 1
                    End If
                    dsHdrDet.Tables(0).Rows(intHdrRws).Item("CshrID") = strUserID
                End If
                'End of added on 22Aug2014 For Teller Forex Req
                IsExists = dsHdrDet.Tables(0).Rows(intHdrRws).Item("IsIDH")
                For intCnt As Integer = 0 To DtCHDR.Rows.Count - 1
                    ' Sub-serials run from 1 in detail order. For example, three details get 1, 2
                    ' and 3.
                    DtCHDR.Rows(intCnt).Item("TxnIDSubSlNo") = intCnt + 1
                    If strMnLdgr = strActMnLdgr Then
                        strPrdID = DtCHDR.Rows(intCnt).Item("TxnPrdID")
                        ' FnGetLdgr returns the ledger index and also fills ldgr for the account
                        ' lookup. Index 5 with an unmapped product fetches the IDH account under
                        ' the main product and writes it into the detail.
                        intL = FnGetLdgr(ldgr, strUnqID, DtCHDR.Rows(intCnt).Item("SetlmntID"), strPrdID, strOprID, intMnLdgr, strMnPrdID)
                        If intL = 5 And strMnLdgr = strActMnLdgr Then
                            If intL = 5 Then
                                strArrMnACC = FnSAM_sSelIDHAcctDet(strUnqID, ldgr, strMnPrdID)             'Call the Main Ledger Account Details 
                            Else
                                strArrMnACC = FnSAM_sSelIDHAcctDet(strUnqID, ldgr, strPrdID)
                            End If
                            If strArrMnACC(0) = "-1" Then
                                DtCHDR.Rows(intCnt).Item("TxnPrdID") = strArrMnACC(1)
                                DtCHDR.Rows(intCnt).Item("TxnACNo") = strArrMnACC(2)
                            End If

                        End If
                    End If
                    'Added on 22Aug2014 For Teller Forex Req
                    If strOldMnLdgr = "VAULT" Then
                        ' For vault posting, each detail is moved to the cashier's till account
                        ' and its side is flipped: C becomes D and anything else becomes C.
                        strCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("CshrID"), strCyID)
                        If strCshDet(0) = "-1" Then
                            DtCHDR.Rows(intCnt).Item("TxnACNo") = strCshDet(1)
                            DtCHDR.Rows(intCnt).Item("TxnPrdID") = strCshDet(2)
                            If DtCHDR.Rows(intCnt).Item("TxnType") = "C" Then
                                DtCHDR.Rows(intCnt).Item("TxnType") = "D"
                            Else
                                DtCHDR.Rows(intCnt).Item("TxnType") = "C"
                            End If
                        End If
                    End If
                    If (strOldMnLdgr = "INT" And strMnuId = "HM18") Then
                        ' Teller forex moves each detail to the cashier account but keeps its
                        ' debit or credit side.
                        strCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("CshrID"), strCyID)
                        If strCshDet(0) = "-1" Then
                            DtCHDR.Rows(intCnt).Item("TxnACNo") = strCshDet(1)
                            DtCHDR.Rows(intCnt).Item("TxnPrdID") = strCshDet(2)
                        End If
                    End If
                    'End of added on 22Aug2014 For Teller Forex Req
                    If strAppTag = "Y" And ((strAutoCr = "N" And IsExists = "Y") Or strAutoCr <> "N") Then
                        DtCHDR.Rows(intCnt).Item("Realised") = ""
                        DtCHDR.Rows(intCnt).Item("RealisedDt") = ""
                    End If
                Next



                'Added for VAULT 23May2014
                If strOldMnLdgr = "VAULT" Then
                    If DsFas.Tables.Count <> 0 Then
                        If (DsFas.Tables(0).Rows.Count <> 0) Then
                            ' The vault FAS row mirrors the detail flip and moves the amount to
                            ' the other column. For example, D with DrAmt 500 becomes C with CrAmt
                            ' 500 and DrAmt 0. Only the first FAS row is changed.
                            If DsFas.Tables(0).Rows(0).Item("TxnType") = "D" Then
                                DsFas.Tables(0).Rows(0).Item("TxnType") = "C"
                                DsFas.Tables(0).Rows(0).Item("CrAmt") = DsFas.Tables(0).Rows(0).Item("DrAmt")
                                DsFas.Tables(0).Rows(0).Item("DrAmt") = 0
                            Else
                                DsFas.Tables(0).Rows(0).Item("TxnType") = "D"
                                DsFas.Tables(0).Rows(0).Item("DrAmt") = DsFas.Tables(0).Rows(0).Item("CrAmt")
                                DsFas.Tables(0).Rows(0).Item("CrAmt") = 0
                            End If
                        End If
                    End If
                End If
                If strFASXML <> "" Then
                    ' Any FAS change made above (IDH, cash account or vault) is carried into
                    ' strFASXML here, because later steps read only the string.
                    strFASXML = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                End If
                'End of added For VAULT 23May2014
                DsML.Tables.Add(DtCHDR)

                ' This first serialisation feeds the account-version lookup. StrTmp is rebuilt
                ' after RVersion is copied in.
                StrTmp = objTdll.FnXMLInAttrFrmt(DsML)
                StrTmp = "<Ledger>" & StrTmp & "</Ledger>"


                ' The first detail's settlement decides IsEntryAllowd and IsChlnPrnt. A "Y" in
                ' IsChlnPrnt later skips the approved IBT handling and the vault path.
                strArrMnACC = Fn_SAM_sSelEntryAllowed(strUnqID, DsML.Tables("HeaderLdgr").Rows(0).Item("OprID"), strMnuId, DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))
                If strArrMnACC(0) = "-1" Then
                    IsEntryAllowd = strArrMnACC(1)
                    IsChlnPrnt = strArrMnACC(2)
                End If

                'End of added on 10Aug2012

                '------------------------------
                '--- Common Charge Deduction code START---
                '------------------------------
                If strAppTag = "Y" And (strMnLdgr = "CUS" Or strMnLdgr = "DEP" Or strMnLdgr = "INT" Or strMnLdgr = "LON" And IsChlnPrnt <> "Y") Then
                    If dsHdrDet.Tables(0).Columns.Contains("RepayAmt") Then
                        ' RepayAmt is the amount passed to the interest purpose call. It is "0"
                        ' when dsHdrDet has no such column.
                        strOnTxnAmt = dsHdrDet.Tables(0).Rows(intHdrRws).Item("RepayAmt")
                    Else
                        strOnTxnAmt = "0"
                    End If

                    ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                    ' strUserID is overwritten with the header's creator and stays so for the rest
                    ' of the batch, including the vault and ABB rows.
                    strUserID = DsML.Tables("HeaderLdgr").Rows(0).Item("CrtdBy")
                    ' Charges are looked up for this operation, settlement and the header's
                    ' branch, product and account. Only the first returned row is used below.
                    STBOXml = objBnkSys.Fn_SAM_sGetChrgs(strUnqID, strMnuId, DsML.Tables("HeaderLdgr").Rows(0).Item("OprID"), DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID"), DsML.Tables("HeaderLdgr").Rows(0).Item("BrID"), DsML.Tables("HeaderLdgr").Rows(0).Item("PrdID"), DsML.Tables("HeaderLdgr").Rows(0).Item("AcctID"), strBusnDt)
                    DsIBTDet = objTdll.FnXMLToDS(STBOXml, "")

                    If DsIBTDet.Tables.Count > 0 Then
                        If (DsIBTDet.Tables(0).Rows.Count > 0) Then
                            drCh = DsChrgXMlDS.Tables("ITEMDET").NewRow
                            DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drCh)
                            ' One ITEMDET row carries the header account, currency, charge amount
                            ' and charge id. The rows are cleared after serialising so the
                            ' template is empty for the next header.
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("BrID") = DsML.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdID") = DsML.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("AcctID") = DsML.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("CyID") = DsML.Tables("HeaderLdgr").Rows(0).Item("CyFK")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("TxnAmount") = DsIBTDet.Tables(0).Rows(0).Item("Amt")

                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdChrgID") = DsIBTDet.Tables(0).Rows(0).Item("PrdChrgID")

                            strDmdXml = objTdll.FnDSToXML(DsChrgXMlDS)
                            DsChrgXMlDS.Tables(0).Rows.Clear()
                            'Perform online charge posting.
                            StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(strUnqID, DsML.Tables("HeaderLdgr").Rows(0).Item("BrID"), DsML.Tables("HeaderLdgr").Rows(0).Item("PrdID"), DsML.Tables("HeaderLdgr").Rows(0).Item("AcctID"), strDmdXml, DsML.Tables("HeaderLdgr").Rows(0).Item("BusnsDt"), strUserID, 0, 0, 0, 0, DsIBTDet.Tables(0).Rows(0).Item("PrdChrgID"), "")
                            ' If the online demand charge fails, the ledger text is cleared and
                            ' the failure status and message are copied, and Exit For ends the
                            ' whole header loop.
                            If StrLclRet(0) = "0" Then
                                StrTmp = ""
                                StrRet(0) = StrLclRet(0)
                                StrRet(1) = StrLclRet(1)

                                Exit For
                            End If


                        End If
                    End If

                    ' The counter is bumped before the interest call and again after a successful
                    ' one, so each call uses two serials. For example, 10 is passed as 11 and the
                    ' counter ends at 12.
                    intIGrpSlNo = intIGrpSlNo + 1
                    StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(strUnqID, DsML.Tables("HeaderLdgr").Rows(0).Item("OprType"), DsML.Tables("HeaderLdgr").Rows(0).Item("BrID"), DsML.Tables("HeaderLdgr").Rows(0).Item("PrdID"), DsML.Tables("HeaderLdgr").Rows(0).Item("AcctID"), strBusnDt, DsML.Tables("DetailLdgr").Rows(0).Item("ValueDt"), strUserID, strOnTxnAmt, strLang, intInsGrpID, intIGrpSlNo)
                    If StrLclRet(0) = "0" Then
                        StrTmp = ""
                        StrRet(0) = StrLclRet(0)
                        StrRet(1) = StrLclRet(1)
                        Exit For
                    Else
                        intIGrpSlNo = intIGrpSlNo + 1
                    End If

                    ' A non-empty second element is charge ledger XML. It is turned into separate
                    ' ledger and FAS payloads plus a FAS header built from this header's branch,
                    ' date, creator and the group id.
                    If StrLclRet(1) <> "" Then
                        DrDsFas = New DataSet
                        DrDsFas1 = New DataSet
                        DsChrgRMML = New DataSet
                        ' The group id is saved before the nested posting and restored after it,
                        ' so the outer entry keeps its own intInsGrpID.
                        intBCInsGrpID = intInsGrpID
                        DrDsFas = objTdll.FnXMLToDS(StrLclRet(1), "")  'added for uniqueness of FASTxnID  
                        DrDsFas1 = DrDsFas.Copy
                        DsChrgRMML = DrDsFas.Copy

                        StrLdgrRtn = FnSetLdgrPost(DrDsFas)
                        StrFasRtn = FnSetFASPost(DrDsFas1)
                        StrFasHdr = "<NewDataSet>"
                        StrFasHdr = StrFasHdr & "<BrID>" & strBrID & "</BrID>"
                        StrFasHdr = StrFasHdr & "<BusnDt>" & strBusnDt & "</BusnDt>"
                        StrFasHdr = StrFasHdr & "<CrtdBy>" & strCrtdBy & "</CrtdBy>"
                        StrFasHdr = StrFasHdr & "<CrtdDt>" & strLogDt & "</CrtdDt>"
                        StrFasHdr = StrFasHdr & "<FASTxnID>" & intInsGrpID & "</FASTxnID>"
                        StrFasHdr = StrFasHdr & "</NewDataSet>"
                        If StrLdgrRtn <> "" Then
                            ' The charge ledger is posted through FnInsertInstLdgrEntry with
                            ' purpose SEI and override forced on. Its failure ends the batch like
                            ' the other charge failures.
                            StrRtnsILP = FnInsertInstLdgrEntry(strUnqID, StrLdgrRtn, "", StrFasRtn, StrFasHdr, "SEI", strLang, StrErrMsg, True, "", Nothing)
                            If StrRtnsILP(0) = "0" Then
                                StrTmp = ""
                                StrRet(0) = StrRtnsILP(0)
                                StrRet(1) = StrRtnsILP(1)
                                Exit For
                            End If
                            intInsGrpID = intBCInsGrpID
                        End If
                    End If
                End If

                ' Current account versions are fetched for the ledger text. Each header row of
                ' DsML matching on TxnID, BrID, PrdID and AcctID gets its RVersion, which the
                ' posting and validation below then carry.
                StrLclRet = objBnkSys.FnSAM_sGetAcctRVER(strUnqID, StrTmp, "")
                If StrLclRet(0) <> "0" Then
                    DsPayVer = New DataSet
                    DsPayVer = objTdll.FnXMLToDS(StrLclRet(1), "")
                    For intCnt1 As Integer = 0 To DsML.Tables("HeaderLdgr").Rows.Count - 1
                        For i As Integer = 0 To DsPayVer.Tables(0).Rows.Count - 1
                            If DsML.Tables("HeaderLdgr").Rows(intCnt1).Item("TxnID") = DsPayVer.Tables(0).Rows(i).Item("TxnID") _
                                    And DsML.Tables("HeaderLdgr").Rows(intCnt1).Item("BrID") = DsPayVer.Tables(0).Rows(i).Item("BrID") _
                                    And DsML.Tables("HeaderLdgr").Rows(intCnt1).Item("PrdID") = DsPayVer.Tables(0).Rows(i).Item("PrdID") _
                                    And DsML.Tables("HeaderLdgr").Rows(intCnt1).Item("AcctID") = DsPayVer.Tables(0).Rows(i).Item("AcctID") Then
                                DsML.Tables("HeaderLdgr").Rows(intCnt1).Item("RVersion") = DsPayVer.Tables(0).Rows(i).Item("RVersion")
                            End If

                        Next
                    Next
                End If

                ' DsML is reserialised after the RVersion update. strBrXml adds strAppXml inside
                ' the Ledger element for business-rule validation, while StrTmp keeps only the
                ' ledger.
                StrTmp = objTdll.FnXMLInAttrFrmt(DsML)
                strBrXml = "<NewLdgrDS>" & "<Ledger>" & StrTmp & strAppXml & "</Ledger>" & "</NewLdgrDS>"
                StrTmp = "<Ledger>" & StrTmp & "</Ledger>"
                'added for 13880
                StrLclRet = objBRVld.FnBrValidation(strOprID, strBrXml, StrOprTag, strUnqID, strLang, AllowOverride, strSchemaCaptn, strLogDt, strUserID, "BO", strOprBrID)
                ' A validation failure returns at once with status and message. Headers posted in
                ' earlier passes are not undone.
                If StrLclRet(0) = "0" Then
                    StrTmp = ""
                    StrRet(0) = StrLclRet(0)
                    StrRet(1) = StrLclRet(1)
                    StrRtnILP(0) = StrRet(0)
                    StrRtnILP(1) = StrRet(1)
                    Return StrRtnILP
                End If
                ' From here on, strOprBrID is the entry branch again wherever the header branch
                ' had been used.
                If StrActOprBrID <> strOprBrID And StrActOprBrID <> "" Then
                    strOprBrID = StrActOprBrID
                End If
                strOppBrID = DsML.Tables("DetailLdgr").Rows(0).Item("TxnBrID")
                ' An entry is IBT when the entry branch differs from the header account branch
                ' (strMnOrg N) or from the first detail's branch (strMnOrg Y). This applies only
                ' under the same auto-credit and IDH condition used for the FAS id. For example,
                ' entry branch 2 with header branch 2 and detail branch 7 gives IBT with strMnOrg
                ' Y.
                IsIBT = "N"
                If strOprBrID <> DsML.Tables("HeaderLdgr").Rows(0).Item("BrID") And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                    IsIBT = "Y"
                    strMnOrg = "N"
                ElseIf strOprBrID <> strOppBrID And ((strAutoCr <> "N" And IsExists <> "Y") Or (strAutoCr = "N" And IsExists = "Y")) Then
                    IsIBT = "Y"
                    strMnOrg = "Y"
                End If
                ' added on 04 Jun2013 for 13624
                If strAppTag = "Y" And IsChlnPrnt <> "Y" Then
                    If IsIBT = "Y" And strPurp <> "RSAPP" Then
                        Dim strLdgrInfo As String()
                        strLdgrInfo = New String(2) {}

                        strResApp = "N"
                        ' ABB menus choose which detail row supplies the settlement for the
                        ' account-approval lookup. DM410 with a nonzero ABB charge uses the second
                        ' row, DM401 uses the second row only when the charge is zero, and every
                        ' other menu uses the first row.
                        If strMnuId = "DM410_ABB" Then

                            If DsBO.Tables(0).Rows(0).Item("ABB_Charges") <> 0 Then
                                strLdgrInfo = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0).Item("OprID"), DsML.Tables("DetailLdgr").Rows(1).Item("SetlmntID"))
                            Else
                                strLdgrInfo = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0).Item("OprID"), DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))

                            End If
                        ElseIf strMnuId = "DM401_ABB" Then
                            If DsBO.Tables(0).Rows(0).Item("ABB_Charges") <> 0 Then
                                strLdgrInfo = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0).Item("OprID"), DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))
                            Else
                                strLdgrInfo = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0).Item("OprID"), DsML.Tables("DetailLdgr").Rows(1).Item("SetlmntID"))
                            End If
                        Else
                            strLdgrInfo = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0).Item("OprID"), DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))
                        End If

                        ' The account branch's approval flag becomes strResApp. It stays "N" when
                        ' the lookup finds nothing.
                        If strLdgrInfo(0) = "-1" Then
                            DsLclhdr = objTdll.FnXMLToDS(strLdgrInfo(1), "")
                            strResApp = DsLclhdr.Tables(0).Rows(0).Item("AcctBrchApprvReqd")
                        End If
                        ' When the account branch differs from the entry branch, the first detail
                        ' becomes a transfer: a debit is marked TTFR and a credit BTFR. The FAS
                        ' voucher type becomes JV.
                        If strOprBrID <> DsML.Tables("HeaderLdgr").Rows(0).Item("BrID") And DsML.Tables("DetailLdgr").Rows(0).Item("TxnType") = "D" Then
                            DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID") = "TTFR"
                            DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntOptnName") = "To A/C Transfer"
                            If strFASXML <> "" Then
                                DsFas.Tables("TransactionDetails").Rows(0).Item("VchType") = "JV"
                                strFASXML = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                            End If


                        ElseIf strOprBrID <> DsML.Tables("HeaderLdgr").Rows(0).Item("BrID") And DsML.Tables("DetailLdgr").Rows(0).Item("TxnType") = "C" Then
                            DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID") = "BTFR"
                            DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntOptnName") = "By A/C Transfer"
                            If strFASXML <> "" Then
                                DsFas.Tables("TransactionDetails").Rows(0).Item("VchType") = "JV"
                                strFASXML = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                            End If
                        End If
                        ' An IBT that needs no account-branch approval and that posts under the
                        ' header's own branch is stored as unapproved, sent to edit, with
                        ' realisation cleared and no FAS voucher.
                        If (strResApp = "N") And (strOprBrID = DsML.Tables("HeaderLdgr").Rows(0).Item("BrID")) Then
                            DsML.Tables("HeaderLdgr").Rows(0).Item("Approve") = "N"
                            DsML.Tables("HeaderLdgr").Rows(0).Item("LstApprvdBy") = ""
                            DsML.Tables("HeaderLdgr").Rows(0).Item("LstApprvdDt") = ""
                            DsML.Tables("HeaderLdgr").Rows(0).Item("SendToEdit") = "Y"
                            DsML.Tables("DetailLdgr").Rows(0).Item("Realised") = ""
                            DsML.Tables("DetailLdgr").Rows(0).Item("RealisedDt") = ""
                            StrTmp = objTdll.FnXMLInAttrFrmt(DsML)
                            StrTmp = "<Ledger>" & StrTmp & "</Ledger>"
                            strFASXML = ""
                        End If
                    Else
                        ' When the entry is not IBT, or is a RSAPP resubmission, strResApp is "Y",
                        ' which later stops the opposite ledger's OprBrID from being overwritten.
                        strResApp = "Y"
                    End If

                    ' A RSAPP resubmission that did not originate from the detail side drops both
                    ' the main ledger text and its FAS voucher.
                    If (strPurp = "RSAPP") And (strMnOrg = "N") Then
                        strFASXML = ""
                        StrTmp = ""
                    End If
                End If

                For intIndex As Integer = 0 To DsBO.Tables(0).Rows.Count - 1
                    If DsBO.Tables(0).Rows(intIndex).Item("HdrUnqID") = intHdrUnqID Then
                        ' intBCInsGrpSlNo advances once per BO row of this header and carries over
                        ' across headers. Each collected row gets the next value as its
                        ' InsGrpSlNo.
                        intBCInsGrpSlNo = intBCInsGrpSlNo + 1
                        intIGrpSNo = DsBO.Tables(0).Rows(intIndex).Item("InsGrpSlNo")
                        IsExists = DsBO.Tables(0).Rows(intIndex).Item("IsIDH")
                        strTmpVch = DsBO.Tables(0).Rows(intIndex).Item("TmpVch")

                        ' For auto-credit or temporary-voucher rows, BTFR and TTFR are swapped
                        ' before the ledger lookup. For example, Option BTFR becomes TTFR. Other
                        ' options pass through unchanged.
                        If ((DsBO.Tables(0).Rows(intIndex).Item("Option") = "BTFR" And strAutoCr <> "N") Or (DsBO.Tables(0).Rows(intIndex).Item("Option") = "BTFR" And strTmpVch = "Y")) Then
                            strSetlmntID = "TTFR"
                        ElseIf ((DsBO.Tables(0).Rows(intIndex).Item("Option") = "TTFR" And strAutoCr <> "N") Or (DsBO.Tables(0).Rows(intIndex).Item("Option") = "TTFR" And strTmpVch = "Y")) Then
                            strSetlmntID = "BTFR"
                        Else
                            strSetlmntID = DsBO.Tables(0).Rows(intIndex).Item("Option")
                        End If
                        ' Cash entries look up the ledger by the BO row's product, and other
                        ' ledgers by its transaction product.
                        If strMnLdgr = "CSH" Then
                            strPrdID = DsBO.Tables(0).Rows(intIndex).Item("PrdID")
                        Else
                            strPrdID = DsBO.Tables(0).Rows(intIndex).Item("TxnProduct")
                        End If
                        intLdgrIdx = FnGetLdgr(ldgr, strUnqID, strSetlmntID, strPrdID, DsHdr.Tables(0).Rows(0).Item("OprID"), intMnLdgr, strMnPrdID)
                        DsBO.Tables(0).Rows(intIndex).Item("GrdRecStatus") = "I"
                        ' added for BCSH Unauthorized entry
                        If (Not (UCase(strOldMnLdgr) = "CSH" And UCase(strPurp) = "CSH" And strTmpVch = "Y")) And ((strTmpVch = "Y" And IsExists = "Y") Or ((intLdgrIdx = 5) Or (UCase(strOldMnLdgr) = "CSH" And UCase(strPurp) = "CSH" And strIDHFetch <> "Y"))) Then

                            Dim TDsChq As DataSet
                            Dim TDsChqAll As DataSet
                            TDsChq = New DataSet
                            TDsChqAll = New DataSet
                            TDsChq = DsBO.Copy

                            'for instant IBT reversal and normal IBT reversal
                            Dim mcount As Integer = DsBO.Tables(0).Rows.Count - 1
                            ' This keeps only the BO rows with this header's HdrUnqID and
                            ' InsGrpSlNo. After a removal before the last index, both counters
                            ' step back so the row shifted into place is checked next. Example
                            ' with HdrUnqID values 1, 2, 1 and header 1: the 2 row is removed, and
                            ' the third row, now at index 1, is checked and kept.
                            For inIndex As Integer = 0 To DsBO.Tables(0).Rows.Count - 1
                                If inIndex <= mcount Then
                                    If (TDsChq.Tables(0).Rows(inIndex).Item("HdrUnqID") <> intHdrUnqID) And (inIndex < mcount) Then
                                        TDsChq.Tables(0).Rows.Remove(TDsChq.Tables(0).Rows(inIndex))
                                        mcount = mcount - 1
                                        inIndex = inIndex - 1
                                    ElseIf (TDsChq.Tables(0).Rows(inIndex).Item("HdrUnqID") <> intHdrUnqID) And (inIndex = mcount) Then
                                        TDsChq.Tables(0).Rows.Remove(TDsChq.Tables(0).Rows(inIndex))
                                    ElseIf (TDsChq.Tables(0).Rows(inIndex).Item("HdrUnqID") = intHdrUnqID) And (inIndex < mcount) And (TDsChq.Tables(0).Rows(inIndex).Item("InsGrpSlNo") <> intIGrpSNo) Then
                                        TDsChq.Tables(0).Rows.Remove(TDsChq.Tables(0).Rows(inIndex))
                                        mcount = mcount - 1
                                        inIndex = inIndex - 1
                                    ElseIf (TDsChq.Tables(0).Rows(inIndex).Item("HdrUnqID") = intHdrUnqID) And (inIndex = mcount) And (TDsChq.Tables(0).Rows(inIndex).Item("InsGrpSlNo") <> intIGrpSNo) Then
                                        TDsChq.Tables(0).Rows.Remove(TDsChq.Tables(0).Rows(inIndex))
                                    End If
                                End If
                            Next

                            ' For cash, the operation's GL heads for this settlement come from the
                            ' option lookup. strGLHeadXML otherwise keeps its earlier value.
                            If UCase(strMnLdgr) = "CSH" Then
                                StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUnqID, strOprID, strSetlmntID)
                                If StrLclRet(0) = "-1" Then
                                    strGLHeadXML = StrLclRet(1)
                                End If
                            End If

                            If strMnuId = "HM4_ABB" Then

                                ' HM4_ABB uses the cash variant of the detail generator. Both
                                ' variants get the filtered BO XML, GL heads, JV number,
                                ' transaction and FAS ids, and the header id.
                                TDsChqAll = objTdll.FnXMLToDS(ObjDEPilp.FnGenInsLdgrDet_Csh(TDsChq.GetXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, intHdrUnqID), "")

                            Else
                                TDsChqAll = objTdll.FnXMLToDS(ObjDEPilp.FnGenInsLdgrDet(TDsChq.GetXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, intHdrUnqID), "")
                            End If

                            ' An NI or MI status on the first generated row is normalised to I, so
                            ' it is inserted like the other rows.
                            If TDsChqAll.Tables(0).Rows(0).Item("GrdRecStatus") = "NI" Or TDsChqAll.Tables(0).Rows(0).Item("GrdRecStatus") = "MI" Then
                                TDsChqAll.Tables(0).Rows(0).Item("GrdRecStatus") = "I"
                            End If

                            '08Mar2013 : FwrdEntry Indicator added

                            If DsBO.Tables(0).Columns.Contains("BRSID") Then
                                ' A null BRSID is passed as an empty string, so the column is
                                ' always filled when the BO data has it.
                                If DsBO.Tables(0).Rows(intIndex).IsNull("BRSID") Then
                                    FnAssignToDS(TDsChqAll, "BRSID", "", 0, "N")
                                Else
                                    FnAssignToDS(TDsChqAll, "BRSID", DsBO.Tables(0).Rows(intIndex).Item("BRSID"), 0, "N")
                                End If
                            End If
                            FnAssignToDS(TDsChqAll, "OLedgr", OLedgr, 0, "N")
                            FnAssignToDS(TDsChqAll, "IsIDH", TDsChq.Tables(0).Rows(0).Item("IsIDH"), 0, "N")
                            FnAssignToDS(TDsChqAll, "AutoCr", TDsChq.Tables(0).Rows(0).Item("AutoCr"), 0, "N")
                            FnAssignToDS(TDsChqAll, "TmpVch", TDsChq.Tables(0).Rows(0).Item("TmpVch"), 0, "N")
                            FnAssignToDS(TDsChqAll, "VchType", TDsChq.Tables(0).Rows(0).Item("VchType"), 0, "N")
                            ' InsGrpSlNo takes the running batch serial, while AcctSlNo keeps the
                            ' BO row's own serial. Both are needed to tie the ledger row back to
                            ' its BO row.
                            FnAssignToDS(TDsChqAll, "InsGrpSlNo", intBCInsGrpSlNo, 0, "N")
                            FnAssignToDStypInt(TDsChqAll, "AcctSlNo", TDsChq.Tables(0).Rows(0).Item("InsGrpSlNo"))


                            '08Mar2013 : FwrdEntry Indicator added End

                            If DSChq(intLdgrIdx) Is Nothing Then
                                ' The first batch for a ledger index is stored as is. Later
                                ' batches are appended by copying values column by column by
                                ' position, which relies on every batch having the same column
                                ' order.
                                DSChq(intLdgrIdx) = TDsChqAll

                            ElseIf DSChq(intLdgrIdx).Tables.Count > 0 Then

                                For intcnt As Integer = 0 To TDsChqAll.Tables(0).Rows.Count - 1
                                    DSChq(intLdgrIdx).Tables(0).Rows.Add(DSChq(intLdgrIdx).Tables(0).NewRow())

                                    For ICol As Integer = 0 To TDsChqAll.Tables(0).Columns.Count - 1
                                        DSChq(intLdgrIdx).Tables(0).Rows(DSChq(intLdgrIdx).Tables(0).Rows.Count - 1).Item(ICol) = TDsChqAll.Tables(0).Rows(intcnt).Item(ICol)
                                    Next
                                Next
                            End If
                        Else
                            ' FnDescrRow appends a row for this BO entry to the ledger bucket. The
                            ' row just added gets the running serial and the BO serial as
                            ' AcctSlNo.
                            FnDescrRow(DSChq, intLdgrIdx, DsBO.Tables(0).Rows(intIndex), strTxnID, DsHdr.Tables(0).Rows(0).Item("InsGrpID"), strMnLdgr)
                            DSChq(intLdgrIdx).Tables(0).Rows(DSChq(intLdgrIdx).Tables(0).Rows.Count - 1).Item("InsGrpSlNo") = intBCInsGrpSlNo
                            FnAssignToDStypInt(DSChq(intLdgrIdx), "AcctSlNo", DsBO.Tables(0).Rows(intIndex).Item("InsGrpSlNo"))
                        End If
                    End If
                Next

                ' Each filled ledger bucket is converted and posted through FnCallInsLdgrDetl. Its
                ' result gives a status, the opposite ledger XML, the opposite FAS XML, and in
                ' element 3 whether the main ledger text is kept.
                For i As Integer = 1 To DSChq.Length - 1
                    If Not DSChq(i) Is Nothing Then

                        ' The unconverted copy must be taken before FnConvertDS, which receives
                        ' both and fills DSChqConv for this index.
                        DSTRANORG(i) = DSChq(i).Copy
                        FnConvertDS(strUnqID, strMnLdgr, ldgr, DSChqConv, DSTRANORG, DsHdr, DSChq, i, intHdrRws)
                        StrRst = FnCallInsLdgrDetl(strUnqID, DSChqConv, DSTRANORG, i, strAppTag, strMnuId, strLogDt, AllowOverride)
                        If StrRst(0) = "0" Then
                            StrTmp = ""
                            strFASXML = ""
                            StrRet(0) = StrRst(0)
                            StrRet(1) = StrRst(1)
                            StrRtnILP(0) = StrRet(0)
                            StrRtnILP(1) = StrRet(1)
                            Return StrRtnILP
                        End If
                        If StrRst(3) = "N" Then
                            StrTmp = ""
                        End If
                        ' strMnFAS and strOppFAS equal to "N" suppress the main and opposite FAS
                        ' vouchers respectively.
                        If strMnFAS = "N" Then
                            strFASXML = ""
                        End If
                        If strOppFAS = "N" Then
                            StrRst(2) = ""
                        End If

                        'added on 26Apr2014
                        If (IsIBT = "Y") And (StrRst(1) <> "") And strResApp <> "Y" Then
                            DsOppML = New DataSet
                            DsOppML = objTdll.FnXMLToDS(WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(1), "Ledger"), "")

                            DsOppML.Tables("HeaderLdgr").Rows(0).Item("OprBrID") = strOprBrID
                            StrRst(1) = "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsOppML) & "</Ledger>"
                        End If

                        If (strAppTag = "Y" And IsChlnPrnt <> "Y") Then
                            If IsIBT = "Y" Then
                                ' When the detail posting returned no opposite ledger, an opposite
                                ' entry is built from the vault rows selected for this group.
                                ' PayFlg is set False so the IBT voucher numbering below is
                                ' applied.
                                If StrRst(1) = "" Then
                                    PayFlg = False

                                    'Handle the Vault Logic over here
                                    StrRetV = Func_DEP_sInstLdgr_SEL(strUnqID, "DM410", strOprBrID, strOprID, strBusnDt, intInsGrpID, "V", strJVNo, "N")
                                    If StrRetV(0) <> "0" Then

                                        ' The header and detail tables use the ABB layouts. The
                                        ' header takes branch, product, account, transaction and
                                        ' JV from the first selected row, with fixed auto-approval
                                        ' values and ledger DEP.
                                        FnInitHdrDS_ABB(DsVw)
                                        FnInitDetlDS_ABB(DsVw)
                                        StrVOprType = FnSAM_sSelOprtnType(strUnqID, strOprID)
                                        DsVsel = objTdll.FnXMLToDS(StrRetV(1), "")
                                        drRow = DsVw.Tables("HeaderLdgr").NewRow
                                        DsVw.Tables("HeaderLdgr").Rows.Add(drRow)
                                        With DsVw.Tables("HeaderLdgr").Rows(0)
                                            .Item("BrID") = DsVsel.Tables(0).Rows(0).Item("BrID")
                                            .Item("PrdID") = DsVsel.Tables(0).Rows(0).Item("PrdID")
                                            .Item("AcctID") = DsVsel.Tables(0).Rows(0).Item("AcctID")
                                            .Item("OprBrID") = DsVsel.Tables(0).Rows(0).Item("BrID")
                                            .Item("TxnID") = DsVsel.Tables(0).Rows(0).Item("TxnID")                'AV-1581
                                            .Item("FasTxnID") = intInsGrpID
                                            .Item("GrdRecStatus") = DsVsel.Tables(0).Rows(0).Item("GrdRecStatus")
                                            .Item("InsGrpID") = intInsGrpID
                                            .Item("JVNo") = DsVsel.Tables(0).Rows(0).Item("TxnJVNo")
                                            .Item("OprType") = StrVOprType
                                            .Item("OprID") = strOprID
                                            .Item("BusnsDt") = strBusnDt
                                            .Item("CrtdDt") = strLogDt
                                            .Item("CrtdBy") = strUserID
                                            .Item("CyFK") = strCyID
                                            .Item("LstApprvdBy") = "Auto"                           'AV-1645; To remove display of date in CrtdBy in Appr/Rejt scrn
                                            .Item("LstApprvdDt") = strLogDt
                                            .Item("Approve") = "Y"                                  'AV-1645; To correct Eff_Transfer Status in the TotalList of Appr/Rejt scrn
                                            .Item("Reject") = "N"
                                            .Item("SendToEdit") = "N"
                                            .Item("MnLdgrInsgrpID") = 0
                                            .Item("MnLdgrInsGrpSlNo") = 0
                                            .Item("FrmIDH") = "N"
                                            .Item("Ldgr") = "DEP"
                                        End With
                                        ' There is one detail row per selected vault row, and each
                                        ' has the opposite side of its GL head: a C head gives D
                                        ' and anything else gives C. Instrument, dates, narration
                                        ' and serials come from the first selected row.
                                        For IntVi = 0 To DsVsel.Tables(0).Rows.Count - 1
                                            DrVRow = DsVw.Tables("DetailLdgr").NewRow
                                            DsVw.Tables("DetailLdgr").Rows.Add(DrVRow)
                                            With DsVw.Tables("DetailLdgr").Rows(IntVi)
                                                .Item("OptnType") = "Principal"
                                                .Item("OptnTypeID") = DsVsel.Tables(0).Rows(IntVi).Item("OptnTypeID")
                                                .Item("OptnName") = DsVsel.Tables(0).Rows(IntVi).Item("GLHeadName")
                                                .Item("OptnID") = DsVsel.Tables(0).Rows(IntVi).Item("GLHead")
                                                If DsVsel.Tables(0).Rows(IntVi).Item("GLHeadIDCD") = "C" Then
                                                    .Item("TxnType") = "D"
                                                Else
                                                    .Item("TxnType") = "C"
                                                End If
                                                .Item("SetlmntID") = DsVsel.Tables(0).Rows(IntVi).Item("SetlmntID")
                                                .Item("ContraOprtnID") = strOprID
                                                .Item("SetlmntOptnName") = DsVsel.Tables(0).Rows(IntVi).Item("SetlmntName")
                                                .Item("Amount") = DsVsel.Tables(0).Rows(IntVi).Item("TxnAmt")
                                                .Item("TxnID") = DsVsel.Tables(0).Rows(0).Item("TxnID")
                                                .Item("FASTxnID") = DsVsel.Tables(0).Rows(0).Item("FASTxnID")
                                                .Item("TxnBrID") = DsVsel.Tables(0).Rows(0).Item("TxnBrID")
                                                .Item("TxnPrdID") = DsVsel.Tables(0).Rows(0).Item("TxnPrdID")
                                                .Item("TxnACNo") = DsVsel.Tables(0).Rows(0).Item("TxnAcctNo")
                                                .Item("TxnJVNo") = DsVsel.Tables(0).Rows(0).Item("TxnJVNo")
                                                .Item("TxnChqNo") = DsVsel.Tables(0).Rows(0).Item("InstrNo")
                                                ' Dates are formatted with the class culture cul. A
                                                ' null ValueDt or AvailDt is copied as null rather
                                                ' than converted.
                                                .Item("TxnChqDt") = Convert.ToString(DsVsel.Tables(0).Rows(0).Item("InstrDt"), cul)
                                                .Item("TxnChqSlno") = DsVsel.Tables(0).Rows(0).Item("instrslno")   '' Added for 11875 on 16 Oct 2012
                                                .Item("TxnDraweeBnk") = DsVsel.Tables(0).Rows(0).Item("DrawnBnk")
                                                .Item("TxnDraweeBrn") = DsVsel.Tables(0).Rows(0).Item("DrawnBr")
                                                .Item("TxnInFavourof") = DsVsel.Tables(0).Rows(0).Item("InFavourOf")
                                                If Not DsVsel.Tables(0).Rows(0).IsNull("ValueDt") Then '---for Null date  
                                                    .Item("ValueDt") = Convert.ToString(DsVsel.Tables(0).Rows(0).Item("ValueDt"), cul)
                                                Else
                                                    .Item("ValueDt") = DsVsel.Tables(0).Rows(0).Item("ValueDt")
                                                End If
                                                If Not DsVsel.Tables(0).Rows(0).IsNull("AvailDt") Then '---for Null date  
                                                    .Item("AvailDt") = Convert.ToString(DsVsel.Tables(0).Rows(0).Item("AvailDt"), cul)
                                                Else
                                                    .Item("AvailDt") = DsVsel.Tables(0).Rows(0).Item("AvailDt")
                                                End If
                                                ' The narration is encoded before it is placed in
                                                ' the XML.
                                                .Item("Narration") = objEncodr.Encode(DsVsel.Tables(0).Rows(0).Item("Narration"))
                                                .Item("HdrUnqID") = 1
                                                .Item("InsGrpSlNo") = DsVsel.Tables(0).Rows(0).Item("InsGrpSlNo")
                                                .Item("GrdRecStatus") = DsVsel.Tables(0).Rows(0).Item("GrdRecStatus")
                                                .Item("TokenNo") = DsVsel.Tables(0).Rows(0).Item("TokenNo") ''Added for Issue id 13412
                                                .Item("Realised") = ""
                                                .Item("RealisedDt") = ""
                                                .Item("TxnIDSubSlNo") = ""
                                                .Item("MnLdgrInsGrpID") = 0
                                                .Item("MnLdgrInsGrpSlNo") = 0
                                                .Item("Ldgr") = "DEP"
                                            End With
                                        Next
                                    End If

                                    StrRst(1) = objTdll.FnXMLInAttrFrmt(DsVw)
                                    StrRst(1) = "<Ledger>" & StrRst(1) & "</Ledger>"

                                    'End of Vault Entry XML

                                End If
                                DsOppML = New DataSet
                                DsOppFAS = New DataSet
                                ' The opposite ledger is parsed from inside its Ledger wrapper.
                                ' FnFrameIBTXml then frames the IBT XML, FAS and registration from
                                ' the main ledger when the entry originated from the detail side
                                ' (strMnOrg Y), and from the opposite ledger otherwise.
                                DsOppML = objTdll.FnXMLToDS(WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(1), "Ledger"), "")
                                If strMnOrg = "Y" Then
                                    FnFrameIBTXml(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                Else
                                    FnFrameIBTXml(strUnqID, DsOppML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                End If
                                If strPurp <> "RSAPP" Then
                                    ' If the opposite ledger sits in the branch where the main
                                    ' entry was made, it takes the main settlement and its FAS
                                    ' voucher becomes CVR. Otherwise it becomes TTFR or BTFR by
                                    ' its side, with a JV voucher.
                                    If DsOppML.Tables("HeaderLdgr").Rows(0).Item("BrID") = DsML.Tables("HeaderLdgr").Rows(0).Item("OprBrID") Then
                                        DsOppML.Tables("DetailLdgr").Rows(0).Item("SetlmntID") = DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID")
                                        DsOppML.Tables("DetailLdgr").Rows(0).Item("SetlmntOptnName") = DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntOptnName")
                                        If StrRst(2) <> "" Then
                                            DsOppFAS = objTdll.FnXMLToDS("<NewDataSet>" & StrRst(2) & "</NewDataSet>", "")
                                            DsOppFAS.Tables("TransactionDetails").Rows(0).Item("VchType") = "CVR"
                                            StrRst(2) = objTdll.FnXMLInAttrFrmt(DsOppFAS)
                                            StrRst(2) = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(2), "NewDataSet")
                                        End If
                                    Else
                                        If DsOppML.Tables("DetailLdgr").Rows(0).Item("TxnType") = "D" Then
                                            DsOppML.Tables("DetailLdgr").Rows(0).Item("SetlmntID") = "TTFR"
                                            DsOppML.Tables("DetailLdgr").Rows(0).Item("SetlmntOptnName") = "To A/C Transfer"
                                        Else
                                            DsOppML.Tables("DetailLdgr").Rows(0).Item("SetlmntID") = "BTFR"
                                            DsOppML.Tables("DetailLdgr").Rows(0).Item("SetlmntOptnName") = "By A/C Transfer"
                                        End If
                                        If StrRst(2) <> "" Then
                                            DsOppFAS = objTdll.FnXMLToDS("<NewDataSet>" & StrRst(2) & "</NewDataSet>", "")
                                            DsOppFAS.Tables("TransactionDetails").Rows(0).Item("VchType") = "JV"
                                            StrRst(2) = objTdll.FnXMLInAttrFrmt(DsOppFAS)
                                            StrRst(2) = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(2), "NewDataSet")
                                        End If
                                    End If
                                    ' In the vault path, every opposite detail and the opposite
                                    ' header get intIGrpIBT as FAS id and voucher number, product
                                    ' and account come from the opposite header, and the JV number
                                    ' is set to the main entry branch.
                                    If PayFlg = False Then
                                        For IntVi = 0 To DsOppML.Tables("DetailLdgr").Rows.Count - 1
                                            DsOppML.Tables("DetailLdgr").Rows(IntVi).Item("FASTxnID") = intIGrpIBT  'Added for IBT By a/c transfer
                                            If IntVi = 0 Then
                                                DsOppFAS = objTdll.FnXMLToDS("<NewDataSet>" & StrRst(2) & "</NewDataSet>", "")
                                            End If
                                            DsOppFAS.Tables("TransactionDetails").Rows(0).Item("VchNo") = intIGrpIBT
                                            FnAssignToDS(DsOppFAS, "PrdID", DsOppML.Tables("HeaderLdgr").Rows(0).Item("PrdID"), 0, "N")
                                            FnAssignToDS(DsOppFAS, "AcctID", DsOppML.Tables("HeaderLdgr").Rows(0).Item("AcctID"), 0, "N")
                                        Next
                                        StrRst(2) = objTdll.FnXMLInAttrFrmt(DsOppFAS)
                                        StrRst(2) = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(2), "NewDataSet")
                                        DsOppML.Tables("HeaderLdgr").Rows(0).Item("JVNo") = DsML.Tables("HeaderLdgr").Rows(0).Item("OprBrID")
                                        DsOppML.Tables("HeaderLdgr").Rows(0).Item("FASTxnID") = intIGrpIBT  'Added for IBT By a/c transfer
                                    End If
                                    StrRst(1) = "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsOppML) & "</Ledger>"
                                End If

                                ' A RSAPP resubmission originating from the detail side drops the
                                ' opposite ledger and its voucher.
                                If strPurp = "RSAPP" And strMnOrg = "Y" Then
                                    StrRst(1) = ""
                                    StrRst(2) = ""
                                End If

                                ' IBT FAS is appended only when a main or opposite voucher
                                ' remains, so an IBT never produces a voucher on its own.
                                If strFASXML = "" And StrRst(2) = "" Then
                                    strIBTFAS = ""
                                End If
                                strFASXML = strFASXML & strIBTFAS
                                StrTmp = StrTmp & strIBTXml
                            End If
                        End If

                        ' The opposite ledger and voucher are appended after any IBT parts, so the
                        ' final document keeps main, IBT and then opposite order for each ledger
                        ' index.
                        StrTmp = StrTmp & StrRst(1)
                        strFASXML = strFASXML & StrRst(2)


                        '01Oct2012
                        If FnSAM_sGetCshExBOID(strUnqID, DSChqConv(i).Tables(0).Rows(0).Item("OprID")) = "Y" Then
                            strIsCshEx = "Y"
                            strFASXML = ""
                        End If
                        '01Oct2012
                    End If
                Next

                ''----- added for credit card START
                If strMnuId = "DM401_ABB" Or strMnuId = "DM410_ABB" Then
                    ' For ABB menus with a nonzero ABB charge, a separate INT ledger entry is
                    ' built: a header on fixed literal product, account and operation ids, and one
                    ' BTFR credit row for the charge.
                    If (DsBO.Tables(0).Rows(0).Item("ABB_Charges") <> 0) Then
                        Dim DSHdrCCMw As DataSet
                        Dim DSDetCCMw As DataSet
                        DSHdrCCMw = New DataSet
                        DSDetCCMw = New DataSet


                        DSHdrCCMw.Tables.Add("Table")
                        DSHdrCCMw.Tables(0).TableName = "HeaderLdgr"
                        dtcolumn = DSHdrCCMw.Tables(0).Columns
                        With dtcolumn

                            .Add("BrID", System.Type.GetType("System.String"))
                            .Add("PrdID", System.Type.GetType("System.String"))
                            .Add("AcctID", System.Type.GetType("System.String"))
                            .Add("OprBrID", System.Type.GetType("System.String"))
                            .Add("TxnID", System.Type.GetType("System.String"))
                            .Add("FASTxnID", System.Type.GetType("System.String"))
                            .Add("GrdRecStatus", System.Type.GetType("System.String"))
                            .Add("InsGrpID", System.Type.GetType("System.Int32"))
                            .Add("JVNo", System.Type.GetType("System.String"))
                            .Add("OprType", System.Type.GetType("System.String"))
                            .Add("OprID", System.Type.GetType("System.String"))
                            .Add("TxnSrc", System.Type.GetType("System.String")) 'Added for Bill Discounting(BD)
                            .Add("BusnsDt", System.Type.GetType("System.String"))
                            .Add("CrtdDt", System.Type.GetType("System.String"))
                            .Add("CrtdBy", System.Type.GetType("System.String"))
                            .Add("CyFK", System.Type.GetType("System.String"))
                            .Add("LstApprvdBy", System.Type.GetType("System.String"))
                            .Add("LstApprvdDt", System.Type.GetType("System.String"))
                            .Add("Approve", System.Type.GetType("System.String"))
                            .Add("Reject", System.Type.GetType("System.String"))
                            .Add("SendToEdit", System.Type.GetType("System.String"))
                            .Add("MnLdgrInsGrpID", System.Type.GetType("System.Int32"))
                            .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.Int32"))
                            .Add("FrmIDH", System.Type.GetType("System.String"))
                            .Add("Ldgr", System.Type.GetType("System.String"))
                        End With

                        drRow = DSHdrCCMw.Tables("HeaderLdgr").NewRow
                        DSHdrCCMw.Tables("HeaderLdgr").Rows.Add(drRow)

                        With DSHdrCCMw.Tables("HeaderLdgr").Rows(0)
                            ' The branch is the entry branch when the second detail settles BCSH
                            ' or the first settles TCSH, and otherwise the opposite ledger's
                            ' branch. This needs at least two detail rows and an opposite ledger
                            ' from this or an earlier header.
                            If DsML.Tables("DetailLdgr").Rows(1).Item("SetlmntID") = "BCSH" Or DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID") = "TCSH" Then
                                .Item("BrID") = strOprBrID
                            Else
                                .Item("BrID") = DsOppML.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            End If
                            .Item("PrdID") = "1281"
                            .Item("AcctID") = "1"
                            If DsML.Tables("DetailLdgr").Rows(1).Item("SetlmntID") = "BCSH" Or DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID") = "TCSH" Then
                                .Item("OprBrID") = strOprBrID
                            Else
                                .Item("OprBrID") = DsOppML.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            End If
                            .Item("TxnID") = strTxnID
                            .Item("FASTxnID") = intInsGrpID
                            .Item("InsGrpID") = intInsGrpID
                            .Item("GrdRecStatus") = "I"
                            .Item("JVNo") = strJVNo
                            .Item("OprID") = "1630"
                            .Item("TxnSrc") = "M" 'Added for Main Teller entry
                            .Item("OprType") = "Receipts"
                            .Item("BusnsDt") = strBusnDt
                            .Item("CrtdDt") = strLogDt
                            .Item("CrtdBy") = strUserID
                            .Item("CyFK") = strCyID
                            .Item("MnLdgrInsGrpID") = intInsGrpID
                            .Item("MnLdgrInsGrpSlNo") = 0
                            .Item("FrmIDH") = "N"
                            .Item("Ldgr") = "INT"

                        End With

                        Dim DSDetCCMws As DataSet
                        DSDetCCMws = New DataSet

                        DSDetCCMws.Tables.Add("DetailLdgr")

                        dtcolumn = DSDetCCMws.Tables("DetailLdgr").Columns
                        With dtcolumn
                            .Add("OptnType", System.Type.GetType("System.String"))
                            .Add("OptnTypeID", System.Type.GetType("System.String"))
                            .Add("OptnName", System.Type.GetType("System.String"))
                            .Add("OptnID", System.Type.GetType("System.String"))
                            .Add("TxnType", System.Type.GetType("System.String"))
                            .Add("TxnIDSubSlNo", System.Type.GetType("System.String"))
                            .Add("SetlmntID", System.Type.GetType("System.String"))
                            .Add("SetlmntOptnName", System.Type.GetType("System.String"))
                            .Add("Amount", System.Type.GetType("System.String"))
                            .Add("TxnID", System.Type.GetType("System.String"))
                            .Add("FASTxnID", System.Type.GetType("System.String"))
                            .Add("GrdRecStatus", System.Type.GetType("System.String"))
                            .Add("ContraOprtnID", System.Type.GetType("System.String"))
                            .Add("TxnBrID", System.Type.GetType("System.String"))
                            .Add("TxnPrdID", System.Type.GetType("System.String"))
                            .Add("TxnACNo", System.Type.GetType("System.String"))

                            .Add("TxnJVNo", System.Type.GetType("System.String"))
                            .Add("TxnChqNo", System.Type.GetType("System.String"))
                            .Add("TxnChqDt", System.Type.GetType("System.String"))
                            .Add("CBOChequeType", System.Type.GetType("System.String"))
                            .Add("TXTMICRNO", System.Type.GetType("System.String"))
                            .Add("TxnDraweeBnk", System.Type.GetType("System.String"))
                            .Add("TxnDraweeBrn", System.Type.GetType("System.String"))
                            .Add("TxnInFavourof", System.Type.GetType("System.String"))
                            .Add("ValueDt", System.Type.GetType("System.String"))
                            .Add("AvailDt", System.Type.GetType("System.String"))
                            .Add("Narration", System.Type.GetType("System.String"))
                            .Add("Realised", System.Type.GetType("System.String"))
                            .Add("RealisedDt", System.Type.GetType("System.String"))
                            .Add("HdrUnqID", System.Type.GetType("System.String"))
                            .Add("InsGrpSlNo", System.Type.GetType("System.Int32"))
                            .Add("MnLdgrInsGrpID", System.Type.GetType("System.Int32"))
                            .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.Int32"))
                            .Add("Ldgr", System.Type.GetType("System.String"))
                        End With

                        drDR = DSDetCCMws.Tables("DetailLdgr").NewRow
                        DSDetCCMws.Tables("DetailLdgr").Rows.Add(drDR)

                        With DSDetCCMws.Tables("DetailLdgr").Rows(0)
                            .Item("OptnType") = "ABB Charges"
                            .Item("OptnTypeID") = "197"
                            .Item("OptnName") = "To A/C Transfer"
                            .Item("OptnID") = "227.021"

                            .Item("TxnType") = "C"
                            .Item("SetlmntID") = "BTFR"
                            .Item("SetlmntOptnName") = "By A/C Transfer"
                            .Item("ContraOprtnID") = DsML.Tables("HeaderLdgr").Rows(0).Item("OprID")
                            ' The charge amount comes from the second detail row. The transaction
                            ' account comes from the main header, and the instrument fields from
                            ' the first detail.
                            .Item("Amount") = DsML.Tables("DetailLdgr").Rows(1).Item("Amount")
                            .Item("TxnID") = strTxnID
                            .Item("FASTxnID") = intInsGrpID
                            .Item("TxnBrID") = DsML.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            .Item("TxnPrdID") = DsML.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                            .Item("TxnACNo") = DsML.Tables("HeaderLdgr").Rows(0).Item("AcctID")

                            .Item("TxnJVNo") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnJVno")
                            .Item("TxnChqNo") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnChqNo")
                            .Item("TxnChqDt") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnChqDt")
                            .Item("TxnDraweeBnk") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnDraweeBnk")
                            .Item("TxnDraweeBrn") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnDraweeBrn")
                            .Item("TxnInFavourof") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnInFavourof")
                            .Item("ValueDt") = DsML.Tables("DetailLdgr").Rows(0).Item("ValueDt")
                            .Item("AvailDt") = DsML.Tables("DetailLdgr").Rows(0).Item("AvailDt")
                            .Item("Narration") = DsML.Tables("DetailLdgr").Rows(0).Item("Narration")
                            .Item("HdrUnqID") = 1
                            ' The charge row takes the next batch serial after the charge and
                            ' interest serials.
                            intIGrpSlNo = intIGrpSlNo + 1
                            .Item("InsGrpSlNo") = intIGrpSlNo
                            .Item("GrdRecStatus") = "I"

                            .Item("Realised") = ""
                            .Item("RealisedDt") = ""
                            .Item("TxnIDSubSlNo") = "1" '' Must Be Change when we incremented Voucher Details For CCMW
                            .Item("MnLdgrInsGrpID") = intInsGrpID
                            .Item("MnLdgrInsGrpSlNo") = 0
                            .Item("Ldgr") = "INT"
                        End With

                        ' The detail table is copied into the header dataset so both serialise
                        ' under one Ledger element appended to StrTmp.
                        Dim DetTable As New DataTable("DetailLdgr")
                        DetTable = DSDetCCMws.Tables(0).Copy
                        DSHdrCCMw.Tables.Add(DetTable)

                        Dim strTAmtCCMws As String

                        strTAmtCCMws = "<Ledger>" & objTdll.FnXMLInAttrFrmt(DSHdrCCMw) & "</Ledger>"
                        StrTmp = StrTmp & strTAmtCCMws
                    End If
                End If


                'Below code is added for Annual Bank Balance Charge (Transaction Level)
                'Created MuNu 'interest corretion with menu id DM4_ABB to generate GL entry for ABB 
                'Here fetching step generated GLentry and skipping contra across the BR.
                '23Apr2014
                If strMnuId = "HM4_ABB" And (DsBO.Tables(0).Rows(0).Item("OprID") = "20" Or DsBO.Tables(0).Rows(0).Item("OprID") = "46") Then
                    ' For HM4_ABB on operation 20 or 46, an ABB charge ledger entry is built in
                    ' the same shape. Its amount is computed from the BO transaction amount, and
                    ' its account comes from the first detail instead of the header.
                    Dim DSHdr_ABB As DataSet
                    Dim DSDet_ABB As DataSet
                    Dim ABB_TAmt As Double
                    Dim dblAmrtAmt_ABB As Double
                    Dim dblDivAmnt_ABB As Double
                    Dim dblNetAmt_ABB As Double
                    Dim dblAmt10_ABB As Double
                    Dim StrTAmt_ABB As String

                    DSHdr_ABB = New DataSet
                    DSDet_ABB = New DataSet
                    DSHdr_ABB.Tables.Add("Table")
                    DSHdr_ABB.Tables(0).TableName = "HeaderLdgr"
                    dtcolumn = DSHdr_ABB.Tables(0).Columns
                    With dtcolumn

                        .Add("BrID", System.Type.GetType("System.String"))
                        .Add("PrdID", System.Type.GetType("System.String"))
                        .Add("AcctID", System.Type.GetType("System.String"))
                        .Add("OprBrID", System.Type.GetType("System.String"))
                        .Add("TxnID", System.Type.GetType("System.String"))
                        .Add("FASTxnID", System.Type.GetType("System.String"))
                        .Add("GrdRecStatus", System.Type.GetType("System.String"))
                        .Add("InsGrpID", System.Type.GetType("System.Int32"))
                        .Add("JVNo", System.Type.GetType("System.String"))
                        .Add("OprType", System.Type.GetType("System.String"))
                        .Add("OprID", System.Type.GetType("System.String"))
                        .Add("TxnSrc", System.Type.GetType("System.String")) 'Added for Bill Discounting(BD)
                        .Add("BusnsDt", System.Type.GetType("System.String"))
                        .Add("CrtdDt", System.Type.GetType("System.String"))
                        .Add("CrtdBy", System.Type.GetType("System.String"))
                        .Add("CyFK", System.Type.GetType("System.String"))
                        .Add("LstApprvdBy", System.Type.GetType("System.String"))
                        .Add("LstApprvdDt", System.Type.GetType("System.String"))
                        .Add("Approve", System.Type.GetType("System.String"))
                        .Add("Reject", System.Type.GetType("System.String"))
                        .Add("SendToEdit", System.Type.GetType("System.String"))
                        .Add("MnLdgrInsGrpID", System.Type.GetType("System.Int32"))
                        .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.Int32"))
                        .Add("FrmIDH", System.Type.GetType("System.String"))
                        .Add("Ldgr", System.Type.GetType("System.String"))
                    End With

                    drRow = DSHdr_ABB.Tables("HeaderLdgr").NewRow
                    DSHdr_ABB.Tables("HeaderLdgr").Rows.Add(drRow)

                    With DSHdr_ABB.Tables("HeaderLdgr").Rows(0)
                        ' A BCSH first detail posts under the entry branch. Otherwise the opposite
                        ' ledger's branch is used, which needs DsOppML to be set.
                        If DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID") = "BCSH" Then
                            .Item("BrID") = strOprBrID
                        Else
                            .Item("BrID") = DsOppML.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        End If
                        .Item("PrdID") = "1281"
                        .Item("AcctID") = "1"
                        If DsML.Tables("DetailLdgr").Rows(0).Item("SetlmntID") = "BCSH" Then
                            .Item("OprBrID") = strOprBrID
                        Else
                            .Item("OprBrID") = DsOppML.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        End If

                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = intInsGrpID
                        .Item("InsGrpID") = intInsGrpID
                        .Item("GrdRecStatus") = "I"
                        .Item("JVNo") = strJVNo
                        .Item("OprID") = "1630"
                        .Item("TxnSrc") = "M" 'Added for Main Teller entry
                        .Item("OprType") = "Receipts"
                        .Item("BusnsDt") = strBusnDt
                        .Item("CrtdDt") = strLogDt
                        .Item("CrtdBy") = strUserID
                        .Item("CyFK") = strCyID
                        .Item("MnLdgrInsGrpID") = intInsGrpID
                        .Item("MnLdgrInsGrpSlNo") = 0
                        .Item("FrmIDH") = "N"
                        .Item("Ldgr") = "INT"

                    End With

                    Dim DtTable_ABB As DataSet
                    DtTable_ABB = New DataSet

                    DtTable_ABB.Tables.Add("DetailLdgr")

                    dtcolumn = DtTable_ABB.Tables("DetailLdgr").Columns
                    With dtcolumn
                        .Add("OptnType", System.Type.GetType("System.String"))
                        .Add("OptnTypeID", System.Type.GetType("System.String"))
                        .Add("OptnName", System.Type.GetType("System.String"))
                        .Add("OptnID", System.Type.GetType("System.String"))
                        .Add("TxnType", System.Type.GetType("System.String"))
                        .Add("TxnIDSubSlNo", System.Type.GetType("System.String"))
                        .Add("SetlmntID", System.Type.GetType("System.String"))
                        .Add("SetlmntOptnName", System.Type.GetType("System.String"))
                        .Add("Amount", System.Type.GetType("System.String"))
                        .Add("TxnID", System.Type.GetType("System.String"))
                        .Add("FASTxnID", System.Type.GetType("System.String"))
                        .Add("GrdRecStatus", System.Type.GetType("System.String"))
                        .Add("ContraOprtnID", System.Type.GetType("System.String"))
                        .Add("TxnBrID", System.Type.GetType("System.String"))
                        .Add("TxnPrdID", System.Type.GetType("System.String"))
                        .Add("TxnACNo", System.Type.GetType("System.String"))

                        .Add("TxnJVNo", System.Type.GetType("System.String"))
                        .Add("TxnChqNo", System.Type.GetType("System.String"))
                        .Add("TxnChqDt", System.Type.GetType("System.String"))
                        .Add("CBOChequeType", System.Type.GetType("System.String"))
                        .Add("TXTMICRNO", System.Type.GetType("System.String"))
                        .Add("TxnDraweeBnk", System.Type.GetType("System.String"))
                        .Add("TxnDraweeBrn", System.Type.GetType("System.String"))
                        .Add("TxnInFavourof", System.Type.GetType("System.String"))
                        .Add("ValueDt", System.Type.GetType("System.String"))
                        .Add("AvailDt", System.Type.GetType("System.String"))
                        .Add("Narration", System.Type.GetType("System.String"))
                        .Add("Realised", System.Type.GetType("System.String"))
                        .Add("RealisedDt", System.Type.GetType("System.String"))
                        .Add("HdrUnqID", System.Type.GetType("System.String"))
                        .Add("InsGrpSlNo", System.Type.GetType("System.Int32"))
                        .Add("MnLdgrInsGrpID", System.Type.GetType("System.Int32"))
                        .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.Int32"))
                        .Add("Ldgr", System.Type.GetType("System.String")) 'Added for Bill Discounting(BD)
                    End With

                    drDR = DtTable_ABB.Tables("DetailLdgr").NewRow
                    DtTable_ABB.Tables("DetailLdgr").Rows.Add(drDR)

                    With DtTable_ABB.Tables("DetailLdgr").Rows(0)
                        .Item("OptnType") = "ABB Charges"
                        .Item("OptnTypeID") = "197"
                        .Item("OptnName") = "To A/C Transfer"
                        .Item("OptnID") = "227.021"
                        .Item("TxnType") = "C"
                        .Item("SetlmntID") = "BTFR"
                        .Item("SetlmntOptnName") = "By A/C Transfer"
                        .Item("ContraOprtnID") = DsML.Tables("HeaderLdgr").Rows(0).Item("OprID")

                        'Calc the ABB Charges and the Transaction Amount
                        ABB_TAmt = DsBO.Tables(0).Rows(0).Item("TxnAmount")

                        'Calculate the ABB charges based on Ccy Seton

                        'IF TxnAmt > 20000 
                        If ABB_TAmt > "20000" Then
                            ' Above 20000 the charge is 0.5% of the excess, rounded to the nearest
                            ' multiple of 10. The tiny addend makes an exact half round up instead
                            ' of to even. For example, 50000 gives 30000 × 0.005 = 150, then 15,
                            ' then 150; 21000 gives 0.5, which rounds to 1, so the charge is 10.
                            dblAmrtAmt_ABB = ABB_TAmt - 20000
                            dblDivAmnt_ABB = (dblAmrtAmt_ABB * 0.005) / 10
                            dblNetAmt_ABB = Math.Round(dblDivAmnt_ABB + 0.00000000005, 0)
                            dblAmt10_ABB = dblNetAmt_ABB * 10

                            ' A result of zero is raised to the minimum of 10. For example, 20500
                            ' gives 0.25, which rounds to 0, so the charge becomes 10.
                            If dblAmt10_ABB = 0 Then
                                dblAmt10_ABB = "10"
                            End If

                            .Item("Amount") = CDbl(dblAmt10_ABB)
                        Else
                            ' At or below 20000, the precomputed ABB_Charges of the first BO row
                            ' is used as is.
                            .Item("Amount") = DsBO.Tables(0).Rows(0).Item("ABB_Charges")
                        End If

                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = intInsGrpID
                        .Item("TxnBrID") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnBrID")
                        .Item("TxnPrdID") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")
                        .Item("TxnACNo") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnACNo")

                        .Item("TxnJVNo") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnJVno")
                        .Item("TxnChqNo") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnChqNo")
                        .Item("TxnChqDt") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnChqDt")
                        .Item("TxnDraweeBnk") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnDraweeBrn")
                        .Item("TxnInFavourof") = DsML.Tables("DetailLdgr").Rows(0).Item("TxnInFavourof")
                        .Item("ValueDt") = DsML.Tables("DetailLdgr").Rows(0).Item("ValueDt")
                        .Item("AvailDt") = DsML.Tables("DetailLdgr").Rows(0).Item("AvailDt")
                        .Item("Narration") = DsML.Tables("DetailLdgr").Rows(0).Item("Narration")
                        .Item("HdrUnqID") = 1
                        intIGrpSlNo = intIGrpSlNo + 1
                        .Item("InsGrpSlNo") = intIGrpSlNo
                        .Item("GrdRecStatus") = "I"

                        .Item("Realised") = ""
                        .Item("RealisedDt") = ""
                        .Item("TxnIDSubSlNo") = "1"
                        .Item("MnLdgrInsGrpID") = intInsGrpID
                        .Item("MnLdgrInsGrpSlNo") = 0
                        .Item("Ldgr") = "INT"


                    End With
                    Dim DetTable_ABB As New DataTable("DetailLdgr")
                    DetTable_ABB = DtTable_ABB.Tables(0).Copy
                    DSHdr_ABB.Tables.Add(DetTable_ABB)

                    StrTAmt_ABB = "<Ledger>" & objTdll.FnXMLInAttrFrmt(DSHdr_ABB) & "</Ledger>"
                    StrTmp = StrTmp & StrTAmt_ABB

                End If
                'End of Code is added for Annual Bank Balance Charge (Transaction Level) 23Apr2014

                If StrTmp <> "" Then
                    ' All Ledger fragments for this header are posted together inside NewLdgrDS,
                    ' alongside a post template holding an empty HeaderLdgr. If StrTmp was emptied
                    ' by the steps above, nothing is posted and StrRet keeps its last status.
                    StrTmp = "<NewLdgrDS>" & StrTmp & "</NewLdgrDS>"
                    strPostLdgr = "<NewLdgrDS><Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger></NewLdgrDS>"
                    StrRet = FnSAM_sInstLdgrPost(strUnqID, StrTmp, strPostLdgr, AllowOverride)
                    If StrRet(0) = "0" Then
                        ' A posting failure message is appended to StrErrMsg as a BRExceptions
                        ' entry, with its text read from the resource for strLang, and is returned
                        ' as the message.
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, StrRet(1), "BRExceptions", objTdll.FNReadResource(StrRet(1), strLang, "MSG"), "")
                        StrRet(1) = StrErrMsg
                    End If
                End If
                ' Handle IBT mismatch
                If StrRet(0) = "-1" And IsIBT = "Y" And strIBTReg <> "" And strAppTag = "Y" Then
                    ' After a successful post, an approved IBT stores its registration XML. Its
                    ' status replaces StrRet and so gates the voucher insert.
                    StrRet = FnIBT_sRegister_INS(strUnqID, strIBTReg)
                End If

                If StrRet(0) = "-1" And strFASXML <> "" Then
                    ' The accumulated vouchers are wrapped in one NewDataSet and inserted under
                    ' the entry branch and header date. On success, FnSAM_sILFASTxnID_UPD writes
                    ' the voucher transaction id back against the group id.
                    strFASXML = "<NewDataSet>" & strFASXML & "</NewDataSet>"
                    StrRet = objFAS.FuncInsertVoucherEntry(strUnqID, strOprBrID, strBrDate, strFASXML, strCrtdBy, strLogDt, strFASTxnID)
                    If StrRet(0) = "0" Then
                        StrErrMsg = StrRet(1)
                    Else
                        StrRet = FnSAM_sILFASTxnID_UPD(strUnqID, strFASXML, intInsGrpID, strBrDate, strFASTxnID) '08nov2011
                    End If
                End If


            Next

            ' On success, the result holds the group id, IBT number, FAS transaction id and any
            ' messages. On failure, only the status and message are filled and element 2 is blank.
            If StrRet(0) = "-1" Then
                StrRtnILP(0) = "-1"
                StrRtnILP(1) = intInsGrpID
                StrRtnILP(2) = strIBTNo
                StrRtnILP(3) = strFASTxnID    'added to return strFASTxnID inturn strTxnID if strFASTxnID is null
                StrRtnILP(4) = StrErrMsg
            Else
                StrRtnILP(0) = StrRet(0)
                StrRtnILP(2) = ""
                StrRtnILP(1) = StrRet(1)
            End If

            Return StrRtnILP
        Catch
            ' The exception is rethrown unchanged, so the caller sees the original error. Postings
            ' already made in earlier passes stay in place.
            Throw
        Finally
            ' The header and detail dataset fields are released on every exit, including the early
            ' returns.
            DsHdr = Nothing
            DsDet = Nothing
        End Try

    End Function

End Class
