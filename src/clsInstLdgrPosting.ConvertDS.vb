' Builds transaction header rows for one ledger slot (Indx) of a posting and ties each detail row
' to its header. FnConvertDS first rewrites the detail rows of DsTxnDet(Indx) with branch,
' product, account and contra operation taken from the posting header DsHdr or, for the cash
' ledger, from the shared DsML "HeaderLdgr" table. It then walks DsRes(Indx) again and decides per
' row whether a new header is needed. When one is, it increments the class-level counter intHdrID
' and appends a row to DsTxnHdr(Indx), creating its "HeaderDetail" table on first use. Every
' detail row then gets the current intHdrID and the main ledger group fields of the last header
' row. The outcome depends on class-level state set before the call, such as strOldMnLdgr,
' strAPurp, strTmpVch, IsExists, strIDHFetch, DsML and intHdrID.
Partial Public Class clsInstLdgrPosting

#Region "Main Subs & Functions for ledger Posting"

    '' <summary>Converting DS Structure for Txnheader Table insert</summary>
    '' <remarks>Ledger Cash, VAULT, Clearance, BK, IDH will be posted using the function</remarks>
    Private Function FnConvertDS(ByVal strUnqID As String, ByVal strMnLdgr As String, ByVal ActualLdgr As Integer,
                                 ByRef DsTxnHdr() As DataSet, ByRef DsTxnDet() As DataSet,
                                 ByVal DsHdr As DataSet, ByVal DsRes() As DataSet, ByVal Indx As Integer, Optional ByVal HdrUnqID As Integer = Nothing)

        Dim intEachLdgrRowCount As Integer
        Dim drTxnHeader As DataRow
        Dim dsTxnHead As DataSet
        Dim dtTxnHead As DataTable
        Dim intTxnDetailHdrID As Integer
        Dim intLdgrHdrID As Integer
        Dim intSelectorID As Integer
        Dim strAutoVchDt As String
        Dim strAutoPost As String
        Dim strAutoContraOprtn As String
        Dim intGrpSlNo As Integer
        Dim strApprovDetl As String
        ' Receives the IDH account lookup; element 0 equal to "-1" marks success, and elements 1
        ' and 2 then hold product and account.
        Dim tmpArr(2) As String

        ' Any exception is rethrown unchanged, and rows already edited in DsTxnDet or added to
        ' DsTxnHdr stay as they are, because nothing is rolled back.
        Try
            dsTxnHead = New DataSet
            ' Detail rows are paired with result rows by position, so DsTxnDet(Indx) needs at
            ' least as many rows as DsRes(Indx).
            For ilLen As Integer = 0 To DsRes(Indx).Tables(0).Rows.Count - 1
                ' And binds tighter than Or, so this reads (AutoCr "N" and SetlmntID not "TTFR")
                ' or AutoCr "Y". For example, an "N"/"TTFR" row is left alone, while a "Y"/"TTFR"
                ' row is rewritten. Because And/Or do not short-circuit, all three columns must
                ' exist.
                If DsTxnDet(Indx).Tables(0).Rows(ilLen)("AutoCr") = "N" And DsTxnDet(Indx).Tables(0).Rows(ilLen)("SetlmntID") <> "TTFR" Or DsTxnDet(Indx).Tables(0).Rows(ilLen)("AutoCr") = "Y" Then
                    DsTxnDet(Indx).Tables(0).Rows(ilLen)("TxnBrID") = DsHdr.Tables(0).Rows(0)("BrID")
                    DsTxnDet(Indx).Tables(0).Rows(ilLen)("TxnPrdID") = DsHdr.Tables(0).Rows(0)("PrdID")
                    DsTxnDet(Indx).Tables(0).Rows(ilLen)("TxnACNo") = DsHdr.Tables(0).Rows(0)("AcctID")
                    ' Looks up the auto-post setting for the header product and the row's current
                    ' contra operation. An empty result makes the row fall back to the header's
                    ' OprID as its contra operation.
                    strAutoPost = FnSAM_sGetAutoPost(strUnqID, DsHdr.Tables(0).Rows(0)("PrdID"), DsTxnDet(Indx).Tables(0).Rows(ilLen)("ContraOprtnID"))
                    If strAutoPost = "" Then
                        DsTxnDet(Indx).Tables(0).Rows(ilLen)("ContraOprtnID") = DsHdr.Tables(0).Rows(0)("OprID")
                    End If
                End If
                ' For the cash main ledger, or an IDH fetch whose actual main ledger matches,
                ' branch, account and product come from the operating branch and DsML
                ' "HeaderLdgr". Because this runs after the block above, these values win for such
                ' rows.
                If strMnLdgr = "CSH" Or (strIDHFetch = "Y" And strActMnLdgr = strMnLdgr) Then
                    DsTxnDet(Indx).Tables(0).Rows(ilLen)("TxnBrID") = strOprBrID
                    DsTxnDet(Indx).Tables(0).Rows(ilLen)("TxnACNo") = DsML.Tables("HeaderLdgr").Rows(0)("AcctID")
                    DsTxnDet(Indx).Tables(0).Rows(ilLen)("TxnPrdID") = DsML.Tables("HeaderLdgr").Rows(0)("PrdID")
                End If
            Next
            ' Seeds the IDH grouping selector with the first row's serial. An empty DsRes(Indx)
            ' makes Rows(0) raise here, before any header is built.
            intSelectorID = DsRes(Indx).Tables(0).Rows(0)("InsGrpSlNo")
            For ilLen As Integer = 0 To DsRes(Indx).Tables(0).Rows.Count - 1
                ' By default each result row opens its own header. The two grouping rules below
                ' can switch that off for rows that should share the previous header.
                strAutoVchDt = "Y"
                ' Cash-to-cash posting (old main ledger and purpose both CSH, compared
                ' case-insensitively): once DsTxnHdr(Indx) exists, later rows reuse its last
                ' header. For example, three rows on an empty slot produce one header and a single
                ' intHdrID increment.
                If UCase(strOldMnLdgr) = "CSH" And UCase(strAPurp) = "CSH" Then
                    If Not DsTxnHdr(Indx) Is Nothing Then

                        strAutoVchDt = "N"
                    End If
                End If
                ' The IDH slot groups consecutive rows by InsGrpSlNo. Serials 1,1,2 give two
                ' headers (row 1 reuses row 0's header; row 2 changes the selector and opens a new
                ' one). Serials 1,2,1 give three headers, since only adjacent runs are merged.
                If Indx = 5 Then
                    If DsRes(Indx).Tables(0).Rows(ilLen)("InsGrpSlNo") = intSelectorID Then
                        If Not DsTxnHdr(Indx) Is Nothing Then

                            strAutoVchDt = "N"
                        End If
                    Else
                        intSelectorID = DsRes(Indx).Tables(0).Rows(ilLen)("InsGrpSlNo")
                    End If
                End If
                If strAutoVchDt = "Y" Then
                    ' intHdrID is class-level, so numbering continues across slots and calls. The
                    ' detail rows copy this value at the end of the loop.
                    intHdrID = intHdrID + 1
                    ' The first header for this slot builds the table schema. Later headers take
                    ' the Else branch and append to the existing table.
                    If DsTxnHdr(Indx) Is Nothing Then
                        dtTxnHead = New DataTable
                        With dtTxnHead.Columns
                            .Add("OprBrID", System.Type.GetType("System.String"))
                            .Add("InsGrpID", System.Type.GetType("System.String"))
                            .Add("JVNo", System.Type.GetType("System.String"))
                            .Add("BusnsDt", System.Type.GetType("System.String"))
                            .Add("BrID", System.Type.GetType("System.String"))
                            .Add("PrdID", System.Type.GetType("System.String"))
                            .Add("AcctID", System.Type.GetType("System.String"))
                            .Add("OprID", System.Type.GetType("System.String"))
                            .Add("TxnSrc", System.Type.GetType("System.String"))
                            .Add("CyFk", System.Type.GetType("System.String"))
                            .Add("TxnID", System.Type.GetType("System.String"))
                            .Add("FASTxnID", System.Type.GetType("System.String"))
                            .Add("GrdRecStatus", System.Type.GetType("System.String"))
                            .Add("CrtdDt", System.Type.GetType("System.String"))
                            .Add("CrtdBy", System.Type.GetType("System.String"))
                            .Add("HdrUnqID", System.Type.GetType("System.String"))
                            .Add("MnLdgrInsGrpID", System.Type.GetType("System.String"))
                            .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.String"))
                            .Add("FrmIDH", System.Type.GetType("System.String"))
                            .Add("OLedgr", System.Type.GetType("System.String"))
                            .Add("MnLdgr", System.Type.GetType("System.String"))
                            .Add("ActMnLdgr", System.Type.GetType("System.String"))
                            ' Only slot 1 gets the CshrID and AcctApprvl columns; every other slot
                            ' gets Approve instead.
                            If Indx = 1 Then
                                .Add("CshrID", System.Type.GetType("System.String"))
                                .Add("AcctApprvl", System.Type.GetType("System.String"))

                            Else
                                .Add("Approve", System.Type.GetType("System.String"))
                            End If
                            .Add("LstApprvdBy", System.Type.GetType("System.String"))
                            .Add("LstApprvdDt", System.Type.GetType("System.String"))
                            .Add("Lang", System.Type.GetType("System.String"))
                            .Add("Ldgr", System.Type.GetType("System.String"))
                            ' LstIGrpSlNo is the only Int32 column; every other column is typed
                            ' String.
                            .Add("LstIGrpSlNo", System.Type.GetType("System.Int32"))
                        End With
                        ' The row is added before it is filled, so Rows(0) below addresses it.
                        drTxnHeader = dtTxnHead.NewRow()
                        dtTxnHead.Rows.Add(drTxnHeader)
                        With dtTxnHead
                            .Rows(0)("OprBrID") = DsHdr.Tables(0).Rows(0)("OprBrID")
                            .Rows(0)("InsGrpID") = DsHdr.Tables(0).Rows(0)("InsGrpID")
                            .Rows(0)("JVNo") = DsHdr.Tables(0).Rows(0)("JVNo")
                            .Rows(0)("BusnsDt") = DsHdr.Tables(0).Rows(0)("BusnsDt")
                            ' BrID starts from the result row. It may be replaced by strOppBrID
                            ' for the inter-branch main-organisation case, and again by strOprBrID
                            ' when the slot 1 cash lookup succeeds.
                            .Rows(0)("BrID") = DsRes(Indx).Tables(0).Rows(ilLen)("TxnBrID")
                            If IsIBT = "Y" And strMnOrg = "Y" Then
                                .Rows(0)("BrID") = strOppBrID
                            End If
                            If Indx = 1 Then
                                ' Picks whose cash account to look up for slot 1. For an old VAULT
                                ' main ledger, or the temporary-voucher cash-to-cash case on a CSH
                                ' row, it uses DsHdr's CshrID when that column exists; otherwise
                                ' it uses the current user. strIsCshEx "Y" overrides both with
                                ' DsML's detail account.
                                If strOldMnLdgr = "VAULT" Or (DsRes(Indx).Tables(0).Rows(ilLen)("OLedgr") = "CSH" And strTmpVch = "Y" And IsExists = "Y" And UCase(strOldMnLdgr) = "CSH" And UCase(strAPurp) = "CSH") Then
                                    If DsHdr.Tables(0).Columns.Contains("CshrID") Then
                                        strApprovDetl = DsHdr.Tables(0).Rows(0)("CshrID")
                                    Else
                                        strApprovDetl = strUserID
                                    End If
                                Else
                                    strApprovDetl = strUserID

                                End If
                                If strIsCshEx = "Y" Then

                                    strApprovDetl = DsML.Tables("DetailLdgr").Rows(0)("TxnACNo")
                                End If
                                ' strCshDet is class-level and is read again further down, so it
                                ' must hold this lookup's result. When element 0 is "-1", element
                                ' 1 is written as both cashier and account and element 2 as
                                ' product; any other result leaves those fields unset here.
                                strCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, strApprovDetl, strCyID)
                                If strCshDet(0) = "-1" Then
                                    .Rows(0)("BrID") = strOprBrID
                                    If .Columns.Contains("CshrID") Then
                                        .Rows(0)("CshrID") = strCshDet(1)
                                    End If
                                    .Rows(0)("AcctID") = strCshDet(1)
                                    .Rows(0)("PrdID") = strCshDet(2)
                                End If
                            End If
                            ' OLedgr and Ldgr both start as the row's original ledger; only the
                            ' IDH slot relabels Ldgr as "IDH".
                            .Rows(0)("OLedgr") = DsRes(Indx).Tables(0).Rows(ilLen)("OLedgr")
                            .Rows(0)("Ldgr") = DsRes(Indx).Tables(0).Rows(ilLen)("OLedgr")
                            If Indx = 5 Then
                                .Rows(0)("Ldgr") = "IDH"
                                ' IDH product and account come from the actual ledger and
                                ' strMnPrdID. A failed lookup stores blanks rather than leaving
                                ' the fields null.
                                tmpArr = FnSAM_sSelIDHAcctDet(strUnqID, ActualLdgr, strMnPrdID)
                                If tmpArr(0) = "-1" Then
                                    .Rows(0)("PrdID") = tmpArr(1)
                                    .Rows(0)("AcctID") = tmpArr(2)
                                Else
                                    .Rows(0)("PrdID") = ""
                                    .Rows(0)("AcctID") = ""
                                End If
                            End If
                            ' Account and product follow a last-assignment-wins order: cash or IDH
                            ' lookup, then DsML detail for VAULT or cash-to-cash, then the result
                            ' row for other slots, then DsHdr for an existing temporary voucher.
                            ' For example, slot 1 with main ledger VAULT ends with DsML's TxnACNo,
                            ' not the cashier account.
                            If strMnLdgr = "VAULT" Or (UCase(strOldMnLdgr) = "CSH" And UCase(strAPurp) = "CSH") Then
                                .Rows(0)("AcctID") = DsML.Tables("DetailLdgr").Rows(0)("TxnACNo")
                                .Rows(0)("PrdID") = DsML.Tables("DetailLdgr").Rows(0)("TxnPrdID")
                            Else
                                If Indx <> 1 And Indx <> 5 Then
                                    .Rows(0)("PrdID") = DsRes(Indx).Tables(0).Rows(ilLen)("TxnPrdID")
                                    .Rows(0)("AcctID") = DsRes(Indx).Tables(0).Rows(ilLen)("TxnACNo")
                                End If
                            End If
                            If strTmpVch = "Y" And IsExists = "Y" Then
                                .Rows(0)("AcctID") = DsHdr.Tables(0).Rows(0)("AcctID")
                                .Rows(0)("PrdID") = DsHdr.Tables(0).Rows(0)("PrdID")
                            End If
                            ' For a CSH ledger in the temporary-voucher cash-to-cash case, this
                            ' restores the cashier account from the earlier lookup, replacing the
                            ' DsHdr values set just above.
                            If .Rows(0)("Ldgr") = "CSH" And strTmpVch = "Y" And IsExists = "Y" And UCase(strOldMnLdgr) = "CSH" And UCase(strAPurp) = "CSH" Then
                                .Rows(0)("AcctID") = strCshDet(1)
                                .Rows(0)("PrdID") = strCshDet(2)
                            End If
                            ' Precedence gives (slot not 1, 2 or 5) or (slot 2 with BTFR/TTFR
                            ' settlement). Those rows take a contra operation; slots 1 and 5, and
                            ' slot 2 rows with other settlements, take the header's OprID.
                            If Indx <> 1 And Indx <> 2 And Indx <> 5 Or (Indx = 2 And (DsRes(Indx).Tables(0).Rows(ilLen)("SetlmntID") = "BTFR" Or DsRes(Indx).Tables(0).Rows(ilLen)("SetlmntID") = "TTFR")) Then
                                ' Reads as (main ledger differs from actual main ledger) or
                                ' (cash-to-cash). In either case, DsML's detail contra operation
                                ' replaces the one on the result row.
                                If (strMnLdgr <> strActMnLdgr) Or UCase(strOldMnLdgr) = "CSH" And UCase(strAPurp) = "CSH" Then
                                    .Rows(0)("OprID") = DsML.Tables("DetailLdgr").Rows(0)("ContraOprtnID")
                                Else
                                    .Rows(0)("OprID") = DsRes(Indx).Tables(0).Rows(ilLen)("ContraOprtnID")
                                End If
                            Else
                                .Rows(0)("OprID") = DsHdr.Tables(0).Rows(0)("OprID")
                            End If
                            .Rows(0)("TxnSrc") = DsHdr.Tables(0).Rows(0)("TxnSrc")
                            .Rows(0)("CyFk") = DsHdr.Tables(0).Rows(0)("CyFk")
                            ' Stores the value just incremented, which the matching detail rows
                            ' receive below.
                            .Rows(0)("HdrUnqID") = intHdrID
                            .Rows(0)("TxnID") = DsHdr.Tables(0).Rows(0)("TxnID")
                            .Rows(0)("FASTxnID") = DsHdr.Tables(0).Rows(0)("FASTxnID")
                            ' Collapses statuses: WH, WO, D and BU become "WH", and NI and MI
                            ' become "I"; any other status is copied. For example, "MI" is stored
                            ' as "I".
                            strGrdRecStatus = DsRes(Indx).Tables(0).Rows(ilLen)("GrdRecStatus")
                            If strGrdRecStatus = "WH" Or strGrdRecStatus = "WO" Or strGrdRecStatus = "D" Or strGrdRecStatus = "BU" Then
                                .Rows(0)("GrdRecStatus") = "WH"
                            ElseIf strGrdRecStatus = "NI" Or strGrdRecStatus = "MI" Then
                                .Rows(0)("GrdRecStatus") = "I"
                            Else
                                .Rows(0)("GrdRecStatus") = strGrdRecStatus

                            End If
                            .Rows(0)("FrmIDH") = DsHdr.Tables(0).Rows(0)("FrmIDH")
                            .Rows(0)("CrtdDt") = DsHdr.Tables(0).Rows(0)("CrtdDt")
                            .Rows(0)("CrtdBy") = DsHdr.Tables(0).Rows(0)("CrtdBy")
                            ' In cash-to-cash, the main ledger group comes from DsML's header and
                            ' detail tables; otherwise it comes from the result row. The detail
                            ' rows copy whichever is chosen.
                            If UCase(strOldMnLdgr) = "CSH" And UCase(strAPurp) = "CSH" Then
                                .Rows(0)("MnLdgrInsGrpID") = DsML.Tables("HeaderLdgr").Rows(0)("InsGrpID")
                                .Rows(0)("MnLdgrInsGrpSlNo") = DsML.Tables("DetailLdgr").Rows(0)("InsGrpSlNo")
                            Else
                                .Rows(0)("MnLdgrInsGrpID") = DsRes(Indx).Tables(0).Rows(ilLen)("MnLdgrInsGrpID")
                                .Rows(0)("MnLdgrInsGrpSlNo") = DsRes(Indx).Tables(0).Rows(ilLen)("MnLdgrInsGrpSlNo")
                            End If
                            .Rows(0)("Lang") = strLang
                            .Rows(0)("MnLdgr") = strMnLdgr
                            .Rows(0)("ActMnLdgr") = strActMnLdgr
                            ' intIGrpSlNo is class-level and is written unchanged on every header
                            ' row.
                            .Rows(0)("LstIGrpSlNo") = intIGrpSlNo
                            .TableName = "HeaderDetail"
                        End With

                        ' dsTxnHead is created once per call, so only this one table is ever added
                        ' to it. Assigning it through the ByRef array makes it visible to the
                        ' caller and to the Else branch.
                        dsTxnHead.Tables.Add(dtTxnHead)
                        DsTxnHdr(Indx) = dsTxnHead


                    Else
                        ' Appends a header and fills it through the last-row index with the same
                        ' steps as above. The exceptions are that the cashier choice here weighs
                        ' only VAULT with a CshrID column, and there is no final cash-account
                        ' restore.
                        drTxnHeader = DsTxnHdr(Indx).Tables(0).NewRow()
                        DsTxnHdr(Indx).Tables(0).Rows.Add(drTxnHeader)
                        With DsTxnHdr(Indx).Tables(0)
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("OprBrID") = DsHdr.Tables(0).Rows(0)("OprBrID")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("InsGrpID") = DsHdr.Tables(0).Rows(0)("InsGrpID")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("JVNo") = DsHdr.Tables(0).Rows(0)("JVNo")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("BusnsDt") = DsHdr.Tables(0).Rows(0)("BusnsDt")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("BrID") = DsRes(Indx).Tables(0).Rows(ilLen)("TxnBrID")
                            If IsIBT = "Y" And strMnOrg = "Y" Then
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("BrID") = strOppBrID
                            End If
                            If Indx = 1 Then
                                If strOldMnLdgr = "VAULT" And DsHdr.Tables(0).Columns.Contains("CshrID") Then
                                    strApprovDetl = DsHdr.Tables(0).Rows(0)("CshrID")
                                Else
                                    strApprovDetl = strUserID
                                End If
                                If strIsCshEx = "Y" Then
                                    strApprovDetl = DsML.Tables("DetailLdgr").Rows(0)("TxnACNo")
                                End If
                                strCshDet = FnCSH_sSelCashAcctDetl(strUnqID, strOprBrID, strApprovDetl, strCyID)
                                If strCshDet(0) = "-1" Then
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("BrID") = strOprBrID
                                    ' Writes CshrID without checking the column, relying on slot
                                    ' 1's table having been built with it.
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("CshrID") = strCshDet(1)
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("AcctID") = strCshDet(1)
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("PrdID") = strCshDet(2)
                                End If
                            End If
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("OLedgr") = DsRes(Indx).Tables(0).Rows(ilLen)("OLedgr")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("Ldgr") = DsRes(Indx).Tables(0).Rows(ilLen)("OLedgr")
                            If Indx = 5 Then
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("Ldgr") = "IDH"
                                ' Same IDH lookup as for the first header; a failure again leaves
                                ' blank product and account.
                                tmpArr = FnSAM_sSelIDHAcctDet(strUnqID, ActualLdgr, strMnPrdID)
                                If tmpArr(0) = "-1" Then
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("PrdID") = tmpArr(1)
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("AcctID") = tmpArr(2)
                                Else
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("PrdID") = ""
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("AcctID") = ""
                                End If
                            End If

                            ' Same last-assignment-wins order for account and product as in the
                            ' first-header branch.
                            If strMnLdgr = "VAULT" Or (UCase(strOldMnLdgr) = "CSH" And UCase(strAPurp) = "CSH") Then
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("AcctID") = DsML.Tables("DetailLdgr").Rows(0)("TxnACNo")
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("PrdID") = DsML.Tables("DetailLdgr").Rows(0)("TxnPrdID")
                            Else
                                If Indx <> 1 And Indx <> 5 Then
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("PrdID") = DsRes(Indx).Tables(0).Rows(ilLen)("TxnPrdID")
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("AcctID") = DsRes(Indx).Tables(0).Rows(ilLen)("TxnACNo")
                                End If
                            End If
                            If strTmpVch = "Y" And IsExists = "Y" Then
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("AcctID") = DsHdr.Tables(0).Rows(0)("AcctID")
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("PrdID") = DsHdr.Tables(0).Rows(0)("PrdID")
                            End If
                            ' Same contra-operation rule as the first header: the And/Or
                            ' precedence selects non-1/2/5 slots or slot 2 transfers.
                            If Indx <> 1 And Indx <> 2 And Indx <> 5 Or (Indx = 2 And (DsRes(Indx).Tables(0).Rows(ilLen)("SetlmntID") = "BTFR" Or DsRes(Indx).Tables(0).Rows(ilLen)("SetlmntID") = "TTFR")) Then
                                If (strMnLdgr <> strActMnLdgr) Or UCase(strOldMnLdgr) = "CSH" And UCase(strAPurp) = "CSH" Then
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("OprID") = DsML.Tables("DetailLdgr").Rows(0)("ContraOprtnID")
                                Else
                                    .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("OprID") = DsRes(Indx).Tables(0).Rows(ilLen)("ContraOprtnID")
                                End If
                            Else
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("OprID") = DsHdr.Tables(0).Rows(0)("OprID")
                            End If
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("TxnSrc") = DsHdr.Tables(0).Rows(0)("TxnSrc")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("CyFk") = DsHdr.Tables(0).Rows(0)("CyFk")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("HdrUnqID") = intHdrID
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("TxnID") = DsHdr.Tables(0).Rows(0)("TxnID")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("FASTxnID") = DsHdr.Tables(0).Rows(0)("FASTxnID")
                            ' Same status collapsing as the first header, written into the
                            ' appended row.
                            strGrdRecStatus = DsRes(Indx).Tables(0).Rows(ilLen)("GrdRecStatus")
                            If strGrdRecStatus = "WH" Or strGrdRecStatus = "WO" Or strGrdRecStatus = "D" Or strGrdRecStatus = "BU" Then
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("GrdRecStatus") = "WH"
                            ElseIf strGrdRecStatus = "NI" Or strGrdRecStatus = "MI" Then
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("GrdRecStatus") = "I"
                            Else
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("GrdRecStatus") = strGrdRecStatus
                            End If

                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("FrmIDH") = DsHdr.Tables(0).Rows(0)("FrmIDH")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("CrtdDt") = DsHdr.Tables(0).Rows(0)("CrtdDt")
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("CrtdBy") = DsHdr.Tables(0).Rows(0)("CrtdBy")
                            If UCase(strOldMnLdgr) = "CSH" And UCase(strAPurp) = "CSH" Then
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("MnLdgrInsGrpID") = DsML.Tables("HeaderLdgr").Rows(0)("InsGrpID")
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("MnLdgrInsGrpSlNo") = DsML.Tables("DetailLdgr").Rows(0)("InsGrpSlNo")
                            Else
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("MnLdgrInsGrpID") = DsRes(Indx).Tables(0).Rows(ilLen)("MnLdgrInsGrpID")
                                .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("MnLdgrInsGrpSlNo") = DsRes(Indx).Tables(0).Rows(ilLen)("MnLdgrInsGrpSlNo")
                            End If
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("Lang") = strLang
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("MnLdgr") = strMnLdgr
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("ActMnLdgr") = strActMnLdgr
                            .Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("LstIGrpSlNo") = intIGrpSlNo
                        End With

                    End If

                End If

                ' Runs for every row, including grouped rows that opened no header, so rows in one
                ' group share the same intHdrID. DsTxnHdr(Indx) always has a row here, because the
                ' first row of an empty slot always creates one.
                DsTxnDet(Indx).Tables(0).Rows(ilLen)("HdrUnqID") = intHdrID
                ' Copies the main ledger group from the last header row, so grouped detail rows
                ' inherit their header's values instead of their own.
                DsTxnDet(Indx).Tables(0).Rows(ilLen)("MnLdgrInsGrpID") = DsTxnHdr(Indx).Tables(0).Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("MnLdgrInsGrpID")
                DsTxnDet(Indx).Tables(0).Rows(ilLen)("MnLdgrInsGrpSlNo") = DsTxnHdr(Indx).Tables(0).Rows(DsTxnHdr(Indx).Tables(0).Rows.Count - 1)("MnLdgrInsGrpSlNo")
            Next
        Catch ex As Exception
            ' Throw without an argument keeps the original stack trace.
            Throw
        End Try
    End Function

#End Region
End Class
