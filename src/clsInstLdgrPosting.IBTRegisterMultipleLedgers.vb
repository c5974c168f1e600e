Imports System
Imports WELNONOFRW
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.DirectoryServices

Partial Public Class clsInstLdgrPosting

#Region "Functions after Voucher approval"

    ''' <summary>
    ''' Results leave only through strIBTReg; the ByRef strIBTXml, strIBTFAS and the strResApp
    ''' parameter hide the class fields of the same names, so those fields are not set. No return
    ''' value is assigned.
    ''' </summary>
    Function FnFrameIBTRegister_MULIBT_CLR_1(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, ByRef strIBTXml As String, ByRef strIBTFAS As String, ByRef strIBTReg As String, ByVal strResApp As String, ByVal strPurp As String)

        ' A Double local starts at 0, so the first loop gives the plain sum of all detail amounts;
        ' for example, 100, 50 and 25 give 175.
        Dim dblIBTAmt As Double
        Dim drIBTReg As DataRow
        Dim dsIBTRegD As DataSet
        ' intCtr serves both the summing loop and the register loop, and each For resets it to its
        ' own start value.
        Dim intCtr As Integer

        Try

            ' A fresh DataSet on each call means no register rows carry over from an earlier call;
            ' only the class members read below keep state between calls.
            dsIBTRegD = New DataSet
            ' FnInitIBTReg has to leave the register table at index 0, because every later access
            ' goes through Tables(0).
            FnInitIBTReg(dsIBTRegD)
            ' Add appends, so the With block below targets exactly this new row, and every later
            ' pass overwrites it instead of adding rows.
            drIBTReg = dsIBTRegD.Tables(0).NewRow
            dsIBTRegD.Tables(0).Rows.Add(drIBTReg)

            With dsIBTRegD.Tables(0).Rows(dsIBTRegD.Tables(0).Rows.Count - 1)
                'Taken head office transaction

                For intCtr = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    ' This total reaches TxnAmt only in the single-row branch; each matching row
                    ' below replaces it.
                    dblIBTAmt = dblIBTAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("Amount"))
                Next


                ' Two or more detail rows take the per-row path. One row takes the Else path,
                ' which writes a single row for the total. With three rows, only row 2 is
                ' examined.
                If DsMnLgr.Tables("DetailLdgr").Rows.Count > 1 Then

                    ' Rows 0 and 1 are never checked for 738 here; with exactly two detail rows
                    ' this loop does not run, nothing is saved and the returned row stays
                    ' unfilled.
                    For intCtr = 2 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                        ' Only rows whose product id equals 738 produce a register row and an
                        ' insert; other rows past index 1 are passed over with no effect.
                        If DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("TxnPrdID") = "738" Then

                            ' With purpose RSAPP no number is drawn, so IBTNo takes whatever the
                            ' class member strIBTNo already holds from an earlier step or call.
                            If strPurp <> "RSAPP" Then

                                ' A fresh number is taken for each matching row, so several 738
                                ' rows each get their own IBTNo. Element 2 of the get result feeds
                                ' the set call, and element 1 of the set result becomes the
                                ' number.
                                StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)

                                ' The get call must report "-1" before the set call runs. On any
                                ' other status strIBTNo keeps its previous value and that value is
                                ' written, so two rows can share a number.
                                If StrRet(0) = "-1" Then
                                    StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                                    If StrRet(0) = "-1" Then
                                        strIBTNo = StrRet(1)
                                    End If
                                End If

                            End If

                            .Item("IBTNo") = strIBTNo

                            If DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("OptnType") = "Interest" Then
                                ' Zeroing here throws away the total from the first loop, so
                                ' TxnAmt reflects only the rule for this row.
                                dblIBTAmt = 0
                                ' The Interest case ignores this row's own amount and adds detail
                                ' rows 1 and 2 instead. Example: amounts 100, 50, 25 with Interest
                                ' on row 2 give 75.
                                dblIBTAmt = dblIBTAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(1).Item("Amount")) + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(2).Item("Amount"))
                            Else
                                ' Example for a row that is not Interest: amounts 100, 50 and 25,
                                ' with row 2 matching, give 25.
                                dblIBTAmt = 0
                                dblIBTAmt = dblIBTAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("Amount"))
                            End If

                            ' OprBrId takes the account number of the matching row. Along with
                            ' IBTNo and TxnAmt, it is one of the columns that can differ between
                            ' passes.
                            .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("TxnAcNo")
                            .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            ' intInsGrpID is a class member, so every register row from one call
                            ' carries the same group id.
                            .Item("OrgTxnId") = intInsGrpID
                            .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                            .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                            .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                            ' Math.Round uses banker's rounding by default, so 0.125 becomes 0.12
                            ' and 0.375 becomes 0.38.
                            .Item("TxnAmt") = Math.Round(dblIBTAmt, 2)
                            .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                            .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            ' The opposite-side columns and RestTxnId come from detail row 0, not
                            ' from the matching row, so all inserts in one call share them.
                            .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")
                            .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")
                            .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnBrID")

                            ' The approval columns are fixed: the row is written as approved by
                            ' strUserID at strLogDt, and ResAppr comes from the caller's
                            ' strResApp.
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
                            ' The whole DataSet, which holds only this one row, is serialised on
                            ' each pass, so each insert receives only the values of the current
                            ' pass.
                            strIBTReg = objTdll.FnXMLInAttrFrmt(dsIBTRegD)
                            ' The insert result goes into StrRet and is not checked here, so a
                            ' failed insert does not stop later passes.
                            StrRet = FnIBT_sOppRegister_INS(StrUnqID, strIBTReg, "N")

                        End If

                    Next

                Else

                    ' No IBT number is drawn on this path, whatever strPurp is, so IBTNo is the
                    ' value strIBTNo already holds.
                    .Item("IBTNo") = strIBTNo
                    ' Reads detail row 0, so an empty DetailLdgr throws here and the Catch passes
                    ' it on.
                    .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")
                    .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                    .Item("OrgTxnId") = intInsGrpID
                    .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                    .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                    .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                    .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                    ' Here the total is the sum over a single detail row, that is, that row's
                    ' amount rounded to two places.
                    .Item("TxnAmt") = Math.Round(dblIBTAmt, 2)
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

            ' For a single detail row this serialised row is the only output; no register insert
            ' happens in this method for that path.
            strIBTReg = objTdll.FnXMLInAttrFrmt(dsIBTRegD)

        Catch Ex As Exception

            ' Rethrows with the original stack trace; inserts already made in the loop are not
            ' undone here.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Unlike the clearing variant, every detail row including rows 0 and 1 is checked for 738, and
    ''' an insert is made on each pass.
    ''' </summary>
    Function FnFrameIBTRegister_MULIBT_LON(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, ByRef strIBTXml As String, ByRef strIBTFAS As String, ByRef strIBTReg As String, ByVal strResApp As String, ByVal strPurp As String)

        Dim dblIBTAmt As Double
        Dim drIBTReg As DataRow
        Dim dsIBTRegD As DataSet
        Dim intCtr As Integer

        Try

            dsIBTRegD = New DataSet
            FnInitIBTReg(dsIBTRegD)
            drIBTReg = dsIBTRegD.Tables(0).NewRow
            dsIBTRegD.Tables(0).Rows.Add(drIBTReg)

            With dsIBTRegD.Tables(0).Rows(dsIBTRegD.Tables(0).Rows.Count - 1)
                'Taken head office transaction

                For intCtr = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    ' In this variant the total is always replaced before it is written, so it
                    ' never reaches any register row.
                    dblIBTAmt = dblIBTAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("Amount"))
                Next

                ' Every matching row, at any index, gives its own insert, so two 738 rows mean two
                ' register rows with two IBT numbers, unless purpose is RSAPP.
                For intCtr = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    If DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("TxnPrdID") = "738" Then

                        If strPurp <> "RSAPP" Then
                            ' The same get-then-set pair as in the clearing variant draws one
                            ' number per matching row.
                            StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)

                            If StrRet(0) = "-1" Then
                                StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                                If StrRet(0) = "-1" Then
                                    strIBTNo = StrRet(1)
                                End If
                            End If


                        End If

                        .Item("IBTNo") = strIBTNo

                        If DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("OptnType") = "Interest" Then
                            dblIBTAmt = 0
                            ' Same Interest rule, but this loop starts at row 0, so DetailLdgr
                            ' needs at least three rows or Rows(2) throws.
                            dblIBTAmt = dblIBTAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(1).Item("Amount")) + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(2).Item("Amount"))
                        Else
                            dblIBTAmt = 0
                            ' Example: amounts 100, 50 and 25, with row 0 matching and not
                            ' Interest, give a TxnAmt of 100.
                            dblIBTAmt = dblIBTAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("Amount"))
                        End If

                        ' OprBrId takes the matching row's account number, so it differs per
                        ' insert while the header-derived columns stay the same.
                        .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("TxnAcNo")
                        .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        .Item("OrgTxnId") = intInsGrpID
                        .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                        .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                        .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                        .Item("TxnAmt") = Math.Round(dblIBTAmt, 2)
                        .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                        .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        ' Row 0 supplies the opposite-side columns even when row 0 is not the
                        ' matching row.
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
                        strIBTReg = objTdll.FnXMLInAttrFrmt(dsIBTRegD)
                        ' Inserts run one per pass. If a later pass throws, earlier inserts remain
                        ' and the exception leaves through the Catch.
                        StrRet = FnIBT_sOppRegister_INS(StrUnqID, strIBTReg, "N")

                    End If


                Next

            End With

            ' After the loop this serialises the last row written again. With no 738 row, it
            ' serialises a row whose columns were never set.
            strIBTReg = objTdll.FnXMLInAttrFrmt(dsIBTRegD)

        Catch Ex As Exception

            ' Rethrowing keeps the original stack trace for the caller.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds one register row for the whole ledger: one IBT number, the sum of all detail amounts,
    ''' and a single insert.
    ''' </summary>
    Function FnFrameIBTRegister_MULIBT_INT(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, ByRef strIBTXml As String, ByRef strIBTFAS As String, ByRef strIBTReg As String, ByVal strResApp As String, ByVal strPurp As String)

        ' The sum of all detail amounts becomes TxnAmt directly; for example, 100, 50 and 25 give
        ' 175.
        Dim dblIBTAmt As Double
        Dim drIBTReg As DataRow
        Dim dsIBTRegD As DataSet
        Dim intCtr As Integer

        Try

            dsIBTRegD = New DataSet
            FnInitIBTReg(dsIBTRegD)
            drIBTReg = dsIBTRegD.Tables(0).NewRow
            dsIBTRegD.Tables(0).Rows.Add(drIBTReg)

            With dsIBTRegD.Tables(0).Rows(dsIBTRegD.Tables(0).Rows.Count - 1)

                'In WP accrued interest (fixed deposit), the account number come from table("DetailLdgr").Rows(0)
                For intCtr = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    ' CDbl throws on a DBNull or non-numeric Amount, and the Catch passes that
                    ' exception to the caller before any insert happens.
                    dblIBTAmt = dblIBTAmt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(intCtr).Item("Amount"))
                Next

                ' One number is drawn per call from the IBTID series, unless the purpose is RSAPP;
                ' in that case strIBTNo keeps its previous value.
                If strPurp <> "RSAPP" Then
                    StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)

                    ' Both calls must return "-1" in the first slot for strIBTNo to change;
                    ' otherwise the older number is written into IBTNo.
                    If StrRet(0) = "-1" Then
                        StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                        If StrRet(0) = "-1" Then
                            strIBTNo = StrRet(1)
                        End If
                    End If
                End If

                .Item("IBTNo") = strIBTNo
                ' OprBrId comes from the header AcctID here, not from a detail row's TxnAcNo.
                .Item("OprBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                ' As in the other variants, OrgTxnId takes the class member intInsGrpID.
                .Item("OrgTxnId") = intInsGrpID
                .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                ' Rounding to two places trims Double noise from the sum; for example, 0.1 + 0.2
                ' sums to 0.30000000000000004 and is stored as 0.3.
                .Item("TxnAmt") = Math.Round(dblIBTAmt, 2)
                .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                ' These three reads need at least one detail row; with none they throw and the
                ' Catch rethrows.
                .Item("OppPrdId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID")
                .Item("OppAcctId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")
                .Item("RestTxnId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnBrID")

                ' The approval columns are fixed as in the other variants, so the row is written
                ' already approved by strUserID.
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

            ' The row is serialised before the insert, and the insert reads only strIBTReg, so a
            ' change to the row after this line would not reach it.
            strIBTReg = objTdll.FnXMLInAttrFrmt(dsIBTRegD)
            ' A single insert covers the whole ledger. Its result stays in StrRet unchecked, and
            ' strIBTReg still returns the serialised row to the caller.
            StrRet = FnIBT_sOppRegister_INS(StrUnqID, strIBTReg, "N")

        Catch Ex As Exception

            ' Rethrowing keeps the original stack trace; an insert that already succeeded is not
            ' undone here.
            Throw
        End Try


    End Function

#End Region

End Class
