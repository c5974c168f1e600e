' Approves a stored instant-ledger entry and posts it. For each header row of the business-object
' (BO) XML it rebuilds the main-ledger header and detail datasets and stamps approval on them. It
' also raises on-transaction charges and interest postings, runs branch-rule validation, and, for
' inter-branch (IBT) cases, rewrites settlement options and group numbers. Each ledger slot built
' from the BO rows is approved through FnCallApprvLdgrDetl, and the opposite-ledger and FAS
' fragments it returns are joined to the main ones and posted in one FnSAM_sInstLdgrPost call,
' followed by IBT registration and FAS voucher insertion. Work flows through class fields shared
' across the partial class (DsBO, DsML, DsFas, strFASXML, intInsGrpID, intIGrpSlNo and others), so
' they are reset first and the steps must run in this order. Status arrays use "-1" for success
' and "0" for failure.
Imports WELNONOFRW

Partial Public Class clsInstLdgrPosting ''13 Aug 2012

    ''' <summary>
    ''' Parameters: strUnqID goes to every back-end call. strXml is re-read on each header pass for
    ''' its EVBRID branch. strMnLdgr is kept in strOldMnLdgr because strMnLdgr is replaced per row
    ''' by the category lookup. strPurp selects vault or cash account substitution, and RSAPP skips
    ''' the IBT approval rewrite. AllowOverride decides whether row versions are refreshed before
    ''' validation and is passed on to validation, approval and posting. IntCshInsGrpSlNo can only
    ''' raise the starting serial. Returns StrRtnILP, holding "-1" with group ID, IBT number and FAS
    ''' transaction ID, or the failing status and message.
    ''' </summary>
    Public Function FnApproveInstLdgrEntry(ByVal strUnqID As String, ByVal strXml As String, ByVal strMnLdgr As String, ByVal strPurp As String, ByVal AllowOverride As Boolean, Optional ByVal IntCshInsGrpSlNo As Integer = 0) As String()
        Try
            Dim StrPstArr(2) As String
            Dim IntBRSlNo As Integer
            Dim StrChrg As String
            Dim oBnkSysDT As New DataTable
            Dim DsBnkSys As New DataSet
            Dim OpenDS As New DataSet
            DsHdr = New DataSet
            DsDet = New DataSet
            Dim DsBObj As New DataSet
            Dim objGenSchm As New WELNONOGEN.clsWELNONOGEN
            Dim DsMLInst As New DataSet
            Dim oColXMlHdrDet() As Collection
            Dim strCrtdBy As String
            Dim StrPostgStat As String = ""
            Dim TRefTxnNo As String = ""
            Dim StrRetTxn As String = ""
            Dim AckStr As String = ""
            Dim StrIBTFTXN As String = ""
            Dim strInstLdgrPostSP As String = ""
            strOldMnLdgr = strMnLdgr
            strAPurp = strPurp
            DsHdr = New DataSet
            DsDet = New DataSet
            ' Class-level results and IBT counters are reset because they outlive a single call on
            ' the same instance. StrRet(0) starts at "0", so if the header loop never runs, or
            ' leaves early on a failure, the method reports failure rather than success.
            StrRet(0) = "0"
            ' strIBTNo stays "0" unless a helper assigns it, and it is returned as the third
            ' result element on success.
            strIBTNo = "0"
            intIGrpIBT = 0
            intInsGrpID = 0
            intInsGrpSlNo = 0
            strIBTReg = ""
            StrActOprBrID = "" ''22 Aug 2011
#Region "Intialisation"
            Dim intCnt As Integer
            Dim strApprFlg As String
            Dim IsCBS As String
            Dim intSNo As Integer
            Dim TVch() As String
            Dim StrGLHead As String
            Dim DrOH As DataRow
            Dim DRow As DataRow
            Dim FasTotalDr As Double
            Dim FasTotalCr As Double
            Dim ML As DataSet
            Dim OMLdgr As DataTable
            Dim AsgnVchNo As Integer
            Dim BrDate As String
            Dim intDLdgrRowIndx As Integer
            Dim intDetRows As Integer
            Dim intTRow As Integer
            Dim strArrTxn(10) As String
            Dim SDs As DataSet
            Dim TDs As DataSet
            Dim LdgrDS As DataSet
            Dim TotalDr As Double
            Dim TotalCr As Double
            Dim dtCrDiff As Double
            Dim dtDbtDiff As Double
            Dim RetValue As String
            Dim StrTempXml As String
            Dim strHdrXml As String
            Dim StrPrd As String
            Dim IBTDr As Double
            Dim IBTCr As Double
            Dim ODepBRID As String
            Dim ODepAcct As String
            Dim LoanDT As DataTable
            Dim OpenDT As DataTable
            Dim dtLdgrTab As DataTable
            Dim dtLdgr As DataTable
            Dim intGrpLn As Integer
            Dim objGrpDt As DataTable
            Dim intMsgrw As Integer
            Dim BalInstLoan As Double
            Dim catGrpMem As String
            Dim dtCatg As DataTable
            Dim dtAcctDt As DataTable
            Dim StrAcct() As String
            Dim strLdo As String
            Dim strOpAcct As String
            Dim strOpPrd As String
            Dim CAmount As Double
            Dim InitTot As Double
            Dim StrRVr As String
            Dim DsSh As DataSet
            Dim UpdSp As String
            Dim UpdVal As String
            Dim StrLnBr As String
            Dim strOtherFasXML As String
            Dim intFASRws As Integer
            Dim intDelRow As Integer
            Dim StrLTxnId As String
            Dim StrUpd As String
            Dim OBDs As DataSet
            Dim IntSlNo As Integer
            Dim CnvDSOB As DataSet
            Dim OSavApplAcct As String
            Dim StrAppStat As String
            Dim objFASSel As DataSet
            Dim str As String
            Dim StrHDRLdgr As String
            Dim StrOppHDR As String
            Dim StrOppTxn As String
            Dim FasIns As DataSet
            Dim punctuationSet() As Char
            Dim CCAcc As String
            Dim DtFASIns As DataTable
            Dim StrFirstDis As String
            Dim StrLstDis As String
            Dim dtDiff As Double
            Dim interval As Object
            Dim InCmpDS As DataSet
            Dim FrmIDH As Boolean
            Dim strFSM As String
            Dim CBSDS As DataSet
            Dim strHldr As String
            Dim TStrFas As String
            Dim TRstFas As String
            Dim OPP_BBSOK As Boolean
            Dim DsBBSOK As DataSet
            Dim TOBrID As String
            Dim StrTTMP As String
            Dim IsFSDT As Boolean
            Dim OBsSldr As String
            Dim IsIBTT As Boolean
            Dim TDSheduleCo As String
            Dim ILeg As Integer
            Dim strPrdCat As String
#End Region
#Region "Main"
#Region " Assign Parameters "

#Region " Set Posting Level "

            ' Must run first: strBOXml is read right after this call and is not assigned anywhere
            ' else in this method.
            FnAsgnXMLToStrVar(strUnqID, strXml, strMnLdgr, "")

            ' dsHdrDet is parsed from the BO XML and then handed to FnGenHdrDetails; the header
            ' loop below walks the rows of its first table, one pass per header.
            dsHdrDet = objTdll.FnXMLToDS(strBOXml, "") 'change 25 Oct
            ' DsBO is re-parsed only when BO XML is present, yet the loops below read
            ' DsBO.Tables(0) without a check, so non-empty BO XML is expected here.
            If strBOXml <> "" Then
                DsBO = objTdll.FnXMLToDS(strBOXml, "")
                ' The starting serial is the InsGrpSlNo of the last BO row, raised to
                ' IntCshInsGrpSlNo when that is larger, and intIGrpSlNo starts at twice that
                ' value. Example: last row 3 and cash serial 5 give intBCInsGrpSlNo 5 and
                ' intIGrpSlNo 10. Each later charge, interest or synthetic row adds 1 before use.
                intBCInsGrpSlNo = DsBO.Tables(0).Rows(DsBO.Tables(0).Rows.Count - 1)("InsGrpSlNo")
                If IntCshInsGrpSlNo > intBCInsGrpSlNo Then
                    intBCInsGrpSlNo = IntCshInsGrpSlNo
                End If
                intIGrpSlNo = (intBCInsGrpSlNo * 2)
            End If
#End Region
            ' intInsGrpID was zeroed above, so a non-zero value in the test below can come only
            ' from FnAsgnXMLToStrVar or FnGenHdrDetails.
            FnGenHdrDetails(dsHdrDet, strBOXml, strHdrFlds, strOprBrID, strBusnDt, strLogDt, strUserID, strMnLdgr)

            ' When no group is set, a new instant group number is drawn from the IGRP sequence for
            ' the operating branch. When a group already exists but the acting branch in
            ' StrActOprBrID differs from the operating branch, a second IGRP number is drawn into
            ' intIGrpIBT, which is later stamped on the IBT side of the entry.
            If intInsGrpID = 0 Then
                intInsGrpID = FnSetAutoNum(strUnqID, "IGRP", strOprBrID)
            ElseIf (StrActOprBrID <> "") And (StrActOprBrID <> strOprBrID) Then
                intIGrpIBT = FnSetAutoNum(strUnqID, "IGRP", strOprBrID)
            End If
            strAppTag = "Y"
            '4 oct 2011
            If (strAutoCr <> "N" And IsExists <> "Y" Or strAutoCr = "N" And IsExists = "Y") Then
                ' VB binds And tighter than Or, so the condition is true exactly when strAutoCr =
                ' "N" agrees with IsExists = "Y". AutoCr Y with IsExists N, or N with Y, uses the
                ' group number as the FAS transaction ID. Y with Y, or N with N, leaves it empty.
                ' The same test returns in the branch switch and the IBT classification below.
                strFASTxnID = intInsGrpID
            Else
                strFASTxnID = "" ''04 Jan 2012
            End If

#End Region
#End Region

#Region "Header Initilisation/ Pre-Posting "
            Dim i As Integer
            ' One pass per header row. strOprBrID, strMnLdgr, StrActOprBrID and strOppBrID restart
            ' at the top of each pass. intInsGrpID, intIGrpSlNo and intBCInsGrpSlNo carry over, so
            ' all headers share one group number and one running serial. Posting happens inside
            ' each pass, so an early return on a later header leaves earlier headers already
            ' posted.
            For intHdrRws = 0 To dsHdrDet.Tables(0).Rows.Count - 1

                ' The request XML is re-parsed each pass to read EVBRID afresh, because strOprBrID
                ' may have been switched to the previous row's branch.
                objXMLMsg.FuncGetXMLString(strXml, oColXMlHdrDet, DsMLInst, StrErrMsg, "")
                StrActOprBrID = "" ''22 Aug 2011

                strOprBrID = objGenSchm.FnRtnEntColValue(oColXMlHdrDet, "EVBRID")
                strOppBrID = ""
                strTxnID = dsHdrDet.Tables(0).Rows(intHdrRws)("TxnID")
                intHdrUnqID = dsHdrDet.Tables(0).Rows(intHdrRws)("HdrUnqID")
                strCyID = dsHdrDet.Tables(0).Rows(intHdrRws)("CyFk")

                ' The settlement ID is the Option of the first BO row belonging to this header. If
                ' no row matches, strSetlmntID keeps its value from the previous pass.
                For i = 0 To DsBO.Tables(0).Rows.Count - 1
                    If DsBO.Tables(0).Rows(i)("HdrUnqID") = intHdrUnqID Then
                        strSetlmntID = DsBO.Tables(0).Rows(i)("Option")

                        Exit For
                    End If
                Next
                ' When the event branch differs from the row's branch, the event branch is
                ' remembered as the acting branch. Outside the cash ledger, and only under the
                ' AutoCr/IDH test, the operating branch then switches to the row's branch so the
                ' ledger is read and posted there. StrActOprBrID drives the IBT renumbering later.
                If strOprBrID <> dsHdrDet.Tables(0).Rows(intHdrRws)("BrID") Then
                    StrActOprBrID = strOprBrID
                    If strMnLdgr <> "CSH" And (strAutoCr <> "N" And IsExists <> "Y" Or strAutoCr = "N" And IsExists = "Y") Then ''05 Jan
                        strOprBrID = dsHdrDet.Tables(0).Rows(intHdrRws)("BrID") ''22 Aug 2011
                    End If
                End If
                strPrdID = dsHdrDet.Tables(0).Rows(intHdrRws)("PrdID")

                ' Both ledger codes restart from the caller's ledger. The category lookup is
                ' skipped for SUN, and for cash rows settled by TCSH or BCSH. A "-1" reply
                ' replaces strMnLdgr with element 2, and comparing strMnLdgr with strActMnLdgr
                ' later tells whether that happened.
                strActMnLdgr = strOldMnLdgr
                strMnLdgr = strOldMnLdgr
                If (strOldMnLdgr <> "CSH" And strOldMnLdgr <> "SUN") Or (strOldMnLdgr = "CSH" And strSetlmntID <> "TCSH" And strSetlmntID <> "BCSH") Then
                    strActLdgr = FnSAM_sGetPrdCatgy(strUnqID, strPrdID)
                    If strActLdgr(0) = "-1" Then strMnLdgr = strActLdgr(2)
                End If

                ' strOprID restarts from strOldOprID each pass because it is overwritten from the
                ' loaded header just below.
                strOprID = strOldOprID

                ' Loads the stored entry for this transaction on the operating branch. StrHdrXML,
                ' strDetXML and strFASXML are read after the call, and any of them may come back
                ' empty.
                FnGetLdgrXml(strTxnID, strLedgr, StrHdrXML, strDetXML, strFASXML, intHdrRws, dsHdrDet, strUnqID, strOprBrID, strBusnDt, strMnLdgr) ''22 Aug 2011
                If StrHdrXML <> "" Then
                    DsHdr = objTdll.FnXMLToDS(StrHdrXML, "") 'change 25 Oct
                    ' The stored header supplies the operation, branch, business date and creator
                    ' used later for vouchers and the FAS header. Only row 0 is read, so the
                    ' header XML is expected to carry a single row.
                    strOprID = DsHdr.Tables(0).Rows(0)("OprID")
                    strBrID = DsHdr.Tables(0).Rows(0)("OprBrID")
                    strBrDate = DsHdr.Tables(0).Rows(0)("BusnsDt")
                    strCrtdBy = DsHdr.Tables(0).Rows(0)("CrtdBy")
                    ' HdrUnqID is blanked and FrmIDH takes the current IsExists flag before DsHdr
                    ' is copied into DsML. CshrID is copied from the first BO row when the BO
                    ' carries that column.
                    FnAssignToDS(DsHdr, "HdrUnqID", "", 0, "N")

                    FnAssignToDS(DsHdr, "FrmIDH", IsExists, 1, "N")
                    If DsBO.Tables(0).Columns.Contains("CshrID") Then ''06 Jan
                        FnAssignToDS(DsHdr, "CshrID", DsBO.Tables(0).Rows(0)("CshrID"), 0, "N")
                    End If
                End If
                ' For a cash-exchange operation no FAS voucher is built from the main ledger, so
                ' its FAS XML is dropped and strIsCshEx marks the case.
                If FnSAM_sGetCshExBOID(strUnqID, strOprID) = "Y" Then
                    strIsCshEx = "Y"
                    ''1 Feb 2013
                    strFASXML = ""
                End If


                ' Wrapping the fragment in a NewDS root lets it parse as one dataset. Each later
                ' rebuild extracts the inner content again with GetTagValue on NewDS, so strFASXML
                ' stays an unwrapped fragment ready for concatenation.
                If strFASXML <> "" Then
                    ''19 Feb 2012
                    strTFas = "<NewDS>" & strFASXML & "</NewDS>"
                    DsFas = objTdll.FnXMLToDS(strTFas, "")
                Else
                    ' With no FAS XML, DsFas is an empty dataset, which is why the guarded edits
                    ' below test Tables.Count and Rows.Count first.
                    DsFas = New DataSet
                End If

                ' Detail XML fills DsDet. For the cash ledger, FnMnLdgrXml receives both header
                ' and detail datasets before the main product is read.
                If strDetXML <> "" Then
                    DsDet = objTdll.FnXMLToDS(strDetXML, "") 'change 25 Oct

                    If strMnLdgr = "CSH" Then
                        FnMnLdgrXml(DsHdr, DsDet)
                    End If
                    ' strMnPrdID is the product passed to FnGetLdgr and to the IDH account lookup
                    ' below.
                    strMnPrdID = DsHdr.Tables(0).Rows(0)("PrdID")

                End If
                ' Per-header work arrays, slots 0 to 10, indexed by the ledger index from
                ' FnGetLdgr. TxnDS collects rows per ledger, LDgr holds the copy handed to
                ' conversion, and TDsDet is filled by FnConvertDS. The posting loop starts at slot
                ' 1, so slot 0 is never posted.
                Dim TxnDS(10) As DataSet
                Dim LDgr(10) As DataSet
                Dim TDsDet(10) As DataSet
                ' DsML is an independent copy of the header. Edits for approval, IBT and account
                ' substitution therefore leave DsHdr untouched, and it is still read for OprID and
                ' InsGrpID later.
                DsML = DsHdr.Copy


                ' When the entry is fetched from the IDH, the main-ledger instance detail for this
                ' group supplies the account (element 2) and product (element 1). Both the ledger
                ' header and the first FAS row take these values, and the FAS fragment is rebuilt.
                If strIDHFetch = "Y" Then
                    StrPstArr = FnSAM_sMnInstLdgrDet_SEL(strUnqID, strOprBrID, intInsGrpID, strBusnDt, strMnLdgr, 0) ''22 Aug 2011
                    If StrPstArr(0) = "-1" Then
                        DsML.Tables(0).Rows(0)("AcctID") = StrPstArr(2)
                        DsML.Tables(0).Rows(0)("PrdID") = StrPstArr(1) ''06 Oct 2011
                        If DsFas.Tables.Count <> 0 Then
                            If DsFas.Tables(0).Rows.Count <> 0 Then
                                DsFas.Tables(0).Rows(0)("AcctID") = StrPstArr(2)
                                DsFas.Tables(0).Rows(0)("PrdID") = StrPstArr(1)
                                strFASXML = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                            End If
                        End If

                    End If
                End If
                ' Vault and cash purposes on the cash ledger swap in the branch's vault or cashier
                ' account. Any other purpose gets a fresh three-element array whose first element
                ' is not "-1", so the substitution below is skipped.
                If UCase(strPurp) = "VAULT" And UCase(strMnLdgr) = "CSH" Then
                    StrCshDet = FnCSH_sSelVaultAcctDetl(strUnqID, strOprBrID, strCyID) ''22 Aug 2011
                ElseIf UCase(strPurp) = "CSH" And UCase(strMnLdgr) = "CSH" Then
                    StrCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, dsHdrDet.Tables(0).Rows(intHdrRws)("CshrID"), strCyID) ''22 Aug 2011
                Else
                    ReDim StrCshDet(2)
                End If
                ' On a "-1" reply the ledger header moves to the operating branch with the
                ' returned account and product, and the FAS rows receive the same branch, account
                ' and product through FnAssignToDS.
                If StrCshDet(0) = "-1" Then
                    DsML.Tables(0).Rows(0)("BrID") = strOprBrID ''04 Nov 2011
                    DsML.Tables(0).Rows(0)("AcctID") = StrCshDet(1)
                    DsML.Tables(0).Rows(0)("PrdID") = StrCshDet(2)
                    If DsFas.Tables.Count <> 0 Then
                        If DsFas.Tables(0).Rows.Count <> 0 Then
                            FnAssignToDS(DsFas, "AcctBrID", strOprBrID, 1, "N") ''22 Aug 2011
                            FnAssignToDS(DsFas, "AcctID", StrCshDet(1), 1, "N") ''22 Aug 2011
                            FnAssignToDS(DsFas, "PrdID", StrCshDet(2), 1, "N") ''22 Aug 2011

                        End If
                    End If
                End If

                ' Later code addresses tables by the names HeaderLdgr and DetailLdgr, and the
                ' serialised ledger XML carries these names, so the rename must come before any
                ' lookup by name.
                DsML.Tables(0).TableName = "HeaderLdgr"

                ' Approval is stamped on the copy with the approving user and log time. The IBT
                ' path below can withdraw these values again.
                FnAssignToDS(DsML, "Approve", "Y", 1, "N") '3Nov11
                FnAssignToDS(DsML, "LstApprvdBy", strUserID, 1, "N")
                FnAssignToDS(DsML, "LstApprvdDt", strLogDt, 1, "N")

                'passing ML details to DL
                OMLdgr = New DataTable
                ' The detail rows are copied into their own table so they can be renumbered and
                ' edited before being attached to DsML as DetailLdgr.
                OMLdgr = DsDet.Tables(0).Copy
                OMLdgr.TableName = "DetailLdgr"

                ' From here on IsExists holds this header row's IsIDH. The branch switch earlier
                ' in the pass ran before this assignment and used the value that was current then.
                IsExists = dsHdrDet.Tables(0).Rows(intHdrRws)("IsIDH")

                ' Each detail row gets a sub-serial from 1 upward in table order, so two rows
                ' become 1 and 2 whatever they held before.
                For intDetRows = 0 To OMLdgr.Rows.Count - 1

                    OMLdgr.Rows(intDetRows)("TxnIDSubSlNo") = intDetRows + 1
                    ' This applies only when the category lookup kept the caller's ledger.
                    ' FnGetLdgr maps the row's settlement and product to a ledger index, and for
                    ' index 5 the row's product and account are replaced with the IDH account
                    ' found for the main product.
                    If strMnLdgr = strActMnLdgr Then

                        ' strPrdID takes each row's TxnPrdID, so after this loop it no longer
                        ' holds the header product.
                        strPrdID = OMLdgr.Rows(intDetRows)("TxnPrdID")
                        intL = FnGetLdgr(intSNo, strUnqID, OMLdgr.Rows(intDetRows)("SetlmntID"), strPrdID, strOprID, intMnLdgr, strMnPrdID)
                        If intL = 5 And strMnLdgr = strActMnLdgr Then
                            If intL = 5 Then
                                StrPstArr = FnSAM_sSelIDHAcctDet(strUnqID, intSNo, strMnPrdID)
                            Else
                                StrPstArr = FnSAM_sSelIDHAcctDet(strUnqID, intSNo, strPrdID)
                            End If
                            If StrPstArr(0) = "-1" Then
                                OMLdgr.Rows(intDetRows)("TxnPrdID") = StrPstArr(1)
                                OMLdgr.Rows(intDetRows)("TxnACNo") = StrPstArr(2)
                            End If
                        End If

                    End If
                    ' For the vault ledger each detail row is pointed at the cashier's cash
                    ' account and its direction is reversed. A credit row becomes a debit; a
                    ' debit, or any other type, becomes a credit.
                    If strOldMnLdgr = "VAULT" Then
                        StrCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, dsHdrDet.Tables(0).Rows(intHdrRws)("CshrID"), strCyID)

                        If StrCshDet(0) = "-1" Then
                            OMLdgr.Rows(intDetRows)("TxnACNo") = StrCshDet(1)
                            OMLdgr.Rows(intDetRows)("TxnPrdID") = StrCshDet(2)
                            If OMLdgr.Rows(intDetRows)("TxnType") = "C" Then
                                OMLdgr.Rows(intDetRows)("TxnType") = "D"
                            Else
                                OMLdgr.Rows(intDetRows)("TxnType") = "C"
                            End If

                        End If
                    End If
                    ' Realisation is cleared in every case except AutoCr N with an entry not from
                    ' the IDH.
                    If (strAutoCr = "N" And IsExists = "Y" Or strAutoCr <> "N") Then '05 Jan
                        OMLdgr.Rows(intDetRows)("Realised") = ""
                        OMLdgr.Rows(intDetRows)("RealisedDt") = ""
                    End If

                Next

                ' The vault case also reverses the first FAS row so the voucher matches the
                ' flipped ledger rows. Example: a debit with DrAmt 500 becomes a credit with CrAmt
                ' 500 and DrAmt 0. A row of any other type becomes a debit carrying its former
                ' credit amount.
                If strOldMnLdgr = "VAULT" Then
                    If Not DsFas.Tables.Count = 0 Then
                        If Not DsFas.Tables(0).Rows.Count = 0 Then
                            If DsFas.Tables(0).Rows(0)("TxnType") = "D" Then
                                DsFas.Tables(0).Rows(0)("TxnType") = "C"
                                DsFas.Tables(0).Rows(0)("CrAmt") = DsFas.Tables(0).Rows(0)("DrAmt")
                                DsFas.Tables(0).Rows(0)("DrAmt") = 0
                            Else
                                DsFas.Tables(0).Rows(0)("TxnType") = "D"
                                DsFas.Tables(0).Rows(0)("DrAmt") = DsFas.Tables(0).Rows(0)("CrAmt")
                                DsFas.Tables(0).Rows(0)("CrAmt") = 0
                            End If
                        End If
                    End If
                End If
                ' The FAS fragment is rebuilt only if one existed, so that it picks up the edits
                ' made to DsFas above.
                If strFASXML <> "" Then
                    strFASXML = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                End If

                ' With DetailLdgr attached, one serialisation yields header and detail together,
                ' wrapped in a Ledger element for the charge and validation calls.
                DsML.Tables.Add(OMLdgr)

                strHdrXml = FnXMLInAttrFrmt(DsML)

                strHdrXml = "<Ledger>" & strHdrXml & "</Ledger>"

                ' strAppTag was set to Y before the loop, so charges and interest are raised for
                ' the CUS, DEP, INT, LON and CSH ledgers. The transaction amount comes from the
                ' header row's RepayAmt when that column exists. Otherwise it comes from the BO
                ' row with the same index as the header row, which assumes BO rows line up with
                ' header rows.
                If strAppTag = "Y" And ((strMnLdgr = "CUS") Or (strMnLdgr = "DEP") Or (strMnLdgr = "INT") Or (strMnLdgr = "LON") Or (strMnLdgr = "CSH")) Then
                    If dsHdrDet.Tables(0).Columns.Contains("RepayAmt") Then
                        strOnTxnAmt = dsHdrDet.Tables(0).Rows(intHdrRws)("RepayAmt")
                    Else
                        strOnTxnAmt = DsBO.Tables(0).Rows(intHdrRws)("TxnAmount") ''16 Nov
                    End If



                    ' The charge template is reset first. strUserID is then overwritten with the
                    ' entry's creator, or for HM18 with the first BO row's account. That value is
                    ' what the charge, interest, validation and synthetic-row code below receive,
                    ' and it carries into later passes.
                    ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                    strUserID = DsML.Tables("HeaderLdgr").Rows(0)("CrtdBy")
                    If strMnuId = "HM18" Then
                        strUserID = DsBO.Tables(0).Rows(0)("TxnACNo")
                    End If
                    '14_Jul_14
                    If (strMnLdgr = "CSH") Then
                        ' For the cash ledger, charges are looked up against the header row's own
                        ' branch, product and account, because DsML's header may have been
                        ' switched to the vault or cashier account above. Other ledgers use DsML's
                        ' header.
                        StrChrg = objBnkSys.Fn_SAM_sGetChrgs(strUnqID, strMnuId, DsML.Tables("HeaderLdgr").Rows(0)("OprID"), DsML.Tables("DetailLdgr").Rows(0)("SetlmntID"), dsHdrDet.Tables(0).Rows(intHdrRws)("BrID"), dsHdrDet.Tables(0).Rows(intHdrRws)("PrdID"), dsHdrDet.Tables(0).Rows(intHdrRws)("AcctID"), strBusnDt)
                    Else
                        StrChrg = objBnkSys.Fn_SAM_sGetChrgs(strUnqID, strMnuId, DsML.Tables("HeaderLdgr").Rows(0)("OprID"), DsML.Tables("DetailLdgr").Rows(0)("SetlmntID"), DsML.Tables("HeaderLdgr").Rows(0)("BrID"), DsML.Tables("HeaderLdgr").Rows(0)("PrdID"), DsML.Tables("HeaderLdgr").Rows(0)("AcctID"), strBusnDt)
                    End If

                    ' Only a first reply row flagged IsAdjChrg Y leads to a demand charge.
                    DsBObj = objTdll.FnXMLToDS(StrChrg, "")

                    If DsBObj.Tables.Count > 0 Then
                        If DsBObj.Tables(0).Rows.Count > 0 Then
                            If DsBObj.Tables(0).Rows(0)("IsAdjChrg") = "Y" Then
                                ' One ITEMDET row is filled with the account, currency, amount and
                                ' charge ID and then serialised. The template's first table is
                                ' emptied afterwards so the next header pass starts clean.
                                DRow = DsChrgXMlDS.Tables("ITEMDET").NewRow
                                DsChrgXMlDS.Tables("ITEMDET").Rows.Add(DRow)
                                If strMnLdgr = "CSH" Then
                                    DsChrgXMlDS.Tables("ITEMDET").Rows(0)("BrID") = dsHdrDet.Tables(0).Rows(intHdrRws)("BrID")
                                    DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdID") = dsHdrDet.Tables(0).Rows(intHdrRws)("PrdID")
                                    DsChrgXMlDS.Tables("ITEMDET").Rows(0)("AcctID") = dsHdrDet.Tables(0).Rows(intHdrRws)("AcctID")
                                Else
                                    DsChrgXMlDS.Tables("ITEMDET").Rows(0)("BrID") = DsML.Tables("HeaderLdgr").Rows(0)("BrID")
                                    DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdID") = DsML.Tables("HeaderLdgr").Rows(0)("PrdID")
                                    DsChrgXMlDS.Tables("ITEMDET").Rows(0)("AcctID") = DsML.Tables("HeaderLdgr").Rows(0)("AcctID")
                                End If
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("CyID") = DsML.Tables("HeaderLdgr").Rows(0)("CyFK")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("TxnAmount") = DsBObj.Tables(0).Rows(0)("Amt")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdChrgID") = DsBObj.Tables(0).Rows(0)("PrdChrgID") ''06 Jan 2012
                                StrTempXml = objTdll.FnDSToXML(DsChrgXMlDS)

                                DsChrgXMlDS.Tables(0).Rows.Clear()
                                ''20 Sept 2011
                                If strMnLdgr = "CSH" Then
                                    StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(strUnqID, dsHdrDet.Tables(0).Rows(intHdrRws)("BrID"), dsHdrDet.Tables(0).Rows(intHdrRws)("PrdID"), dsHdrDet.Tables(0).Rows(intHdrRws)("AcctID"), StrTempXml, DsML.Tables("HeaderLdgr").Rows(0)("BusnsDt"), strUserID, 0, 0, 0, 0, DsBObj.Tables(0).Rows(0)("PrdChrgID"), strBOXml) '29 Jul 2013
                                Else
                                    StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(strUnqID, DsML.Tables("HeaderLdgr").Rows(0)("BrID"), DsML.Tables("HeaderLdgr").Rows(0)("PrdID"), DsML.Tables("HeaderLdgr").Rows(0)("AcctID"), StrTempXml, DsML.Tables("HeaderLdgr").Rows(0)("BusnsDt"), strUserID, 0, 0, 0, 0, DsBObj.Tables(0).Rows(0)("PrdChrgID"), strBOXml) '29 Jul 2013
                                End If
                                ' A "0" reply from the demand-charge insert copies its status and
                                ' message into StrRet, and Exit For leaves the header loop. The
                                ' remaining headers are skipped and the method returns that
                                ' failure at the end instead of posting.
                                If StrLclRet(0) = "0" Then
                                    strHdrXml = "" : StrRet(0) = StrLclRet(0) : StrRet(1) = StrLclRet(1)
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                    ' The serial is advanced once before the interest call, which receives it, and
                    ' once after. From 10, the call gets 11 and the next user sees 12.
                    intIGrpSlNo = intIGrpSlNo + 1
                    If strMnLdgr = "CSH" Then
                        ' The interest purpose call uses the same account choice as the charge
                        ' lookup, the first detail row's value date and the transaction amount
                        ' found above.
                        StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(strUnqID, DsML.Tables("HeaderLdgr").Rows(0)("OprType"), dsHdrDet.Tables(0).Rows(intHdrRws)("BrID"), dsHdrDet.Tables(0).Rows(intHdrRws)("PrdID"), dsHdrDet.Tables(0).Rows(intHdrRws)("AcctID"), strBusnDt, DsML.Tables("DetailLdgr").Rows(0)("ValueDt"), strUserID, strOnTxnAmt, strLang, intInsGrpID, intIGrpSlNo) ''16 Nov
                    Else
                        StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(strUnqID, DsML.Tables("HeaderLdgr").Rows(0)("OprType"), DsML.Tables("HeaderLdgr").Rows(0)("BrID"), DsML.Tables("HeaderLdgr").Rows(0)("PrdID"), DsML.Tables("HeaderLdgr").Rows(0)("AcctID"), strBusnDt, DsML.Tables("DetailLdgr").Rows(0)("ValueDt"), strUserID, strOnTxnAmt, strLang, intInsGrpID, intIGrpSlNo)
                    End If
                    ' A failure here also leaves the header loop with the failure recorded in
                    ' StrRet.
                    If StrLclRet(0) = "0" Then
                        strHdrXml = "" : StrRet(0) = StrLclRet(0) : StrRet(1) = StrLclRet(1)
                        Exit For
                    End If

                    intIGrpSlNo = intIGrpSlNo + 1
                    '2 Nov 2012
                    If StrLclRet(1) <> "" Then
                        ' A non-empty element 1 holds interest postings produced by the call. They
                        ' are posted at once as a separate instant-ledger entry with source SEI,
                        ' with their own FAS header carrying branch, business date, creator, log
                        ' time and the current group number.
                        Dim DSFRMINT As DataSet
                        Dim DSINTFA As DataSet
                        Dim DSILP As DataSet
                        Dim StrIntLdgr As String
                        Dim StrIntFAS As String
                        Dim StrIntFASAdd As String

                        DSFRMINT = New DataSet
                        DSINTFA = New DataSet
                        DSILP = New DataSet

                        ' intInsGrpID is saved here and restored after a successful insert, so the
                        ' rest of this header uses the group number from before the interest
                        ' posting.
                        intBCInsGrpID = intInsGrpID
                        DSFRMINT = objTdll.FnXMLToDS(StrLclRet(1), "")
                        ' RVersion is blanked before the copies are taken, so both generated XMLs
                        ' carry an empty version. Separate copies go to the ledger and FAS
                        ' builders.
                        FnAssignToDS(DSFRMINT, "RVersion", "", 0, "N") ''23 Aug 2013
                        DSINTFA = DSFRMINT.Copy
                        DSILP = DSFRMINT.Copy
                        StrIntLdgr = FnSetLdgrPost(DSFRMINT)
                        StrIntFAS = FnSetFASPost(DSINTFA)
                        ''25 Sept 2012
                        StrIntFASAdd = "<NewDataSet>"
                        StrIntFASAdd = StrIntFASAdd & "<BrID>" & strBrID & "</BrID>"
                        StrIntFASAdd = StrIntFASAdd & "<BusnDt>" & strBusnDt & "</BusnDt>"
                        StrIntFASAdd = StrIntFASAdd & "<CrtdBy>" & strCrtdBy & "</CrtdBy>"
                        StrIntFASAdd = StrIntFASAdd & "<CrtdDt>" & strLogDt & "</CrtdDt>"
                        StrIntFASAdd = StrIntFASAdd & "<FASTxnID>" & intInsGrpID & "</FASTxnID>"
                        StrIntFASAdd = StrIntFASAdd & "</NewDataSet>"

                        ' Nothing is inserted when the ledger builder yields empty XML. A failed
                        ' insert ends the header loop with its message.
                        If StrIntLdgr <> "" Then
                            StrRtnsILP = FnInsertInstLdgrEntry(strUnqID, StrIntLdgr, "", StrIntFAS, StrIntFASAdd, "SEI", strLang, StrErrMsg, True, "", Nothing)
                            If StrRtnsILP(0) = "0" Then
                                strHdrXml = "" : StrRet(0) = StrRtnsILP(0) : StrRet(1) = StrRtnsILP(1)
                                Exit For
                            Else
                                intInsGrpID = intBCInsGrpID
                            End If
                        End If

                    End If

                End If

                '13-Jul-14
                If AllowOverride = False Then
                    ' Without override, current row versions are fetched and copied onto header
                    ' rows that match on TxnID, branch, product and account, and the header is
                    ' re-serialised so validation and posting see the fresh versions. A "0" reply
                    ' skips the copy but still rebuilds the XML.
                    StrLclRet = objBnkSys.FnSAM_sGetAcctRVER(strUnqID, strHdrXml, "") '25 Oct

                    If StrLclRet(0) <> "0" Then '16 Nov 2011
                        DsSh = New DataSet
                        DsSh = objTdll.FnXMLToDS(StrLclRet(1), "")
                        For IntSlNo = 0 To DsML.Tables("HeaderLdgr").Rows.Count - 1
                            For intFASRws = 0 To DsSh.Tables(0).Rows.Count - 1
                                If DsML.Tables("HeaderLdgr").Rows(IntSlNo)("TxnID") = DsSh.Tables(0).Rows(intFASRws)("TxnID") And DsML.Tables("HeaderLdgr").Rows(IntSlNo)("BrID") = DsSh.Tables(0).Rows(intFASRws)("BrID") And DsML.Tables("HeaderLdgr").Rows(IntSlNo)("PrdID") = DsSh.Tables(0).Rows(intFASRws)("PrdID") And DsML.Tables("HeaderLdgr").Rows(IntSlNo)("AcctID") = DsSh.Tables(0).Rows(intFASRws)("AcctID") Then
                                    DsML.Tables("HeaderLdgr").Rows(IntSlNo)("RVersion") = DsSh.Tables(0).Rows(intFASRws)("RVersion")
                                End If
                            Next
                        Next

                    End If
                    strHdrXml = objTdll.FnXMLInAttrFrmt(DsML)

                    ' strBrXml is what branch-rule validation checks. Here strAppXml sits inside
                    ' the Ledger element. Under override, strHdrXml already carries its Ledger
                    ' wrapper, so strAppXml follows it instead.
                    strBrXml = "<NewLdgrDS>" & "<Ledger>" & strHdrXml & strAppXml & "</Ledger>" & "</NewLdgrDS>"
                    strHdrXml = "<Ledger>" & strHdrXml & "</Ledger>"
                Else
                    strBrXml = "<NewLdgrDS>" & strHdrXml & strAppXml & "</NewLdgrDS>"
                End If

                ' Branch validation runs per header. A "0" reply returns at once, skipping later
                ' headers and all further posting. The Finally block still runs and clears DsHdr
                ' and DsDet.
                StrLclRet = objBRVld.FnBrValidation(strOprID, strBrXml, StrOprTag, strUnqID, strLang, AllowOverride, strSchemaCaptn, strLogDt, strUserID, "BO", strOprBrID) '13-Jul-14
                If StrLclRet(0) = "0" Then
                    strHdrXml = "" : StrRet(0) = StrLclRet(0) : StrRet(1) = StrLclRet(1)
                    StrRtnILP(0) = StrRet(0)
                    StrRtnILP(1) = StrRet(1)
                    Return StrRtnILP
                End If
                ' The opposite branch is the first detail row's transaction branch.
                strOppBrID = DsML.Tables("DetailLdgr").Rows(0)("TxnBrID")

                ' Classification, both cases only under the AutoCr/IDH test. The entry is IBT with
                ' strMnOrg N when the operating branch differs from the ledger header's branch. It
                ' is IBT with strMnOrg Y when the header branch matches but the opposite branch
                ' differs. Example: operating 10, header 10, opposite 20 gives IBT with MnOrg Y.
                IsIBT = "N"
                If strOprBrID <> DsML.Tables("HeaderLdgr").Rows(0)("BrID") And (strAutoCr <> "N" And IsExists <> "Y" Or strAutoCr = "N" And IsExists = "Y") Then 'change 25 Oct
                    'strOprBrID <> strOppBrId => IBT flag
                    IsIBT = "Y"
                    strMnOrg = "N"
                ElseIf strOprBrID <> strOppBrID And (strAutoCr <> "N" And IsExists <> "Y" Or strAutoCr = "N" And IsExists = "Y") Then
                    'IBT and MNORG
                    ' False-Tmp voucher - Opp Br IBT and MnOrg
                    IsIBT = "Y"
                    strMnOrg = "Y"
                End If

                ' For RSAPP, or for a non-IBT entry, the Else below sets strResApp to Y and none
                ' of this rewriting happens.
                If IsIBT = "Y" And strPurp <> "RSAPP" Then

                    Dim StrMnpRes(2) As String
                    ' strResApp starts at N and takes the configured AcctBrchApprvReqd value only
                    ' when the lookup returns "-1".
                    strResApp = "N"

                    ' Only DM410_ABB with a non-zero ABB_Charges on the first BO row passes the
                    ' second detail row's settlement to the approval lookup. Every other menu and
                    ' case passes the first detail row's settlement.
                    If strMnuId = "DM410_ABB" Then
                        If DsBO.Tables(0).Rows(0)("ABB_Charges") <> 0 Then
                            StrMnpRes = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0)("OprID"), DsML.Tables("DetailLdgr").Rows(1)("SetlmntID"))
                        Else
                            StrMnpRes = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0)("OprID"), DsML.Tables("DetailLdgr").Rows(0)("SetlmntID"))
                        End If
                    Else
                        If strMnuId = "DM401_ABB" Then
                            If DsBO.Tables(0).Rows(0)("ABB_Charges") <> 0 Then
                                StrMnpRes = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0)("OprID"), DsML.Tables("DetailLdgr").Rows(0)("SetlmntID"))
                            Else
                                StrMnpRes = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0)("OprID"), DsML.Tables("DetailLdgr").Rows(0)("SetlmntID"))
                            End If
                        Else
                            StrMnpRes = Fn_SAM_sGetIBTAcctApprvl(strUnqID, strOprBrID, DsML.Tables("HeaderLdgr").Rows(0)("OprID"), DsML.Tables("DetailLdgr").Rows(0)("SetlmntID"))
                        End If
                    End If

                    If StrMnpRes(0) = "-1" Then
                        DsBObj = objTdll.FnXMLToDS(StrMnpRes(1), "")
                        strResApp = DsBObj.Tables(0).Rows(0)("AcctBrchApprvReqd")
                    End If
                    'StrMnpRes(0)=0, UnderApprovel
                    'StrMnpRes(0)=-2,No record,Impsly Acct should be Approvede

                    If strOprBrID <> DsML.Tables("HeaderLdgr").Rows(0)("BrID") And DsML.Tables("DetailLdgr").Rows(0)("TxnType") = "D" Then
                        ' When the operating branch is not the ledger's branch, the first detail
                        ' row is recast as an account transfer: To for a debit, By for a credit.
                        ' Detail and header are marked U, and the FAS voucher type becomes JV.
                        DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "TTFR"
                        DsML.Tables("DetailLdgr").Rows(0)("SetlmntOptnName") = "To A/C Transfer"
                        DsML.Tables("DetailLdgr").Rows(0)("GrdRecStatus") = "U"
                        DsML.Tables("HeaderLdgr").Rows(0)("GrdRecStatus") = "U"
                        If strFASXML <> "" Then
                            DsFas.Tables("TransactionDetails").Rows(0)("VchType") = "JV"
                            strFASXML = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                        End If
                    ElseIf strOprBrID <> DsML.Tables("HeaderLdgr").Rows(0)("BrID") And DsML.Tables("DetailLdgr").Rows(0)("TxnType") = "C" Then
                        DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "BTFR"
                        DsML.Tables("DetailLdgr").Rows(0)("SetlmntOptnName") = "By A/C Transfer"
                        DsML.Tables("DetailLdgr").Rows(0)("GrdRecStatus") = "U"
                        DsML.Tables("HeaderLdgr").Rows(0)("GrdRecStatus") = "U"
                        If strFASXML <> "" Then
                            DsFas.Tables("TransactionDetails").Rows(0)("VchType") = "JV"
                            strFASXML = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                        End If
                    End If
                    ' When strResApp is N, whether as the default or as the configured flag, and
                    ' the ledger is on the operating branch, approval is withdrawn. The entry is
                    ' sent back for editing with approval and realisation cleared, the header XML
                    ' is rebuilt, and the main FAS voucher is dropped.
                    If strResApp = "N" And strOprBrID = DsML.Tables("HeaderLdgr").Rows(0)("BrID") Then
                        ''20 Sept 2012
                        DsML.Tables("HeaderLdgr").Rows(0)("Approve") = "N"
                        DsML.Tables("HeaderLdgr").Rows(0)("LstApprvdBy") = ""
                        DsML.Tables("HeaderLdgr").Rows(0)("LstApprvdDt") = ""
                        DsML.Tables("HeaderLdgr").Rows(0)("SendToEdit") = "Y"
                        DsML.Tables("DetailLdgr").Rows(0)("Realised") = "" ''09 Jan
                        DsML.Tables("DetailLdgr").Rows(0)("RealisedDt") = "" ''09 Jan
                        strHdrXml = objTdll.FnXMLInAttrFrmt(DsML)
                        strHdrXml = "<Ledger>" & strHdrXml & "</Ledger>"
                        strFASXML = ""
                    End If
                Else
                    strResApp = "Y"
                End If

                ' For a non-RSAPP IBT entry without strResApp Y that is not main-origin, nothing
                ' of the main ledger is posted: header and FAS XML are emptied. The ledger rows
                ' below are still assembled and approved.
                If strPurp <> "RSAPP" And IsIBT = "Y" And strResApp <> "Y" Then
                    If strMnOrg = "N" Then
                        strFASXML = ""
                        strHdrXml = ""
                    End If
                End If


                ' Second pass over the BO rows of this header. Each matching row advances
                ' intBCInsGrpSlNo and takes its own InsGrpSlNo, settlement, IDH and
                ' temporary-voucher flags. Its ledger index comes from FnGetLdgr, using PrdID for
                ' cash and TxnProduct otherwise, together with the stored header's operation.
                For intTRow = 0 To DsBO.Tables(0).Rows.Count - 1
                    If DsBO.Tables(0).Rows(intTRow)("HdrUnqID") = intHdrUnqID Then
                        intBCInsGrpSlNo += 1
                        intIGrpSNo = DsBO.Tables(0).Rows(intTRow)("InsGrpSlNo")
                        strSetlmntID = DsBO.Tables(0).Rows(intTRow)("Option")
                        IsExists = DsBO.Tables(0).Rows(intTRow)("IsIDH")
                        strTmpVch = DsBO.Tables(0).Rows(intTRow)("TmpVch") ''28 Oct
                        If strMnLdgr = "CSH" Then
                            strPrdID = DsBO.Tables(0).Rows(intTRow)("PrdID")
                        Else
                            strPrdID = DsBO.Tables(0).Rows(intTRow)("TxnProduct") ''21 Sept 2011
                        End If
                        intMnLdgr = intMnLdgr
                        intLdgrIdx = FnGetLdgr(intSNo, strUnqID, strSetlmntID, strPrdID, DsHdr.Tables(0).Rows(0)("OprID"), intMnLdgr, strMnPrdID) 'change 25 Oct

                        ' Rows go through the instance-ledger generator when they are IDH
                        ' temporary vouchers, map to ledger index 5, or are cash-purpose rows on
                        ' the cash ledger. Cash-purpose temporary vouchers on the cash ledger are
                        ' the exception, and like all other rows they go to FnDescrRow. Example:
                        ' cash ledger, cash purpose, TmpVch N takes this branch; with TmpVch Y it
                        ' does not.
                        If Not (UCase(strOldMnLdgr) = "CSH" And UCase(strPurp) = "CSH" And strTmpVch = "Y") And ((strTmpVch = "Y" And IsExists = "Y") Or (intLdgrIdx = 5 Or (UCase(strOldMnLdgr) = "CSH" And UCase(strPurp) = "CSH"))) Then ''14 Nov
                            Dim DsBO1 As New DataSet
                            Dim DSIBT As New DataSet
                            Dim intRwCnt As Integer
                            ' DsBO1 is trimmed to rows with this header's HdrUnqID and this row's
                            ' InsGrpSlNo. The For bound is fixed at loop start, so a removal steps
                            ' the index back and lowers intRwCnt, and the guard skips indexes past
                            ' the shrunken end. Example: HdrUnqIDs 2, 1, 3 with header 1. Row 0 is
                            ' removed and revisited, the former row 1 is kept, the last row is
                            ' removed, and index 2 is skipped by the guard.
                            DsBO1 = DsBO.Copy

                            intRwCnt = DsBO.Tables(0).Rows.Count - 1
                            For intaddRow As Integer = 0 To intRwCnt
                                If intaddRow <= intRwCnt Then
                                    If DsBO1.Tables(0).Rows(intaddRow)("HdrUnqID") <> intHdrUnqID And intaddRow < intRwCnt Then
                                        DsBO1.Tables(0).Rows.Remove(DsBO1.Tables(0).Rows(intaddRow))
                                        intRwCnt = intRwCnt - 1
                                        intaddRow = intaddRow - 1
                                    ElseIf DsBO1.Tables(0).Rows(intaddRow)("HdrUnqID") <> intHdrUnqID And intaddRow = intRwCnt Then
                                        DsBO1.Tables(0).Rows.Remove(DsBO1.Tables(0).Rows(intaddRow))
                                    ElseIf DsBO1.Tables(0).Rows(intaddRow)("HdrUnqID") = intHdrUnqID And intaddRow < intRwCnt And DsBO1.Tables(0).Rows(intaddRow)("InsGrpSlNo") <> intIGrpSNo Then
                                        DsBO1.Tables(0).Rows.Remove(DsBO1.Tables(0).Rows(intaddRow))
                                        intRwCnt = intRwCnt - 1
                                        intaddRow = intaddRow - 1
                                    ElseIf DsBO1.Tables(0).Rows(intaddRow)("HdrUnqID") = intHdrUnqID And intaddRow = intRwCnt And DsBO1.Tables(0).Rows(intaddRow)("InsGrpSlNo") <> intIGrpSNo Then
                                        DsBO1.Tables(0).Rows.Remove(DsBO1.Tables(0).Rows(intaddRow))
                                    End If
                                End If
                            Next

                            ' On the cash ledger the GL head XML for the settlement option is
                            ' refreshed. strOprID is first reset to the original operation
                            ' whenever it is non-empty, and a failed lookup keeps the previous
                            ' strGLHeadXML.
                            If UCase(strMnLdgr) = "CSH" Then
                                If strOprID <> "" Then
                                    strOprID = strOldOprID
                                End If
                                StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUnqID, strOprID, strSetlmntID)
                                If StrLclRet(0) = "-1" Then 'StrLclRet(1) = GL Hdr Code - Opue A/c-Src A/c, Cont A/c-Dest A/c & Int A/c-Inc In Int Accr A/c
                                    strGLHeadXML = StrLclRet(1)
                                End If
                            End If

                            ' HM4_ABB uses dedicated cash generators, one for operations 20 and 46
                            ' and one for the rest. Every other menu uses the general generator.
                            ' Each result is parsed into DSIBT.
                            If (strMnuId = "HM4_ABB") And ((strOprID = "20") Or (strOprID = "46")) Then
                                DSIBT = objTdll.FnXMLToDS(ObjDEPilp.FnGenInsLdgrDet_ACsh(DsBO1.GetXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, intHdrUnqID), "")
                            ElseIf strMnuId = "HM4_ABB" Then
                                DSIBT = objTdll.FnXMLToDS(ObjDEPilp.FnGenInsLdgrDet_Csh(DsBO1.GetXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, intHdrUnqID), "")
                            Else
                                DSIBT = objTdll.FnXMLToDS(ObjDEPilp.FnGenInsLdgrDet(DsBO1.GetXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, intHdrUnqID), "") ''18 Feb 2012
                            End If

                            ' Only the first generated row's status is normalised: NI or MI
                            ' becomes I.
                            If DSIBT.Tables(0).Rows(0)("GrdRecStatus") = "NI" Or DSIBT.Tables(0).Rows(0)("GrdRecStatus") = "MI" Then 'mi 23 Sept
                                DSIBT.Tables(0).Rows(0)("GrdRecStatus") = "I"
                            End If

                            ' The generated rows receive the BO row's BRSID (empty when null),
                            ' OLedgr, flags from the trimmed BO row, the running serial as
                            ' InsGrpSlNo, and the BO serial as AcctSlNo.
                            If DsBO.Tables(0).Columns.Contains("BRSID") Then
                                If DsBO.Tables(0).Rows(intTRow).IsNull("BRSID") Then ''29 Oct 2012
                                    FnAssignToDS(DSIBT, "BRSID", "", 0, "N")
                                Else
                                    FnAssignToDS(DSIBT, "BRSID", DsBO.Tables(0).Rows(intTRow)("BRSID"), 0, "N")
                                End If
                            End If
                            FnAssignToDS(DSIBT, "OLedgr", OLedgr, 0, "N")
                            FnAssignToDS(DSIBT, "IsIDH", DsBO1.Tables(0).Rows(0)("IsIDH"), 0, "N") ''17 Jan 2012
                            FnAssignToDS(DSIBT, "AutoCr", DsBO1.Tables(0).Rows(0)("AutoCr"), 0, "N") ''17 Jan 2012
                            FnAssignToDS(DSIBT, "TmpVch", DsBO1.Tables(0).Rows(0)("TmpVch"), 0, "N") ''30 Oct 2012
                            FnAssignToDS(DSIBT, "VchType", DsBO1.Tables(0).Rows(0)("VchType"), 0, "N") ''30 Oct 2012
                            FnAssignToDS(DSIBT, "InsGrpSlNo", intBCInsGrpSlNo, 0, "N") 'Change IBTInsGrpSlNo in BO Class
                            FnAssignToDStypInt(DSIBT, "AcctSlNo", DsBO1.Tables(0).Rows(0)("InsGrpSlNo")) ''30 Aug 2012
                            ' The first rows for a ledger index become that slot's dataset. Later
                            ' rows are appended by copying values column by column by position, so
                            ' DSIBT must have the same column order as the dataset already in the
                            ' slot.
                            If TxnDS(intLdgrIdx) Is Nothing Then
                                TxnDS(intLdgrIdx) = DSIBT
                            Else
                                If TxnDS(intLdgrIdx).Tables.Count > 0 Then
                                    For intT As Integer = 0 To DSIBT.Tables(0).Rows.Count - 1 'for loop-loop the rows Sept 29th 2011
                                        TxnDS(intLdgrIdx).Tables(0).Rows.Add(TxnDS(intLdgrIdx).Tables(0).NewRow)
                                        For intAdd As Integer = 0 To DSIBT.Tables(0).Columns.Count - 1 ''07 Dec 2011
                                            TxnDS(intLdgrIdx).Tables(0).Rows(TxnDS(intLdgrIdx).Tables(0).Rows.Count - 1)(intAdd) = DSIBT.Tables(0).Rows(intT)(intAdd)
                                        Next
                                    Next
                                End If
                            End If

                        Else
                            ' FnDescrRow adds the other rows to the same slot. The slot's last row
                            ' then receives the running serial and the BO serial.
                            FnDescrRow(TxnDS, intLdgrIdx, DsBO.Tables(0).Rows(intTRow), strTxnID, DsHdr.Tables(0).Rows(0)("InsGrpID"), strMnLdgr)
                            TxnDS(intLdgrIdx).Tables(0).Rows(TxnDS(intLdgrIdx).Tables(0).Rows.Count - 1)("InsGrpSlNo") = intBCInsGrpSlNo '28 Oct
                            FnAssignToDStypInt(TxnDS(intLdgrIdx), "AcctSlNo", DsBO.Tables(0).Rows(intTRow)("InsGrpSlNo")) ''30 Aug 2012
                        End If

                    End If
                Next

                ' Each filled ledger slot is converted and approved in turn. The approval reply
                ' holds a status, the opposite ledger XML, the opposite FAS XML, and a flag whose
                ' N value drops the main header.
                For intLdgrNo As Integer = 1 To TxnDS.Length - 1 ''06 Dec 2011

                    If Not TxnDS(intLdgrNo) Is Nothing Then
                        ' LDgr holds a copy of the slot's rows. FnConvertDS fills TDsDet for this
                        ' slot, which the approval call and the cash-exchange check read.
                        LDgr(intLdgrNo) = TxnDS(intLdgrNo).Copy
                        FnConvertDS(strUnqID, strMnLdgr, intSNo, TDsDet, LDgr, DsHdr, TxnDS, intLdgrNo, intHdrRws) 'change 25 Oct

                        ''19 Feb 2013
                        StrRst = FnCallApprvLdgrDetl(strUnqID, TDsDet, LDgr, intLdgrNo, strUserID, strArrTxn(intLdgrNo), strMnuId, strLogDt, AllowOverride)
                        ' A failed ledger approval returns immediately with its message. Nothing
                        ' more is posted for this header, while headers from earlier passes have
                        ' already been posted.
                        If StrRst(0) = "0" Then
                            strHdrXml = "" : strFASXML = ""
                            StrRet(0) = StrRst(0) : StrRet(1) = StrRst(1)
                            StrRtnILP(0) = StrRet(0)
                            StrRtnILP(1) = StrRet(1)
                            Return StrRtnILP
                        Else
                            ' On success three switches trim what gets posted. Element 3 N drops
                            ' the main header XML. strMnFAS N drops the main FAS voucher except
                            ' under DM401_ABB and DM410_ABB. strOppFAS N drops the opposite FAS
                            ' fragment.
                            If StrRst(3) = "N" Then
                                strHdrXml = ""
                            End If
                            ''16 Nov 2012
                            If strMnFAS = "N" Then
                                If strMnuId <> "DM401_ABB" And strMnuId <> "DM410_ABB" Then
                                    strFASXML = ""
                                End If
                            End If
                            If strOppFAS = "N" Then
                                StrRst(2) = ""
                            End If
                            '19 Oct 2012
                            If strPurp <> "RSAPP" And IsIBT = "Y" Then
                                ' For a non-RSAPP IBT entry the opposite ledger returned in
                                ' element 1 is parsed into DsOppML. The IBT ledger, FAS and
                                ' register XML are framed from the main ledger when it is
                                ' main-origin, otherwise from the opposite ledger.
                                DsOppML = New DataSet
                                DsOppFAS = New DataSet
                                DsOppML = objTdll.FnXMLToDS(FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(1), "Ledger"), "")
                                If strMnOrg = "Y" Then
                                    FnFrameIBTXml(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                Else
                                    FnFrameIBTXml(strUnqID, DsOppML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                End If


                                ' With branch approval in place, the IBT group number is stamped
                                ' on one side. The main ledger and its vouchers get it when the
                                ' acting branch differs from the operating branch; otherwise the
                                ' opposite ledger and its vouchers do, if opposite FAS exists. The
                                ' voucher loops use the detail row index, so each FAS table needs
                                ' at least as many rows as its DetailLdgr.
                                If IsIBT = "Y" And strResApp = "Y" Then
                                    If StrActOprBrID <> "" And (StrActOprBrID <> strOprBrID) Then
                                        For i = 0 To DsML.Tables("DetailLdgr").Rows.Count - 1
                                            DsML.Tables("DetailLdgr").Rows(i)("MnLdgrInsGrpID") = intIGrpIBT
                                            DsML.Tables("DetailLdgr").Rows(i)("FASTxnID") = intIGrpIBT
                                            DsFas.Tables("TransactionDetails").Rows(i)("VchNo") = intIGrpIBT
                                        Next
                                        DsML.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                        DsML.Tables("HeaderLdgr").Rows(0)("OprBrID") = strOprBrID
                                        DsML.Tables("HeaderLdgr").Rows(0)("JVNo") = StrActOprBrID ''22 Aug 2011
                                        DsML.Tables("HeaderLdgr").Rows(0)("FASTxnID") = intIGrpIBT
                                        strHdrXml = objTdll.FnXMLInAttrFrmt(DsML)
                                        strHdrXml = "<Ledger>" & strHdrXml & "</Ledger>"
                                        strFASXML = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                                    ElseIf StrRst(2) <> "" Then
                                        ' The opposite FAS goes through the same round trip as the
                                        ' main FAS: wrapped to parse, edited, and unwrapped with
                                        ' GetTagValue.
                                        DsOppFAS = objTdll.FnXMLToDS("<NewDataSet>" & StrRst(2) & "</NewDataSet>", "")
                                        ' Only an opposite ledger operated from the opposite
                                        ' branch is renumbered. Its MnLdgrInsGrpID changes only
                                        ' while it still equals its own InsGrpID, and its JVNo
                                        ' takes the operating branch.
                                        If DsOppML.Tables("HeaderLdgr").Rows(0)("OprBrID") = strOppBrID Then
                                            If DsOppML.Tables("HeaderLdgr").Rows(0)("InsGrpID") = DsOppML.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") Then
                                                DsOppML.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                                For j As Integer = 0 To DsOppML.Tables("DetailLdgr").Rows.Count - 1
                                                    DsOppML.Tables("DetailLdgr").Rows(j)("MnLdgrInsGrpID") = intIGrpIBT
                                                Next
                                            End If
                                            DsOppML.Tables("HeaderLdgr").Rows(0)("JVNo") = strOprBrID
                                            DsOppML.Tables("HeaderLdgr").Rows(0)("FASTxnID") = intIGrpIBT
                                            For k As Integer = 0 To DsOppML.Tables("DetailLdgr").Rows.Count - 1
                                                DsOppML.Tables("DetailLdgr").Rows(k)("FASTxnID") = intIGrpIBT
                                                DsOppFAS.Tables("TransactionDetails").Rows(k)("VchNo") = intIGrpIBT
                                            Next
                                        End If
                                        StrRst(2) = objTdll.FnXMLInAttrFrmt(DsOppFAS)
                                        StrRst(2) = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(2), "NewDataSet")
                                    End If
                                    ' The opposite ledger XML is re-serialised whether or not
                                    ' anything above changed it.
                                    StrRst(1) = "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsOppML) & "</Ledger>"
                                End If

                                '18 Mar 2014
                                If strPurp <> "RSAPP" Then
                                    ' Opposite settlements are aligned with the main ledger. When
                                    ' the opposite header's branch equals the main operating
                                    ' branch, each opposite row takes the main first settlement
                                    ' and the vouchers become CVR. Otherwise each row becomes a To
                                    ' transfer for a debit, or a By transfer for any other type,
                                    ' and the vouchers become JV. Rows and header are marked U
                                    ' either way.
                                    If DsOppML.Tables("HeaderLdgr").Rows(0)("BrID") = DsML.Tables("HeaderLdgr").Rows(0)("OprBrID") Then
                                        For j As Integer = 0 To DsOppML.Tables("DetailLdgr").Rows.Count - 1
                                            DsOppML.Tables("DetailLdgr").Rows(j)("SetlmntID") = DsML.Tables("DetailLdgr").Rows(0)("SetlmntID")
                                            DsOppML.Tables("DetailLdgr").Rows(j)("SetlmntOptnName") = DsML.Tables("DetailLdgr").Rows(0)("SetlmntOptnName")
                                            DsOppML.Tables("DetailLdgr").Rows(j)("GrdRecStatus") = "U"
                                        Next 'j
                                        DsOppML.Tables("HeaderLdgr").Rows(0)("GrdRecStatus") = "U"
                                        If StrRst(2) <> "" Then
                                            DsOppFAS = objTdll.FnXMLToDS("<NewDataSet>" & StrRst(2) & "</NewDataSet>", "")
                                            For j As Integer = 0 To DsOppFAS.Tables("TransactionDetails").Rows.Count - 1
                                                DsOppFAS.Tables("TransactionDetails").Rows(j)("VchType") = "CVR"
                                            Next 'j
                                            StrRst(2) = objTdll.FnXMLInAttrFrmt(DsOppFAS)
                                            StrRst(2) = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(2), "NewDataSet")
                                        End If
                                    Else
                                        For j As Integer = 0 To DsOppML.Tables("DetailLdgr").Rows.Count - 1
                                            '27 Apl 2013
                                            If DsOppML.Tables("DetailLdgr").Rows(j)("TxnType") = "D" Then
                                                DsOppML.Tables("DetailLdgr").Rows(j)("SetlmntID") = "TTFR"
                                                DsOppML.Tables("DetailLdgr").Rows(j)("SetlmntOptnName") = "To A/C Transfer"
                                                DsOppML.Tables("DetailLdgr").Rows(j)("GrdRecStatus") = "U"
                                            Else
                                                DsOppML.Tables("DetailLdgr").Rows(j)("SetlmntID") = "BTFR"
                                                DsOppML.Tables("DetailLdgr").Rows(j)("SetlmntOptnName") = "By A/C Transfer"
                                                DsOppML.Tables("DetailLdgr").Rows(j)("GrdRecStatus") = "U"
                                            End If

                                        Next 'j
                                        DsOppML.Tables("HeaderLdgr").Rows(0)("GrdRecStatus") = "U"
                                        If StrRst(2) <> "" Then
                                            '13 May 2013
                                            DsOppFAS = objTdll.FnXMLToDS("<NewDataSet>" & StrRst(2) & "</NewDataSet>", "")

                                            For k As Integer = 0 To DsOppFAS.Tables("TransactionDetails").Rows.Count - 1
                                                DsOppFAS.Tables("TransactionDetails").Rows(k)("VchType") = "JV"
                                            Next 'k

                                            StrRst(2) = objTdll.FnXMLInAttrFrmt(DsOppFAS)
                                            StrRst(2) = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(2), "NewDataSet")

                                        End If

                                    End If
                                    StrRst(1) = "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsOppML) & "</Ledger>"
                                End If

                                ''MN ORG IBT chge 13 Oct
                                If strPurp <> "RSAPP" And IsIBT = "Y" And strResApp <> "Y" Then
                                    ' Same rule as for the main side: a non-main-origin IBT entry
                                    ' without strResApp Y posts no opposite ledger or FAS.
                                    If strMnOrg = "N" Then
                                        StrRst(1) = "" ''23 Feb 2012
                                        StrRst(2) = "" ''23 Feb 2012
                                    End If
                                End If

                                ' The IBT FAS fragment is kept only if some FAS remains on either
                                ' side, so a ledger-only entry gets no stand-alone IBT voucher.
                                ' IBT ledger and FAS are appended after the main fragments.
                                If strFASXML = "" And StrRst(2) = "" Then
                                    strIBTFAS = ""
                                End If
                                strFASXML = strFASXML & strIBTFAS
                                strHdrXml = strHdrXml & strIBTXml
                            End If

                            ' Opposite ledger and FAS are appended last, giving main, IBT and
                            ' opposite fragments in that order within a single posting.
                            strHdrXml = strHdrXml + StrRst(1)
                            strFASXML = strFASXML + StrRst(2)

                            ' If the converted ledger's operation is a cash-exchange BO, all FAS
                            ' gathered for this header, main, IBT and opposite, is dropped.
                            If FnSAM_sGetCshExBOID(strUnqID, TDsDet(intLdgrNo).Tables(0).Rows(0)("OprID")) = "Y" Then
                                strIsCshEx = "Y"
                                '1 Feb 2013
                                strFASXML = ""
                            End If

                        End If

                    End If

                Next
                '26 Dec 2012
                If (strMnuId = "DM401_ABB" Or strMnuId = "DM410_ABB") And DsML.Tables("DetailLdgr").Rows(DsML.Tables("DetailLdgr").Rows.Count - 1)("OptnType") = "ABB Charges" Then
                    ' When the last detail row is ABB Charges under DM401_ABB or DM410_ABB, a
                    ' one-row ledger entry and a one-row FAS credit are built by hand. Both carry
                    ' the amount of the second detail row. The charge goes to the operating branch
                    ' when the second row is BCSH or the first is TCSH; otherwise it goes to the
                    ' branch held in DsOppML as last set. At least two detail rows are required.
                    Dim DsTmpFAS1 As New DataSet
                    Dim DsTmpFAS2 As New DataSet
                    Dim strBrTxnFAS As String
                    Dim strTrfTxnFAS As String
                    Dim DsTmpFAS3 As DataSet
                    Dim NewtblBrSlNo As DataTable
                    ' The header columns mirror HeaderLdgr so the fragment can be posted with the
                    ' main ledger. The current group number fills FASTxnID, InsGrpID and
                    ' MnLdgrInsGrpID.
                    DsTmpFAS1.Tables.Add("Table")
                    DsTmpFAS1.Tables(0).TableName = "HeaderLdgr"
                    With DsTmpFAS1.Tables(0).Columns
                        .Add("BrID", Type.GetType("System.String"))
                        .Add("PrdID", Type.GetType("System.String"))
                        .Add("AcctID", Type.GetType("System.String"))
                        .Add("OprBrID", Type.GetType("System.String")) ''26 Jul 2011
                        .Add("TxnID", Type.GetType("System.String"))
                        .Add("FASTxnID", Type.GetType("System.String"))
                        .Add("GrdRecStatus", Type.GetType("System.String"))
                        .Add("InsGrpID", Type.GetType("System.Int32"))
                        .Add("JVNo", Type.GetType("System.String"))
                        .Add("OprType", Type.GetType("System.String"))
                        .Add("OprID", Type.GetType("System.String"))
                        .Add("TxnSrc", Type.GetType("System.String"))
                        .Add("BusnsDt", Type.GetType("System.String"))
                        .Add("CrtdDt", Type.GetType("System.String"))
                        .Add("CrtdBy", Type.GetType("System.String"))
                        .Add("CyFK", Type.GetType("System.String")) ''06 Jan 2012
                        .Add("LstApprvdBy", Type.GetType("System.String"))
                        .Add("LstApprvdDt", Type.GetType("System.String"))
                        .Add("Approve", Type.GetType("System.String"))
                        .Add("Reject", Type.GetType("System.String"))
                        .Add("SendToEdit", Type.GetType("System.String"))
                        .Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
                        .Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
                        .Add("FrmIDH", Type.GetType("System.String")) ''26 Jul 2011

                        .Add("Ldgr", Type.GetType("System.String"))
                    End With
                    DRow = Nothing
                    DRow = DsTmpFAS1.Tables(0).NewRow()
                    DsTmpFAS1.Tables(0).Rows.Add(DRow)
                    With DsTmpFAS1.Tables(0).Rows(0)
                        If (DsML.Tables("DetailLdgr").Rows(1)("SetlmntID") = "BCSH") Or (DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "TCSH") Then
                            .Item("BrID") = strOprBrID
                        Else
                            .Item("BrID") = DsOppML.Tables("HeaderLdgr").Rows(0)("BrID")
                        End If
                        .Item("PrdID") = "1281"
                        .Item("AcctID") = "1"

                        If (DsML.Tables("DetailLdgr").Rows(1)("SetlmntID") = "BCSH") Or (DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "TCSH") Then
                            .Item("OprBrID") = strOprBrID
                        Else
                            .Item("OprBrID") = DsOppML.Tables("HeaderLdgr").Rows(0)("BrID")
                        End If
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = intInsGrpID
                        .Item("InsGrpID") = intInsGrpID
                        .Item("GrdRecStatus") = ""
                        .Item("JVNo") = strJVNo '22 Sept 2011
                        .Item("OprID") = "1630"
                        .Item("TxnSrc") = "M"
                        .Item("OprType") = "Receipts"
                        .Item("BusnsDt") = strBusnDt
                        .Item("CrtdDt") = strLogDt
                        .Item("CrtdBy") = strUserID
                        .Item("CyFK") = strCyID ''06 Jan 2012
                        .Item("MnLdgrInsGrpID") = intInsGrpID
                        .Item("MnLdgrInsGrpSlNo") = 0
                        .Item("FrmIDH") = "N" ''26 Oct 2011
                        .Item("Ldgr") = "INT"
                    End With
                    '30 May 2013
                    DsTmpFAS3 = New DataSet
                    ' The detail row is a credit by account transfer against the main header's
                    ' account, contra to the main operation. It copies the cheque, date and
                    ' narration fields of the first main detail row.
                    DsTmpFAS3.Tables.Add("DetailLdgr")
                    With DsTmpFAS3.Tables(0).Columns
                        .Add("OptnType", Type.GetType("System.String"))
                        .Add("OptnTypeID", Type.GetType("System.String"))
                        .Add("OptnName", Type.GetType("System.String"))
                        .Add("OptnID", Type.GetType("System.String"))
                        .Add("TxnType", Type.GetType("System.String"))
                        .Add("TxnIDSubSlNo", Type.GetType("System.String"))
                        .Add("SetlmntID", Type.GetType("System.String"))
                        .Add("SetlmntOptnName", Type.GetType("System.String"))
                        .Add("Amount", Type.GetType("System.String"))
                        .Add("TxnID", Type.GetType("System.String"))
                        .Add("FASTxnID", Type.GetType("System.String"))
                        .Add("GrdRecStatus", Type.GetType("System.String"))
                        .Add("ContraOprtnID", Type.GetType("System.String"))
                        .Add("TxnBrID", Type.GetType("System.String"))
                        .Add("TxnPrdID", Type.GetType("System.String"))
                        .Add("TxnACNo", Type.GetType("System.String"))
                        .Add("TxnJVNo", Type.GetType("System.String"))
                        .Add("TxnChqNo", Type.GetType("System.String"))
                        .Add("TxnChqDt", Type.GetType("System.String"))
                        .Add("CBOChequeType", Type.GetType("System.String"))
                        .Add("TXTMICRNO", Type.GetType("System.String"))
                        .Add("TxnDraweeBnk", Type.GetType("System.String"))
                        .Add("TxnDraweeBrn", Type.GetType("System.String"))
                        .Add("TxnInFavourof", Type.GetType("System.String"))
                        .Add("ValueDt", Type.GetType("System.String"))
                        .Add("AvailDt", Type.GetType("System.String"))
                        .Add("Narration", Type.GetType("System.String"))
                        .Add("Realised", Type.GetType("System.String"))
                        .Add("RealisedDt", Type.GetType("System.String"))
                        .Add("HdrUnqID", Type.GetType("System.String"))
                        .Add("InsGrpSlNo", Type.GetType("System.Int32"))
                        .Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
                        .Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
                        .Add("Ldgr", Type.GetType("System.String"))
                    End With
                    DRow = Nothing
                    DRow = DsTmpFAS3.Tables(0).NewRow()
                    DsTmpFAS3.Tables(0).Rows.Add(DRow)
                    With DsTmpFAS3.Tables(0).Rows(0)
                        .Item("OptnType") = "ABB Charges"
                        .Item("OptnTypeID") = "197"
                        .Item("OptnName") = "To A/C Transfer"
                        .Item("OptnID") = "227.021"
                        .Item("TxnType") = "C"
                        .Item("SetlmntID") = "BTFR"
                        .Item("SetlmntOptnName") = "By A/C Transfer"
                        .Item("ContraOprtnID") = DsML.Tables("HeaderLdgr").Rows(0)("OprID")
                        .Item("Amount") = DsML.Tables("DetailLdgr").Rows(1)("Amount")
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = intInsGrpID
                        .Item("TxnBrID") = DsML.Tables("HeaderLdgr").Rows(0)("BrID")
                        .Item("TxnPrdID") = DsML.Tables("HeaderLdgr").Rows(0)("PrdID")
                        .Item("TxnACNo") = DsML.Tables("HeaderLdgr").Rows(0)("AcctID")
                        .Item("TxnJVNo") = DsML.Tables("DetailLdgr").Rows(0)("TxnJVno")
                        .Item("TxnChqNo") = DsML.Tables("DetailLdgr").Rows(0)("TxnChqNo")
                        .Item("TxnChqDt") = DsML.Tables("DetailLdgr").Rows(0)("TxnChqDt")
                        .Item("TxnDraweeBnk") = DsML.Tables("DetailLdgr").Rows(0)("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = DsML.Tables("DetailLdgr").Rows(0)("TxnDraweeBrn")
                        .Item("TxnInFavourof") = DsML.Tables("DetailLdgr").Rows(0)("TxnInFavourof")
                        .Item("ValueDt") = DsML.Tables("DetailLdgr").Rows(0)("ValueDt")
                        .Item("AvailDt") = DsML.Tables("DetailLdgr").Rows(0)("AvailDt")
                        .Item("Narration") = DsML.Tables("DetailLdgr").Rows(0)("Narration")
                        ' HdrUnqID and TxnIDSubSlNo are both 1 because the fragment has a single
                        ' header and a single detail row.
                        .Item("HdrUnqID") = 1
                        ' Advancing the shared serial keeps this row's InsGrpSlNo distinct from
                        ' the charge, interest and other synthetic rows of the same call.
                        intIGrpSlNo = intIGrpSlNo + 1
                        .Item("InsGrpSlNo") = intIGrpSlNo
                        .Item("GrdRecStatus") = ""
                        .Item("Realised") = ""
                        .Item("RealisedDt") = ""
                        .Item("TxnIDSubSlNo") = "1"
                        .Item("MnLdgrInsGrpID") = intInsGrpID
                        .Item("MnLdgrInsGrpSlNo") = 0
                        .Item("Ldgr") = "INT"
                    End With
                    ' The detail table is copied into the header dataset so that one serialisation
                    ' yields both inside a Ledger element, the same shape as the main fragments.
                    NewtblBrSlNo = New DataTable("DetailLdgr")
                    NewtblBrSlNo = DsTmpFAS3.Tables(0).Copy
                    DsTmpFAS1.Tables.Add(NewtblBrSlNo)
                    strBrTxnFAS = "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsTmpFAS1) & "</Ledger>"
                    ' The FAS row credits the same amount as a JV, with the group number as
                    ' voucher number. Its account-branch test reads the last detail row instead of
                    ' the second; with two detail rows these are the same row.
                    DsTmpFAS2.Tables.Add("TransactionDetails")
                    With DsTmpFAS2.Tables(0).Columns
                        .Add("OprtngBrID", Type.GetType("System.String"))
                        .Add("VchType", Type.GetType("System.String"))
                        .Add("VchNo", Type.GetType("System.String"))
                        .Add("PrdID", Type.GetType("System.String"))
                        .Add("GLHeadID", Type.GetType("System.String"))
                        .Add("AcctID", Type.GetType("System.String"))
                        .Add("AcctBrID", Type.GetType("System.String"))
                        .Add("ValDt", Type.GetType("System.String"))
                        .Add("AvalDt", Type.GetType("System.String"))
                        .Add("TxnType", Type.GetType("System.String"))
                        .Add("DrAmt", Type.GetType("System.String"))
                        .Add("CrAmt", Type.GetType("System.String"))
                        .Add("CyID", Type.GetType("System.String"))
                        .Add("Narration", Type.GetType("System.String"))
                        .Add("InitFrom", Type.GetType("System.String"))
                    End With
                    DRow = Nothing
                    DRow = DsTmpFAS2.Tables(0).NewRow()
                    DsTmpFAS2.Tables(0).Rows.Add(DRow)
                    With DsTmpFAS2.Tables(0).Rows(0)
                        If (DsML.Tables("DetailLdgr").Rows(1)("SetlmntID") = "BCSH") Or (DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "TCSH") Then
                            .Item("OprtngBrID") = strOprBrID
                        Else
                            .Item("OprtngBrID") = DsOppML.Tables("HeaderLdgr").Rows(0)("BrID")
                        End If
                        .Item("VchType") = "JV"
                        .Item("VchNo") = intInsGrpID
                        .Item("PrdID") = "1281"
                        .Item("GLHeadID") = "227.021"
                        .Item("AcctID") = "1"

                        If (DsML.Tables("DetailLdgr").Rows(DsML.Tables("DetailLdgr").Rows.Count - 1)("SetlmntID") = "BCSH") Or (DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "TCSH") Then
                            .Item("AcctBrID") = strOprBrID
                        Else
                            .Item("AcctBrID") = DsOppML.Tables("HeaderLdgr").Rows(0)("BrID")
                        End If
                        .Item("ValDt") = DsML.Tables("DetailLdgr").Rows(0)("ValueDt")
                        .Item("AvalDt") = DsML.Tables("DetailLdgr").Rows(0)("AvailDt")
                        .Item("TxnType") = "C"
                        .Item("DrAmt") = "0.0"
                        .Item("CrAmt") = DsML.Tables("DetailLdgr").Rows(1)("Amount")
                        .Item("CyID") = DsML.Tables("HeaderLdgr").Rows(0)("CyFK")
                        .Item("Narration") = DsML.Tables("DetailLdgr").Rows(0)("Narration")
                        .Item("InitFrom") = "INT"
                    End With
                    strTrfTxnFAS = objTdll.FnXMLInAttrFrmt(DsTmpFAS2)
                    ' GetTagValue strips the NewDataSet root so the voucher row can be joined to
                    ' the other unwrapped FAS fragments.
                    strTrfTxnFAS = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(strTrfTxnFAS, "NewDataSet")

                    ' For cash settlements the charge ledger is appended but all FAS for this
                    ' header is dropped. Otherwise the charge voucher is appended to the FAS
                    ' fragment.
                    If (strMnuId = "DM410_ABB" Or strMnuId = "DM401_ABB") And (DsML.Tables("DetailLdgr").Rows(1)("SetlmntID") = "BCSH" Or DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "TCSH") Then
                        strHdrXml = strHdrXml & strBrTxnFAS
                        strFASXML = ""
                    Else
                        strHdrXml = strHdrXml & strBrTxnFAS
                        strFASXML = strFASXML & strTrfTxnFAS
                    End If
                End If
                '26 Dec 2012
                If strMnuId = "HM4_ABB" And DsML.Tables("DetailLdgr").Rows(DsML.Tables("DetailLdgr").Rows.Count - 1)("OptnType") = "Cash Balance" And (DsML.Tables("HeaderLdgr").Rows(0)("OprID") = "20" Or DsML.Tables("HeaderLdgr").Rows(0)("OprID") = "46") Then
                    ' Under HM4_ABB, when the last detail row is Cash Balance and the operation is
                    ' 20 or 46, a charge entry is built the same way with four differences. Its
                    ' amount is computed from the first detail row's amount. The branch choice
                    ' tests only the first row for BCSH. The detail row uses the first row's own
                    ' account. The voucher type is CVR.
                    Dim DsTmpFAS1 As New DataSet
                    Dim DsTmpFAS2 As New DataSet
                    Dim strBrTxnFAS As String
                    Dim strTrfTxnFAS As String
                    Dim DsTmpFAS3 As DataSet
                    Dim NewtblBrSlNo As DataTable
                    Dim Vamount As Double
                    Dim qAmount As Double
                    Dim Charges As Double
                    Dim Amount As Double
                    DsTmpFAS1.Tables.Add("Table")
                    DsTmpFAS1.Tables(0).TableName = "HeaderLdgr"
                    With DsTmpFAS1.Tables(0).Columns
                        .Add("BrID", Type.GetType("System.String"))
                        .Add("PrdID", Type.GetType("System.String"))
                        .Add("AcctID", Type.GetType("System.String"))
                        .Add("OprBrID", Type.GetType("System.String")) ''26 Jul 2011
                        .Add("TxnID", Type.GetType("System.String"))
                        .Add("FASTxnID", Type.GetType("System.String"))
                        .Add("GrdRecStatus", Type.GetType("System.String"))
                        .Add("InsGrpID", Type.GetType("System.Int32"))
                        .Add("JVNo", Type.GetType("System.String"))
                        .Add("OprType", Type.GetType("System.String"))
                        .Add("OprID", Type.GetType("System.String"))
                        .Add("TxnSrc", Type.GetType("System.String"))
                        .Add("BusnsDt", Type.GetType("System.String"))
                        .Add("CrtdDt", Type.GetType("System.String"))
                        .Add("CrtdBy", Type.GetType("System.String"))
                        .Add("CyFK", Type.GetType("System.String")) ''06 Jan 2012
                        .Add("LstApprvdBy", Type.GetType("System.String"))
                        .Add("LstApprvdDt", Type.GetType("System.String"))
                        .Add("Approve", Type.GetType("System.String"))
                        .Add("Reject", Type.GetType("System.String"))
                        .Add("SendToEdit", Type.GetType("System.String"))
                        .Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
                        .Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
                        .Add("FrmIDH", Type.GetType("System.String")) ''26 Jul 2011
                        .Add("Ldgr", Type.GetType("System.String"))
                    End With
                    DRow = Nothing
                    DRow = DsTmpFAS1.Tables(0).NewRow()
                    DsTmpFAS1.Tables(0).Rows.Add(DRow)
                    With DsTmpFAS1.Tables(0).Rows(0)
                        If DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "BCSH" Then
                            .Item("BrID") = strOprBrID
                        Else
                            .Item("BrID") = DsOppML.Tables("HeaderLdgr").Rows(0)("BrID")
                        End If
                        .Item("PrdID") = "1281"
                        .Item("AcctID") = "1"

                        If DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "BCSH" Then
                            .Item("OprBrID") = strOprBrID
                        Else
                            .Item("OprBrID") = DsOppML.Tables("HeaderLdgr").Rows(0)("BrID")
                        End If
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = intInsGrpID
                        .Item("InsGrpID") = intInsGrpID
                        .Item("GrdRecStatus") = ""
                        .Item("JVNo") = strJVNo '22 Sept 2011
                        .Item("OprID") = "1630"
                        .Item("TxnSrc") = "M"
                        .Item("OprType") = "Receipts"
                        .Item("BusnsDt") = strBusnDt
                        .Item("CrtdDt") = strLogDt
                        .Item("CrtdBy") = strUserID
                        .Item("CyFK") = strCyID ''06 Jan 2012
                        .Item("MnLdgrInsGrpID") = intInsGrpID
                        .Item("MnLdgrInsGrpSlNo") = 0
                        .Item("FrmIDH") = "N" ''26 Oct 2011
                        .Item("Ldgr") = "INT"
                    End With

                    DsTmpFAS3 = New DataSet
                    DsTmpFAS3.Tables.Add("DetailLdgr")
                    With DsTmpFAS3.Tables(0).Columns
                        .Add("OptnType", Type.GetType("System.String"))
                        .Add("OptnTypeID", Type.GetType("System.String"))
                        .Add("OptnName", Type.GetType("System.String"))
                        .Add("OptnID", Type.GetType("System.String"))
                        .Add("TxnType", Type.GetType("System.String"))
                        .Add("TxnIDSubSlNo", Type.GetType("System.String"))
                        .Add("SetlmntID", Type.GetType("System.String"))
                        .Add("SetlmntOptnName", Type.GetType("System.String"))
                        .Add("Amount", Type.GetType("System.String"))
                        .Add("TxnID", Type.GetType("System.String"))
                        .Add("FASTxnID", Type.GetType("System.String"))
                        .Add("GrdRecStatus", Type.GetType("System.String"))
                        .Add("ContraOprtnID", Type.GetType("System.String"))
                        .Add("TxnBrID", Type.GetType("System.String"))
                        .Add("TxnPrdID", Type.GetType("System.String"))
                        .Add("TxnACNo", Type.GetType("System.String"))
                        .Add("TxnJVNo", Type.GetType("System.String"))
                        .Add("TxnChqNo", Type.GetType("System.String"))
                        .Add("TxnChqDt", Type.GetType("System.String"))
                        .Add("CBOChequeType", Type.GetType("System.String"))
                        .Add("TXTMICRNO", Type.GetType("System.String"))
                        .Add("TxnDraweeBnk", Type.GetType("System.String"))
                        .Add("TxnDraweeBrn", Type.GetType("System.String"))
                        .Add("TxnInFavourof", Type.GetType("System.String"))
                        .Add("ValueDt", Type.GetType("System.String"))
                        .Add("AvailDt", Type.GetType("System.String"))
                        .Add("Narration", Type.GetType("System.String"))
                        .Add("Realised", Type.GetType("System.String"))
                        .Add("RealisedDt", Type.GetType("System.String"))
                        .Add("HdrUnqID", Type.GetType("System.String"))
                        .Add("InsGrpSlNo", Type.GetType("System.Int32"))
                        .Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
                        .Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
                        .Add("Ldgr", Type.GetType("System.String"))
                    End With
                    DRow = Nothing
                    DRow = DsTmpFAS3.Tables(0).NewRow()
                    DsTmpFAS3.Tables(0).Rows.Add(DRow)
                    With DsTmpFAS3.Tables(0).Rows(0)
                        .Item("OptnType") = "ABB Charges"
                        .Item("OptnTypeID") = "197"
                        .Item("OptnName") = "To A/C Transfer"
                        .Item("OptnID") = "227.021"
                        .Item("TxnType") = "C"
                        .Item("SetlmntID") = "BTFR"
                        .Item("SetlmntOptnName") = "By A/C Transfer"
                        .Item("ContraOprtnID") = DsML.Tables("HeaderLdgr").Rows(0)("OprID")
                        ' The charge is based on the first detail row's Amount.
                        Vamount = DsML.Tables("DetailLdgr").Rows(0)("Amount")

                        ' The charge is 0.5 percent of the excess over 20000, rounded to whole
                        ' tens. Charges is the excess times 0.005 expressed in tens, and the tiny
                        ' addition lifts an exact half above Math.Round's default
                        ' round-half-to-even. Example: 25000 gives excess 5000, Charges 2.5,
                        ' rounded to 3, Amount 30; plain rounding would give 20. An amount that
                        ' rounds to 0, such as 20500 giving 0.25, becomes the minimum of 10.
                        ' Amounts of 20000 or less carry 0 with no minimum.
                        If (Vamount > 20000) Then 'first slab 20000
                            qAmount = Vamount - 20000
                            Charges = (qAmount * 0.005) / 10 '0.5%
                            Amount = Math.Round(Charges + 0.00000000005, 0)
                            Amount = Amount * 10
                            If Amount = 0 Then
                                Amount = "10"
                            End If

                            .Item("Amount") = Amount
                        Else
                            .Item("Amount") = 0
                        End If
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = intInsGrpID
                        .Item("TxnBrID") = DsML.Tables("DetailLdgr").Rows(0)("TxnBrID")
                        .Item("TxnPrdID") = DsML.Tables("DetailLdgr").Rows(0)("TxnPrdID")
                        .Item("TxnACNo") = DsML.Tables("DetailLdgr").Rows(0)("TxnACNo")
                        .Item("TxnJVNo") = DsML.Tables("DetailLdgr").Rows(0)("TxnJVno")
                        .Item("TxnChqNo") = DsML.Tables("DetailLdgr").Rows(0)("TxnChqNo")
                        .Item("TxnChqDt") = DsML.Tables("DetailLdgr").Rows(0)("TxnChqDt")
                        .Item("TxnDraweeBnk") = DsML.Tables("DetailLdgr").Rows(0)("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = DsML.Tables("DetailLdgr").Rows(0)("TxnDraweeBrn")
                        .Item("TxnInFavourof") = DsML.Tables("DetailLdgr").Rows(0)("TxnInFavourof")
                        .Item("ValueDt") = DsML.Tables("DetailLdgr").Rows(0)("ValueDt")
                        .Item("AvailDt") = DsML.Tables("DetailLdgr").Rows(0)("AvailDt")
                        .Item("Narration") = DsML.Tables("DetailLdgr").Rows(0)("Narration")
                        .Item("HdrUnqID") = 1
                        intIGrpSlNo = intIGrpSlNo + 1
                        .Item("InsGrpSlNo") = intIGrpSlNo
                        .Item("GrdRecStatus") = ""
                        .Item("Realised") = ""
                        .Item("RealisedDt") = ""
                        .Item("TxnIDSubSlNo") = "1"
                        .Item("MnLdgrInsGrpID") = intInsGrpID
                        .Item("MnLdgrInsGrpSlNo") = 0
                        .Item("Ldgr") = "INT"
                    End With
                    NewtblBrSlNo = New DataTable("DetailLdgr")
                    NewtblBrSlNo = DsTmpFAS3.Tables(0).Copy
                    DsTmpFAS1.Tables.Add(NewtblBrSlNo)
                    strBrTxnFAS = "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsTmpFAS1) & "</Ledger>"

                    DsTmpFAS2.Tables.Add("TransactionDetails")
                    With DsTmpFAS2.Tables(0).Columns
                        .Add("OprtngBrID", Type.GetType("System.String"))
                        .Add("VchType", Type.GetType("System.String"))
                        .Add("VchNo", Type.GetType("System.String"))
                        .Add("PrdID", Type.GetType("System.String"))
                        .Add("GLHeadID", Type.GetType("System.String"))
                        .Add("AcctID", Type.GetType("System.String"))
                        .Add("AcctBrID", Type.GetType("System.String"))
                        .Add("ValDt", Type.GetType("System.String"))
                        .Add("AvalDt", Type.GetType("System.String"))
                        .Add("TxnType", Type.GetType("System.String"))
                        .Add("DrAmt", Type.GetType("System.String"))
                        .Add("CrAmt", Type.GetType("System.String"))
                        .Add("CyID", Type.GetType("System.String"))
                        .Add("Narration", Type.GetType("System.String"))
                        .Add("InitFrom", Type.GetType("System.String"))
                    End With
                    DRow = Nothing
                    DRow = DsTmpFAS2.Tables(0).NewRow()
                    DsTmpFAS2.Tables(0).Rows.Add(DRow)
                    With DsTmpFAS2.Tables(0).Rows(0)
                        If (DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "BCSH") Then
                            .Item("OprtngBrID") = strOprBrID
                        Else
                            .Item("OprtngBrID") = DsOppML.Tables("HeaderLdgr").Rows(0)("BrID")
                        End If
                        .Item("VchType") = "CVR"
                        .Item("VchNo") = intInsGrpID
                        .Item("PrdID") = "1281"
                        .Item("GLHeadID") = "227.021"
                        .Item("AcctID") = "1"

                        If (DsML.Tables("DetailLdgr").Rows(0)("SetlmntID") = "BCSH") Then
                            .Item("AcctBrID") = strOprBrID
                        Else
                            .Item("AcctBrID") = DsOppML.Tables("HeaderLdgr").Rows(0)("BrID")
                        End If
                        .Item("ValDt") = DsML.Tables("DetailLdgr").Rows(0)("ValueDt")
                        .Item("AvalDt") = DsML.Tables("DetailLdgr").Rows(0)("AvailDt")
                        .Item("TxnType") = "C"
                        .Item("DrAmt") = "0.0"
                        Vamount = DsML.Tables("DetailLdgr").Rows(0)("Amount")

                        ' The voucher repeats the same calculation so it equals the ledger amount,
                        ' except that 20000 or less gives "0.0".
                        If (Vamount > 20000) Then 'first slab 20000
                            qAmount = Vamount - 20000
                            Charges = (qAmount * 0.005) / 10 '0.5%
                            Amount = Math.Round(Charges + 0.00000000005, 0)
                            Amount = Amount * 10
                            If Amount = 0 Then
                                Amount = "10"
                            End If

                            .Item("CrAmt") = Amount
                        Else
                            .Item("CrAmt") = "0.0"
                        End If
                        .Item("CyID") = DsML.Tables("HeaderLdgr").Rows(0)("CyFK")
                        .Item("Narration") = DsML.Tables("DetailLdgr").Rows(0)("Narration")
                        .Item("InitFrom") = "INT"
                    End With

                    strTrfTxnFAS = objTdll.FnXMLInAttrFrmt(DsTmpFAS2)
                    strTrfTxnFAS = FRW.TTXMLMessage.clsXMLMessage.GetTagValue(strTrfTxnFAS, "NewDataSet")

                    ' Here the charge ledger and voucher are both appended without a
                    ' cash-settlement exception.
                    strHdrXml = strHdrXml & strBrTxnFAS
                    strFASXML = strFASXML & strTrfTxnFAS
                End If
                ' Everything gathered for this header is posted in one call, wrapped in NewLdgrDS,
                ' together with an empty HeaderLdgr skeleton in the same wrapping. When every part
                ' was emptied, nothing is posted and StrRet keeps its earlier value, "0" on the
                ' first pass, so the steps below are skipped too. A "0" reply appends localised
                ' resource text to StrErrMsg and returns the accumulated text.
                If strHdrXml <> "" Then
                    strHdrXml = "<NewLdgrDS>" & strHdrXml & "</NewLdgrDS>"
                    strInstLdgrPostSP = "<NewLdgrDS>" & "<Ledger>" & "<NewDataSet>" & "<HeaderLdgr>" & "</HeaderLdgr>" & "</NewDataSet>" & "</Ledger>" & "</NewLdgrDS>"
                    StrRet = FnSAM_sInstLdgrPost(strUnqID, strHdrXml, strInstLdgrPostSP, AllowOverride)
                    If StrRet(0) = "0" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, StrRet(1), "BRExceptions", objTdll.FNReadResource(StrRet(1), strLang, "MSG"), "")
                        StrRet(1) = StrErrMsg
                    End If
                End If

                ' IBT registration follows only a successful posting that has register XML. Its
                ' reply replaces StrRet, so a failure here stops the FAS step.
                If StrRet(0) = "-1" And IsIBT = "Y" And strIBTReg <> "" Then
                    StrRet = FnIBT_sRegister_INS(strUnqID, strIBTReg)
                End If

                ' The voucher is inserted on the operating branch with the stored header's
                ' business date and creator. On success the ledger rows are updated with the FAS
                ' transaction ID, and that reply becomes this header's final status.
                If StrRet(0) = "-1" And strFASXML <> "" Then
                    strFASXML = "<NewDataSet>" & strFASXML & "</NewDataSet>"
                    StrRet = objFAS.FuncInsertVoucherEntry(strUnqID, strOprBrID, strBrDate, strFASXML, strCrtdBy, strLogDt, strFASTxnID)
                    If StrRet(0) = "0" Then
                        StrErrMsg = StrRet(1)
                    Else
                        StrRet = FnSAM_sILFASTxnID_UPD(strUnqID, strFASXML, intInsGrpID, strBrDate, strFASTxnID)
                    End If
                End If

                ' Menus other than DM03 may need a further IBT register entry. The tests below
                ' join FnIsIBTLedger and IsIBT with VB's non-short-circuit And, so the ledger
                ' check runs even for entries already marked IBT.
                If strMnuId <> "DM03" Then
                    Dim StrTPrd As String
                    ' With two or more BO rows, the products of the last, second-to-last, first
                    ' and second rows are checked. With exactly two rows these are rows 1, 0, 0
                    ' and 1.
                    If DsBO.Tables(0).Rows.Count > 1 Then ''13 Sept 2012
                        ' AM5 checks PrdID first and TxnProduct second. A PrdID match uses the INT
                        ' variant of the multi-IBT register, and a TxnProduct match uses the
                        ' interest-account variant.
                        If strMnuId = "AM5" Then
                            'CMS Loan processing
                            Dim strFlPrd As String = ""
                            Dim strOPPFL As String = ""
                            Dim strSkipFl As String = ""
                            Dim strOPSkipFl As String = ""
                            Dim strFlTxnPrd As String = ""
                            Dim strOPPTxnPrd As String = ""
                            Dim strSkipTxnPrd As String = ""
                            Dim strOPSkipTxnPrd As String = ""

                            strFlPrd = DsBO.Tables(0).Rows(DsBO.Tables(0).Rows.Count - 1)("PrdID")
                            strOPPFL = DsBO.Tables(0).Rows(DsBO.Tables(0).Rows.Count - 2)("PrdID")
                            strSkipFl = DsBO.Tables(0).Rows(0)("PrdID")
                            strOPSkipFl = DsBO.Tables(0).Rows(1)("PrdID")

                            strFlTxnPrd = DsBO.Tables(0).Rows(DsBO.Tables(0).Rows.Count - 1)("TxnProduct")
                            strOPPTxnPrd = DsBO.Tables(0).Rows(DsBO.Tables(0).Rows.Count - 2)("TxnProduct")
                            strSkipTxnPrd = DsBO.Tables(0).Rows(0)("TxnProduct")
                            strOPSkipTxnPrd = DsBO.Tables(0).Rows(1)("TxnProduct")

                            If strFlPrd = "738" Or strOPPFL = "738" Or strSkipFl = "738" Or strOPSkipFl = "738" Then
                                ' The first BO row's Option picks the product code passed to
                                ' FnIsIBTLedger: one code for TTFR, TDFT, TCHK and TCSH, another
                                ' for the rest. The same framing call follows either way.
                                If DsBO.Tables(0).Rows(0)("Option") = "TTFR" Or DsBO.Tables(0).Rows(0)("Option") = "TDFT" Or DsBO.Tables(0).Rows(0)("Option") = "TCHK" Or DsBO.Tables(0).Rows(0)("Option") = "TCSH" Then
                                    StrTPrd = "335"
                                    If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                        Call FnFrameIBTRegister_MULIBT_INT(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                    End If
                                Else '28 Sept
                                    StrTPrd = "336"
                                    If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                        Call FnFrameIBTRegister_MULIBT_INT(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                    End If
                                End If
                            ElseIf strFlTxnPrd = "738" Or strOPPTxnPrd = "738" Or strSkipTxnPrd = "738" Or strOPSkipTxnPrd = "738" Then
                                If DsBO.Tables(0).Rows(0)("Option") = "TTFR" Or DsBO.Tables(0).Rows(0)("Option") = "TDFT" Or DsBO.Tables(0).Rows(0)("Option") = "TCHK" Or DsBO.Tables(0).Rows(0)("Option") = "TCSH" Then
                                    StrTPrd = "335"
                                    If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                        Call FnFrameIBTRegister_IBT_INTACCT(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                    End If
                                Else '28 Sept
                                    StrTPrd = "336"
                                    If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                        Call FnFrameIBTRegister_IBT_INTACCT(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                    End If
                                End If
                            End If
                        Else
                            ' Other menus use TxnProduct only. DM160 and DM470 use the clearing
                            ' variants when the first or second row matches and that row's seventh
                            ' column, read by position, is not "0". LM42 uses the loan variant,
                            ' and every other menu uses the plain multi-IBT variant.
                            Dim strFlPrd As String = ""
                            Dim strOPPFL As String = ""
                            Dim strSkipFl As String = ""
                            Dim strOPSkipFl As String = ""

                            strFlPrd = DsBO.Tables(0).Rows(DsBO.Tables(0).Rows.Count - 1)("TxnProduct")
                            strOPPFL = DsBO.Tables(0).Rows(DsBO.Tables(0).Rows.Count - 2)("TxnProduct")
                            strSkipFl = DsBO.Tables(0).Rows(0)("TxnProduct")
                            strOPSkipFl = DsBO.Tables(0).Rows(1)("TxnProduct")

                            If (strSkipFl = "738") And (DsBO.Tables(0).Rows(0)(6) <> "0") And (strMnuId = "DM160" Or strMnuId = "DM470") Then
                                If DsBO.Tables(0).Rows(0)("Option") = "TTFR" Or DsBO.Tables(0).Rows(0)("Option") = "TDFT" Or DsBO.Tables(0).Rows(0)("Option") = "TCHK" Or DsBO.Tables(0).Rows(0)("Option") = "TCSH" Then
                                    StrTPrd = "335"
                                    If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                        Call FnFrameIBTRegister_MULIBT_CLR(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                    End If
                                Else '28 Sept
                                    StrTPrd = "336"
                                    If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                        Call FnFrameIBTRegister_MULIBT_CLR(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                    End If
                                End If
                            ElseIf (strOPSkipFl = "738") And (DsBO.Tables(0).Rows(1)(6) <> "0") And (strMnuId = "DM160" Or strMnuId = "DM470") Then
                                If DsBO.Tables(0).Rows(0)("Option") = "TTFR" Or DsBO.Tables(0).Rows(0)("Option") = "TDFT" Or DsBO.Tables(0).Rows(0)("Option") = "TCHK" Or DsBO.Tables(0).Rows(0)("Option") = "TCSH" Then
                                    StrTPrd = "335"
                                    If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                        Call FnFrameIBTRegister_MULIBT_CLR_1(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                    End If
                                Else '28 Sept
                                    StrTPrd = "336"
                                    If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                        Call FnFrameIBTRegister_MULIBT_CLR_1(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                    End If
                                End If
                            ElseIf strMnuId = "LM42" Then
                                If strFlPrd = "738" Or strOPPFL = "738" Or strSkipFl = "738" Or strOPSkipFl = "738" Then
                                    If DsBO.Tables(0).Rows(0)("Option") = "TTFR" Or DsBO.Tables(0).Rows(0)("Option") = "TDFT" Or DsBO.Tables(0).Rows(0)("Option") = "TCHK" Or DsBO.Tables(0).Rows(0)("Option") = "TCSH" Then
                                        StrTPrd = "335"
                                        If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                            Call FnFrameIBTRegister_MULIBT_LON(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                        End If
                                    Else '28 Sept
                                        StrTPrd = "336"
                                        If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                            Call FnFrameIBTRegister_MULIBT_LON(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                        End If
                                    End If
                                End If
                            Else
                                If strFlPrd = "738" Or strOPPFL = "738" Or strSkipFl = "738" Or strOPSkipFl = "738" Then
                                    If DsBO.Tables(0).Rows(0)("Option") = "TTFR" Or DsBO.Tables(0).Rows(0)("Option") = "TDFT" Or DsBO.Tables(0).Rows(0)("Option") = "TCHK" Or DsBO.Tables(0).Rows(0)("Option") = "TCSH" Then
                                        StrTPrd = "335"
                                        If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                            Call FnFrameIBTRegister_MULIBT(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                        End If
                                    Else '28 Sept
                                        StrTPrd = "336"
                                        If FnIsIBTLedger(strUnqID, StrTPrd) And IsIBT <> "Y" Then
                                            Call FnFrameIBTRegister_MULIBT(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' With a single BO row the register is framed by option. TCSH uses the
                        ' cash variant, TTFR with operation 336 the interest variant, TCHK under
                        ' AM5 the multi-IBT interest variant, and anything else the general
                        ' variant unless the menu is INDUS. Each case first reparses the last
                        ' approval's opposite ledger into DsOppML.
                        If DsBO.Tables(0).Rows(0)("Option") = "TCSH" Then
                            If FnIsIBTLedger(strUnqID, DsBO.Tables(0).Rows(0)("OprID")) And IsIBT <> "Y" Then 'OPPIBT: So change the Opp BO(Grdsave In Calc Level)
                                DsOppML = New DataSet
                                DsOppML = objTdll.FnXMLToDS(FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(1), "Ledger"), "")
                                Call FnFrameIBTRegister_CSH(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                ' The opposite register is inserted only if everything before it
                                ' succeeded. Its reply becomes StrRet, which the final result
                                ' reads unless a later pass replaces it.
                                If StrRet(0) = "-1" Then StrRet = FnIBT_sOppRegister_INS(strUnqID, strIBTReg, "N")
                            End If
                        ElseIf DsBO.Tables(0).Rows(0)("Option") = "TTFR" And DsBO.Tables(0).Rows(0)("OprID") = "336" Then
                            If FnIsIBTLedger(strUnqID, DsBO.Tables(0).Rows(0)("OprID")) And IsIBT <> "Y" Then 'OPPIBT: So change the Opp BO(Grdsave In Calc Level)
                                DsOppML = New DataSet
                                DsOppML = objTdll.FnXMLToDS(FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(1), "Ledger"), "")
                                Call FnFrameIBTRegister_INT(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                If StrRet(0) = "-1" Then StrRet = FnIBT_sOppRegister_INS(strUnqID, strIBTReg, "N")
                            End If
                        ElseIf DsBO.Tables(0).Rows(0)("Option") = "TCHK" And strMnuId = "AM5" Then 'Option="TCHK" And BycashThpytn 'Cms 5
                            If FnIsIBTLedger(strUnqID, DsBO.Tables(0).Rows(0)("AOprtnID")) And IsIBT <> "Y" Then
                                DsOppML = New DataSet
                                DsOppML = objTdll.FnXMLToDS(FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(1), "Ledger"), "")
                                Call FnFrameIBTRegister_MULIBT_INT(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                            End If
                        Else
                            'Main Difference - CMS Attrb(strHdrXML)-CBS Attrb(StrRst(1))
                            If FnIsIBTLedger(strUnqID, DsBO.Tables(0).Rows(0)("AOprtnID")) And IsIBT <> "Y" And strMnuId <> "INDUS" Then 'OPPIBT: So change the Opp BO(Grdsave In Calc Level)
                                '14 Dec 2013
                                DsOppML = New DataSet
                                DsOppML = objTdll.FnXMLToDS(FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(1), "Ledger"), "")
                                Call FnFrameIBTRegister(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                If StrRet(0) = "-1" Then StrRet = FnIBT_sOppRegister_INS(strUnqID, strIBTReg, "N")
                            End If
                        End If
                    End If

                    ' A TCHK option is also registered here when approval is not "N", except under
                    ' AM5 and except for a single BO row already registered above.
                    If strResApp <> "N" And strMnuId <> "AM5" And (DsBO.Tables(0).Rows.Count > 1 Or strMnuId = "INDUS") Then
                        If DsBO.Tables(0).Rows(0)("Option") = "TCHK" Then
                            If FnIsIBTLedger(strUnqID, DsBO.Tables(0).Rows(0)("AOprtnID")) And IsIBT <> "Y" Then
                                DsOppML = New DataSet
                                DsOppML = objTdll.FnXMLToDS(FRW.TTXMLMessage.clsXMLMessage.GetTagValue(StrRst(1), "Ledger"), "")
                                Call FnFrameIBTRegister(strUnqID, DsML, strIBTXml, strIBTFAS, strIBTReg, strResApp, strPurp)
                                If StrRet(0) = "-1" Then StrRet = FnIBT_sOppRegister_INS(strUnqID, strIBTReg, "N")
                            End If
                        End If
                    End If
                End If
            Next
#End Region

            ' The result reflects only the last StrRet. On "-1" it returns the group number, IBT
            ' number and FAS transaction ID. Otherwise it returns status and message, with the IBT
            ' slot emptied and the fourth slot left as it was.
            If StrRet(0) = "-1" Then
                StrRtnILP(0) = "-1"
                StrRtnILP(1) = CStr(intInsGrpID)
                StrRtnILP(2) = strIBTNo
                StrRtnILP(3) = strFASTxnID ''21 Jul 2011
            Else
                StrRtnILP(0) = StrRet(0)
                StrRtnILP(2) = ""
                StrRtnILP(1) = StrRet(1)
            End If
            Return StrRtnILP
        Catch ex As Exception
            ' Throw without an argument re-raises the same exception with its original stack
            ' trace.
            Throw
        Finally
            ' Runs on every exit, including the early returns after failed validation or ledger
            ' approval and any exception. It clears the shared header and detail datasets so no
            ' later call reads this entry's data through them.
            DsHdr = Nothing
            DsDet = Nothing
        End Try
    End Function
End Class
