' Builds XML strings for ledger posting and inter-branch transfer (IBT) registration from DataSets
' shaped with HeaderLdgr, DetailLdgr and TransactionDetails tables. FnInitDSForFAS creates an
' empty TransactionDetails table. FnSetLdgrPost and FnSetFASPost each strip tables from the
' DataSet they receive and serialize the rest, so they need separate DataSets. The two
' FnFrameIBTRegister methods fill one register row per qualifying detail line, fetching an IBT
' number, serializing the row and inserting it through FnIBT_sOppRegister_INS. They read the
' class-level strIBTNo, StrRet, strBusnDt, strLogDt, strUserID, strMnuId and intInsGrpID, so those
' must be set before either is called.
Option Strict Off
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web

Partial Public Class clsInstLdgrPosting
    ''' <summary>
    ''' Produces the ledger part of a posting: TransactionDetails is dropped, header and detail rows
    ''' are nested by SlNo, and the serialized text is reshaped into one Ledger element per header.
    ''' The caller's DataSet is changed in place, because the table is removed and a relation is
    ''' added to it.
    ''' </summary>
    Private Function FnSetLdgrPost(ByVal DsLdgrds As DataSet) As String
        Try
            Dim dsLdgr As DataSet
            Dim Drltn As DataRelation
            dsLdgr = New DataSet
            ' DataTableCollection.Remove by name throws when no TransactionDetails table exists,
            ' so callers must pass a DataSet that still contains it.
            DsLdgrds.Tables.Remove("TransactionDetails")
            ' After the removal, Tables(0) must be the header table and Tables(1) the detail
            ' table, both with an SlNo column. Relations.Add throws if a relation named Ldgr
            ' already exists, so one DataSet can go through this method only once.
            Drltn = DsLdgrds.Relations.Add("Ldgr", DsLdgrds.Tables(0).Columns("SlNo"), DsLdgrds.Tables(1).Columns("SlNo"))
            ' Nesting makes the XML writer put each detail row inside the header row with the same
            ' SlNo, instead of listing all detail rows after all headers.
            Drltn.Nested = True
            Dim strLdgrHdr As String = objTdll.FnXMLInAttrFrmt(DsLdgrds)
            ' Line breaks are removed in three passes: first CRLF pairs, then any lone CR or LF
            ' left over. This gives single-line text so the tag replacements below match
            ' regardless of indentation.
            strLdgrHdr = strLdgrHdr.Replace(vbCrLf, "")
            strLdgrHdr = strLdgrHdr.Replace(Chr(13), "")
            strLdgrHdr = strLdgrHdr.Replace(Chr(10), "")
            ' The replacements expect the element names to be the default data set name NewDataSet
            ' and the table name HeaderLdgr; a renamed table or data set would pass through
            ' unchanged.
            strLdgrHdr = strLdgrHdr.Replace("<NewDataSet>", "")
            strLdgrHdr = strLdgrHdr.Replace("</NewDataSet>", "")
            ' Replacing the closing tag before the opening tag keeps the two substitutions
            ' independent. Each HeaderLdgr ends up as <Ledger><NewDataSet><HeaderLdgr
            ' ...>...</HeaderLdgr></NewDataSet></Ledger>, with one Ledger wrapper per header row.
            strLdgrHdr = strLdgrHdr.Replace("</HeaderLdgr>", "</NewDataSet></Ledger>")
            strLdgrHdr = strLdgrHdr.Replace("<HeaderLdgr", "<Ledger><NewDataSet><HeaderLdgr")
            ' Rewrites every tag whose last attribute is followed directly by ">" into the
            ' self-closing form. For example, <DetailLdgr SlNo="1"> becomes <DetailLdgr SlNo="1"
            ' />.
            strLdgrHdr = strLdgrHdr.Replace(""">", """ />")
            Return strLdgrHdr
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Produces the FAS part of a posting by removing the two ledger tables and serializing
    ''' whatever tables remain, normally the TransactionDetails table built by FnInitDSForFAS, on a
    ''' single line.
    ''' </summary>
    Private Function FnSetFASPost(ByVal FASLdgr As DataSet) As String
        Try
            Dim strFASHdr As String
            ' Both removals throw if the table is missing. They also throw if the table still
            ' takes part in a relation, as it does after FnSetLdgrPost has run on the same
            ' DataSet.
            FASLdgr.Tables.Remove("HeaderLdgr")
            FASLdgr.Tables.Remove("DetailLdgr")
            strFASHdr = objTdll.FnXMLInAttrFrmt(FASLdgr)
            strFASHdr = strFASHdr.Replace(vbCrLf, "")
            strFASHdr = strFASHdr.Replace(Chr(13), "")
            strFASHdr = strFASHdr.Replace(Chr(10), "")
            Return strFASHdr
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Creates a new DataSet holding a TransactionDetails table and hands it back through the ByRef
    ''' parameter. The function has no return type and no Return, so its own result is Nothing.
    ''' </summary>
    Private Function FnInitDSForFAS(ByRef DsFas As DataSet)
        Try
            Dim dcFas As DataColumnCollection
            DsFas = New DataSet
            ' The table name TransactionDetails is the one FnSetLdgrPost removes, and FnSetFASPost
            ' keeps it when it drops the other two tables.
            DsFas.Tables.Add("TransactionDetails")
            dcFas = DsFas.Tables(0).Columns

            With dcFas
                ' Every column is typed String, including the amount and date columns. Callers
                ' must therefore put already-formatted text in DrAmt, CrAmt, ValDt and AvalDt.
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
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Registers one IBT entry for each DetailLdgr row whose TxnPrdID is "738". Each entry is
    ''' serialized and inserted with FnIBT_sOppRegister_INS, and strIBTReg returns the XML of the
    ''' last state of the register row.
    ''' </summary>
    Public Function FnFrameIBTRegister_MULIBT(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, ByRef strIBTXml As String, _
                                              ByRef strIBTFAS As String, ByRef strIBTReg As String, ByVal strResApp As String, _
                                              ByVal strPurp As String)
        Try
            Dim DsIBT As DataSet
            Dim DrIBTReg As DataRow
            Dim Dramt As Double
            DsIBT = New DataSet
            ' FnInitIBTReg is expected to give DsIBT its register table as Tables(0) with every
            ' column assigned below. Assigning a column that table lacks throws.
            FnInitIBTReg(DsIBT)
            DrIBTReg = DsIBT.Tables(0).NewRow
            DsIBT.Tables(0).Rows.Add(DrIBTReg)
            ' A single register row is reused for all matches. Each matching detail row overwrites
            ' its fields before the whole DataSet, still holding one row, is serialized and
            ' inserted.
            With DsIBT.Tables(0).Rows(DsIBT.Tables(0).Rows.Count - 1)
                Dim intVchCnt As Integer
                For intVchCnt = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    Dramt = Dramt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(intVchCnt).Item("Amount"))
                Next
                Dim i As Integer
                Dim j As Integer

                ' With two or more detail rows every row is checked. With one row only row 0 is
                ' checked, and with zero rows the Rows(0) access in the else branch throws.
                If DsMnLgr.Tables("DetailLdgr").Rows.Count > 1 Then
                    For i = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                        ' With Option Strict Off this compares the cell value to the string "738".
                        ' Rows with any other product ID add no register entry.
                        If DsMnLgr.Tables("DetailLdgr").Rows(i).Item("TxnPrdID") = "738" Then
                            ' When strPurp is "RSAPP" no new number is requested, so the row
                            ' carries whatever strIBTNo already held.
                            If strPurp <> "RSAPP" Then
                                ' A new IBT number is taken in two steps. The get call must return
                                ' "-1" in StrRet(0) before the set call runs with StrRet(2). Only
                                ' a "-1" from the set call copies StrRet(1) into strIBTNo;
                                ' otherwise the earlier value is kept.
                                StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)
                                If StrRet(0) = "-1" Then
                                    StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                                    If StrRet(0) = "-1" Then
                                        strIBTNo = StrRet(1)
                                    End If
                                End If
                            End If
                            .Item("IBTNo") = strIBTNo
                            Dramt = 0
                            Dramt = Dramt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(i).Item("Amount"))
                            ' OprBrId receives the matched row's TxnAcNo value. This is the only
                            ' register column besides the amount that changes from one matched row
                            ' to the next.
                            .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(i).Item("TxnAcNo")
                            .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            .Item("OrgTxnId") = intInsGrpID
                            .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                            .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                            .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                            ' TxnAmt is the single matched row's Amount rounded to two decimals,
                            ' not the total across rows. With amounts 500 (row 0), 250.456 and 80
                            ' (both "738"), two entries are inserted, with 250.46 and 80.
                            .Item("TxnAmt") = Math.Round(Dramt, 2)
                            .Item("OrgOprId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("OprID")
                            .Item("OppBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            ' OppPrdId, OppAcctId, RestTxnId and OrgOptnType always come from
                            ' detail row 0, whichever row i matched. In the example above both
                            ' entries carry row 0's product and account.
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
                            ' Serializing right after filling the row and before the insert makes
                            ' each insert receive the current row. StrRet is overwritten, so after
                            ' the loop it holds only the last insert's result.
                            strIBTReg = objTdll.FnXMLInAttrFrmt(DsIBT)
                            StrRet = FnIBT_sOppRegister_INS(StrUnqID, strIBTReg, "N")
                        End If
                    Next
                Else
                    ' Single-row case: the same fields are filled as in the loop above, using row
                    ' 0 for both the matched row and the opposite side.
                    If DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnPrdID") = "738" Then
                        If strPurp <> "RSAPP" Then
                            StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)
                            If StrRet(0) = "-1" Then
                                StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                                If StrRet(0) = "-1" Then
                                    strIBTNo = StrRet(1)
                                End If
                            End If
                        End If
                        .Item("IBTNo") = strIBTNo
                        Dramt = 0
                        Dramt = Dramt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(0).Item("Amount"))
                        .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(0).Item("TxnAcNo")
                        .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        .Item("OrgTxnId") = intInsGrpID
                        .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                        .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                        .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                        .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                        .Item("TxnAmt") = Math.Round(Dramt, 2)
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
                        StrRet = FnIBT_sOppRegister_INS(StrUnqID, strIBTReg, "N")
                    End If
                End If
            End With
            ' Serializes once more after all branches. When no row matched, strIBTReg holds the
            ' freshly created row with only the defaults FnInitIBTReg provides.
            strIBTReg = objTdll.FnXMLInAttrFrmt(DsIBT)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Variant of FnFrameIBTRegister_MULIBT whose row selection and amount depend on OptnType. With
    ''' fewer than two detail rows nothing is registered, and strIBTReg comes back as the unfilled
    ''' row.
    ''' </summary>
    Public Function FnFrameIBTRegister_MULIBT_CLR(ByVal StrUnqID As String, ByVal DsMnLgr As DataSet, ByRef strIBTXml As String, _
                                             ByRef strIBTFAS As String, ByRef strIBTReg As String, ByVal strResApp As String, _
                                             ByVal strPurp As String)
        Try
            Dim DsIBT As DataSet
            Dim DrIBTReg As DataRow
            Dim Dramt As Double
            DsIBT = New DataSet
            FnInitIBTReg(DsIBT)
            DrIBTReg = DsIBT.Tables(0).NewRow
            DsIBT.Tables(0).Rows.Add(DrIBTReg)
            With DsIBT.Tables(0).Rows(DsIBT.Tables(0).Rows.Count - 1)
                Dim intVchCnt As Integer
                Dim i As Integer
                Dim j As Integer

                For intVchCnt = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                    Dramt = Dramt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(intVchCnt).Item("Amount"))
                Next

                ' Unlike FnFrameIBTRegister_MULIBT, there is no branch for a single detail row, so
                ' a lone "738" row is never registered here.
                If DsMnLgr.Tables("DetailLdgr").Rows.Count > 1 Then

                    ' When row 0's OptnType is "Interest", every row is scanned from index 0 with
                    ' the same per-row amount rule as FnFrameIBTRegister_MULIBT.
                    If DsMnLgr.Tables("DetailLdgr").Rows(0).Item("OptnType") = "Interest" Then
                        For i = 0 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                            If DsMnLgr.Tables("DetailLdgr").Rows(i).Item("TxnPrdID") = "738" Then
                                If strPurp <> "RSAPP" Then
                                    StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)
                                    If StrRet(0) = "-1" Then
                                        StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                                        If StrRet(0) = "-1" Then
                                            strIBTNo = StrRet(1)
                                        End If
                                    End If
                                End If
                                .Item("IBTNo") = strIBTNo
                                Dramt = 0
                                Dramt = Dramt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(i).Item("Amount"))
                                .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(i).Item("TxnAcNo")
                                .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                                .Item("OrgTxnId") = intInsGrpID
                                .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                                .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                                .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                                .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                                .Item("TxnAmt") = Math.Round(Dramt, 2)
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
                                StrRet = FnIBT_sOppRegister_INS(StrUnqID, strIBTReg, "N")
                            End If
                        Next
                    Else


                        ' Otherwise the scan starts at index 1, so row 0 is never registered
                        ' itself, though its fields still fill the opposite-side columns.
                        For j = 1 To DsMnLgr.Tables("DetailLdgr").Rows.Count - 1
                            If DsMnLgr.Tables("DetailLdgr").Rows(j).Item("TxnPrdID") = "738" Then
                                If strPurp <> "RSAPP" Then
                                    StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "IBTID", "", strBusnDt)
                                    If StrRet(0) = "-1" Then
                                        StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "IBTID", "", StrRet(2), strBusnDt)
                                        If StrRet(0) = "-1" Then
                                            strIBTNo = StrRet(1)
                                        End If
                                    End If
                                End If
                                .Item("IBTNo") = strIBTNo

                                ' An "Interest" row j is charged the sum of rows 0 and 1,
                                ' whichever j matched. For example, row 0 with 1000 and row 1 with
                                ' "738", "Interest" and 45.5 give TxnAmt 1045.5. A non-interest
                                ' row uses its own Amount.
                                If DsMnLgr.Tables("DetailLdgr").Rows(j).Item("OptnType") = "Interest" Then
                                    Dramt = 0
                                    Dramt = Dramt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(0).Item("Amount")) _
                                    + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(1).Item("Amount"))
                                Else
                                    Dramt = 0
                                    Dramt = Dramt + CDbl(DsMnLgr.Tables("DetailLdgr").Rows(j).Item("Amount"))
                                End If
                                .Item("OprBrId") = DsMnLgr.Tables("DetailLdgr").Rows(j).Item("TxnAcNo")
                                .Item("OrgBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                                .Item("OrgTxnId") = intInsGrpID
                                .Item("MainLdgr") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("Ldgr")
                                .Item("MainBrId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                                .Item("MainPrdId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                                .Item("MainAcctId") = DsMnLgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                                .Item("TxnAmt") = Math.Round(Dramt, 2)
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
                                StrRet = FnIBT_sOppRegister_INS(StrUnqID, strIBTReg, "N")
                            End If
                        Next
                    End If

                End If
            End With
            ' As in the other variant, this final serialization returns the register row as left
            ' by the last matched detail row.
            strIBTReg = objTdll.FnXMLInAttrFrmt(DsIBT)
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
