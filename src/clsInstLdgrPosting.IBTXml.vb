' Builds the inter-branch posting XML for one main-ledger entry. From DsMnLgr it fills a ledger
' header row, detail rows, FAS voucher rows and one IBT register row, and returns them through the
' ByRef strings strIBTXml, strIBTFAS and strIBTReg. Product, account, GL head and operation data
' come from an auto-BO lookup chosen by menu, debit/credit side and strMnOrg, while transaction,
' group and IBT numbers are reserved through objBnkSys get/set calls. DM401_ABB, DM410_ABB and
' HM4_ABB receipts post one detail row per main detail row, and every other menu posts a single
' summed row. On the resApp "Y" path outside RSAPP the originating ledger is snapshotted and
' DsLdgr is rewritten for the opposite branch, so the outputs carry both sides; class-level
' counters such as intIGrpSlNo, intIGrpIBT and strIBTNo are read and advanced along the way.
Partial Public Class clsInstLdgrPosting

    ''' <summary>
    ''' StrUnqID is passed through to every objBnkSys and auto-BO call. DsMnLgr must hold a
    ''' HeaderLdgr and a DetailLdgr table with at least one row each, because row 0 of both is read
    ''' on every path. strPurp "RSAPP" and strResApp "Y"/"N" decide which outputs are built. The
    ''' function assigns no return value; its results are the ByRef strings, and strIBTXml and
    ''' strIBTFAS can be left empty or unchanged depending on the path.
    ''' </summary>
    Private Function FnFrameIBTXml(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, ByRef strIBTXml As String, ByRef strIBTFAS As String, ByRef strIBTReg As String, ByVal strResApp As String, ByVal strPurp As String)
        Try
            Dim DsLdgr, DsOpt, DsInsCon, DsTemp, DsDetlLdgr, DsHDao, DsFAS, DsImpl, DsIBTReg, DsFASC, DsInsChk, DsHdrCheck, DScon, DsBcnt, DsImplCon, DsConHdr, DsSam, DsTmp, DsTemp1 As DataSet
            Dim DrNwRw, DrNwRwIBTReg As DataRow
            Dim dclCharge, dclCalc, dclComm, dclServ, DblTotAmt, dblAmount As Double
            Dim dtDetlLdgr As DataTable
            Dim i, m, k, n, j, CheckBit As Integer
            Dim strLdgrAutoBO, strConXml, strDetlFASXml, strXML, strDetlXml, strDetlFAS, strIBTxnID As String

            DsLdgr = New DataSet
            DsOpt = New DataSet
            DsInsCon = New DataSet
            DsTemp = New DataSet
            DsDetlLdgr = New DataSet
            DsHDao = New DataSet
            CheckBit = 0
            DsFAS = New DataSet
            DsImpl = New DataSet
            DsIBTReg = New DataSet
            DsFASC = New DataSet
            DsInsChk = New DataSet
            DsHdrCheck = New DataSet
            DScon = New DataSet
            DsBcnt = New DataSet
            ' Each Fn_SAM_sGetIBTFrmAutoBO call replaces this array; only slot 0, compared with
            ' "-1", and slot 1, parsed as XML into DsFAS, are read.
            Dim elements(2) As String
            DsImplCon = New DataSet
            DsConHdr = New DataSet
            DsSam = New DataSet
            DsTmp = New DataSet
            ' Running total for the summed-row path; the register step further down resets and
            ' recomputes it for every path.
            DblTotAmt = 0

            ' The header datasets are prepared empty. Later steps reach DsLdgr's first table both
            ' as Tables(0) and by the name "HeaderLdgr", so the init has to give that table this
            ' name.
            FnInitIBTHdrDS(DsLdgr)
            FnInitIBTHdrDS(DsIBTReg)
            FnInitIBTHdrDS(DsHdrCheck)

            ' Reserves a transaction number for the operating branch. FuncGetTxnID reads the next
            ' value, and FuncSetTxnID is called with slot 2 only when the read returns "-1" in
            ' slot 0. strIBTxnID is filled only when both calls return "-1"; otherwise it stays
            ' Nothing, and that is what the ledger rows receive.
            StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "INTTXN", strOprBrID, strBusnDt)
            If StrRet(0) = "-1" Then
                StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "INTTXN", strOprBrID, StrRet(2), strBusnDt)
                If StrRet(0) = "-1" Then strIBTxnID = StrRet(1)
            End If

            ' Picks the auto-BO key for the counter entry. Under strMnOrg "N" or RSAPP the key
            ' keeps the side of main detail row 0 (credit gives *_C) and the lookup uses that
            ' row's TxnBrID. Otherwise the side is reversed (credit gives *_D) and the lookup uses
            ' the main header's BrID. Example: strMnOrg "Y", menu DM401_ABB, first detail row "C"
            ' gives ABB_D.
            If strMnOrg = "N" Or strPurp = "RSAPP" Then
                If DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnType") = "C" Then
                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                        strLdgrAutoBO = "ABB_C"
                    Else
                        strLdgrAutoBO = "IBT_C"
                    End If
                Else
                    ' LM25_ABB is not in this list, so on this branch an LM25_ABB debit gets IBT_D
                    ' while an LM25_ABB credit gets ABB_C.
                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Then
                        strLdgrAutoBO = "ABB_D"
                    Else
                        strLdgrAutoBO = "IBT_D"
                    End If
                End If
                elements = Fn_SAM_sGetIBTFrmAutoBO(StrUnqID, strLdgrAutoBO, DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnBrID"))
            Else
                ' In this branch LM25_ABB counts as an ABB menu on both sides.
                If DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnType") = "C" Then
                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                        strLdgrAutoBO = "ABB_D"
                    Else
                        strLdgrAutoBO = "IBT_D"
                    End If
                Else
                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                        strLdgrAutoBO = "ABB_C"
                    Else
                        strLdgrAutoBO = "IBT_C"
                    End If
                End If
                elements = Fn_SAM_sGetIBTFrmAutoBO(StrUnqID, strLdgrAutoBO, DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID"))

            End If


            ' On any result other than "-1", DsFAS stays the empty DataSet created above. Every
            ' row fill below reads DsFAS.Tables(0).Rows(0), so those fills depend on this lookup
            ' succeeding.
            If elements(0) = "-1" Then
                DsFAS = objTdll.FnXMLToDS(elements(1), "")
            End If

            ' A blank row is appended first so that the With blocks below, which address the last
            ' row, fill exactly this one. DsIBTReg gets its row the same way and is snapshotted
            ' later as DsImplCon.
            DrNwRw = DsLdgr.Tables(0).NewRow
            DsLdgr.Tables(0).Rows.Add(DrNwRw)

            DrNwRwIBTReg = DsIBTReg.Tables(0).NewRow
            DsIBTReg.Tables(0).Rows.Add(DrNwRwIBTReg)

            ' Both branches write the same fields with the same values, so the header row does not
            ' depend on whether this is an HM4_ABB receipt. BrID comes from the main header, while
            ' product, account and operation come from the auto-BO row in DsFAS.
            If strMnuID = "HM4_ABB" And DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprType") = "Receipts" Then
                With DsLdgr.Tables(0).Rows(DsLdgr.Tables(0).Rows.Count - 1)
                    .Item("BrID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID")
                    .Item("PrdID") = DsFAS.Tables(0).Rows(0)("TxnProduct")
                    .Item("AcctID") = DsFAS.Tables(0).Rows(0)("TxnAcNo")
                    .Item("OprBrID") = strOprBrID
                    .Item("TxnID") = strIBTxnID
                    .Item("FASTxnID") = intInsGrpID
                    ' FASTxnID, InsGrpID and MnLdgrInsGrpID all carry the class-level group number
                    ' intInsGrpID. On the resApp "Y" path they can be overwritten with intIGrpIBT
                    ' for the opposite branch.
                    .Item("InsGrpID") = intInsGrpID
                    .Item("GrdRecStatus") = "I"
                    .Item("JVNo") = strJVNo
                    .Item("OprID") = DsFAS.Tables(0).Rows(0)("AOprtnID")
                    .Item("TxnSrc") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("TxnSrc")
                    .Item("OprType") = DsFAS.Tables(0).Rows(0)("OprtnType")
                    .Item("BusnsDt") = strBusnDt
                    .Item("CrtdDt") = strLogDt
                    .Item("CrtdBy") = strUserID
                    .Item("CyFK") = strCyID
                    .Item("MnLdgrInsGrpID") = intInsGrpID
                    .Item("MnLdgrInsGrpSlNo") = 0
                    .Item("FrmIDH") = "N"
                    .Item("Ldgr") = "INT"
                    .Item("RVersion") = ""
                    ' With strAppTag "Y" the entry is recorded as approved by "Auto" at strLogDt.
                    ' Any other value leaves it unapproved and flagged SendToEdit "Y".
                    If strAppTag = "Y" Then
                        .Item("LstApprvdBy") = "Auto"
                        .Item("LstApprvdDt") = strLogDt
                        .Item("Approve") = "Y"
                        .Item("Reject") = "N"
                        .Item("SendToEdit") = "N"
                    Else
                        .Item("LstApprvdBy") = ""
                        .Item("LstApprvdDt") = ""
                        .Item("Approve") = "N"
                        .Item("Reject") = "N"
                        .Item("SendToEdit") = "Y"
                    End If
                    .Item("SunRevBrId") = ""
                    .Item("SunRevBusnsDt") = ""
                    .Item("SunRevTxnId") = 0
                    .Item("SunReversed") = "N"
                    .Item("IsIBT") = "Y"
                End With
            Else

                With DsLdgr.Tables(0).Rows(DsLdgr.Tables(0).Rows.Count - 1)
                    .Item("BrID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID")
                    .Item("PrdID") = DsFAS.Tables(0).Rows(0)("TxnProduct")
                    .Item("AcctID") = DsFAS.Tables(0).Rows(0)("TxnAcNo")
                    .Item("OprBrID") = strOprBrID
                    .Item("TxnID") = strIBTxnID
                    .Item("FASTxnID") = intInsGrpID
                    .Item("InsGrpID") = intInsGrpID
                    .Item("GrdRecStatus") = "I"
                    .Item("JVNo") = strJVNo
                    .Item("OprID") = DsFAS.Tables(0).Rows(0)("AOprtnID")
                    .Item("TxnSrc") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("TxnSrc")
                    .Item("OprType") = DsFAS.Tables(0).Rows(0)("OprtnType")
                    .Item("BusnsDt") = strBusnDt
                    .Item("CrtdDt") = strLogDt
                    .Item("CrtdBy") = strUserID
                    .Item("CyFK") = strCyID
                    .Item("MnLdgrInsGrpID") = intInsGrpID
                    .Item("MnLdgrInsGrpSlNo") = 0
                    .Item("FrmIDH") = "N"
                    .Item("Ldgr") = "INT"
                    .Item("RVersion") = ""
                    If strAppTag = "Y" Then
                        .Item("LstApprvdBy") = "Auto"
                        .Item("LstApprvdDt") = strLogDt
                        .Item("Approve") = "Y"
                        .Item("Reject") = "N"
                        .Item("SendToEdit") = "N"
                    Else
                        .Item("LstApprvdBy") = ""
                        .Item("LstApprvdDt") = ""
                        .Item("Approve") = "N"
                        .Item("Reject") = "N"
                        .Item("SendToEdit") = "Y"
                    End If
                    .Item("SunRevBrId") = ""
                    .Item("SunRevBusnsDt") = ""

                    .Item("SunRevTxnId") = 0
                    .Item("SunReversed") = "N"
                    .Item("IsIBT") = "Y"
                End With

            End If

            ' DsOpt collects the counter-entry detail rows. It stays separate from DsLdgr, which
            ' receives a copy, so the resApp "Y" path can still read the first-built amounts from
            ' it after DsLdgr's rows are rewritten.
            FnInitIBTDetlDS(DsOpt)


            FnInitIBTDetlDS(DsFASC)


            FnInitIBTDetlDS(DScon)

            ' DM401_ABB and DM410_ABB post one counter row per main detail row, each with that
            ' row's own amount, settlement and cheque data. The counter row's branch, product and
            ' account come from the main header.
            If strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Then

                For n = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    DrNwRw = DsOpt.Tables(0).NewRow
                    DsOpt.Tables(0).Rows.Add(DrNwRw)
                    With DsOpt.Tables(0).Rows(DsOpt.Tables(0).Rows.Count - 1)
                        .Item("OptnType") = DsFAS.Tables(0).Rows(0)("OptnType")
                        .Item("OptnTypeID") = DsFAS.Tables(0).Rows(0)("OptnTypeID")
                        .Item("OptnName") = DsFAS.Tables(0).Rows(0)("HeadName")
                        .Item("OptnID") = DsFAS.Tables(0).Rows(0)("GLHead")
                        ' The counter row takes the opposite side of its main row: "D" becomes
                        ' "C", and anything else, including "C", becomes "D".
                        If DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnType") = "D" Then
                            .Item("TxnType") = "C"
                        Else
                            .Item("TxnType") = "D"
                        End If
                        .Item("SetlmntID") = DsMnLgr.Tables("DetailLdgr").Rows(n)("SetlmntID")
                        .Item("SetlmntOptnName") = DsMnLgr.Tables("DetailLdgr").Rows(n)("SetlmntOptnName")
                        .Item("ContraOprtnID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("OprID")
                        .Item("Amount") = DsMnLgr.Tables("DetailLdgr").Rows(n)("Amount")
                        .Item("TxnID") = strIBTxnID
                        .Item("FASTxnID") = intInsGrpID
                        .Item("TxnBrID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID")
                        .Item("TxnPrdID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("PrdID")
                        .Item("TxnACNo") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("AcctID")
                        .Item("TxnJVNo") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnJVno")
                        .Item("TxnChqNo") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnChqNo")
                        .Item("TxnChqDt") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnChqDt")
                        .Item("TxnDraweeBnk") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnDraweeBrn")
                        .Item("TxnInFavourof") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnInFavourof")
                        .Item("ValueDt") = DsMnLgr.Tables("DetailLdgr").Rows(n)("ValueDt")
                        .Item("AvailDt") = DsMnLgr.Tables("DetailLdgr").Rows(n)("AvailDt")
                        .Item("Narration") = DsMnLgr.Tables("DetailLdgr").Rows(n)("Narration")
                        .Item("HdrUnqID") = 1

                        ' intIGrpSlNo is a class-level counter advanced once per detail row, so
                        ' serial numbers continue from earlier calls. Starting from 4, two main
                        ' rows get 5 and 6.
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
                Next

                dtDetlLdgr = New DataTable("DetailLdgr")

                ' The New DataTable is discarded at once by this Copy, so the table added to
                ' DsLdgr keeps the name of DsOpt's table, and later lookups of "DetailLdgr" depend
                ' on that name. Copy is needed because a DataTable that already belongs to DsOpt
                ' cannot be added to a second DataSet.
                dtDetlLdgr = DsOpt.Tables(0).Copy()
                DsLdgr.Tables.Add(dtDetlLdgr)


                ' DsInsCon holds the FAS voucher rows, one per counter row and in the same order.
                ' This lets index n here and index i later address matching rows in DsMnLgr,
                ' DsLdgr's DetailLdgr, DsOpt and DsInsCon.
                FnInitDSForFAS(DsInsCon)

                For n = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    DrNwRw = DsInsCon.Tables("TransactionDetails").NewRow
                    DsInsCon.Tables("TransactionDetails").Rows.Add(DrNwRw)
                    ' The row is added through the "TransactionDetails" name but filled through
                    ' Tables(0), so TransactionDetails is expected to be the first table.
                    With DsInsCon.Tables(0).Rows(DsInsCon.Tables(0).Rows.Count - 1)

                        .Item("OprtngBrID") = strOprBrID
                        ' Voucher type follows the settlement: BCSH gives CVR, TCSH gives CVP, and
                        ' any other settlement takes the VchType from the auto-BO row.
                        If DsMnLgr.Tables("DetailLdgr").Rows(n)("SetlmntID") = "BCSH" Then
                            .Item("VchType") = "CVR"
                        ElseIf DsMnLgr.Tables("DetailLdgr").Rows(n)("SetlmntID") = "TCSH" Then
                            .Item("VchType") = "CVP"
                        Else
                            .Item("VchType") = DsFAS.Tables(0).Rows(0)("VchType")
                        End If
                        .Item("VchNo") = intInsGrpID
                        .Item("PrdID") = DsFAS.Tables(0).Rows(0)("TxnProduct")
                        .Item("GLHeadID") = DsFAS.Tables(0).Rows(0)("GLHead")
                        .Item("AcctID") = DsFAS.Tables(0).Rows(0)("TxnACNo")
                        ' AcctBrID is the ledger header's branch, which is the main header BrID
                        ' copied earlier.
                        .Item("AcctBrID") = DsLdgr.Tables(0).Rows(0)("BrID")
                        .Item("ValDt") = DsLdgr.Tables("DetailLdgr").Rows(n)("ValueDt")
                        .Item("AvalDt") = DsLdgr.Tables("DetailLdgr").Rows(n)("AvailDt")
                        .Item("TxnType") = DsLdgr.Tables("DetailLdgr").Rows(n)("TxnType")
                        ' The amount goes to DrAmt or CrAmt according to the counter row's
                        ' reversed side, and the other column is set to 0. A main credit of 500
                        ' becomes DrAmt 500, CrAmt 0.
                        If DsLdgr.Tables("DetailLdgr").Rows(n)("TxnType") = "D" Then
                            .Item("DrAmt") = DsLdgr.Tables("DetailLdgr").Rows(n)("Amount")
                            .Item("CrAmt") = 0
                        Else
                            .Item("DrAmt") = 0
                            .Item("CrAmt") = DsLdgr.Tables("DetailLdgr").Rows(n)("Amount")
                        End If
                        .Item("CyID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("CyFK")
                        .Item("Narration") = DsLdgr.Tables("DetailLdgr").Rows(n)("Narration")
                        .Item("InitFrom") = "INT"

                    End With
                Next

            ElseIf strMnuID = "HM4_ABB" And DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprType") = "Receipts" Then

                ' HM4_ABB receipts also post one counter row per main detail row. For operation
                ' IDs 20, 46, 21 and 47, the posted amount is reduced by a service charge.
                For n = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1

                    DrNwRw = DsOpt.Tables(0).NewRow
                    DsOpt.Tables(0).Rows.Add(DrNwRw)
                    Dim DrNwRw88 As DataRow = DsFASC.Tables(0).NewRow()
                    DsFASC.Tables(0).Rows.Add(DrNwRw88)

                    With DsOpt.Tables(0).Rows(DsOpt.Tables(0).Rows.Count - 1)

                        .Item("OptnType") = DsFAS.Tables(0).Rows(0)("OptnType")
                        .Item("OptnTypeID") = DsFAS.Tables(0).Rows(0)("OptnTypeID")
                        .Item("OptnName") = DsFAS.Tables(0).Rows(0)("HeadName")
                        .Item("OptnID") = DsFAS.Tables(0).Rows(0)("GLHead")
                        If DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnType") = "D" Then
                            .Item("TxnType") = "C"
                        Else
                            .Item("TxnType") = "D"
                        End If
                        .Item("SetlmntID") = DsMnLgr.Tables("DetailLdgr").Rows(n)("SetlmntID")
                        .Item("SetlmntOptnName") = DsMnLgr.Tables("DetailLdgr").Rows(n)("SetlmntOptnName")
                        .Item("ContraOprtnID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("OprID")
                        ' dblAmount is a Double, and the comparison with the string "20000" below
                        ' is numeric because Visual Basic converts the string to a number.
                        dblAmount = DsMnLgr.Tables("DetailLdgr").Rows(n)("Amount")
                        If ((dblAmount > "20000") And (DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "20" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "46" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "21" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "47")) Then
                            ' The charge is 0.5% of the part above 20000, rounded to whole tens.
                            ' An amount of 50000 gives an excess of 30000, dclCalc 15, dclComm 15
                            ' and dclServ 150, so 49850 is posted.
                            dclCharge = dblAmount - 20000
                            dclCalc = (dclCharge * 0.005) / 10
                            ' Math.Round with no mode rounds halves to even. Adding 0.00000000005
                            ' pushes an exact half upward, so 25000 gives dclCalc 2.5, dclComm 3
                            ' and a charge of 30 instead of 20.
                            dclComm = Math.Round(dclCalc + 0.00000000005, 0)
                            dclServ = dclComm * 10
                            ' Small excesses round to zero and are lifted to a minimum of 10. An
                            ' amount of 20100 gives dclCalc 0.05 and dclComm 0, so 10 is charged
                            ' and 20090 is posted.
                            If dclServ = 0 Then
                                dclServ = "10"
                            End If
                            .Item("Amount") = DsMnLgr.Tables("DetailLdgr").Rows(n)("Amount") - dclServ
                        Else
                            .Item("Amount") = DsMnLgr.Tables("DetailLdgr").Rows(n)("Amount")
                        End If

                        .Item("TxnID") = strIBTxnID

                        .Item("FASTxnID") = intInsGrpID
                        ' Unlike the DM401/DM410 rows, TxnBrID, TxnPrdID and TxnACNo come from
                        ' main detail row 0 for every counter row, not from the main header.
                        .Item("TxnBrID") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnBrID")
                        .Item("TxnPrdID") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnPrdID")
                        .Item("TxnACNo") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnACNo")
                        .Item("TxnJVNo") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnJVno")
                        .Item("TxnChqNo") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnChqNo")
                        .Item("TxnChqDt") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnChqDt")
                        .Item("TxnDraweeBnk") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnDraweeBrn")
                        .Item("TxnInFavourof") = DsMnLgr.Tables("DetailLdgr").Rows(n)("TxnInFavourof")
                        .Item("ValueDt") = DsMnLgr.Tables("DetailLdgr").Rows(n)("ValueDt")
                        .Item("AvailDt") = DsMnLgr.Tables("DetailLdgr").Rows(n)("AvailDt")
                        .Item("Narration") = DsMnLgr.Tables("DetailLdgr").Rows(n)("Narration")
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
                Next

                ' Same copy into DsLdgr as on the DM401/DM410 path; DetailLdgr now holds the net
                ' amounts.
                dtDetlLdgr = New DataTable("DetailLdgr")
                dtDetlLdgr = DsOpt.Tables(0).Copy()
                DsLdgr.Tables.Add(dtDetlLdgr)

                FnInitDSForFAS(DsInsCon)
                ' One FAS row per counter row, in the same order, with the same voucher-type
                ' mapping as the DM401/DM410 path.
                For n = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    DrNwRw = DsInsCon.Tables("TransactionDetails").NewRow
                    DsInsCon.Tables("TransactionDetails").Rows.Add(DrNwRw)
                    With DsInsCon.Tables(0).Rows(DsInsCon.Tables(0).Rows.Count - 1)

                        .Item("OprtngBrID") = strOprBrID
                        If DsMnLgr.Tables("DetailLdgr").Rows(n)("SetlmntID") = "BCSH" Then
                            .Item("VchType") = "CVR"
                        ElseIf DsMnLgr.Tables("DetailLdgr").Rows(n)("SetlmntID") = "TCSH" Then
                            .Item("VchType") = "CVP"
                        Else
                            .Item("VchType") = DsFAS.Tables(0).Rows(0)("VchType")
                        End If
                        .Item("VchNo") = intInsGrpID
                        .Item("PrdID") = DsFAS.Tables(0).Rows(0)("TxnProduct")
                        .Item("GLHeadID") = DsFAS.Tables(0).Rows(0)("GLHead")
                        .Item("AcctID") = DsFAS.Tables(0).Rows(0)("TxnACNo")
                        .Item("AcctBrID") = DsLdgr.Tables(0).Rows(0)("BrID")
                        .Item("ValDt") = DsLdgr.Tables("DetailLdgr").Rows(n)("ValueDt")
                        .Item("AvalDt") = DsLdgr.Tables("DetailLdgr").Rows(n)("AvailDt")
                        .Item("TxnType") = DsLdgr.Tables("DetailLdgr").Rows(n)("TxnType")
                        ' DrAmt and CrAmt take the DetailLdgr amount. For operations 20, 46, 21
                        ' and 47 above 20000, that amount is already net of the service charge
                        ' deducted when the row was built.
                        If DsLdgr.Tables("DetailLdgr").Rows(n)("TxnType") = "D" Then
                            dblAmount = DsLdgr.Tables("DetailLdgr").Rows(n)("Amount")
                            If ((dblAmount > "20000") And (DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "20" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "46" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "21" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "47")) Then
                                dclCharge = dblAmount - 20000
                                dclCalc = (dclCharge * 0.005) / 10
                                dclComm = Math.Round(dclCalc + 0.00000000005, 0)
                                dclServ = dclComm * 10
                                If dclServ = 0 Then
                                    dclServ = "10"
                                End If
                            End If
                            .Item("DrAmt") = DsLdgr.Tables("DetailLdgr").Rows(n)("Amount")
                            .Item("CrAmt") = 0
                        Else
                            dblAmount = DsLdgr.Tables("DetailLdgr").Rows(n)("Amount")
                            If ((dblAmount > "20000") And (DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "20" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "46" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "21" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "47")) Then
                                dclCharge = dblAmount - 20000
                                dclCalc = (dclCharge * 0.005) / 10
                                dclComm = Math.Round(dclCalc + 0.00000000005, 0)
                                dclServ = dclComm * 10
                                If dclServ = 0 Then
                                    dclServ = "10"
                                End If
                            End If
                            .Item("DrAmt") = 0
                            .Item("CrAmt") = DsLdgr.Tables("DetailLdgr").Rows(n)("Amount")
                        End If
                        .Item("CyID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("CyFK")
                        .Item("Narration") = DsLdgr.Tables("DetailLdgr").Rows(n)("Narration")
                        .Item("InitFrom") = "INT"

                    End With
                Next

            Else
                ' Every other menu posts a single counter row carrying the sum of all main detail
                ' amounts. Its side, settlement, cheque and date fields come from main detail row
                ' 0 only.
                DrNwRw = DsOpt.Tables(0).NewRow
                DsOpt.Tables(0).Rows.Add(DrNwRw)

                'Sum total amount

                For n = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    ' CDbl converts each Amount before it is added; a DBNull amount fails the
                    ' conversion and ends the call through the Catch.
                    DblTotAmt += CDbl(DsMnLgr.Tables("DetailLdgr").Rows(n)("Amount"))
                Next
                With DsOpt.Tables(0).Rows(DsOpt.Tables(0).Rows.Count - 1)

                    .Item("OptnType") = DsFAS.Tables(0).Rows(0)("OptnType")
                    .Item("OptnTypeID") = DsFAS.Tables(0).Rows(0)("OptnTypeID")
                    .Item("OptnName") = DsFAS.Tables(0).Rows(0)("HeadName")
                    .Item("OptnID") = DsFAS.Tables(0).Rows(0)("GLHead")
                    If DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnType") = "D" Then
                        .Item("TxnType") = "C"
                    Else
                        .Item("TxnType") = "D"
                    End If
                    .Item("SetlmntID") = DsMnLgr.Tables("DetailLdgr").Rows(0)("SetlmntID")
                    .Item("SetlmntOptnName") = DsMnLgr.Tables("DetailLdgr").Rows(0)("SetlmntOptnName")
                    .Item("ContraOprtnID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("OprID")
                    ' The total is rounded to two decimals after summing, for example 1200.50 +
                    ' 799.25 gives 1999.75.
                    .Item("Amount") = System.Math.Round(DblTotAmt, 2)
                    .Item("TxnID") = strIBTxnID
                    .Item("FASTxnID") = intInsGrpID
                    .Item("TxnBrID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID")
                    .Item("TxnPrdID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("PrdID")
                    .Item("TxnACNo") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("AcctID")
                    .Item("TxnJVNo") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnJVno")
                    .Item("TxnChqNo") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnChqNo")
                    .Item("TxnChqDt") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnChqDt")
                    .Item("TxnDraweeBnk") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnDraweeBnk")
                    .Item("TxnDraweeBrn") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnDraweeBrn")
                    .Item("TxnInFavourof") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnInFavourof")
                    .Item("ValueDt") = DsMnLgr.Tables("DetailLdgr").Rows(0)("ValueDt")
                    .Item("AvailDt") = DsMnLgr.Tables("DetailLdgr").Rows(0)("AvailDt")
                    .Item("Narration") = DsMnLgr.Tables("DetailLdgr").Rows(0)("Narration")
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

                dtDetlLdgr = New DataTable("DetailLdgr")

                dtDetlLdgr = DsOpt.Tables(0).Copy()
                DsLdgr.Tables.Add(dtDetlLdgr)


                FnInitDSForFAS(DsInsCon)

                ' Only one FAS row is built, matching the single counter row.
                DrNwRw = DsInsCon.Tables("TransactionDetails").NewRow
                DsInsCon.Tables("TransactionDetails").Rows.Add(DrNwRw)

                With DsInsCon.Tables(0).Rows(DsInsCon.Tables(0).Rows.Count - 1)

                    .Item("OprtngBrID") = strOprBrID
                    If DsMnLgr.Tables("DetailLdgr").Rows(0)("SetlmntID") = "BCSH" Then
                        .Item("VchType") = "CVR"
                    ElseIf DsMnLgr.Tables("DetailLdgr").Rows(0)("SetlmntID") = "TCSH" Then
                        .Item("VchType") = "CVP"
                    Else
                        .Item("VchType") = DsFAS.Tables(0).Rows(0)("VchType")
                    End If
                    .Item("VchNo") = intInsGrpID
                    .Item("PrdID") = DsFAS.Tables(0).Rows(0)("TxnProduct")
                    .Item("GLHeadID") = DsFAS.Tables(0).Rows(0)("GLHead")
                    .Item("AcctID") = DsFAS.Tables(0).Rows(0)("TxnACNo")
                    .Item("AcctBrID") = DsLdgr.Tables(0).Rows(0)("BrID")
                    .Item("ValDt") = DsLdgr.Tables("DetailLdgr").Rows(0)("ValueDt")
                    .Item("AvalDt") = DsLdgr.Tables("DetailLdgr").Rows(0)("AvailDt")
                    .Item("TxnType") = DsLdgr.Tables("DetailLdgr").Rows(0)("TxnType")
                    ' The summed amount goes to DrAmt or CrAmt according to the counter row's
                    ' side.
                    If DsLdgr.Tables("DetailLdgr").Rows(0)("TxnType") = "D" Then
                        .Item("DrAmt") = DsLdgr.Tables("DetailLdgr").Rows(0)("Amount")
                        .Item("CrAmt") = 0
                    Else
                        .Item("DrAmt") = 0
                        .Item("CrAmt") = DsLdgr.Tables("DetailLdgr").Rows(0)("Amount")
                    End If
                    .Item("CyID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("CyFK")
                    .Item("Narration") = DsLdgr.Tables("DetailLdgr").Rows(0)("Narration")
                    .Item("InitFrom") = "INT"

                End With
            End If

            ' DsHDao gets the single IBT register row, and strIBTReg is produced from it.
            FnInitIBTReg(DsHDao)

            DrNwRwIBTReg = DsHDao.Tables(0).NewRow
            DsHDao.Tables(0).Rows.Add(DrNwRwIBTReg)

            With DsHDao.Tables(0).Rows(DsHDao.Tables(0).Rows.Count - 1)

                'Sum total amount
                DblTotAmt = 0

                ' DblTotAmt is zeroed just above because the summed-row path has already added
                ' into it; without the reset, the register total on that path would be doubled.
                For n = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1

                    DblTotAmt += CDbl(DsMnLgr.Tables("DetailLdgr").Rows(n)("Amount"))

                Next

                ' No IBT number is fetched under RSAPP, so strIBTNo keeps whatever value the class
                ' already holds.
                If strPurp <> "RSAPP" Then
                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                        ' For the ABB menus, the IBTID number is read and then committed with
                        ' FuncSetTxnID, with an empty branch argument. Other menus only read it,
                        ' without the commit call.
                        StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)
                        If StrRet(0) = "-1" Then
                            StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                            If StrRet(0) = "-1" Then strIBTNo = StrRet(1)
                        End If
                    Else
                        StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)
                        If StrRet(0) = "-1" Then strIBTNo = StrRet(1)
                    End If
                End If

                ' HM4_ABB and LM85_ABB record the originating branch as strOprBrID and take the
                ' main product and account from the header. Every other menu swaps these: OrgBrId
                ' is strOppBrID, and the main product and account come from detail row 0.
                If strMnuID = "HM4_ABB" Or strMnuID = "LM85_ABB" Then
                    .Item("IBTNo") = strIBTNo
                    ' With IsIBT "Y", OprBrId is the opposite branch; otherwise it holds detail
                    ' row 0's TxnAcNo.
                    If IsIBT = "Y" Then
                        .Item("OprBrId") = strOppBrID
                    Else
                        .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnAcNo")
                    End If
                    .Item("OrgBrId") = strOprBrID
                    .Item("OrgTxnId") = intInsGrpID
                    .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("Ldgr")
                    .Item("MainBrId") = strOppBrID
                    .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("PrdID")
                    .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("AcctID")

                    dblAmount = DsMnLgr.Tables("DetailLdgr").Rows(0)("Amount")
                    ' Here the charge is added instead of deducted, only for operation IDs 20 and
                    ' 46, and without the minimum of 10. An amount of 50000 gives TxnAmt 50150,
                    ' while 20100 gives a zero charge and TxnAmt 20100. Only detail row 0's amount
                    ' is used, not the total.
                    If ((dblAmount > "20000") And (DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "20" Or DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID") = "46")) Then
                        dclCharge = dblAmount - 20000
                        dclCalc = (dclCharge * 0.005) / 10
                        dclComm = Math.Round(dclCalc + 0.00000000005, 0)
                        dclServ = dclComm * 10

                        .Item("TxnAmt") = DsMnLgr.Tables("DetailLdgr").Rows(0)("Amount") + dclServ
                    Else
                        .Item("TxnAmt") = DsMnLgr.Tables("DetailLdgr").Rows(0)("Amount")
                    End If
                    .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("OprID")
                    .Item("OppBrId") = strOprBrID
                    .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnPrdID")
                    .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnAcNo")
                    ' RestTxnId takes intIGrpIBT as it stands now, which can be 0. On the resApp
                    ' "Y" path, the serialized register is patched once a group number is
                    ' reserved.
                    .Item("RestTxnId") = intIGrpIBT
                    .Item("OrgAppr") = "Y"
                    .Item("ResAppr") = strResApp
                    .Item("BusnsDt") = strBusnDt
                    .Item("ResDt") = ""
                    .Item("OrgMnuID") = strMnuID
                    .Item("CrtdDt") = strLogDt
                    .Item("CrtdBy") = strUserID
                    .Item("LstModDt") = ""
                    .Item("LstModBy") = ""
                    ' The register row is always marked as approved by strUserID, whatever
                    ' strAppTag holds.
                    .Item("ApprvdDt") = strLogDt
                    .Item("ApprvdBy") = strUserID
                    .Item("Approve") = "Y"
                    .Item("SendToEdit") = "N"
                    .Item("Reject") = "N"
                    .Item("LstApprvdDt") = strLogDt
                    .Item("LstApprvdBy") = strUserID
                    ' OrgOptnType comes from the class-level DsML, not from the DsMnLgr argument,
                    ' so DsML must also hold a DetailLdgr row.
                    .Item("OrgOptnType") = DsML.Tables("DetailLdgr").Rows(0)("TxnType")


                Else

                    ' In this branch OprBrId uses strOprBrID when IsIBT is "Y", the reverse of the
                    ' HM4_ABB/LM85_ABB branch.
                    .Item("IBTNo") = strIBTNo
                    If IsIBT = "Y" Then
                        .Item("OprBrId") = strOprBrID
                    Else
                        .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnAcNo")
                    End If
                    .Item("OrgBrId") = strOppBrID
                    .Item("OrgTxnId") = intInsGrpID
                    .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("Ldgr")
                    .Item("MainBrId") = strOppBrID
                    .Item("MainPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnPrdID")
                    .Item("MainAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnAcNo")
                    ' TxnAmt is the rounded total of all main detail amounts, with no
                    ' service-charge adjustment.
                    .Item("TxnAmt") = System.Math.Round(DblTotAmt, 2)
                    .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("OprID")
                    .Item("OppBrId") = strOprBrID

                    .Item("OppPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("PrdID")

                    .Item("OppAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("AcctID")

                    .Item("RestTxnId") = intIGrpIBT
                    .Item("OrgAppr") = "Y"
                    .Item("ResAppr") = strResApp
                    .Item("BusnsDt") = strBusnDt
                    .Item("ResDt") = ""
                    .Item("OrgMnuID") = strMnuID
                    .Item("CrtdDt") = strLogDt
                    .Item("CrtdBy") = strUserID
                    .Item("LstModDt") = ""
                    .Item("LstModBy") = ""
                    .Item("ApprvdDt") = strLogDt
                    .Item("ApprvdBy") = strUserID
                    .Item("Approve") = "Y"
                    .Item("SendToEdit") = "N"
                    .Item("Reject") = "N"
                    .Item("LstApprvdDt") = strLogDt
                    .Item("LstApprvdBy") = strUserID

                    .Item("OrgOptnType") = DsML.Tables("DetailLdgr").Rows(0)("TxnType")

                End If
            End With

            ' Copy takes both structure and data, so these snapshots keep the originating-side
            ' rows as they are now. Later changes to DsLdgr and DsInsCon for the opposite branch
            ' do not reach strXML or strConXml.
            DsTemp = DsLdgr.Copy
            DsDetlLdgr = DsInsCon.Copy
            DsImplCon = DsIBTReg.Copy
            DsConHdr = DsInsChk.Copy

            ' FnSAM_sGetAcctRVER receives the ledger wrapped in a Ledger element. Any result other
            ' than "0" in slot 0 is parsed from slot 1, and its RVersion values are copied onto
            ' matching header rows of DsTemp.
            StrLclRet = objBnkSys.FnSAM_sGetAcctRVER(StrUnqID, "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsLdgr) & "</Ledger>", "")

            If StrLclRet(0) <> "0" Then
                Dim dsNarrInstLdgr As New DataSet
                dsNarrInstLdgr = objTdll.FnXMLToDS(StrLclRet(1), "")
                ' The outer loop bound comes from DsML, while rows are indexed in DsTemp, which
                ' holds the one header row added above. DsML's HeaderLdgr is therefore expected to
                ' have a single row.
                For n = 0 To DsML.Tables("HeaderLdgr").Rows.Count - 1
                    For m = 0 To dsNarrInstLdgr.Tables(0).Rows.Count - 1
                        ' A returned row matches on equal TxnID, or on equal BrID, PrdID and
                        ' AcctID together. When several returned rows match, the last one's
                        ' RVersion is kept.
                        If DsTemp.Tables("HeaderLdgr").Rows(n)("TxnID") = dsNarrInstLdgr.Tables(0).Rows(m)("TxnID") Or (DsTemp.Tables("HeaderLdgr").Rows(n)("BrID") = dsNarrInstLdgr.Tables(0).Rows(m)("BrID") And DsTemp.Tables("HeaderLdgr").Rows(n)("PrdID") = dsNarrInstLdgr.Tables(0).Rows(m)("PrdID") And DsTemp.Tables("HeaderLdgr").Rows(n)("AcctID") = dsNarrInstLdgr.Tables(0).Rows(m)("AcctID")) Then
                            DsTemp.Tables("HeaderLdgr").Rows(n)("RVersion") = dsNarrInstLdgr.Tables(0).Rows(m)("RVersion")
                        End If
                    Next
                Next
            End If

            ' With no actual operating branch set and the header on DsML's operating branch, the
            ' originating snapshot takes its settlement from DsML, and its FAS copy becomes a JV
            ' voucher. DsLdgr and DsInsCon keep their own values.
            If StrActOprBrID = "" Then
                If DsTemp.Tables("HeaderLdgr").Rows(0)("BrID") = DsML.Tables("HeaderLdgr").Rows(0)("OprBrID") Then
                    DsTemp.Tables("DetailLdgr").Rows(0)("SetlmntID") = DsML.Tables("DetailLdgr").Rows(0)("SetlmntID")
                    DsTemp.Tables("DetailLdgr").Rows(0)("SetlmntOptnName") = DsML.Tables("DetailLdgr").Rows(0)("SetlmntOptnName")
                    DsDetlLdgr.Tables("TransactionDetails").Rows(0)("VchType") = "JV"
                End If
            End If

            ' strXML and strConXml are fixed here from the snapshots. strIBTReg is final unless
            ' the resApp "Y" path patches its RestTxnId.
            strXML = objTdll.FnXMLInAttrFrmt(DsTemp)
            strConXml = objTdll.FnXMLInAttrFrmt(DsDetlLdgr)

            strIBTReg = objTdll.FnXMLInAttrFrmt(DsHDao)
            strDetlXml = objTdll.FnXMLInAttrFrmt(DsImplCon)
            strDetlFASXml = objTdll.FnXMLInAttrFrmt(DsConHdr)
            ' An empty strXML skips all output assembly, leaving strIBTXml and strIBTFAS as the
            ' caller passed them.
            If strXML <> "" Then
                ' Single-ledger case: RSAPP, or resApp "N" outside RSAPP.
                If (strPurp <> "RSAPP" And strResApp = "N") Or (strPurp = "RSAPP") Then
                    strIBTXml = "<Ledger>" & strXML & "</Ledger>"

                    ' The FAS output comes from DsDetlLdgr, the snapshot that may carry the JV
                    ' override, passed through GetTagValue with the NewDataSet tag. Under RSAPP it
                    ' is replaced further down by DsInsCon's rows.
                    strIBTFAS = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsDetlLdgr), "NewDataSet")

                    ' The lookup is repeated with the wrapped XML, and DsTemp is serialized again,
                    ' so the returned ledger carries the RVersion values from this second call.
                    StrLclRet = objBnkSys.FnSAM_sGetAcctRVER(StrUnqID, strIBTXml, "")

                    If StrLclRet(0) <> "0" Then
                        Dim dsNarrInstLdgr As New DataSet
                        dsNarrInstLdgr = objTdll.FnXMLToDS(StrLclRet(1), "")
                        For n = 0 To DsML.Tables("HeaderLdgr").Rows.Count - 1
                            For m = 0 To dsNarrInstLdgr.Tables(0).Rows.Count - 1
                                If DsTemp.Tables("HeaderLdgr").Rows(n)("TxnID") = dsNarrInstLdgr.Tables(0).Rows(m)("TxnID") Or (DsTemp.Tables("HeaderLdgr").Rows(n)("BrID") = dsNarrInstLdgr.Tables(0).Rows(m)("BrID") And DsTemp.Tables("HeaderLdgr").Rows(n)("PrdID") = dsNarrInstLdgr.Tables(0).Rows(m)("PrdID") And DsTemp.Tables("HeaderLdgr").Rows(n)("AcctID") = dsNarrInstLdgr.Tables(0).Rows(m)("AcctID")) Then
                                    DsTemp.Tables("HeaderLdgr").Rows(n)("RVersion") = dsNarrInstLdgr.Tables(0).Rows(m)("RVersion")
                                End If
                            Next
                        Next
                    End If
                    strIBTXml = objTdll.FnXMLInAttrFrmt(DsTemp)
                    strIBTXml = "<Ledger>" & strIBTXml & "</Ledger>"
                ElseIf strPurp <> "RSAPP" And strResApp = "Y" Then
                    ' Two-ledger case: strIBTXml starts as the originating ledger without its
                    ' Ledger wrapper, and DsLdgr is then rewritten for the opposite branch. Both
                    ' are joined at the end.
                    strIBTXml = strXML
                    strDetlFAS = strDetlXml
                    ' A group number for the opposite side is reserved only while intIGrpIBT is 0;
                    ' a non-zero value from earlier is reused as it is.
                    If intIGrpIBT = 0 Then
                        ' The number is reserved under strOprBrID when the actual operating branch
                        ' equals strOppBrID, differs from strOprBrID, and is either non-empty or
                        ' strAutoCr is not "N" with IsExists not "Y". In every other case it is
                        ' reserved under strOppBrID.
                        If StrActOprBrID = strOppBrID And strOprBrID <> strOppBrID And (StrActOprBrID <> "" Or (strAutoCr <> "N" And IsExists <> "Y")) Then
                            StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IGRP", strOprBrID, strBusnDt)
                            If StrRet(0) = "-1" Then
                                StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IGRP", strOprBrID, StrRet(2), strBusnDt)
                                If StrRet(0) = "-1" Then
                                    intIGrpIBT = StrRet(1)
                                End If
                            End If
                        Else
                            StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IGRP", strOppBrID, strBusnDt)
                            If StrRet(0) = "-1" Then
                                StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IGRP", strOppBrID, StrRet(2), strBusnDt)
                                If StrRet(0) = "-1" Then
                                    intIGrpIBT = StrRet(1)
                                End If
                            End If
                        End If


                        ' The register XML was built while intIGrpIBT could still be 0. It is
                        ' parsed back, and its last row's RestTxnId is replaced with the new group
                        ' number when that field is not empty.
                        DsHDao = New DataSet
                        DsHDao = objTdll.FnXMLToDS(strIBTReg, "")
                        If DsHDao.Tables(0).Rows(DsHDao.Tables(0).Rows.Count - 1)("RestTxnId") <> "" Then
                            DsHDao.Tables(0).Rows(DsHDao.Tables(0).Rows.Count - 1)("RestTxnId") = intIGrpIBT
                            strIBTReg = objTdll.FnDSToXML(DsHDao)
                        End If

                    End If
                    ' A fresh transaction number is reserved for the opposite branch. strIBTxnID
                    ' keeps the operating-branch value if either call does not return "-1".
                    StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "INTTXN", strOppBrID, strBusnDt)
                    If StrRet(0) = "-1" Then
                        StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "INTTXN", strOppBrID, StrRet(2), strBusnDt)
                        If StrRet(0) = "-1" Then
                            strIBTxnID = StrRet(1)
                        End If
                    End If

                    ' Without an actual operating branch, the rewritten ledger drops the main
                    ' group link (0) and uses intIGrpIBT as its group and FAS number. Only detail
                    ' row 0 is changed here.
                    If StrActOprBrID = "" Then
                        DsLdgr.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") = 0
                        DsLdgr.Tables("DetailLdgr").Rows(0)("MnLdgrInsGrpID") = 0

                        DsLdgr.Tables("DetailLdgr").Rows(0)("FASTxnID") = intIGrpIBT
                        DsLdgr.Tables("HeaderLdgr").Rows(0)("FASTxnID") = intIGrpIBT
                        DsLdgr.Tables("HeaderLdgr").Rows(0)("InsGrpID") = intIGrpIBT

                    End If

                    ' The header and every detail row get the opposite-branch number.
                    DsLdgr.Tables("HeaderLdgr").Rows(0)("TxnID") = strIBTxnID
                    For n = 0 To DsLdgr.Tables("DetailLdgr").Rows.Count - 1
                        DsLdgr.Tables("DetailLdgr").Rows(n)("TxnID") = strIBTxnID
                    Next


                    ' The opposite-branch rewrite follows the same three shapes as the build
                    ' above: per row for DM401/DM410 and for HM4_ABB receipts, and a single row
                    ' otherwise. As a result, DetailLdgr and DsInsCon have as many rows as each
                    ' loop visits.
                    If strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Then

                        For i = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1

                            DsFAS = New DataSet

                            ' The side rule is reversed compared with the first lookup. Under
                            ' strMnOrg "N" a credit now gives *_D and the header BrID is used;
                            ' otherwise the side is kept and detail row 0's TxnBrID is used. RSAPP
                            ' plays no part here because this path excludes it.
                            If strMnOrg = "N" Then
                                If DsMnLgr.Tables("DetailLdgr").Rows(i)("TxnType") = "C" Then
                                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                                        strLdgrAutoBO = "ABB_D"
                                    Else
                                        strLdgrAutoBO = "IBT_D"
                                    End If
                                Else
                                    ' As in the first lookup, LM25_ABB is not treated as an ABB
                                    ' menu on this side of the test.
                                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Then
                                        strLdgrAutoBO = "ABB_C"
                                    Else
                                        strLdgrAutoBO = "IBT_C"
                                    End If
                                End If
                                elements = Fn_SAM_sGetIBTFrmAutoBO(StrUnqID, strLdgrAutoBO, DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID"))
                            Else
                                If DsMnLgr.Tables("DetailLdgr").Rows(i)("TxnType") = "C" Then
                                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                                        strLdgrAutoBO = "ABB_C"
                                    Else
                                        strLdgrAutoBO = "IBT_C"
                                    End If
                                Else
                                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Then
                                        strLdgrAutoBO = "ABB_D"
                                    Else
                                        strLdgrAutoBO = "IBT_D"
                                    End If
                                End If
                                elements = Fn_SAM_sGetIBTFrmAutoBO(StrUnqID, strLdgrAutoBO, DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnBrID"))
                            End If


                            ' If the lookup fails for a row, the header and that row's option
                            ' fields keep their previous values. The settlement, voucher and
                            ' amount steps after this block still run.
                            If elements(0) = "-1" Then


                                DsFAS = objTdll.FnXMLToDS(elements(1), "")


                                ' The single header row is re-pointed at the opposite branch and
                                ' at the account returned for row i. With several rows, the header
                                ' ends with the values from the last row whose lookup succeeded.
                                DsLdgr.Tables("HeaderLdgr").Rows(0)("OprBrID") = strOppBrID


                                DsLdgr.Tables("HeaderLdgr").Rows(0)("BrID") = DsMnLgr.Tables("DetailLdgr").Rows(i)("TxnBrID")

                                DsLdgr.Tables("HeaderLdgr").Rows(0)("PrdID") = DsFAS.Tables(0).Rows(0)("TxnProduct")

                                DsLdgr.Tables("HeaderLdgr").Rows(0)("AcctID") = DsFAS.Tables(0).Rows(0)("TxnAcNo")

                                DsLdgr.Tables("HeaderLdgr").Rows(0)("OprID") = DsFAS.Tables(0).Rows(0)("AOprtnID")

                                DsLdgr.Tables("HeaderLdgr").Rows(0)("OprType") = DsFAS.Tables(0).Rows(0)("OprtnType")

                                ' When the actual operating branch is the opposite branch, the
                                ' group number is written onto the already-built originating
                                ' ledger and its FAS rows. Otherwise it is written onto this
                                ' rewritten ledger.
                                If StrActOprBrID = strOppBrID And strOprBrID <> strOppBrID And (StrActOprBrID <> "" Or (strAutoCr <> "N" And IsExists <> "Y")) Then
                                    DsTemp1 = New DataSet

                                    ' strIBTXml still has no Ledger wrapper at this point, so it
                                    ' parses as the snapshot's own XML. It is written back with
                                    ' FnDSToXML, and the wrapper is added at the end.
                                    DsTemp1 = objTdll.FnXMLToDS(strIBTXml, "")

                                    DsTemp1.Tables("HeaderLdgr").Rows(0)("InsGrpID") = intIGrpIBT
                                    DsTemp1.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                    DsTemp1.Tables("HeaderLdgr").Rows(0)("FASTxnID") = intIGrpIBT


                                    DsTemp1.Tables("DetailLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                    DsTemp1.Tables("DetailLdgr").Rows(0)("FASTxnID") = intIGrpIBT


                                    strIBTXml = objTdll.FnDSToXML(DsTemp1)

                                    DsTemp1 = New DataSet
                                    DsTemp1 = objTdll.FnXMLToDS(strConXml, "")

                                    ' Only the first and last FAS rows of the originating side get
                                    ' the new VchNo; with three or more rows, the middle ones keep
                                    ' intInsGrpID.
                                    DsTemp1.Tables("TransactionDetails").Rows(0)("VchNo") = intIGrpIBT
                                    DsTemp1.Tables("TransactionDetails").Rows(DsTemp1.Tables("TransactionDetails").Rows.Count - 1)("VchNo") = intIGrpIBT
                                    strConXml = objTdll.FnDSToXML(DsTemp1)

                                Else

                                    ' In this case only the rewritten ledger receives intIGrpIBT
                                    ' as its group numbers.
                                    DsLdgr.Tables("HeaderLdgr").Rows(0)("InsGrpID") = intIGrpIBT
                                    DsLdgr.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                    DsLdgr.Tables("HeaderLdgr").Rows(0)("FASTxnID") = intIGrpIBT

                                    DsLdgr.Tables("DetailLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT

                                End If

                                ' Each rewritten row gets a new serial number from the shared
                                ' counter, so the numbering continues after the serials used when
                                ' the rows were first built.
                                intIGrpSlNo = intIGrpSlNo + 1

                                DsLdgr.Tables("DetailLdgr").Rows(i)("InsGrpSlNo") = intIGrpSlNo

                                ' The option fields switch to the GL head returned for the
                                ' opposite branch.
                                DsLdgr.Tables("DetailLdgr").Rows(i)("OptnType") = DsFAS.Tables(0).Rows(0)("OptnType")
                                DsLdgr.Tables("DetailLdgr").Rows(i)("OptnTypeID") = DsFAS.Tables(0).Rows(0)("OptnTypeID")

                                DsLdgr.Tables("DetailLdgr").Rows(i)("OptnName") = DsFAS.Tables(0).Rows(0)("HeadName")

                                DsLdgr.Tables("DetailLdgr").Rows(i)("OptnID") = DsFAS.Tables(0).Rows(0)("GLHead")

                                ' The row takes back its main row's own side, undoing the reversal
                                ' applied when DsOpt was built, so a main debit row is a debit
                                ' again here.
                                DsLdgr.Tables("DetailLdgr").Rows(i)("TxnType") = DsMnLgr.Tables("DetailLdgr").Rows(i)("TxnType")


                                ' The settlement ID comes from the auto-BO row, and its name
                                ' reuses that row's HeadName.
                                DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntID") = DsFAS.Tables(0).Rows(0)("SetlmntID")


                                DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntOptnName") = DsFAS.Tables(0).Rows(0)("HeadName")


                                ' TxnBrID now names the main header's branch, which is the side
                                ' that originated the posting.
                                DsLdgr.Tables("DetailLdgr").Rows(i)("TxnBrID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID")


                                ' RVersion is refreshed on the rewritten header from a lookup on
                                ' its new account. The same matching rule applies as before, and
                                ' the loop bound again comes from DsML.
                                StrLclRet = objBnkSys.FnSAM_sGetAcctRVER(StrUnqID, "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsLdgr) & "</Ledger>", "")

                                If StrLclRet(0) <> "0" Then
                                    Dim dsNarrInstLdgr As New DataSet
                                    dsNarrInstLdgr = objTdll.FnXMLToDS(StrLclRet(1), "")
                                    For j = 0 To DsML.Tables("HeaderLdgr").Rows.Count - 1
                                        For k = 0 To dsNarrInstLdgr.Tables(0).Rows.Count - 1
                                            If DsLdgr.Tables("HeaderLdgr").Rows(j)("TxnID") = dsNarrInstLdgr.Tables(0).Rows(k)("TxnID") Or (DsLdgr.Tables("HeaderLdgr").Rows(j)("BrID") = dsNarrInstLdgr.Tables(0).Rows(k)("BrID") And DsLdgr.Tables("HeaderLdgr").Rows(j)("PrdID") = dsNarrInstLdgr.Tables(0).Rows(k)("PrdID") And DsLdgr.Tables("HeaderLdgr").Rows(j)("AcctID") = dsNarrInstLdgr.Tables(0).Rows(k)("AcctID")) Then
                                                DsLdgr.Tables("HeaderLdgr").Rows(j)("RVersion") = dsNarrInstLdgr.Tables(0).Rows(k)("RVersion")
                                            End If
                                        Next
                                    Next
                                End If

                            End If

                            ' When the rewritten header lands on DsML's operating branch, row i
                            ' takes DsML's settlement instead of the auto-BO one. The voucher type
                            ' is then decided again from that settlement just below.
                            If DsLdgr.Tables("HeaderLdgr").Rows(0)("BrID") = DsML.Tables("HeaderLdgr").Rows(0)("OprBrID") Then
                                DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntID") = DsML.Tables("DetailLdgr").Rows(i)("SetlmntID")
                                DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntOptnName") = DsML.Tables("DetailLdgr").Rows(i)("SetlmntOptnName")
                                DsInsCon.Tables("TransactionDetails").Rows(i)("VchType") = "CVR"
                            End If


                            ' VchNo becomes intIGrpIBT unless StrActOprBrID is non-empty and
                            ' equals strOppBrID; in that case the row keeps the intInsGrpID it was
                            ' built with.
                            If (StrActOprBrID = "") Or (StrActOprBrID <> strOppBrID) Then
                                DsInsCon.Tables(0).Rows(i)("VchNo") = intIGrpIBT
                            End If
                            DsInsCon.Tables(0).Rows(i)("OprtngBrID") = strOppBrID

                            ' AcctID holds the operating branch ID, while AcctBrID holds the
                            ' rewritten header's branch.
                            DsInsCon.Tables(0).Rows(i)("AcctID") = strOprBrID
                            DsInsCon.Tables(0).Rows(i)("AcctBrID") = DsLdgr.Tables("HeaderLdgr").Rows(0)("BrID")
                            DsInsCon.Tables(0).Rows(i)("TxnType") = DsLdgr.Tables("DetailLdgr").Rows(i)("TxnType")
                            DsInsCon.Tables(0).Rows(i)("CrAmt") = 0
                            ' On this side, any settlement other than BCSH or TCSH gives a JV
                            ' voucher rather than the auto-BO VchType.
                            If DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntID") = "BCSH" Then
                                DsInsCon.Tables(0).Rows(i)("VchType") = "CVR"
                            ElseIf DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntID") = "TCSH" Then
                                DsInsCon.Tables(0).Rows(i)("VchType") = "CVP"
                            Else
                                DsInsCon.Tables(0).Rows(i)("VchType") = "JV"
                            End If


                            ' Amounts come from DsOpt, which still holds the counter-row amounts
                            ' as first built, placed on the restored side. A main debit of 500
                            ' gives DrAmt 500 here.
                            If DsInsCon.Tables(0).Rows(i)("TxnType") = "D" Then
                                DsInsCon.Tables(0).Rows(i)("DrAmt") = DsOpt.Tables(0).Rows(i)("Amount")
                                DsInsCon.Tables(0).Rows(i)("CrAmt") = 0
                            Else
                                DsInsCon.Tables(0).Rows(i)("DrAmt") = 0
                                DsInsCon.Tables(0).Rows(i)("CrAmt") = DsOpt.Tables(0).Rows(i)("Amount")
                            End If


                        Next

                    ElseIf strMnuID = "HM4_ABB" And DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprType") = "Receipts" Then


                        ' HM4_ABB receipts are rewritten in the same way as the DM401/DM410 rows,
                        ' one row per main detail row.
                        For i = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1

                            DsFAS = New DataSet

                            If strMnOrg = "N" Then
                                If DsMnLgr.Tables("DetailLdgr").Rows(i)("TxnType") = "C" Then
                                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                                        strLdgrAutoBO = "ABB_D"
                                    Else
                                        strLdgrAutoBO = "IBT_D"
                                    End If
                                Else
                                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Then
                                        strLdgrAutoBO = "ABB_C"
                                    Else
                                        strLdgrAutoBO = "IBT_C"
                                    End If
                                End If
                                elements = Fn_SAM_sGetIBTFrmAutoBO(StrUnqID, strLdgrAutoBO, DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID"))
                            Else
                                If DsMnLgr.Tables("DetailLdgr").Rows(i)("TxnType") = "C" Then
                                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                                        strLdgrAutoBO = "ABB_C"
                                    Else
                                        strLdgrAutoBO = "IBT_C"
                                    End If
                                Else
                                    If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Then
                                        strLdgrAutoBO = "ABB_D"
                                    Else
                                        strLdgrAutoBO = "IBT_D"
                                    End If
                                End If
                                elements = Fn_SAM_sGetIBTFrmAutoBO(StrUnqID, strLdgrAutoBO, DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnBrID"))
                            End If
                            If elements(0) = "-1" Then

                                DsFAS = objTdll.FnXMLToDS(elements(1), "")

                                DsLdgr.Tables("HeaderLdgr").Rows(0)("OprBrID") = strOppBrID


                                DsLdgr.Tables("HeaderLdgr").Rows(0)("BrID") = DsMnLgr.Tables("DetailLdgr").Rows(i)("TxnBrID")

                                DsLdgr.Tables("HeaderLdgr").Rows(0)("PrdID") = DsFAS.Tables(0).Rows(0)("TxnProduct")


                                DsLdgr.Tables("HeaderLdgr").Rows(0)("AcctID") = DsFAS.Tables(0).Rows(0)("TxnAcNo")


                                DsLdgr.Tables("HeaderLdgr").Rows(0)("OprID") = DsFAS.Tables(0).Rows(0)("AOprtnID")


                                DsLdgr.Tables("HeaderLdgr").Rows(0)("OprType") = DsFAS.Tables(0).Rows(0)("OprtnType")


                                ' Same group-number placement rule as for the DM401/DM410 rows.
                                If StrActOprBrID = strOppBrID And strOprBrID <> strOppBrID And (StrActOprBrID <> "" Or (strAutoCr <> "N" And IsExists <> "Y")) Then
                                    DsTemp1 = New DataSet

                                    DsTemp1 = objTdll.FnXMLToDS(strIBTXml, "")

                                    DsTemp1.Tables("HeaderLdgr").Rows(0)("InsGrpID") = intIGrpIBT
                                    DsTemp1.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                    DsTemp1.Tables("HeaderLdgr").Rows(0)("FASTxnID") = intIGrpIBT


                                    DsTemp1.Tables("DetailLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                    DsTemp1.Tables("DetailLdgr").Rows(0)("FASTxnID") = intIGrpIBT


                                    strIBTXml = objTdll.FnDSToXML(DsTemp1)

                                    DsTemp1 = New DataSet
                                    DsTemp1 = objTdll.FnXMLToDS(strConXml, "")

                                    DsTemp1.Tables("TransactionDetails").Rows(0)("VchNo") = intIGrpIBT
                                    DsTemp1.Tables("TransactionDetails").Rows(DsTemp1.Tables("TransactionDetails").Rows.Count - 1)("VchNo") = intIGrpIBT
                                    strConXml = objTdll.FnDSToXML(DsTemp1)

                                Else

                                    DsLdgr.Tables("HeaderLdgr").Rows(0)("InsGrpID") = intIGrpIBT

                                    DsLdgr.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT


                                    DsLdgr.Tables("HeaderLdgr").Rows(0)("FASTxnID") = intIGrpIBT


                                    DsLdgr.Tables("DetailLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT


                                End If

                                intIGrpSlNo = intIGrpSlNo + 1

                                DsLdgr.Tables("DetailLdgr").Rows(i)("InsGrpSlNo") = intIGrpSlNo


                                DsLdgr.Tables("DetailLdgr").Rows(i)("OptnType") = DsFAS.Tables(0).Rows(0)("OptnType")

                                DsLdgr.Tables("DetailLdgr").Rows(i)("OptnTypeID") = DsFAS.Tables(0).Rows(0)("OptnTypeID")


                                DsLdgr.Tables("DetailLdgr").Rows(i)("OptnName") = DsFAS.Tables(0).Rows(0)("HeadName")


                                DsLdgr.Tables("DetailLdgr").Rows(i)("OptnID") = DsFAS.Tables(0).Rows(0)("GLHead")

                                DsLdgr.Tables("DetailLdgr").Rows(i)("TxnType") = DsMnLgr.Tables("DetailLdgr").Rows(i)("TxnType")

                                DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntID") = DsFAS.Tables(0).Rows(0)("SetlmntID")


                                DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntOptnName") = DsFAS.Tables(0).Rows(0)("HeadName")


                                DsLdgr.Tables("DetailLdgr").Rows(i)("TxnBrID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID")


                                StrLclRet = objBnkSys.FnSAM_sGetAcctRVER(StrUnqID, "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsLdgr) & "</Ledger>", "")

                                If StrLclRet(0) <> "0" Then
                                    Dim dsNarrInstLdgr As New DataSet
                                    dsNarrInstLdgr = objTdll.FnXMLToDS(StrLclRet(1), "")
                                    For j = 0 To DsML.Tables("HeaderLdgr").Rows.Count - 1
                                        For k = 0 To dsNarrInstLdgr.Tables(0).Rows.Count - 1
                                            If DsLdgr.Tables("HeaderLdgr").Rows(j)("TxnID") = dsNarrInstLdgr.Tables(0).Rows(k)("TxnID") Or (DsLdgr.Tables("HeaderLdgr").Rows(j)("BrID") = dsNarrInstLdgr.Tables(0).Rows(k)("BrID") And DsLdgr.Tables("HeaderLdgr").Rows(j)("PrdID") = dsNarrInstLdgr.Tables(0).Rows(k)("PrdID") And DsLdgr.Tables("HeaderLdgr").Rows(j)("AcctID") = dsNarrInstLdgr.Tables(0).Rows(k)("AcctID")) Then
                                                DsLdgr.Tables("HeaderLdgr").Rows(j)("RVersion") = dsNarrInstLdgr.Tables(0).Rows(k)("RVersion")
                                            End If
                                        Next
                                    Next
                                End If
                            End If

                            ' Same DsML settlement override as on the DM401/DM410 path, applied to
                            ' row i.
                            If DsLdgr.Tables("HeaderLdgr").Rows(0)("BrID") = DsML.Tables("HeaderLdgr").Rows(0)("OprBrID") Then
                                DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntID") = DsML.Tables("DetailLdgr").Rows(i)("SetlmntID")
                                DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntOptnName") = DsML.Tables("DetailLdgr").Rows(i)("SetlmntOptnName")
                                DsInsCon.Tables("TransactionDetails").Rows(i)("VchType") = "CVR"
                            End If


                            If (StrActOprBrID = "") Or (StrActOprBrID <> strOppBrID) Then
                                DsInsCon.Tables(0).Rows(i)("VchNo") = intIGrpIBT
                            End If
                            DsInsCon.Tables(0).Rows(i)("OprtngBrID") = strOppBrID

                            DsInsCon.Tables(0).Rows(i)("AcctID") = strOprBrID
                            DsInsCon.Tables(0).Rows(i)("AcctBrID") = DsLdgr.Tables("HeaderLdgr").Rows(0)("BrID")
                            DsInsCon.Tables(0).Rows(i)("TxnType") = DsLdgr.Tables("DetailLdgr").Rows(i)("TxnType")
                            DsInsCon.Tables(0).Rows(i)("CrAmt") = 0
                            If DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntID") = "BCSH" Then
                                DsInsCon.Tables(0).Rows(i)("VchType") = "CVR"
                            ElseIf DsLdgr.Tables("DetailLdgr").Rows(i)("SetlmntID") = "TCSH" Then
                                DsInsCon.Tables(0).Rows(i)("VchType") = "CVP"
                            Else
                                DsInsCon.Tables(0).Rows(i)("VchType") = "JV"
                            End If
                            ' For this menu, DsOpt's amounts are net of the service charge where
                            ' one applied, so the opposite side posts the net figure.
                            If DsInsCon.Tables(0).Rows(i)("TxnType") = "D" Then
                                DsInsCon.Tables(0).Rows(i)("DrAmt") = DsOpt.Tables(0).Rows(i)("Amount")
                                DsInsCon.Tables(0).Rows(i)("CrAmt") = 0
                            Else
                                DsInsCon.Tables(0).Rows(i)("DrAmt") = 0
                                DsInsCon.Tables(0).Rows(i)("CrAmt") = DsOpt.Tables(0).Rows(i)("Amount")
                            End If

                        Next

                    Else
                        ' Single-row menus rewrite only row 0 of DetailLdgr and of DsInsCon, using
                        ' one lookup based on main detail row 0.
                        DsFAS = New DataSet

                        If strMnOrg = "N" Then
                            If DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnType") = "C" Then
                                If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                                    strLdgrAutoBO = "ABB_D"
                                Else
                                    strLdgrAutoBO = "IBT_D"
                                End If
                            Else
                                If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Then
                                    strLdgrAutoBO = "ABB_C"
                                Else
                                    strLdgrAutoBO = "IBT_C"
                                End If
                            End If
                            elements = Fn_SAM_sGetIBTFrmAutoBO(StrUnqID, strLdgrAutoBO, DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID"))
                        Else
                            If DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnType") = "C" Then
                                If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Or strMnuID = "LM25_ABB" Then
                                    strLdgrAutoBO = "ABB_C"
                                Else
                                    strLdgrAutoBO = "IBT_C"
                                End If
                            Else
                                If strMnuID = "HM4_ABB" Or strMnuID = "DM401_ABB" Or strMnuID = "DM410_ABB" Then
                                    strLdgrAutoBO = "ABB_D"
                                Else
                                    strLdgrAutoBO = "IBT_D"
                                End If
                            End If
                            elements = Fn_SAM_sGetIBTFrmAutoBO(StrUnqID, strLdgrAutoBO, DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnBrID"))
                        End If
                        If elements(0) = "-1" Then

                            DsFAS = objTdll.FnXMLToDS(elements(1), "")

                            DsLdgr.Tables("HeaderLdgr").Rows(0)("OprBrID") = strOppBrID

                            ' The header branch comes from main detail row 0's TxnBrID.
                            DsLdgr.Tables("HeaderLdgr").Rows(0)("BrID") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnBrID")

                            DsLdgr.Tables("HeaderLdgr").Rows(0)("PrdID") = DsFAS.Tables(0).Rows(0)("TxnProduct")

                            DsLdgr.Tables("HeaderLdgr").Rows(0)("AcctID") = DsFAS.Tables(0).Rows(0)("TxnAcNo")

                            DsLdgr.Tables("HeaderLdgr").Rows(0)("OprID") = DsFAS.Tables(0).Rows(0)("AOprtnID")

                            DsLdgr.Tables("HeaderLdgr").Rows(0)("OprType") = DsFAS.Tables(0).Rows(0)("OprtnType")

                            ' Same group-number placement rule as on the per-row paths, applied
                            ' once.
                            If StrActOprBrID = strOppBrID And strOprBrID <> strOppBrID And (StrActOprBrID <> "" Or (strAutoCr <> "N" And IsExists <> "Y")) Then
                                DsTemp1 = New DataSet

                                DsTemp1 = objTdll.FnXMLToDS(strIBTXml, "")

                                DsTemp1.Tables("HeaderLdgr").Rows(0)("InsGrpID") = intIGrpIBT
                                DsTemp1.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                DsTemp1.Tables("HeaderLdgr").Rows(0)("FASTxnID") = intIGrpIBT


                                DsTemp1.Tables("DetailLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                DsTemp1.Tables("DetailLdgr").Rows(0)("FASTxnID") = intIGrpIBT


                                strIBTXml = objTdll.FnDSToXML(DsTemp1)

                                DsTemp1 = New DataSet
                                DsTemp1 = objTdll.FnXMLToDS(strConXml, "")

                                DsTemp1.Tables("TransactionDetails").Rows(0)("VchNo") = intIGrpIBT
                                DsTemp1.Tables("TransactionDetails").Rows(DsTemp1.Tables("TransactionDetails").Rows.Count - 1)("VchNo") = intIGrpIBT
                                strConXml = objTdll.FnDSToXML(DsTemp1)

                            Else

                                DsLdgr.Tables("HeaderLdgr").Rows(0)("InsGrpID") = intIGrpIBT
                                DsLdgr.Tables("HeaderLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT
                                DsLdgr.Tables("HeaderLdgr").Rows(0)("FASTxnID") = intIGrpIBT

                                DsLdgr.Tables("DetailLdgr").Rows(0)("MnLdgrInsGrpID") = intIGrpIBT


                            End If

                            intIGrpSlNo = intIGrpSlNo + 1
                            DsLdgr.Tables("DetailLdgr").Rows(0)("InsGrpSlNo") = intIGrpSlNo

                            DsLdgr.Tables("DetailLdgr").Rows(0)("OptnType") = DsFAS.Tables(0).Rows(0)("OptnType")

                            DsLdgr.Tables("DetailLdgr").Rows(0)("OptnTypeID") = DsFAS.Tables(0).Rows(0)("OptnTypeID")

                            DsLdgr.Tables("DetailLdgr").Rows(0)("OptnName") = DsFAS.Tables(0).Rows(0)("HeadName")

                            DsLdgr.Tables("DetailLdgr").Rows(0)("OptnID") = DsFAS.Tables(0).Rows(0)("GLHead")


                            DsLdgr.Tables("DetailLdgr").Rows(0)("TxnType") = DsMnLgr.Tables("DetailLdgr").Rows(0)("TxnType")

                            DsLdgr.Tables("DetailLdgr").Rows(0)("SetlmntID") = DsFAS.Tables(0).Rows(0)("SetlmntID")


                            DsLdgr.Tables("DetailLdgr").Rows(0)("SetlmntOptnName") = DsFAS.Tables(0).Rows(0)("HeadName")


                            DsLdgr.Tables("DetailLdgr").Rows(0)("TxnBrID") = DsMnLgr.Tables("HeaderLdgr").Rows(0)("BrID")


                            StrLclRet = objBnkSys.FnSAM_sGetAcctRVER(StrUnqID, "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsLdgr) & "</Ledger>", "")

                            If StrLclRet(0) <> "0" Then
                                Dim dsNarrInstLdgr As New DataSet
                                dsNarrInstLdgr = objTdll.FnXMLToDS(StrLclRet(1), "")
                                For j = 0 To DsML.Tables("HeaderLdgr").Rows.Count - 1
                                    For k = 0 To dsNarrInstLdgr.Tables(0).Rows.Count - 1
                                        If DsLdgr.Tables("HeaderLdgr").Rows(j)("TxnID") = dsNarrInstLdgr.Tables(0).Rows(k)("TxnID") Or (DsLdgr.Tables("HeaderLdgr").Rows(j)("BrID") = dsNarrInstLdgr.Tables(0).Rows(k)("BrID") And DsLdgr.Tables("HeaderLdgr").Rows(j)("PrdID") = dsNarrInstLdgr.Tables(0).Rows(k)("PrdID") And DsLdgr.Tables("HeaderLdgr").Rows(j)("AcctID") = dsNarrInstLdgr.Tables(0).Rows(k)("AcctID")) Then
                                            DsLdgr.Tables("HeaderLdgr").Rows(j)("RVersion") = dsNarrInstLdgr.Tables(0).Rows(k)("RVersion")
                                        End If
                                    Next
                                Next
                            End If
                        End If
                        ' Same DsML settlement override, applied to row 0 only.
                        If DsLdgr.Tables("HeaderLdgr").Rows(0)("BrID") = DsML.Tables("HeaderLdgr").Rows(0)("OprBrID") Then
                            DsLdgr.Tables("DetailLdgr").Rows(0)("SetlmntID") = DsML.Tables("DetailLdgr").Rows(0)("SetlmntID")
                            DsLdgr.Tables("DetailLdgr").Rows(0)("SetlmntOptnName") = DsML.Tables("DetailLdgr").Rows(0)("SetlmntOptnName")
                            DsInsCon.Tables("TransactionDetails").Rows(0)("VchType") = "CVR"

                        End If


                        ' Same VchNo rule as on the per-row paths.
                        If (StrActOprBrID = "") Or (StrActOprBrID <> strOppBrID) Then
                            DsInsCon.Tables(0).Rows(0)("VchNo") = intIGrpIBT
                        End If
                        DsInsCon.Tables(0).Rows(0)("OprtngBrID") = strOppBrID

                        DsInsCon.Tables(0).Rows(0)("AcctBrID") = DsLdgr.Tables("HeaderLdgr").Rows(0)("BrID")

                        ' No loop over i runs on this path, so i is still 0 from its declaration
                        ' and this line addresses row 0. Unlike the per-row paths, AcctID here is
                        ' the rewritten header's account, not the branch ID.
                        DsInsCon.Tables(0).Rows(i)("AcctID") = DsLdgr.Tables("HeaderLdgr").Rows(0)("AcctID")

                        DsInsCon.Tables(0).Rows(0)("TxnType") = DsLdgr.Tables("DetailLdgr").Rows(0)("TxnType")
                        DsInsCon.Tables(0).Rows(0)("CrAmt") = 0
                        If DsLdgr.Tables("DetailLdgr").Rows(0)("SetlmntID") = "BCSH" Then
                            DsInsCon.Tables(0).Rows(0)("VchType") = "CVR"
                        ElseIf DsLdgr.Tables("DetailLdgr").Rows(0)("SetlmntID") = "TCSH" Then
                            DsInsCon.Tables(0).Rows(0)("VchType") = "CVP"
                        Else
                            DsInsCon.Tables(0).Rows(0)("VchType") = "JV"
                        End If

                        ' The posted amount is DsOpt's summed total, on the restored side.
                        If DsInsCon.Tables(0).Rows(0)("TxnType") = "D" Then
                            DsInsCon.Tables(0).Rows(0)("DrAmt") = DsOpt.Tables(0).Rows(0)("Amount")
                            DsInsCon.Tables(0).Rows(0)("CrAmt") = 0
                        Else
                            DsInsCon.Tables(0).Rows(0)("DrAmt") = 0
                            DsInsCon.Tables(0).Rows(0)("CrAmt") = DsOpt.Tables(0).Rows(0)("Amount")
                        End If

                    End If

                End If

                ' Final assembly for the two-ledger case. The originating ledger is wrapped, and
                ' the rewritten DsLdgr is then appended as a second Ledger element.
                If strPurp <> "RSAPP" And strResApp = "Y" Then

                    If strIBTXml <> "" Then
                        strIBTXml = "<Ledger>" & strIBTXml & "</Ledger>"

                    End If

                    strIBTXml = strIBTXml & "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsLdgr) & "</Ledger>"

                    ' strIBTFAS joins the originating FAS rows from strConXml, including any VchNo
                    ' changes, with the rewritten DsInsCon rows, in that order.
                    strIBTFAS = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(strConXml, "NewDataSet") & WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsInsCon), "NewDataSet")

                Else
                    ' Under RSAPP the FAS output is replaced with DsInsCon's rows, which do not
                    ' carry the JV override applied to the snapshot.
                    If strPurp = "RSAPP" Then
                        strIBTFAS = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(objTdll.FnXMLInAttrFrmt(DsInsCon), "NewDataSet")
                    Else
                        ' Outside RSAPP and the resApp "Y" case, the ledger output is returned
                        ' empty, and strIBTFAS keeps whatever value it already holds.
                        strIBTXml = ""
                        strConXml = ""

                    End If

                End If
            End If
        Catch ex As Exception
            ' Throw without an argument passes the original exception and stack trace to the
            ' caller. Output strings assigned before the failure are not cleared.
            Throw
        End Try
    End Function
End Class
