' Updates an instrument ledger entry in two phases over class-level state. First, the rows
' described by the delete XML are grouped by header and ledger index and passed to
' FnCallDelLdgrDetl, building the reversal ledger XML in strODelXML. Second, each header from
' FnGenHdrDetails is rebuilt from its header, detail and FAS XML, gets its row versions, and goes
' through business-rule validation. The back-office rows are then regrouped per ledger through
' FnConvertDS and FnCallUpdLdgrDetl, and the new ledger XML is posted together with the reversal
' XML, followed by an optional FAS voucher. A "0" status from validation or a ledger update
' returns at once; otherwise the final status decides what goes into the returned array.
Imports System.Data.SqlClient
Imports WELNONOFRW.FRW
Imports TTDataAccess.CSTWrapper

Partial Public Class clsInstLdgrPosting
#Region "FnUpdateInstLdgrEntry"
    'Purpose: To Update Instrument Ledger Entry in all Posted Ledgers
    Public Function FnUpdateInstLdgrEntry(ByVal strUnqID As String, ByVal strXml As String, ByVal strMnLdgr As String, ByVal strPurp As String, ByVal AllowOverride As Boolean, Optional ByVal IntCshInsGrpSlNo As Integer = 0) As String()
        ' Passed into every FnGetLdgr, FnSAM_sSelIDHAcctDet and FnConvertDS call in both phases;
        ' no statement in this method assigns it directly.
        Dim intNumLdgr As Integer
        Dim strUsrId As String
        ' Holds the reversal ledger XML from the delete phase; it is posted together with the new
        ' ledger XML and then reset to an empty header shell, so it is sent with only one post.
        Dim strODelXML As String
        Dim TmpXml As String
        Dim DRow As DataRow
        Dim DsDel As DataSet
        Dim DsHDEL As DataSet
        ' DsTmpI, DsInstLdgrLen and cshDs are parallel arrays indexed by the ledger index that
        ' FnGetLdgr returns; every loop over them starts at 1, so slot 0 is never used.
        Dim DsTmpI() As DataSet
        Dim DsInstLdgrLen() As DataSet
        Dim cshDs() As DataSet
        Dim DTblDDEL As DataTable
        Dim intCol As Integer
        Dim K As Integer
        Dim i As Integer
        Dim arr() As String
        Dim ClsStr() As String
        Dim DsTmp As DataSet
        Dim intRow As Integer
        Dim j As Integer
        Dim DsInstLdgr As DataSet
        Dim DsHDET As DataSet
        Dim kk As Integer
        Dim intK As Integer
        Dim intDCol As Integer

        Try
            ' Results of the account lookups are read as element 0 = status ("-1" on success),
            ' element 1 = product and element 2 = account.
            ReDim ClsStr(2)
            ' arr maps a ledger index to the ledger code passed to FnCallDelLdgrDetl; for example,
            ' index 1 gives "CSH" and index 5 gives "IDH". Index 0 is left empty.
            ReDim arr(10)
            DTblDDEL = New DataTable
            DsDel = New DataSet
            DsHDEL = New DataSet
            DsHdr = New DataSet
            DsDet = New DataSet

            ' The caller's main ledger is saved because strMnLdgr is replaced per header by the
            ' product-category lookup; each header restarts from this saved value.
            strOldMnLdgr = strMnLdgr
            strAPurp = strPurp

            DsHdr = New DataSet
            DsDet = New DataSet
            strFASTxnID = ""

            ' If neither phase assigns StrRet, the method ends with status "0".
            StrRet(0) = "0"
            intInsGrpID = 0
            intInsGrpSlNo = 0
            arr(1) = "CSH"
            arr(2) = "BRS"
            arr(3) = "DEP"
            arr(4) = "LON"
            arr(5) = "IDH"
            arr(6) = "IBT"
            arr(7) = "FAM"
            arr(8) = "INS"
            arr(9) = "CUS"
            arr(10) = "INT"

            ' Ten slots plus the unused slot 0 line up with arr(1) to arr(10).
            ReDim DsInstLdgrLen(10)
            ReDim DsTmpI(10)
            ReDim cshDs(10)
            ' Must run before strBOXml, strDelXML, strHdrFlds and the related fields are read
            ' below.
            FnAsgnXMLToStrVar(strUnqID, strXml, strMnLdgr, "")

            ' The base serial comes from the last back-office row's InsGrpSlNo and is raised to
            ' IntCshInsGrpSlNo if that is larger. For example, a last row of 3 and a caller value
            ' of 5 give 5, and intIGrpSlNo becomes 10. Each matching back-office row later
            ' increments it, so new serials continue from 6, 7 and so on.
            If strBOXml <> "" Then
                DsBO = objTdll.FnXMLToDS(strBOXml, "")
                ' Rows.Count - 1 is -1 on an empty table, so back-office XML that is present must
                ' carry at least one row.
                intBCInsGrpSlNo = DsBO.Tables(0).Rows(DsBO.Tables(0).Rows.Count - 1).Item("InsGrpSlNo")
                If IntCshInsGrpSlNo > intBCInsGrpSlNo Then
                    intBCInsGrpSlNo = IntCshInsGrpSlNo
                End If
                intIGrpSlNo = intBCInsGrpSlNo * 2
            End If
            ' DsDel is always parsed; the comparison with the empty NewDataSet literal decides
            ' whether there is anything to reverse.
            DsDel = objTdll.FnXMLToDS(strDelXML, "")
            If strDelXML <> "<NewDataSet></NewDataSet>" Then

                ' FnGenDelHdrDetails fills dsDelHdr; the loop below reads HdrUnqID, IsIDH, CyFk,
                ' PrdID and CshrID from each of its rows.
                FnGenDelHdrDetails(strUnqID, dsDelHdr, strLedgr, strDelXML, strHdrFlds, strMnLdgr)

                For intHdrRws = 0 To dsDelHdr.Tables(0).Rows.Count - 1
                    intHdrUnqID = dsDelHdr.Tables(0).Rows(intHdrRws).Item("HdrUnqID")
                    IsExists = dsDelHdr.Tables(0).Rows(intHdrRws).Item("IsIDH")
                    strCyID = dsDelHdr.Tables(0).Rows(intHdrRws).Item("CyFk")
                    ' With no Exit For, the last delete row that matches this header supplies
                    ' strSetlmntID. The back-office loop in the post phase keeps the first match
                    ' instead.
                    For i = 0 To DsDel.Tables(0).Rows.Count - 1
                        If DsDel.Tables(0).Rows(i).Item("HdrUnqID") = intHdrUnqID Then
                            strSetlmntID = DsDel.Tables(0).Rows(i).Item("Option")
                        End If
                    Next

                    strPrdID = dsDelHdr.Tables(0).Rows(intHdrRws).Item("PrdID")
                    strActMnLdgr = strOldMnLdgr
                    strMnLdgr = strOldMnLdgr
                    ' VB evaluates And before Or, so the category lookup runs for any ledger other
                    ' than CSH and SUN, and for CSH unless the settlement is TCSH or BCSH. For
                    ' example, CSH with TCSH keeps "CSH", while DEP is always looked up. A "-1"
                    ' result replaces strMnLdgr with element 2.
                    If strOldMnLdgr <> "CSH" And strOldMnLdgr <> "SUN" Or (strOldMnLdgr = "CSH" And strSetlmntID <> "TCSH" And strSetlmntID <> "BCSH") Then
                        strActLdgr = FnSAM_sGetPrdCatgy(strUnqID, strPrdID)
                        If strActLdgr(0) = "-1" Then
                            strMnLdgr = strActLdgr(2)
                        End If
                    End If

                    DTblDDEL = New DataTable
                    DTblDDEL.TableName = "HeaderLdgr"
                    DsHdr.Tables.Add(DTblDDEL)

                    DRow = DsHdr.Tables(0).NewRow
                    DsHdr.Tables(0).Rows.Add(DRow)

                    ' Every column of the current dsDelHdr row is copied into DsHdr by column name
                    ' through FnAssignToDS.
                    For intCol = 0 To dsDelHdr.Tables(0).Columns.Count - 1
                        FnAssignToDS(DsHdr, dsDelHdr.Tables(0).Columns(intCol).ToString(), dsDelHdr.Tables(0).Rows(intHdrRws).Item(intCol), 0, "Y")
                    Next

                    FnAssignToDS(DsHdr, "FrmIDH", IsExists, 0, "N")

                    ' Runs before the copy into DsML, so any change it makes to DsHdr is carried
                    ' into the ledger XML.
                    If strMnLdgr = "CSH" Then
                        FnMnLdgrXml(DsHdr, DsDel)
                    End If

                    DsML = New DataSet
                    ' DsML is a copy, so the account and product overrides below change only the
                    ' ledger XML; TxnID, InsGrpID, OprID and Ldgr are still read from DsHdr.
                    DsML = DsHdr.Copy
                    ' When IDH fetch is on, a successful main instrument ledger lookup sets AcctID
                    ' from element 2 and PrdID from element 1.
                    If strIDHFetch = "Y" Then
                        ClsStr = FnSAM_sMnInstLdgrDet_SEL(strUnqID, strOprBrID, intInsGrpID, strBusnDt, strMnLdgr, 0)
                        If ClsStr(0) = "-1" Then
                            DsML.Tables(0).Rows(0).Item("AcctID") = ClsStr(2)
                            DsML.Tables(0).Rows(0).Item("PrdID") = ClsStr(1)
                        End If
                    End If
                    ' Vault purpose selects the vault account by branch and currency, and cash
                    ' purpose selects the cashier's cash account; both apply only on a CSH ledger.
                    ' In every other case the ReDim leaves three Nothing elements, so the "-1"
                    ' test below fails and nothing is overridden.
                    If UCase(strPurp) = "VAULT" And UCase(strMnLdgr) = "CSH" Then
                        strCshDet = FnCSH_sSelVaultAcctDetl(strUnqID, strOprBrID, strCyID)
                    ElseIf UCase(strPurp) = "CSH" And UCase(strMnLdgr) = "CSH" Then
                        strCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, dsDelHdr.Tables(0).Rows(intHdrRws).Item("CshrID"), strCyID)
                    Else
                        ReDim strCshDet(2)
                    End If
                    ' Applied after the IDH override, so the cash or vault account takes
                    ' precedence when both lookups succeed.
                    If strCshDet(0) = "-1" Then
                        DsML.Tables(0).Rows(0).Item("BrID") = strOprBrID
                        DsML.Tables(0).Rows(0).Item("AcctID") = strCshDet(1)
                        DsML.Tables(0).Rows(0).Item("PrdID") = strCshDet(2)
                    End If

                    If strDelXML <> "<NewDataSet></NewDataSet>" Then
                        ' FnAssgnDelDs receives the delete rows and intHdrUnqID; the loop below
                        ' still checks HdrUnqID row by row.
                        FnAssgnDelDs(DTblDDEL, DsDel, intHdrUnqID)
                        If DTblDDEL.Rows.Count > 0 Then
                            DTblDDEL.TableName = "DetailLdgr"
                            IsExists = dsDelHdr.Tables(0).Rows(intHdrRws).Item("IsIDH")
                            ' Each detail row takes the header's Ldgr value in this added column.
                            DTblDDEL.Columns.Add("Ldgr", Type.GetType("System.String"))
                            For K = 0 To DTblDDEL.Rows.Count - 1
                                DTblDDEL.Rows(K).Item("Ldgr") = DsHdr.Tables(0).Rows(0).Item("Ldgr")
                                If DTblDDEL.Rows(K).Item("HdrUnqID") = intHdrUnqID Then
                                    strPrdID = DTblDDEL.Rows(K).Item("TxnPrdID")
                                    intL = FnGetLdgr(intNumLdgr, strUnqID, DTblDDEL.Rows(K).Item("SetlmntID"), strPrdID, strOprID, intMnLdgr, strMnPrdID)
                                    ' Ledger index 5 (arr code "IDH") replaces the detail product
                                    ' and account with the IDH account found for the main product.
                                    If intL = 5 Then
                                        ClsStr = FnSAM_sSelIDHAcctDet(strUnqID, intNumLdgr, strMnPrdID)
                                        If ClsStr(0) = "-1" Then
                                            DTblDDEL.Rows(K).Item("TxnPrdID") = ClsStr(1)
                                            DTblDDEL.Rows(K).Item("TxnACNo") = ClsStr(2)
                                        End If
                                    End If
                                    strGrdRecStatus = DTblDDEL.Rows(K).Item("GrdRecStatus")
                                    DsML.Tables("HeaderLdgr").Rows(0).Item("BrID") = DsDel.Tables(0).Rows(K).Item("BrID")
                                    DsML.Tables("HeaderLdgr").Rows(0).Item("BrID") = strOprBrID
                                    ' HdrUnqID, and outside the vault/cash-on-CSH case PrdID and
                                    ' AcctID, are read from DsDel at the same index K as the
                                    ' detail row, so the header ends up with the values of the
                                    ' last matching row.
                                    DsML.Tables("HeaderLdgr").Rows(0).Item("HdrUnqID") = DsDel.Tables(0).Rows(K).Item("HdrUnqID")
                                    If Not ((UCase(strPurp) = "VAULT" Or UCase(strPurp) = "CSH") And UCase(strMnLdgr) = "CSH") Then
                                        DsML.Tables("HeaderLdgr").Rows(0).Item("PrdID") = DsDel.Tables(0).Rows(K).Item("PrdID")
                                        DsML.Tables("HeaderLdgr").Rows(0).Item("AcctID") = DsDel.Tables(0).Rows(K).Item("AcctID")
                                    End If
                                    ' Detail status "BU" or "D" marks the header "WO", and "WH"
                                    ' carries over as "WH"; any other status leaves the header
                                    ' status as copied.
                                    If strGrdRecStatus = "BU" Or strGrdRecStatus = "D" Then
                                        DsML.Tables("HeaderLdgr").Rows(0).Item("GrdRecStatus") = "WO"
                                    ElseIf strGrdRecStatus = "WH" Then
                                        DsML.Tables("HeaderLdgr").Rows(0).Item("GrdRecStatus") = "WH"
                                    End If
                                End If
                            Next

                            ' A DataTable can belong to only one DataSet, so DsODel receives a
                            ' separate copy of the attached DetailLdgr table.
                            DsML.Tables.Add(DTblDDEL)
                            DTblDDEL = New DataTable
                            DTblDDEL = DsML.Tables("DetailLdgr").Copy
                            DsODel = New DataSet
                            DsODel.Tables.Add(DTblDDEL)

                            ' The reversal XML is the attribute-format header and detail tables
                            ' wrapped in a Ledger element.
                            strODelXML = "<Ledger>" & FnXMLInAttrFrmt(DsML) & "</Ledger>"
                        Else
                            strODelXML = "<Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger>"
                        End If
                    Else
                        strODelXML = "<Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger>"
                    End If
                    DTblDet = New DataTable
                    ' In this second pass, each delete row for the header is sorted into
                    ' DsInstLdgrLen by the ledger index returned from FnGetLdgr, using FnDescrRow.
                    If DsDel.Tables.Count > 0 Then
                        If DsDel.Tables(0).Rows.Count > 0 Then
                            For i = 0 To DsDel.Tables(0).Rows.Count - 1
                                If DsDel.Tables(0).Rows(i).Item("HdrUnqID") = intHdrUnqID Then
                                    strSetlmntID = DsDel.Tables(0).Rows(i).Item("Option")
                                    ' A cash main ledger takes the product from PrdID; any other
                                    ' ledger takes it from TxnProduct.
                                    If strMnLdgr = "CSH" Then
                                        strPrdID = DsDel.Tables(0).Rows(i).Item("PrdID")
                                    Else
                                        strPrdID = DsDel.Tables(0).Rows(i).Item("TxnProduct")
                                    End If
                                    IsExists = DsDel.Tables(0).Rows(i).Item("IsIDH")
                                    strTmpVch = DsDel.Tables(0).Rows(i).Item("TmpVch")
                                    intMnLdgr = intMnLdgr
                                    intLdgrIdx = FnGetLdgr(intNumLdgr, strUnqID, strSetlmntID, strPrdID, DsHdr.Tables(0).Rows(0).Item("OprID"), intMnLdgr, strMnPrdID)
                                    FnDescrRow(DsInstLdgrLen, intLdgrIdx, DsDel.Tables(0).Rows(i), DsHdr.Tables(0).Rows(0).Item("TxnID"), DsHdr.Tables(0).Rows(0).Item("InsGrpID"), strMnLdgr)

                                End If
                            Next
                            ' For each filled ledger slot, the grouped rows are copied and
                            ' converted into cshDs and DsTmpI, then passed to FnCallDelLdgrDetl
                            ' with that slot's ledger code.
                            For i = 1 To DsInstLdgrLen.Length - 1
                                If DsInstLdgrLen(i) IsNot Nothing Then
                                    DsTmpI(i) = DsInstLdgrLen(i).Copy
                                    FnConvertDS(strUnqID, strMnLdgr, intNumLdgr, cshDs, DsTmpI, DsHdr, DsInstLdgrLen, i, intHdrRws)

                                    ' For the IDH slot, the main-ledger serial is forced to "0" in
                                    ' both datasets before the delete call.
                                    If i = 5 Then
                                        cshDs(i).Tables(0).Rows(0).Item("MnLdgrInsGrpSlNo") = "0"
                                        DsTmpI(i).Tables(0).Rows(0).Item("MnLdgrInsGrpSlNo") = "0"
                                    End If

                                    StrRet = FnCallDelLdgrDetl(strUnqID, cshDs, DsTmpI, i, strAppTag, arr(i), strMnuId, strLogDt)
                                    ' An "N" in element 2 discards the reversal XML built so far,
                                    ' and element 1 is then appended. For example, if slot 1
                                    ' returns "N" and slot 5 returns X, the result is just X.
                                    If StrRet(2) = "N" Then
                                        strODelXML = ""
                                    End If
                                    If StrRet(1) <> "" Then
                                        strODelXML = strODelXML + StrRet(1)
                                    End If
                                End If
                                ' Slots are cleared after every pass so the next header starts its
                                ' grouping empty.
                                cshDs(i) = Nothing
                                DsTmpI(i) = Nothing
                            Next
                            For i = 1 To DsInstLdgrLen.Length - 1
                                DsInstLdgrLen(i) = Nothing
                            Next
                        End If
                    End If
                Next
            Else
                ' When there is nothing to delete, an empty header shell is posted as the reversal
                ' XML.
                strODelXML = "<Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger>"
            End If
            'Get HDR and DET XMl Tag
            FnGenHdrDetails(dsHdrDet, strBOXml, strHdrFlds, strOprBrID, strBusnDt, strLogDt, strUserID, strMnLdgr)

            ' A "0" from the approval check sets strAppTag to "Y". That tag controls the clearing
            ' of Realised fields below and is passed to FnCallUpdLdgrDetl.
            StrRet = objUnAuth.FnChkApprvTXN(strUnqID, FnRtnXMLForApprvl)
            If StrRet(0) = "0" Then
                strAppTag = "Y"
            Else
                strAppTag = "N"
            End If

            ' Post phase: one rebuild, validation and posting pass for each header row.
            For intHdrRws = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                intHdrUnqID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("HdrUnqID")
                strCyID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("CyFk")
                ' The first back-office row matching the header supplies the settlement option.
                For i = 0 To DsBO.Tables(0).Rows.Count - 1
                    If DsBO.Tables(0).Rows(i).Item("HdrUnqID") = intHdrUnqID Then
                        strSetlmntID = DsBO.Tables(0).Rows(i).Item("Option")
                        Exit For
                    End If
                Next
                strPrdID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("PrdID")
                strActMnLdgr = strOldMnLdgr
                strMnLdgr = strOldMnLdgr
                ' Same category rule as the delete phase: CSH keeps its ledger only for TCSH or
                ' BCSH settlements, and SUN always keeps it.
                If strOldMnLdgr <> "CSH" And strOldMnLdgr <> "SUN" Or (strOldMnLdgr = "CSH" And strSetlmntID <> "TCSH" And strSetlmntID <> "BCSH") Then
                    strActLdgr = FnSAM_sGetPrdCatgy(strUnqID, strPrdID)
                    If strActLdgr(0) = "-1" Then
                        strMnLdgr = strActLdgr(2)
                    End If
                End If
                ' Null TxnID and FASTxnID become "", because assigning DBNull to a String raises
                ' an InvalidCastException.
                If dsHdrDet.Tables(0).Rows(intHdrRws).IsNull("TxnID") Then
                    strTxnID = ""
                Else
                    strTxnID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("TxnID")
                End If
                If dsHdrDet.Tables(0).Rows(intHdrRws).IsNull("FASTxnID") Then
                    strFASTxnID = ""
                Else
                    strFASTxnID = dsHdrDet.Tables(0).Rows(intHdrRws).Item("FASTxnID")
                End If

                strJVNo = dsHdrDet.Tables(0).Rows(intHdrRws).Item("JVNo")
                ' strOprID starts from strOldOprID for each header and is replaced from the header
                ' XML when one is returned.
                strOprID = strOldOprID
                ' StrHdrXML, strDetXML and strFASXML are tested right after this call, and the
                ' steps below depend on which of them are non-empty.
                FnGetLdgrXml(strTxnID, strLedgr, StrHdrXML, strDetXML, strFASXML, intHdrRws, dsHdrDet, strUnqID, strOprBrID, strBusnDt, strMnLdgr)
                If StrHdrXML <> "" Then

                    DsHdr = objTdll.FnXMLToDS(StrHdrXML, "")

                    ' OprID, branch, business date, creator and JVNo are captured here for
                    ' FnGetLdgr, the FAS voucher and the FAS transaction update.
                    strOprID = DsHdr.Tables(0).Rows(0).Item("OprID")
                    strBrID = DsHdr.Tables(0).Rows(0).Item("OprBrID")
                    strBrDate = DsHdr.Tables(0).Rows(0).Item("BusnsDt")
                    strUsrId = DsHdr.Tables(0).Rows(0).Item("CrtdBy")
                    strJVNo = DsHdr.Tables(0).Rows(0).Item("JVNo")
                    FnAssignToDS(DsHdr, "HdrUnqID", "", 0, "N")
                    FnAssignToDS(DsHdr, "FrmIDH", IsExists, 1, "N")
                End If
                ' A "Y" from the cash-exchange check drops the FAS XML, so no voucher is posted
                ' for this header unless FAS text is appended later.
                If FnSAM_sGetCshExBOID(strUnqID, strOprID) = "Y" Then
                    strIsCshEx = "Y"
                    strFASXML = ""
                End If

                ' The FAS fragment is wrapped in NewDS so it parses; without one, DsFas has no
                ' tables and every DsFas block below is skipped.
                If strFASXML <> "" Then
                    strTFas = "<NewDS>" & strFASXML & "</NewDS>"
                    DsFas = objTdll.FnXMLToDS(strTFas, "")
                Else
                    DsFas = New DataSet
                End If
                ' The ledger is rebuilt, versioned and validated only when detail XML exists.
                If strDetXML <> "" Then
                    DsDet = objTdll.FnXMLToDS(strDetXML, "")
                    If strMnLdgr = "CSH" Then
                        FnMnLdgrXml(DsHdr, DsDet)
                    End If

                    ' The main product is taken before any override and is used for the ledger
                    ' lookups and the IDH account lookups below.
                    strMnPrdID = DsHdr.Tables(0).Rows(0).Item("PrdID")
                    DsML = DsHdr.Copy
                    If strIDHFetch = "Y" Then
                        ClsStr = FnSAM_sMnInstLdgrDet_SEL(strUnqID, strOprBrID, intInsGrpID, strBusnDt, strMnLdgr, 0)
                        If ClsStr(0) = "-1" Then
                            DsML.Tables(0).Rows(0).Item("AcctID") = ClsStr(2)
                            DsML.Tables(0).Rows(0).Item("PrdID") = ClsStr(1)

                            ' The first FAS row gets the same IDH account and product, and
                            ' strFASXML is regenerated as the inner content of NewDS.
                            If DsFas.Tables.Count <> 0 Then

                                If Not DsFas.Tables(0).Rows.Count = 0 Then


                                    DsFas.Tables(0).Rows(0).Item("AcctID") = ClsStr(2)

                                    DsFas.Tables(0).Rows(0).Item("PrdID") = ClsStr(1)


                                    strFASXML = TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")


                                End If

                            End If
                        End If

                    End If

                    If UCase(strPurp) = "VAULT" And UCase(strMnLdgr) = "CSH" Then
                        strCshDet = FnCSH_sSelVaultAcctDetl(strUnqID, strOprBrID, strCyID)

                    ElseIf UCase(strPurp) = "CSH" And UCase(strMnLdgr) = "CSH" Then
                        strCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("CshrID"), strCyID)

                    Else
                        ReDim strCshDet(2)
                    End If

                    ' A successful vault or cash lookup overrides the header branch, account and
                    ' product, and the same values are written into the FAS dataset.
                    If strCshDet(0) = "-1" Then

                        DsML.Tables(0).Rows(0).Item("BrID") = strOprBrID
                        DsML.Tables(0).Rows(0).Item("AcctID") = strCshDet(1)
                        DsML.Tables(0).Rows(0).Item("PrdID") = strCshDet(2)


                        If DsFas.Tables.Count <> 0 Then

                            If Not DsFas.Tables(0).Rows.Count = 0 Then

                                FnAssignToDS(DsFas, "AcctBrID", strOprBrID, 1, "N")

                                FnAssignToDS(DsFas, "AcctID", strCshDet(1), 1, "N")

                                FnAssignToDS(DsFas, "PrdID", strCshDet(2), 1, "N")

                            End If

                        End If

                    End If

                    ' The table is renamed so the later lookups by the name "HeaderLdgr" find it.
                    DsML.Tables(0).TableName = "HeaderLdgr"

                    ' The header is marked "U"; a detail row with status "NI" turns it to "I"
                    ' below.
                    FnAssignToDS(DsML, "GrdRecStatus", "U", 1, "N")

                    DTblDDEL = New DataTable
                    ' Working copy of the detail rows; TxnIDSubSlNo is renumbered 1, 2, 3… in row
                    ' order.
                    DTblDDEL = DsDet.Tables(0).Copy
                    DTblDDEL.TableName = "DetailLdgr"

                    IsExists = dsHdrDet.Tables(0).Rows(intHdrRws).Item("IsIDH")
                    For K = 0 To DTblDDEL.Rows.Count - 1
                        DTblDDEL.Rows(K).Item("TxnIDSubSlNo") = K + 1
                        ' The IDH account swap runs only when the category lookup left the main
                        ' ledger unchanged and the row resolves to ledger index 5.
                        If strMnLdgr = strActMnLdgr Then
                            strPrdID = DTblDDEL.Rows(K).Item("TxnPrdID")
                            intL = FnGetLdgr(intNumLdgr, strUnqID, DTblDDEL.Rows(K).Item("SetlmntID"), strPrdID, strOprID, intMnLdgr, strMnPrdID)
                            If intL = 5 And strMnLdgr = strActMnLdgr Then
                                If intL = 5 Then
                                    ClsStr = FnSAM_sSelIDHAcctDet(strUnqID, intNumLdgr, strMnPrdID)
                                Else
                                    ClsStr = FnSAM_sSelIDHAcctDet(strUnqID, intNumLdgr, strPrdID)
                                End If
                                If ClsStr(0) = "-1" Then
                                    DTblDDEL.Rows(K).Item("TxnPrdID") = ClsStr(1)
                                    DTblDDEL.Rows(K).Item("TxnACNo") = ClsStr(2)
                                End If
                            End If
                        End If

                        ' For a VAULT main ledger, each detail row takes the cashier's cash
                        ' account and has its side flipped: "C" becomes "D", and any other value
                        ' becomes "C".
                        If strOldMnLdgr = "VAULT" Then
                            strCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, dsHdrDet.Tables(0).Rows(intHdrRws).Item("CshrID"), strCyID)
                            If strCshDet(0) = "-1" Then
                                DTblDDEL.Rows(K).Item("TxnACNo") = strCshDet(1)
                                DTblDDEL.Rows(K).Item("TxnPrdID") = strCshDet(2)

                                If DTblDDEL.Rows(K).Item("TxnType") = "C" Then
                                    DTblDDEL.Rows(K).Item("TxnType") = "D"
                                Else
                                    DTblDDEL.Rows(K).Item("TxnType") = "C"
                                End If

                            End If

                        End If

                        ' Realised data is cleared when approval is required, unless AutoCr is "N"
                        ' while IsIDH is not "Y".
                        If (strAppTag = "Y") And ((strAutoCr = "N" And IsExists = "Y") Or strAutoCr <> "N") Then
                            DTblDDEL.Rows(K).Item("Realised") = ""
                            DTblDDEL.Rows(K).Item("RealisedDt") = ""
                        End If
                        strGrdRecStatus = DTblDDEL.Rows(K).Item("GrdRecStatus")

                        ' "NI" becomes "I" on both the row and the header; "MI" becomes "I" on the
                        ' row only.
                        If strGrdRecStatus = "NI" Then
                            DTblDDEL.Rows(K).Item("GrdRecStatus") = "I"
                            DsML.Tables("HeaderLdgr").Rows(0).Item("GrdRecStatus") = "I"

                        ElseIf strGrdRecStatus = "MI" Then
                            DTblDDEL.Rows(K).Item("GrdRecStatus") = "I"

                        End If

                    Next

                    ' The first FAS row swaps sides for a VAULT ledger. For example, "D" with
                    ' DrAmt 500 becomes "C" with CrAmt 500 and DrAmt 0.
                    If strOldMnLdgr = "VAULT" Then

                        If DsFas.Tables.Count <> 0 Then

                            If Not DsFas.Tables(0).Rows.Count = 0 Then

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
                    ' Regenerated only when FAS text is present, so an earlier cash-exchange
                    ' clearing stays in effect.
                    If strFASXML <> "" Then
                        strFASXML = TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsFas), "NewDS")
                    End If

                    DsML.Tables.Add(DTblDDEL)

                    TmpXml = FnXMLInAttrFrmt(DsML)
                    TmpXml = "<Ledger>" & TmpXml & "</Ledger>"

                    ' A non-"0" result returns rows whose RVersion is copied onto each header row
                    ' with the same TxnID, BrID, PrdID and AcctID.
                    StrLclRet = objBnkSys.FnSAM_sGetAcctRVER(strUnqID, TmpXml, "")

                    If StrLclRet(0) <> "0" Then

                        DsTmp = New DataSet

                        DsTmp = objTdll.FnXMLToDS(StrLclRet(1), "")

                        For intRow = 0 To DsML.Tables("HeaderLdgr").Rows.Count - 1

                            For j = 0 To DsTmp.Tables(0).Rows.Count - 1

                                If DsML.Tables("HeaderLdgr").Rows(intRow).Item("TxnID") = DsTmp.Tables(0).Rows(j).Item("TxnID") And DsML.Tables("HeaderLdgr").Rows(intRow).Item("BrID") = DsTmp.Tables(0).Rows(j).Item("BrID") And DsML.Tables("HeaderLdgr").Rows(intRow).Item("PrdID") = DsTmp.Tables(0).Rows(j).Item("PrdID") And DsML.Tables("HeaderLdgr").Rows(intRow).Item("AcctID") = DsTmp.Tables(0).Rows(j).Item("AcctID") Then

                                    DsML.Tables("HeaderLdgr").Rows(intRow).Item("RVersion") = DsTmp.Tables(0).Rows(j).Item("RVersion")

                                End If
                            Next

                        Next

                    End If
                    TmpXml = objTdll.FnXMLInAttrFrmt(DsML)
                    ' Business-rule validation receives the ledger XML followed by strAppXml
                    ' inside NewLdgrDS.
                    strBrXml = "<NewLdgrDS><Ledger>" & TmpXml & strAppXml & "</Ledger></NewLdgrDS>"
                    TmpXml = "<Ledger>" & TmpXml & "</Ledger>"

                    StrLclRet = objBRVld.FnBrValidation(strOprID, strBrXml, StrOprTag, strUnqID, strLang, AllowOverride, strSchemaCaptn, strLogDt, strUserID, "BO", strOprBrID)

                    ' A "0" from validation returns its message at once; headers already posted in
                    ' earlier iterations stay posted.
                    If StrLclRet(0) = "0" Then
                        TmpXml = ""
                        StrRet(0) = StrLclRet(0)
                        StrRet(1) = StrLclRet(1)
                        StrRtnILP(0) = StrRet(0)
                        StrRtnILP(1) = StrRet(1)
                        Return StrRtnILP

                    End If

                End If
                If strBOXml <> "" Then
                    DsBO = objTdll.FnXMLToDS(strBOXml, "")
                End If
                DTblDet = New DataTable

                If DsBO.Tables.Count > 0 Then

                    If DsBO.Tables(0).Rows.Count > 0 Then

                        For i = 0 To DsBO.Tables(0).Rows.Count - 1

                            If DsBO.Tables(0).Rows(i).Item("HdrUnqID") = intHdrUnqID Then

                                ' This counter increases for every matching row across all
                                ' headers, giving each new group row its serial.
                                intBCInsGrpSlNo = intBCInsGrpSlNo + 1
                                intIGrpSNo = DsBO.Tables(0).Rows(i).Item("InsGrpSlNo")
                                IsExists = DsBO.Tables(0).Rows(i).Item("IsIDH")
                                strTmpVch = DsBO.Tables(0).Rows(i).Item("TmpVch")

                                ' BTFR and TTFR are swapped, and every other option passes through
                                ' unchanged; for example, "BTFR" resolves to "TTFR".
                                If DsBO.Tables(0).Rows(i).Item("Option") = "BTFR" Or (DsBO.Tables(0).Rows(i).Item("Option") = "BTFR" And strTmpVch = "Y") Then
                                    strSetlmntID = "TTFR"
                                ElseIf DsBO.Tables(0).Rows(i).Item("Option") = "TTFR" Or (DsBO.Tables(0).Rows(i).Item("Option") = "TTFR" And strTmpVch = "Y") Then
                                    strSetlmntID = "BTFR"
                                Else
                                    strSetlmntID = DsBO.Tables(0).Rows(i).Item("Option")
                                End If

                                If strMnLdgr = "CSH" Then
                                    strPrdID = DsBO.Tables(0).Rows(i).Item("PrdID")
                                Else
                                    strPrdID = DsBO.Tables(0).Rows(i).Item("TxnProduct")
                                End If

                                intMnLdgr = intMnLdgr
                                intLdgrIdx = FnGetLdgr(intNumLdgr, strUnqID, strSetlmntID, strPrdID, DsHdr.Tables(0).Rows(0).Item("OprID"), intMnLdgr, strMnPrdID)

                                ' Full detail is generated through FnGenInsLdgrDet for a
                                ' temporary-voucher IDH row, for ledger index 5, or for cash
                                ' purpose on CSH without IDH fetch. This path never applies to a
                                ' temporary voucher with cash purpose on CSH; all other rows go
                                ' through FnDescrRow.
                                If Not (UCase(strOldMnLdgr) = "CSH" And UCase(strPurp) = "CSH" And strTmpVch = "Y") And (strTmpVch = "Y" And IsExists = "Y" Or intLdgrIdx = 5 Or (UCase(strOldMnLdgr) = "CSH" And UCase(strPurp) = "CSH" And strIDHFetch <> "Y")) Then

                                    DsInstLdgr = New DataSet
                                    DsHDET = New DataSet

                                    DsInstLdgr = DsBO.Copy
                                    ' The copy is reduced to the rows of this header with this
                                    ' row's InsGrpSlNo. After a removal, kk and intK step back so
                                    ' the row that shifted into the current index is checked; the
                                    ' For bound is fixed at entry, so the intK <= kk guard skips
                                    ' the extra passes. For example, with rows [h2, h1/3] and
                                    ' header h1, serial 3, the h2 row is removed and h1/3 is kept.
                                    kk = DsBO.Tables(0).Rows.Count - 1

                                    For intK = 0 To kk

                                        If intK <= kk Then
                                            If DsInstLdgr.Tables(0).Rows(intK).Item("HdrUnqID") <> intHdrUnqID And intK < kk Then
                                                DsInstLdgr.Tables(0).Rows.Remove(DsInstLdgr.Tables(0).Rows(intK))
                                                kk = kk - 1
                                                intK = intK - 1
                                            ElseIf DsInstLdgr.Tables(0).Rows(intK).Item("HdrUnqID") <> intHdrUnqID And intK = kk Then
                                                DsInstLdgr.Tables(0).Rows.Remove(DsInstLdgr.Tables(0).Rows(intK))
                                            ElseIf DsInstLdgr.Tables(0).Rows(intK).Item("HdrUnqID") = intHdrUnqID And intK < kk And DsInstLdgr.Tables(0).Rows(intK).Item("InsGrpSlNo") <> intIGrpSNo Then
                                                DsInstLdgr.Tables(0).Rows.Remove(DsInstLdgr.Tables(0).Rows(intK))
                                                kk = kk - 1
                                                intK = intK - 1
                                            ElseIf DsInstLdgr.Tables(0).Rows(intK).Item("HdrUnqID") = intHdrUnqID And intK = kk And DsInstLdgr.Tables(0).Rows(intK).Item("InsGrpSlNo") <> intIGrpSNo Then
                                                DsInstLdgr.Tables(0).Rows.Remove(DsInstLdgr.Tables(0).Rows(intK))

                                            End If
                                        End If
                                    Next

                                    ' On a CSH ledger the GL head XML is taken from the operation
                                    ' options on "-1"; otherwise strGLHeadXML keeps its earlier
                                    ' value.
                                    If UCase(strMnLdgr) = "CSH" Then
                                        StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUnqID, strOprID, strSetlmntID)
                                        If StrLclRet(0) = "-1" Then
                                            strGLHeadXML = StrLclRet(1)
                                        End If
                                    End If

                                    DsHDET = objTdll.FnXMLToDS(ObjDEPilp.FnGenInsLdgrDet(DsInstLdgr.GetXml, strGLHeadXML, strJVNo, strTxnID, strFASTxnID, intHdrUnqID), "")

                                    ' "NI" and "MI" on the first generated row both become "I".
                                    If DsHDET.Tables(0).Rows(0).Item("GrdRecStatus") = "NI" Or DsHDET.Tables(0).Rows(0).Item("GrdRecStatus") = "MI" Then
                                        DsHDET.Tables(0).Rows(0).Item("GrdRecStatus") = "I"
                                    End If

                                    ' BRSID is copied only when the back-office table has that
                                    ' column, and a null value becomes "".
                                    If DsBO.Tables(0).Columns.Contains("BRSID") Then
                                        If DsBO.Tables(0).Rows(i).IsNull("BRSID") Then
                                            FnAssignToDS(DsHDET, "BRSID", "", 0, "N")
                                        Else
                                            FnAssignToDS(DsHDET, "BRSID", DsBO.Tables(0).Rows(i).Item("BRSID"), 0, "N")
                                        End If
                                    End If
                                    FnAssignToDS(DsHDET, "OLedgr", OLedgr, 0, "N")
                                    FnAssignToDS(DsHDET, "IsIDH", DsInstLdgr.Tables(0).Rows(0).Item("IsIDH"), 0, "N")
                                    FnAssignToDS(DsHDET, "AutoCr", DsInstLdgr.Tables(0).Rows(0).Item("AutoCr"), 0, "N")
                                    FnAssignToDS(DsHDET, "TmpVch", DsInstLdgr.Tables(0).Rows(0).Item("TmpVch"), 0, "N")
                                    FnAssignToDS(DsHDET, "VchType", DsInstLdgr.Tables(0).Rows(0).Item("VchType"), 0, "N")
                                    ' InsGrpSlNo receives the new running serial, and AcctSlNo
                                    ' keeps the row's original back-office serial.
                                    FnAssignToDS(DsHDET, "InsGrpSlNo", intBCInsGrpSlNo, 0, "N")
                                    FnAssignToDStypInt(DsHDET, "AcctSlNo", DsInstLdgr.Tables(0).Rows(0).Item("InsGrpSlNo"))
                                    ' The first result for a ledger index becomes that slot. Later
                                    ' results are appended value by value by column position, so
                                    ' they must share the slot's column order.
                                    If DsInstLdgrLen(intLdgrIdx) Is Nothing Then
                                        DsInstLdgrLen(intLdgrIdx) = DsHDET
                                    ElseIf DsInstLdgrLen(intLdgrIdx).Tables.Count > 0 Then
                                        For intK = 0 To DsHDET.Tables(0).Rows.Count - 1
                                            DsInstLdgrLen(intLdgrIdx).Tables(0).Rows.Add(DsInstLdgrLen(intLdgrIdx).Tables(0).NewRow)
                                            For intDCol = 0 To DsHDET.Tables(0).Columns.Count - 1
                                                DsInstLdgrLen(intLdgrIdx).Tables(0).Rows(DsInstLdgrLen(intLdgrIdx).Tables(0).Rows.Count - 1).Item(intDCol) = DsHDET.Tables(0).Rows(intK).Item(intDCol)
                                            Next
                                        Next
                                    End If
                                Else

                                    FnDescrRow(DsInstLdgrLen, intLdgrIdx, DsBO.Tables(0).Rows(i), strTxnID, DsHdr.Tables(0).Rows(0).Item("InsGrpID"), strMnLdgr)
                                    ' The row just appended by FnDescrRow takes the running
                                    ' serial.
                                    DsInstLdgrLen(intLdgrIdx).Tables(0).Rows(DsInstLdgrLen(intLdgrIdx).Tables(0).Rows.Count - 1)("InsGrpSlNo") = intBCInsGrpSlNo
                                    FnAssignToDStypInt(DsInstLdgrLen(intLdgrIdx), "AcctSlNo", DsBO.Tables(0).Rows(i).Item("InsGrpSlNo"))
                                End If
                            End If
                        Next

                        For i = 1 To DsInstLdgrLen.Length - 1
                            If DsInstLdgrLen(i) IsNot Nothing Then

                                DsTmpI(i) = DsInstLdgrLen(i).Copy
                                cshDs(i) = Nothing

                                FnConvertDS(strUnqID, strMnLdgr, intNumLdgr, cshDs, DsTmpI, DsHdr, DsInstLdgrLen, i, intHdrRws)

                                ' "0" returns at once with its message. An "N" in element 3
                                ' discards the ledger XML gathered so far. strMnFAS "N" discards
                                ' the FAS text gathered so far, and strOppFAS "N" drops this
                                ' call's FAS part. Elements 1 and 2 are then appended.
                                StrRst = FnCallUpdLdgrDetl(strUnqID, cshDs, DsTmpI, i, strAppTag, strMnuId, strLogDt, AllowOverride)

                                If StrRst(0) = "0" Then
                                    TmpXml = ""
                                    strFASXML = ""
                                    StrRet(0) = StrRst(0)
                                    StrRet(1) = StrRst(1)
                                    StrRtnILP(0) = StrRet(0)
                                    StrRtnILP(1) = StrRet(1)
                                    Return StrRtnILP

                                End If

                                If StrRst(3) = "N" Then
                                    TmpXml = ""
                                End If

                                If strMnFAS = "N" Then
                                    strFASXML = ""
                                End If
                                If strOppFAS = "N" Then
                                    StrRst(2) = ""
                                End If
                                TmpXml = TmpXml + StrRst(1)
                                strFASXML = strFASXML + StrRst(2)


                                ' A "Y" from the cash-exchange check on the converted dataset's
                                ' OprID clears all FAS text gathered for this header.
                                If FnSAM_sGetCshExBOID(strUnqID, cshDs(i).Tables(0).Rows(0).Item("OprID")) = "Y" Then
                                    strIsCshEx = "Y"
                                    strFASXML = ""
                                End If

                                ' Slots are cleared so the next header groups from empty.
                                DsInstLdgrLen(i) = Nothing
                                cshDs(i) = Nothing
                                DsTmpI(i) = Nothing
                            End If
                        Next


                    End If
                End If

                ' The new ledger and the reversal XML are posted together, and the reversal XML is
                ' then reset so later headers do not resend it. A "0" result appends the resource
                ' message in strLang to StrErrMsg.
                If TmpXml <> "" Then
                    TmpXml = "<NewLdgrDS>" & TmpXml & "</NewLdgrDS>"
                    strODelXML = "<NewLdgrDS>" & strODelXML & "</NewLdgrDS>"
                    StrRet = FnSAM_sInstLdgrPost(strUnqID, TmpXml, strODelXML, AllowOverride)
                    strODelXML = "<Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger>"
                    If StrRet(0) = "0" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, StrRet(1), "BRExceptions", objTdll.FNReadResource(StrRet(1), strLang, "MSG"), "")
                        StrRet(1) = StrErrMsg
                    End If
                End If
                ' The FAS voucher is posted only after a successful ledger post with FAS text
                ' present. A "0" keeps its message; success records the FAS transaction id, and
                ' that call's result becomes the current status.
                If StrRet(0) = "-1" And strFASXML <> "" Then
                    strFASXML = "<NewDataSet>" & strFASXML & "</NewDataSet>"

                    StrRet = objFAS.FuncInsertVoucherEntry(strUnqID, strBrID, strBrDate, strFASXML, strUsrId, strLogDt, strFASTxnID)

                    If StrRet(0) = "0" Then
                        StrErrMsg = StrRet(1)
                    Else
                        StrRet = FnSAM_sILFASTxnID_UPD(strUnqID, strFASXML, intInsGrpID, strBrDate, strFASTxnID)
                    End If
                End If

            Next

            ' On "-1" the caller receives the instrument group id, JVNo, FAS transaction id and
            ' the collected messages; otherwise only the status and message are returned.
            If StrRet(0) = "-1" Then
                StrRtnILP(0) = "-1"
                StrRtnILP(1) = intInsGrpID
                StrRtnILP(2) = strJVNo
                StrRtnILP(3) = strFASTxnID
                StrRtnILP(4) = StrErrMsg
            Else
                StrRtnILP(0) = StrRet(0)
                StrRtnILP(1) = StrRet(1)
            End If

            Return StrRtnILP
        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace.
            Throw
        Finally
            ' Runs on every exit, including the early returns, so DsHdr and DsDet are released
            ' each time.
            DsHdr = Nothing
            DsDet = Nothing
        End Try
    End Function
#End Region

End Class
