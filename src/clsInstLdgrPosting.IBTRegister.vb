' Builds inter-branch transfer register records from a posted ledger DataSet and returns them as
' attribute-format XML through the ByRef strIBTReg. Each of the three functions creates a fresh
' DataSet shaped by FnInitIBTReg, adds one row, fills it from HeaderLdgr row 0, the DetailLdgr
' rows and class-level values (strBusnDt, strLogDt, strUserID, strMnuId, intInsGrpID), then
' serializes it with objTdll.FnXMLInAttrFrmt. Unless strPurp is "RSAPP", each draws an IBT number
' from objBnkSys into the shared strIBTNo before stamping the row. The functions differ in which
' detail rows feed the row: FnFrameIBTRegister totals all of them, the _IBT variant picks a
' TxnPrdID "738" row, and the _INTACCT variant also inserts one register record for each "738"
' row.
Imports System.Configuration.ConfigurationSettings
Imports System.Data.SqlClient
Imports System.Data
Partial Public Class clsInstLdgrPosting

    ''' <summary>
    ''' Frames a single register row and sets only strIBTReg. With several detail rows, only
    ''' TxnPrdID "738" rows are copied, and because they all write the same row, the last match
    ''' wins. With one detail row, that row is used whatever its product. The function declares no
    ''' return type and has no Return, so it returns Nothing as Object.
    ''' </summary>
    Public Function FnFrameIBTRegister_IBT(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, ByRef strIBTXml As String, ByRef strIBTFAS As String, ByRef strIBTReg As String, ByVal strResApp As String, ByVal strPurp As String)
        Try

            Dim dblTotTxnAmt As Double

            Dim DrIBT As DataRow, DsIBT As DataSet
            Dim i As Integer
            Dim Slno As String
            Dim strFasTyp As String

            DsIBT = New DataSet

            ' Tables(0) below relies on FnInitIBTReg having added the register table with every
            ' column that this method assigns.
            FnInitIBTReg(DsIBT)


            DrIBT = DsIBT.Tables(0).NewRow
            DsIBT.Tables(0).Rows.Add(DrIBT)

            ' The With target is the row just added, which is the table's last row; every .Item
            ' below writes to that one row.
            With DsIBT.Tables(0).Rows(DsIBT.Tables(0).Rows.Count - 1)

                ' Running total of every detail row's Amount. CDbl throws on a DBNull or
                ' non-numeric Amount, and the Catch rethrows it. For example, amounts 100 and
                ' 250.50 give 350.50.
                For i = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    dblTotTxnAmt = dblTotTxnAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(i).Item("Amount"))
                Next
                ' With "RSAPP" no number is drawn, and strIBTNo keeps whatever value the class
                ' already holds.
                If strPurp <> "RSAPP" Then
                    StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)

                    ' A fresh number is adopted only when both the get and the set calls report
                    ' "-1" in element 0. Element 2 of the get result is passed to the set, and
                    ' element 1 of the set result becomes strIBTNo. Any other result leaves
                    ' strIBTNo unchanged and raises no error.
                    If StrRet(0) = "-1" Then
                        StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)

                        If StrRet(0) = "-1" Then
                            strIBTNo = (StrRet(1))
                        End If
                    End If

                End If

                ' Zero or one detail row takes the Else branch; with zero rows the Rows(0) reads
                ' there throw.
                If DsMnLgr.Tables("DetailLdgr").Rows.Count > 1 Then

                    For i = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                        ' Each matching row overwrites the fields written by the previous match.
                        ' If no row matches, the new row stays unfilled.
                        If DsMnLgr.Tables("DetailLdgr").Rows(i).Item("TxnPrdID") = "738" Then
                            .Item("IBTNo") = strIBTNo

                            ' The grand total is discarded here, and TxnAmt becomes this row's own
                            ' Amount. With amounts 100 and 250.50 where only the second is "738",
                            ' TxnAmt is 250.5, not 350.5.
                            dblTotTxnAmt = 0
                            dblTotTxnAmt = dblTotTxnAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(i).Item("Amount"))

                            ' OprBrId comes from the matched row's TxnAcNo, while the Opp* fields,
                            ' RestTxnId and OrgOptnType come from detail row 0, which may be a
                            ' different row.
                            .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(i).Item("TxnAcNo")


                            .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            ' Taken from the class-level intInsGrpID as it stands at call time.
                            .Item("OrgTxnId") = intInsGrpID
                            .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                            .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                            .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")

                            ' Math.Round defaults to banker's rounding, so 10.125 becomes 10.12.
                            .Item("TxnAmt") = Math.Round(dblTotTxnAmt, 2)

                            .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                            .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")

                            .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")

                            .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnBrID")

                            ' The row is stamped as already approved by strUserID at strLogDt. The
                            ' modification and response date columns are set to empty strings.
                            .Item("OrgAppr") = "Y"
                            .Item("ResAppr") = strResApp
                            .Item("BusnsDt") = strBusnDt
                            .Item("ResDt") = ""
                            .Item("OrgMnuID") = strMnuId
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
                            .Item("OrgOptnType") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnType")


                        End If
                    Next

                Else
                    ' Single-row case: the grand total equals that row's Amount, and no TxnPrdID
                    ' check is made, so a non-"738" row is still framed.
                    .Item("IBTNo") = strIBTNo

                    .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")


                    .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                    .Item("OrgTxnId") = intInsGrpID
                    .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                    .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                    .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                    .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")

                    .Item("TxnAmt") = Math.Round(dblTotTxnAmt, 2)

                    .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                    .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                    .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")

                    .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")

                    .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnBrID")

                    .Item("OrgAppr") = "Y"
                    .Item("ResAppr") = strResApp
                    .Item("BusnsDt") = strBusnDt
                    .Item("ResDt") = ""
                    .Item("OrgMnuID") = strMnuId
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
                    .Item("OrgOptnType") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnType")


                End If


            End With

            ' Serializes whatever the row holds, including an unfilled row when no detail row
            ' matched.
            strIBTReg = objTdll.FnXMLInAttrFrmt(DsIBT)

        Catch ex As Exception
            ' Throw without an operand rethrows the same exception with its original stack trace,
            ' so callers see failures from the ledger reads or the ID calls unchanged.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Like FnFrameIBTRegister_IBT, but inserts a register record through FnIBT_sOppRegister_INS
    ''' for each TxnPrdID "738" row, and draws a separate IBT number for each one unless strPurp is
    ''' "RSAPP". The same DataSet row is refilled and reserialized before every insert, so each XML
    ''' carries only the current match.
    ''' </summary>
    Public Function FnFrameIBTRegister_IBT_INTACCT(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, ByRef strIBTXml As String, ByRef strIBTFAS As String, ByRef strIBTReg As String, ByVal strResApp As String, ByVal strPurp As String)
        Try

            Dim dblTotTxnAmt As Double

            Dim DrIBT As DataRow, DsIBT As DataSet
            Dim i As Integer
            Dim Slno As String

            DsIBT = New DataSet

            FnInitIBTReg(DsIBT)


            DrIBT = DsIBT.Tables(0).NewRow
            DsIBT.Tables(0).Rows.Add(DrIBT)

            With DsIBT.Tables(0).Rows(DsIBT.Tables(0).Rows.Count - 1)

                For i = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    dblTotTxnAmt = dblTotTxnAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(i).Item("Amount"))
                Next

                If DsMnLgr.Tables("DetailLdgr").Rows.Count > 1 Then

                    For i = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                        If DsMnLgr.Tables("DetailLdgr").Rows(i).Item("TxnPrdID") = "738" Then
                            ' Because the number is drawn inside the loop, each matching row gets
                            ' its own IBT number. With "RSAPP", every match shares the strIBTNo
                            ' held on entry.
                            If strPurp <> "RSAPP" Then
                                StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)

                                If StrRet(0) = "-1" Then
                                    StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)

                                    If StrRet(0) = "-1" Then
                                        strIBTNo = (StrRet(1))
                                    End If
                                End If

                            End If

                            .Item("IBTNo") = strIBTNo

                            ' TxnAmt is per matched row. Two "738" rows of 40 and 60 produce two
                            ' inserts, one of 40 and one of 60.
                            dblTotTxnAmt = 0
                            dblTotTxnAmt = dblTotTxnAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(i).Item("Amount"))

                            .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(i).Item("TxnAcNo")


                            ' Header-derived fields always come from HeaderLdgr row 0, whichever
                            ' detail row matched.
                            .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            .Item("OrgTxnId") = intInsGrpID
                            .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                            .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                            .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")

                            .Item("TxnAmt") = Math.Round(dblTotTxnAmt, 2)

                            .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                            .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")

                            .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")

                            .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnBrID")

                            .Item("OrgAppr") = "Y"
                            .Item("ResAppr") = strResApp
                            .Item("BusnsDt") = strBusnDt
                            .Item("ResDt") = ""
                            .Item("OrgMnuID") = strMnuId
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
                            .Item("OrgOptnType") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnType")


                            ' This runs only for matching rows. Each call overwrites StrRet.
                            strIBTReg = objTdll.FnXMLInAttrFrmt(DsIBT)
                            ' The insert result is not examined, so the loop goes on to later
                            ' matches whatever it returns.
                            StrRet = FnIBT_sOppRegister_INS(StrUnqID, strIBTReg, "N")
                        End If
                    Next


                Else
                    ' A single non-"738" row leaves the register row blank, and nothing is
                    ' sent.
                    If DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID") = "738" Then
                        ' In the one-row case, a number is drawn only when that row is "738"; a
                        ' one-row ledger with any other product draws none.
                        If strPurp <> "RSAPP" Then
                            StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)

                            If StrRet(0) = "-1" Then
                                StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)

                                If StrRet(0) = "-1" Then
                                    strIBTNo = (StrRet(1))
                                End If
                            End If

                        End If

                        .Item("IBTNo") = strIBTNo

                        dblTotTxnAmt = 0
                        ' This equals the Amount of row 0, the only detail row.
                        dblTotTxnAmt = dblTotTxnAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(0).Item("Amount"))

                        .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")


                        .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        .Item("OrgTxnId") = intInsGrpID
                        .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                        .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                        .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")

                        .Item("TxnAmt") = Math.Round(dblTotTxnAmt, 2)

                        .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                        .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")

                        .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")

                        .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnBrID")

                        .Item("OrgAppr") = "Y"
                        .Item("ResAppr") = strResApp
                        .Item("BusnsDt") = strBusnDt
                        .Item("ResDt") = ""
                        .Item("OrgMnuID") = strMnuId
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
                        .Item("OrgOptnType") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnType")


                        strIBTReg = objTdll.FnXMLInAttrFrmt(DsIBT)
                        ' Same insert as in the loop, made once for the single matching row.
                        StrRet = FnIBT_sOppRegister_INS(StrUnqID, strIBTReg, "N")
                    End If
                End If


            End With
            ' Runs on every path after the With block. strIBTReg therefore ends as the last framed
            ' row, or as the unfilled row when nothing matched, even though no insert was made for
            ' that row.
            strIBTReg = objTdll.FnXMLInAttrFrmt(DsIBT)


        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Frames one register row with no product filter. TxnAmt is the rounded total of all detail
    ''' rows, and every other detail-derived field comes from detail row 0. No insert is made; only
    ''' strIBTReg is set.
    ''' </summary>
    Public Function FnFrameIBTRegister(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, ByRef strIBTXml As String, ByRef strIBTFAS As String, ByRef strIBTReg As String, ByVal strResApp As String, ByVal strPurp As String)
        Try

            Dim dblTotTxnAmt As Double

            Dim DrIBT As DataRow, DsIBT As DataSet
            Dim i As Integer
            Dim Slno As String
            Dim strFasTyp As String

            DsIBT = New DataSet

            FnInitIBTReg(DsIBT)


            DrIBT = DsIBT.Tables(0).NewRow
            DsIBT.Tables(0).Rows.Add(DrIBT)

            With DsIBT.Tables(0).Rows(DsIBT.Tables(0).Rows.Count - 1)

                ' For example, three rows of 10, 20.25 and 5 give a TxnAmt of 35.25.
                For i = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    dblTotTxnAmt = dblTotTxnAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(i).Item("Amount"))
                Next
                ' Same number draw as in FnFrameIBTRegister_IBT. With "RSAPP", or if either call
                ' returns anything other than "-1", the row is stamped with the strIBTNo held
                ' before the call.
                If strPurp <> "RSAPP" Then
                    StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)

                    If StrRet(0) = "-1" Then
                        StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)

                        If StrRet(0) = "-1" Then
                            strIBTNo = (StrRet(1))
                        End If
                    End If

                End If

                .Item("IBTNo") = strIBTNo

                ' An empty DetailLdgr makes these Rows(0) reads throw, so at least one detail row
                ' is required. HeaderLdgr likewise needs a row 0.
                .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")


                .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                .Item("OrgTxnId") = intInsGrpID
                .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")

                .Item("TxnAmt") = Math.Round(dblTotTxnAmt, 2)

                .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")

                .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")

                .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnBrID")

                .Item("OrgAppr") = "Y"
                .Item("ResAppr") = strResApp
                .Item("BusnsDt") = strBusnDt
                .Item("ResDt") = ""
                .Item("OrgMnuID") = strMnuId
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
                .Item("OrgOptnType") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnType")

            End With

            ' The XML string is the only output; the DataSet itself is not handed back to the
            ' caller.
            strIBTReg = objTdll.FnXMLInAttrFrmt(DsIBT)

        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
