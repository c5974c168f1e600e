' Runs the standing instructions due for a branch on a business date. For each distinct debit
' account it reads that account's instructions. For each instruction it builds a debit-side ledger
' XML, an opposite credit-side ledger XML and a merged voucher (FAS) XML, then validates and posts
' them inside one database transaction. The private builders share state through class fields, not
' parameters: dsSI with the cursor intPayCnt names the current instruction, dsLdgrXML and dsFASXML
' hold the tables being filled, and intDetCnt and intFASCnt index their next rows. Each builder
' depends on FnReturnBOXML setting those fields first, so its call order must be kept.
Imports System.Data.SqlClient
Imports WELNONO.DALAppropriation
Imports System.Data
Imports WELNONOFRW.FRW
Imports System.Data.OleDb
Imports WELNONO.DAL_WELNONO
Partial Public Class ClsDALSISettings
    ''' <summary>
    ''' Collaborators are created with the instance and reused for every instruction of a run.
    ''' objTxn keys the connection and transaction by strUniqueID, so the same key must reach every
    ''' call of one run.
    ''' </summary>
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBnkSys As New DAL_WELNONO.clsWELNONO
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objFAS As New WELNONO.FAS.clsDAL_VoucherEntry
    Dim ObjApprptn As New WELNONO.DALAppropriation.clsDALAppropriation
    ''' <summary>
    ''' Holds the appropriation split of the current amount. Each detail builder replaces it with a
    ''' fresh result.
    ''' </summary>
    Dim dsApprop As New DataSet
    Dim objTskSc As New clsTaskStatusUpdation
    Dim objILP As New clsInstLdgrPosting
    Dim objBrVald As New WELNONO.BRValidation.ClsBRValidation

    ''' <summary>
    ''' Working state of the current instruction, written by FnReturnBOXML and read by the builders.
    ''' Every run overwrites these fields, so one instance can carry only one run at a time.
    ''' </summary>
    Dim strBrXML As String
    ''' <summary>
    ''' Three-element result arrays (indexes 0 to 2). The shared strRet takes whatever the last ID,
    ''' builder or posting call returned, and FnReturnBOXML hands its final value back to the
    ''' caller. Element 2 can carry a message key that the Last label turns into a failure entry.
    ''' </summary>
    Dim strRet(2) As String
    ''' <summary>
    ''' Holds the posting result. Element 0 of "0" marks a failed posting, and element 1 then holds
    ''' the error XML.
    ''' </summary>
    Dim strRtnVal(3) As String
    Dim strDrOprID As String
    Dim strCrOprID As String
    Dim strInsGrpID As String
    ''' <summary>
    ''' strFASTxnID comes from the "FTXN" series. strTxnID and strOppTxnID are the debit-leg and
    ''' credit-leg transaction IDs.
    ''' </summary>
    Dim strFASTxnID As String
    Dim strTxnID As String
    Dim strOppTxnID As String
    Dim strJVNo As String
    Dim strAmtLdgr As String
    Dim strPurpose As String
    Dim strOprtnType As String
    Dim strCrOprtnType As String
    Dim strCrLdgr As String
    Dim strDrLdgr As String
    Dim strLdgrXML As String
    Dim strMnLdgrXML As String
    Dim strOppLdgrXML As String
    Dim strDelXML As String
    Dim strFASXML As String
    Dim strConn As String
    ''' <summary>
    ''' One-based position of the instruction within its debit account's list. For example, the
    ''' third row gives "3".
    ''' </summary>
    Dim strHdrUniqueID As String
    Dim strTxnAmount As String
    ''' <summary>
    ''' strMnSetlmntID is the instruction's AmtSetlmnt. FnBuildOppLdgrDet derives strOppSetlmntID
    ''' from it.
    ''' </summary>
    Dim strMnSetlmntID As String
    Dim strOppSetlmntID As String
    Dim strPayOutID As String
    Dim strMnSetNm As String
    Dim strAmtField As String
    Dim strAcctID As String
    Dim strTxnAcctID As String
    Dim strUserID As String
    Dim strErrMsg As String
    Dim strPayOutTypeID As String
    Dim strDelLdgrXml As String
    ''' <summary>
    ''' The loop counters are fields, so a builder's loop and its caller's loop share them.
    ''' intPayCnt is the For variable of FnReturnBOXML and is also the row cursor every builder uses
    ''' to read dsSI.
    ''' </summary>
    Dim inti, intR, intj As Integer
    Dim intcnt As Integer
    ''' <summary>
    ''' intDetCnt and intFASCnt index the next row to fill in the detail ledger table and the
    ''' voucher table. The caller resets each to 0 before calling the builder that uses it.
    ''' </summary>
    Dim intDetCnt As Integer
    Dim intFASCnt As Integer
    Dim intPayCnt As Integer
    Dim intACCnt As Integer
    Dim dblTxnAmount, dblPerAmount As Double
    ''' <summary>
    ''' dsSI holds the current debit account's instructions and dsHdrDet the option heads of the
    ''' current operation. dsLdgrXML holds the ledger header and detail tables, dsFASXML the voucher
    ''' lines, and dsGLHD the operation heads read while building voucher lines.
    ''' </summary>
    Dim dsExcess, dsResult, dsSI, dsDetXML, dsHdrDet, dsLdgrXML, dsFASXML, dsGLHD, dsOppLdgrHdr, dsSIDet, dsAmt, dsDisctAcc As DataSet
    Private colParam As Collection
    Private colParamName As Collection
    ''' <summary>
    ''' intDistAc walks the distinct debit accounts; intDistAc1 holds the last index, which is the
    ''' row count minus one.
    ''' </summary>
    Dim intDistAc As Integer
    Dim intDistAc1 As Integer
    ''' <summary>
    ''' Reads the next value of a sequence, then writes it back with SetNextValue. When the write
    ''' reports Changed other than "0", the value it returns replaces the one read. The function
    ''' falls through without a Return when GetNextValue yields no table or no row, so it returns
    ''' Nothing. FnReturnBOXML uses it for "IGRP" group IDs per branch.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strUnqID As String, ByVal strPurpose As String, ByVal strBrID As String)
        Try
            Dim strseqNo As String
            Dim dsSeqno As New System.Data.DataSet
            Dim dsSeqset As New System.Data.DataSet
            With objseq
                ' GetNextValue returns XML. FnXMLToDS turns it into a DataSet whose first row
                ' carries Value.
                dsSeqno = objTdll.FnXMLToDS(.GetNextValue(strUnqID, strPurpose, strBrID), "")

                If dsSeqno.Tables.Count > 0 Then
                    If dsSeqno.Tables(0).Rows.Count > 0 Then
                        strseqNo = dsSeqno.Tables(0).Rows(0)("Value")
                        dsSeqset = objTdll.FnXMLToDS(.SetNextValue(strUnqID, strseqNo, strPurpose, "", strBrID), "")
                        If dsSeqset.Tables(0).Rows(0)("Changed") <> "0" Then
                            strseqNo = dsSeqset.Tables(0).Rows(0)("Value")
                        End If
                        Return strseqNo
                    End If
                End If

            End With

        Catch
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Lays out a column list: HeadName and TxnAmount first, then one column named after each
    ''' OptnType read from dsHdrDet, then the fixed transaction columns. It also loads the operation
    ''' options into dsResult.
    ''' </summary>
    Private Function FnInitBOXMLDS(ByVal strUniqueID As String, ByVal strOprID As String)
        Try
            Dim dcColumns As DataColumnCollection
            Dim strRet(2) As String
            dsHdrDet = New DataSet
            dsResult = Fn_SAM_sSelOprsOptions(strUniqueID, strOprID)
            With dcColumns
                .Add("HeadName", Type.GetType("System.String"))
                .Add("TxnAmount", Type.GetType("System.String"))
                For inti = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                    .Add(dsHdrDet.Tables(0).Rows(inti).Item("OptnType"), Type.GetType("System.String"))
                Next
                .Add("AOprtnID", Type.GetType("System.String"))
                .Add("TxnBranch", Type.GetType("System.String"))
                .Add("TxnProduct", Type.GetType("System.String"))
                .Add("TxnACNo", Type.GetType("System.String"))
                .Add("TxnJVNo", Type.GetType("System.String"))
                .Add("TxnChqNo", Type.GetType("System.String"))
                .Add("TxnChqDt", Type.GetType("System.String"))
                .Add("TxnDraweeBnk", Type.GetType("System.String"))
                .Add("TxnDraweeBrn", Type.GetType("System.String"))
                .Add("TxnInFavour", Type.GetType("System.String"))
                .Add("GLType", Type.GetType("System.String"))
                .Add("GLHead", Type.GetType("System.String"))
                .Add("ValueDt", Type.GetType("System.String"))
                .Add("AvailDt", Type.GetType("System.String"))
                .Add("Narration", Type.GetType("System.String"))
                .Add("Option", Type.GetType("System.String"))
                .Add("PKID", Type.GetType("System.String"))
                .Add("IDHID", Type.GetType("System.String"))
                .Add("AutoCr", Type.GetType("System.String"))
                .Add("GLHeadGrp", Type.GetType("System.String"))
                .Add("VchType", Type.GetType("System.String"))
                .Add("HdrUnqID", Type.GetType("System.String"))
                .Add("InsGrpSlNo", Type.GetType("System.String"))
                .Add("IsIDH", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                .Add("TokenNo", Type.GetType("System.String"))
                .Add("TmpVch", Type.GetType("System.String"))
                .Add("Purpose", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("CyID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces dsLdgrXML with a fresh set whose table 0, HeaderLdgr, holds the ledger header row.
    ''' It must run before FnInitDetailXML, which adds table 1 to this set. It is called once for
    ''' the debit leg and again for the credit leg, so each leg's XML carries only its own rows.
    ''' </summary>
    Private Function FnInitHeaderXML()
        Try
            Dim strRet(2) As String
            dsLdgrXML = New DataSet
            dsLdgrXML.Tables.Add("HeaderLdgr")
            With dsLdgrXML.Tables(0).Columns

                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                ' InsGrpID and the two MnLdgr columns are Int32. The string IDs assigned to them
                ' later must parse as integers, or the assignment throws.
                .Add("InsGrpID", Type.GetType("System.Int32"))
                .Add("JVNo", Type.GetType("System.String"))
                .Add("OprType", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
                .Add("BusnsDt", Type.GetType("System.String"))
                .Add("CrtdDt", Type.GetType("System.String"))
                .Add("CrtdBy", Type.GetType("System.String"))
                .Add("CyFK", Type.GetType("System.String"))
                .Add("LstApprvdBy", Type.GetType("System.String"))
                .Add("LstApprvdDt", Type.GetType("System.String"))
                .Add("Approve", Type.GetType("System.String"))
                .Add("Reject", Type.GetType("System.String"))
                .Add("SendToEdit", Type.GetType("System.String"))
                .Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
                .Add("Ldgr", Type.GetType("System.String"))
                .Add("HdrUnqID", Type.GetType("System.String"))
                .Add("Lang", Type.GetType("System.String"))
                .Add("TxnSrc", Type.GetType("System.String"))
                .Add("Type", Type.GetType("System.String"))
                .Add("RVersion", Type.GetType("System.String"))

            End With

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds DetailLdgr as table 1 of the set FnInitHeaderXML has just created. Calling it again on
    ''' the same set would add a second table with the same name, which the DataSet rejects with an
    ''' exception. Every column is a string, so amounts travel as text.
    ''' </summary>
    Private Function FnInitDetailXML()
        Try
            Dim strRet(2) As String
            dsLdgrXML.Tables.Add("DetailLdgr")
            With dsLdgrXML.Tables(1).Columns
                .Add("OptnType", Type.GetType("System.String"))
                .Add("OptnTypeID", Type.GetType("System.String"))
                .Add("OptnName", Type.GetType("System.String"))
                .Add("OptnID", Type.GetType("System.String"))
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
                .Add("TxnDraweeBnk", Type.GetType("System.String"))
                .Add("TxnDraweeBrn", Type.GetType("System.String"))
                .Add("TxnInFavourof", Type.GetType("System.String"))
                .Add("ValueDt", Type.GetType("System.String"))
                .Add("AvailDt", Type.GetType("System.String"))
                .Add("Narration", Type.GetType("System.String"))
                .Add("HdrUnqID", Type.GetType("System.String"))
                .Add("InsGrpSlNo", Type.GetType("System.String"))
                .Add("MnLdgrInsGrpID", Type.GetType("System.String"))
                .Add("MnLdgrInsGrpSlNo", Type.GetType("System.String"))
                .Add("Ldgr", Type.GetType("System.String"))
                .Add("Realised", Type.GetType("System.String"))
                .Add("RealisedDt", Type.GetType("System.String"))
                .Add("TxnIDSubSlNo", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces dsFASXML with a single TransactionDetails table for voucher lines. The builders
    ''' fill either DrAmt or CrAmt on each line and set the other to 0.
    ''' </summary>
    Private Function FnInitFASXML()
        Try

            dsFASXML = New DataSet
            dsFASXML.Tables.Add("TransactionDetails")
            With dsFASXML.Tables(0).Columns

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
    ''' Adds the debit-leg header row from the current instruction, row intPayCnt of dsSI. Branch,
    ''' product and account come from the Dr columns, TxnID is strTxnID, and OprType and OprID
    ''' describe the debit operation. The row is marked approved by AUTO on the business date, and
    ''' MnLdgrInsGrpID 0 marks it as the main ledger. FnInitHeaderXML must have run, and the ID, JV,
    ''' operation type, ledger and HdrUnqID fields must already be set.
    ''' </summary>
    Private Function FnAssgnHeaderXML(ByVal strBusnsDt As String, ByVal strCyID As String, ByVal strUserID As String, ByVal strLang As String)
        Try
            Dim drow As DataRow
            drow = dsLdgrXML.Tables(0).NewRow
            dsLdgrXML.Tables(0).Rows.Add(drow)
            ' Row 0 is the row just added, because FnInitHeaderXML leaves the header table empty.
            Dim intHdrCnt As Integer = 0
            With dsLdgrXML.Tables(0).Rows(intHdrCnt)
                .Item("BrID") = dsSI.Tables(0).Rows(intPayCnt)("DrBrID")
                .Item("PrdID") = dsSI.Tables(0).Rows(intPayCnt)("DrPrdID")
                .Item("AcctID") = dsSI.Tables(0).Rows(intPayCnt)("DrAcctID")
                ' strAcctID is refreshed here; the task-status entries written later read it.
                strAcctID = dsSI.Tables(0).Rows(intPayCnt)("DrAcctID")
                .Item("OprBrID") = dsSI.Tables(0).Rows(intPayCnt)("DrBrID")
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = strInsGrpID
                .Item("GrdRecStatus") = "I"
                .Item("InsGrpID") = strInsGrpID
                .Item("JVNo") = strJVNo
                .Item("OprType") = strOprtnType
                .Item("OprID") = strDrOprID
                .Item("BusnsDt") = strBusnsDt
                .Item("CrtdDt") = strBusnsDt
                .Item("CrtdBy") = strUserID
                .Item("CyFK") = strCyID
                .Item("LstApprvdBy") = "AUTO"
                .Item("LstApprvdDt") = strBusnsDt
                .Item("Approve") = "Y"
                .Item("Reject") = "N"
                .Item("SendToEdit") = "N"
                .Item("MnLdgrInsGrpID") = 0
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("Ldgr") = strDrLdgr
                .Item("HdrUnqID") = strHdrUniqueID
                .Item("Lang") = strLang
                .Item("TxnSrc") = "S"
                .Item("Type") = "SEI"
                .Item("RVersion") = ""
            End With
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Asks the appropriation component how dblTxnAmount splits across the debit account's options
    ''' (FnGetODAmt), and reads the debit operation's heads. It then adds one detail row per
    ''' appropriation row, pairing appropriation row intj with head row intj by position. The two
    ''' sets must therefore list options in the same order, and the heads must have at least as many
    ''' rows. It returns a three-element array: "-1" in element 1 when rows were built, or "0" with
    ''' a message key in element 2 when the appropriation refused.
    ''' </summary>
    Private Function FnAssgnDetailXML(strUniqueID As String, strBusnsDt As String)
        Try
            Dim drow As DataRow
            Dim strRet(2) As String
            dsApprop = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt _
            (strUniqueID, dsSI.Tables(0).Rows(intPayCnt)("DrBOID"), dsSI.Tables(0).Rows(intPayCnt)("DrBrID"), _
             dsSI.Tables(0).Rows(intPayCnt)("DrPrdID"), dsSI.Tables(0).Rows(intPayCnt)("DrAcctID"), dblTxnAmount), "")
            dsHdrDet = Fn_SAM_sSIDrOprAcctDetl(strUniqueID, dsSI.Tables(0).Rows(intPayCnt)("DrBrID"), dsSI.Tables(0).Rows(intPayCnt)("DrPrdID"), _
                                                 dsSI.Tables(0).Rows(intPayCnt)("DrAcctID"), strDrOprID, dblTxnAmount)
            ' With no appropriation rows, a refusal with no message key is returned.
            If dsApprop.Tables.Count <> 0 Then
                If dsApprop.Tables(0).Rows.Count <> 0 Then
                    ' A single-column result is a refusal whose first cell is a message key. For
                    ' example, such a row yields {Nothing, "0", key}, and FnReturnBOXML logs the
                    ' key as a failed task at Last.
                    If dsApprop.Tables(0).Columns.Count = 1 Then
                        strRet(1) = "0"
                        strRet(2) = dsApprop.Tables(0).Rows(0).Item(0)
                        Return strRet
                    End If
                    strRet(1) = "-1"
                    ' Every appropriation row becomes a detail line, zero amounts included.
                    ' FnBuildFASXML skips zero amounts when it builds voucher lines.
                    For intj = 0 To dsApprop.Tables(0).Rows.Count - 1
                        drow = dsLdgrXML.Tables(1).NewRow
                        dsLdgrXML.Tables(1).Rows.Add(drow)
                        With dsLdgrXML.Tables(1).Rows(intDetCnt)
                            .Item("OptnType") = dsHdrDet.Tables(0).Rows(intj).Item("OptnType")
                            .Item("OptnTypeID") = dsHdrDet.Tables(0).Rows(intj).Item("OptnTypeID")
                            .Item("OptnName") = dsHdrDet.Tables(0).Rows(intj).Item("OptnType")
                            .Item("OptnID") = dsHdrDet.Tables(0).Rows(intj).Item("GLHeadID")
                            ' SetlmntID carries the instruction's own settlement mode, and
                            ' SetlmntOptnName the name looked up for that mode.
                            .Item("SetlmntID") = strMnSetlmntID
                            .Item("SetlmntOptnName") = Fn_SAM_sSelPayOutOppSetlmnt(strUniqueID, strMnSetlmntID)
                            .Item("Amount") = dsApprop.Tables(0).Rows(intj).Item("OptnAmt")
                            .Item("TxnID") = strTxnID
                            .Item("FASTxnID") = strInsGrpID
                            .Item("GrdRecStatus") = "I"
                            ' The contra fields point at the credit operation, branch, product and
                            ' account, so each debit line records its counterpart.
                            .Item("ContraOprtnID") = dsSI.Tables(0).Rows(intPayCnt)("CrBOID")
                            .Item("TxnBrID") = dsSI.Tables(0).Rows(intPayCnt)("CrBrID")
                            .Item("TxnPrdID") = dsSI.Tables(0).Rows(intPayCnt)("CrPrdID")
                            .Item("TxnACNo") = dsSI.Tables(0).Rows(intPayCnt)("CrAcctID")
                            strTxnAcctID = dsSI.Tables(0).Rows(intPayCnt)("CrAcctID")
                            .Item("TxnJVNo") = strJVNo
                            .Item("TxnChqNo") = ""
                            .Item("TxnChqDt") = ""
                            .Item("TxnDraweeBnk") = ""
                            .Item("TxnDraweeBrn") = ""
                            .Item("TxnInFavourof") = ""
                            .Item("ValueDt") = strBusnsDt
                            .Item("AvailDt") = strBusnsDt
                            .Item("Narration") = ""
                            .Item("HdrUnqID") = strHdrUniqueID
                            .Item("InsGrpSlNo") = 1
                            .Item("MnLdgrInsGrpID") = 0
                            .Item("MnLdgrInsGrpSlNo") = 0
                            .Item("Ldgr") = strDrLdgr
                            .Item("Realised") = ""
                            .Item("RealisedDt") = ""
                            ' Lines are numbered 1, 2, 3 in appropriation order.
                            .Item("TxnIDSubSlNo") = intj + 1
                            .Item("TxnType") = dsHdrDet.Tables(0).Rows(intj).Item("GLHeadIDCD")
                        End With
                        ' intDetCnt advances with each added row, so the next With targets the row
                        ' just added. The caller sets it to 0 first.
                        intDetCnt = intDetCnt + 1
                    Next
                    Return strRet
                End If

            End If
            strRet(1) = "0"
            Return strRet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds the credit-leg header row, mirroring FnAssgnHeaderXML but with the Cr columns,
    ''' strOppTxnID, the credit operation type and ID, and strCrLdgr. MnLdgrInsGrpID is set to
    ''' strInsGrpID, which ties this opposite ledger to the main ledger's group, whose own header
    ''' holds 0 there.
    ''' </summary>
    Private Function FnBuildOppLdgrHdr(strUniqueID As String, strBusnsDt As String, strCyID As String, strUserID As String, strPayOutID As String, strlang As String)
        Try
            Dim drow As DataRow
            drow = dsLdgrXML.Tables(0).NewRow
            dsLdgrXML.Tables(0).Rows.Add(drow)
            Dim intHdrCnt As Integer = 0
            With dsLdgrXML.Tables(0).Rows(intHdrCnt)
                .Item("BrID") = dsSI.Tables(0).Rows(intPayCnt)("CrBrID")
                .Item("PrdID") = dsSI.Tables(0).Rows(intPayCnt)("CrPrdID")
                .Item("AcctID") = dsSI.Tables(0).Rows(intPayCnt)("CrAcctID")
                .Item("OprBrID") = dsSI.Tables(0).Rows(intPayCnt)("CrBrID")
                .Item("TxnID") = strOppTxnID
                .Item("FASTxnID") = strInsGrpID
                .Item("GrdRecStatus") = "I"
                .Item("InsGrpID") = strInsGrpID
                .Item("JVNo") = strJVNo
                .Item("OprType") = strCrOprtnType
                .Item("OprID") = strCrOprID
                .Item("BusnsDt") = strBusnsDt
                .Item("CrtdDt") = strBusnsDt
                .Item("CrtdBy") = strUserID
                .Item("CyFK") = strCyID
                .Item("LstApprvdBy") = "AUTO"
                .Item("LstApprvdDt") = strBusnsDt
                .Item("Approve") = "Y"
                .Item("Reject") = "N"
                .Item("SendToEdit") = "N"
                .Item("MnLdgrInsGrpID") = strInsGrpID
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("Ldgr") = strCrLdgr
                .Item("HdrUnqID") = strHdrUniqueID
                .Item("Lang") = strlang
                .Item("TxnSrc") = "S"
                .Item("Type") = "SEI"
                .Item("RVersion") = ""
            End With
            intHdrCnt = intHdrCnt + 1
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Gets the credit account's appropriation through FnGetODAmt_SI, which also receives the
    ''' instruction's OprtnType and the date, and reads the credit operation's heads. It pairs the
    ''' two by OptnTypeID rather than by position and emits a detail row only for non-zero amounts.
    ''' It returns like FnAssgnDetailXML: "-1" after building, "0" with a message key on refusal, or
    ''' "0" alone when either set is empty.
    ''' </summary>
    Private Function FnBuildOppLdgrDet(strUniqueID As String, strBusnsDt As String)
        Try
            Dim strRet(2) As String
            dsOppLdgrHdr = New DataSet
            dsHdrDet = New DataSet
            dsApprop = New DataSet
            Dim drow As DataRow
            ' The opposite leg uses the other transfer mode: TTFR becomes BTFR and BTFR becomes
            ' TTFR. Any other mode leaves strOppSetlmntID at its previous value.
            If strMnSetlmntID = "TTFR" Then
                strOppSetlmntID = "BTFR"
            ElseIf strMnSetlmntID = "BTFR" Then
                strOppSetlmntID = "TTFR"
            End If
            ' Empties the detail table so it holds only credit-leg lines before any are added.
            If dsLdgrXML.Tables(1).Rows.Count > 0 Then
                dsLdgrXML.Tables(1).Rows.Clear()
            End If
            dsApprop = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt_SI _
            (strUniqueID, dsSI.Tables(0).Rows(intPayCnt)("CrBOID"), dsSI.Tables(0).Rows(intPayCnt)("CrBrID"), dsSI.Tables(0).Rows(intPayCnt)("CrPrdID"), _
             dsSI.Tables(0).Rows(intPayCnt)("CrAcctID"), dblTxnAmount, dsSI.Tables(0).Rows(intPayCnt)("OprtnType"), strBusnsDt), "")
            dsHdrDet = Fn_SAM_sSelSICrOprAcctDetl(strUniqueID, dsSI.Tables(0).Rows(intPayCnt)("CrBrID"), dsSI.Tables(0).Rows(intPayCnt)("CrPrdID"), _
                                                 dsSI.Tables(0).Rows(intPayCnt)("CrAcctID"), dsSI.Tables(0).Rows(intPayCnt)("CrBOID"))
            ' Unlike the debit leg, both result sets must have a table, and an empty heads table
            ' ends with a plain "0".
            If dsHdrDet.Tables.Count <> 0 AndAlso dsApprop.Tables.Count <> 0 Then
                If dsHdrDet.Tables(0).Rows.Count <> 0 Then
                    If dsApprop.Tables(0).Columns.Count = 1 Then
                        strRet(1) = "0"
                        strRet(2) = dsApprop.Tables(0).Rows(0).Item(0)
                        Return strRet
                    End If
                    strRet(1) = "-1"
                    strRet(1) = "-1"
                    For intj = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                        For intR = 0 To dsApprop.Tables(0).Rows.Count - 1
                            ' For example, heads A and B with appropriation A=250 and B=0 give one
                            ' row, for A with Amount 250. TxnIDSubSlNo takes the head's position,
                            ' so a skipped head leaves a gap in the numbering. And evaluates both
                            ' operands, so CDbl runs on every OptnAmt and a non-numeric amount
                            ' throws even for a non-matching option.
                            If dsHdrDet.Tables(0).Rows(intj).Item("OptnTypeID") = dsApprop.Tables(0).Rows(intR).Item("OptnTypeID") And _
                                CDbl(dsApprop.Tables(0).Rows(intR).Item("OptnAmt")) <> 0 Then
                                drow = dsLdgrXML.Tables(1).NewRow
                                dsLdgrXML.Tables(1).Rows.Add(drow)
                                With dsLdgrXML.Tables(1).Rows(intDetCnt)
                                    .Item("OptnType") = dsHdrDet.Tables(0).Rows(intj).Item("OptnType")
                                    .Item("OptnTypeID") = dsHdrDet.Tables(0).Rows(intj).Item("OptnTypeID")
                                    .Item("OptnName") = dsHdrDet.Tables(0).Rows(intj).Item("OptnType")
                                    .Item("OptnID") = dsHdrDet.Tables(0).Rows(intj).Item("GLHeadID")
                                    .Item("SetlmntID") = strOppSetlmntID
                                    .Item("SetlmntOptnName") = Fn_SAM_sSelPayOutOppSetlmnt(strUniqueID, strOppSetlmntID)
                                    .Item("Amount") = dsApprop.Tables(0).Rows(intR).Item("OptnAmt")
                                    .Item("TxnID") = strOppTxnID
                                    .Item("FASTxnID") = strInsGrpID
                                    .Item("GrdRecStatus") = "I"
                                    ' The contra fields point back at the debit operation and
                                    ' account, so the two legs reference each other.
                                    .Item("ContraOprtnID") = strDrOprID
                                    .Item("TxnBrID") = dsSI.Tables(0).Rows(intPayCnt)("DrBrID")
                                    .Item("TxnPrdID") = dsSI.Tables(0).Rows(intPayCnt)("DrPrdID")
                                    .Item("TxnACNo") = dsSI.Tables(0).Rows(intPayCnt)("DrAcctID")
                                    .Item("TxnJVNo") = strJVNo
                                    .Item("TxnChqNo") = ""
                                    .Item("TxnChqDt") = ""
                                    .Item("TxnDraweeBnk") = ""
                                    .Item("TxnDraweeBrn") = ""
                                    .Item("TxnInFavourof") = ""
                                    .Item("ValueDt") = strBusnsDt
                                    .Item("AvailDt") = strBusnsDt
                                    .Item("Narration") = ""
                                    .Item("HdrUnqID") = strHdrUniqueID
                                    .Item("InsGrpSlNo") = 1
                                    ' Each line carries strInsGrpID as MnLdgrInsGrpID, as its
                                    ' header does, which ties it to the main ledger group.
                                    .Item("MnLdgrInsGrpID") = strInsGrpID
                                    .Item("MnLdgrInsGrpSlNo") = 0
                                    .Item("Ldgr") = strCrLdgr
                                    .Item("Realised") = ""
                                    .Item("RealisedDt") = ""
                                    .Item("TxnIDSubSlNo") = intj + 1
                                    .Item("TxnType") = dsHdrDet.Tables(0).Rows(intj).Item("GLHeadIDCD")
                                End With
                                intDetCnt = intDetCnt + 1
                            End If
                        Next
                    Next
                    Return strRet
                End If
            End If
            strRet(1) = "0"
            Return strRet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds voucher lines for the credit leg. For each detail row it reads the heads of the
    ''' header's operation. For the head with the same OptnTypeID it fills a JV line on the header's
    ''' branch, product and account, with the detail amount as a credit or a debit according to
    ''' GLHeadIdCD. It returns all of dsFASXML serialized by FnXMLInAttrFrmt, and the caller splices
    ''' that text onto the debit leg's vouchers.
    ''' </summary>
    Private Function FnBuildOppFASXML(strUniqueID As String, dsLdgrXML As DataSet) As String
        Try

            Dim drow As DataRow
            dsGLHD = New DataSet
            If dsLdgrXML.Tables.Count <> 0 Then
                If dsLdgrXML.Tables(0).Rows.Count <> 0 And dsLdgrXML.Tables(1).Rows.Count <> 0 Then
                    For inti = 0 To dsLdgrXML.Tables(1).Rows.Count - 1
                        ' The heads are read again for every detail row, although they depend only
                        ' on the header's OprID.
                        dsGLHD = Fn_SAM_sSelOprsOptions(strUniqueID, dsLdgrXML.Tables(0).Rows(0)("OprID"))
                        If dsGLHD.Tables.Count <> 0 Then
                            If dsGLHD.Tables(0).Rows.Count <> 0 Then
                                For intj = 0 To dsGLHD.Tables(0).Rows.Count - 1
                                    ' A row is appended for every head, but only a matching head
                                    ' fills one. intFASCnt advances only on a match, so filled
                                    ' values land in rows 0, 1, 2 in order and the unfilled rows
                                    ' trail at the end. For example, 2 detail rows and 3 heads
                                    ' append 6 rows; with 2 matches, rows 0 and 1 are filled and
                                    ' rows 2 to 5 stay blank.
                                    drow = dsFASXML.Tables(0).NewRow
                                    dsFASXML.Tables(0).Rows.Add(drow)
                                    If dsGLHD.Tables(0).Rows(intj)("OptnTypeID") = dsLdgrXML.Tables(1).Rows(inti)("OptnTypeID") Then
                                        With dsFASXML.Tables(0).Rows(intFASCnt)
                                            .Item("OprtngBrID") = dsLdgrXML.Tables(0).Rows(0)("BrID")
                                            .Item("VchType") = "JV"
                                            .Item("VchNo") = dsLdgrXML.Tables(0).Rows(0)("JVNo")
                                            .Item("PrdID") = dsLdgrXML.Tables(0).Rows(0)("PrdID")
                                            .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intj)("GLHeadID")
                                            .Item("AcctID") = dsLdgrXML.Tables(0).Rows(0)("AcctID")
                                            .Item("AcctBrID") = dsLdgrXML.Tables(0).Rows(0)("BrID")
                                            ' ValDt and AvalDt take the header's CrtdDt, which the
                                            ' header builders set to the business date.
                                            If dsLdgrXML.Tables(0).Rows(0).IsNull("CrtdDt") = False Then
                                                .Item("ValDt") = dsLdgrXML.Tables(0).Rows(0)("CrtdDt")
                                            Else
                                                .Item("ValDt") = dsLdgrXML.Tables(0).Rows(0)("CrtdDt")
                                            End If
                                            If dsLdgrXML.Tables(0).Rows(0).IsNull("CrtdDt") = False Then
                                                .Item("AvalDt") = dsLdgrXML.Tables(0).Rows(0)("CrtdDt")
                                            Else
                                                .Item("AvalDt") = dsLdgrXML.Tables(0).Rows(0)("CrtdDt")
                                            End If
                                            .Item("TxnType") = dsGLHD.Tables(0).Rows(intj)("GLHeadIdCD")
                                            ' A "C" head puts the amount in CrAmt and a "D" head
                                            ' puts it in DrAmt; any other code leaves both at 0.
                                            ' For example, Amount 250 on a "D" head gives DrAmt
                                            ' 250 and CrAmt 0.
                                            If dsGLHD.Tables(0).Rows(intj)("GLHeadIdCD") = "C" Then
                                                .Item("CrAmt") = dsLdgrXML.Tables(1).Rows(inti)("Amount")
                                            Else
                                                .Item("CrAmt") = 0
                                            End If
                                            If dsGLHD.Tables(0).Rows(intj)("GLHeadIdCD") = "D" Then
                                                .Item("DrAmt") = dsLdgrXML.Tables(1).Rows(inti)("Amount")
                                            Else
                                                .Item("DrAmt") = 0
                                            End If
                                            .Item("CyID") = dsLdgrXML.Tables(0).Rows(0)("CyFK")
                                            .Item("Narration") = dsLdgrXML.Tables(1).Rows(inti)("Narration")
                                            .Item("InitFrom") = ""
                                        End With
                                        intFASCnt = intFASCnt + 1
                                    End If
                                Next
                            End If
                        End If
                    Next

                End If
            End If
            Return objTdll.FnXMLInAttrFrmt(dsFASXML)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds voucher lines for the debit leg. It loops over the header rows, reads the heads of the
    ''' header's operation, and for head intj uses the Amount of detail row intj, pairing heads and
    ''' detail lines by position as FnAssgnDetailXML did. A row is appended for every head and
    ''' intFASCnt advances on every head, so each With targets the row just added. Lines with a zero
    ''' amount stay blank.
    ''' </summary>
    Private Function FnBuildFASXML(strUniqueID As String, dsLdgrXML As DataSet) As String
        Try

            Dim drow As DataRow
            dsGLHD = New DataSet
            If dsLdgrXML.Tables.Count <> 0 Then
                If dsLdgrXML.Tables(0).Rows.Count <> 0 And dsLdgrXML.Tables(1).Rows.Count <> 0 Then
                    For inti = 0 To dsLdgrXML.Tables(0).Rows.Count - 1
                        dsGLHD = Fn_SAM_sSelOprsOptions(strUniqueID, dsLdgrXML.Tables(0).Rows(0)("OprID"))
                        If dsGLHD.Tables.Count <> 0 Then
                            If dsGLHD.Tables(0).Rows.Count <> 0 Then
                                For intj = 0 To dsGLHD.Tables(0).Rows.Count - 1
                                    drow = dsFASXML.Tables(0).NewRow
                                    dsFASXML.Tables(0).Rows.Add(drow)
                                    ' For example, heads H1 and H2 with detail amounts 100 and 0
                                    ' append two rows. Row 0 is filled for H1 with 100, and row 1
                                    ' stays blank.
                                    If dsLdgrXML.Tables(1).Rows(intj)("Amount") <> 0 Then
                                        With dsFASXML.Tables(0).Rows(intFASCnt)
                                            .Item("OprtngBrID") = dsLdgrXML.Tables(0).Rows(0)("BrID")
                                            .Item("VchType") = "JV"
                                            .Item("VchNo") = dsLdgrXML.Tables(0).Rows(0)("JVNo")
                                            .Item("PrdID") = dsLdgrXML.Tables(0).Rows(0)("PrdID")
                                            .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intj)("GLHeadID")
                                            .Item("AcctID") = dsLdgrXML.Tables(0).Rows(0)("AcctID")
                                            .Item("AcctBrID") = dsLdgrXML.Tables(0).Rows(0)("BrID")
                                            If dsLdgrXML.Tables(0).Rows(0).IsNull("CrtdDt") = False Then
                                                .Item("ValDt") = dsLdgrXML.Tables(0).Rows(0)("CrtdDt")
                                            Else
                                                .Item("ValDt") = dsLdgrXML.Tables(0).Rows(0)("CrtdDt")
                                            End If
                                            If dsLdgrXML.Tables(0).Rows(0).IsNull("CrtdDt") = False Then
                                                .Item("AvalDt") = dsLdgrXML.Tables(0).Rows(0)("CrtdDt")
                                            Else
                                                .Item("AvalDt") = dsLdgrXML.Tables(0).Rows(0)("CrtdDt")
                                            End If
                                            .Item("TxnType") = dsGLHD.Tables(0).Rows(intj)("GLHeadIdCD")
                                            If dsGLHD.Tables(0).Rows(intj)("GLHeadIdCD") = "C" Then
                                                .Item("CrAmt") = dsLdgrXML.Tables(1).Rows(intj)("Amount")
                                            Else
                                                .Item("CrAmt") = 0
                                            End If
                                            If dsGLHD.Tables(0).Rows(intj)("GLHeadIdCD") = "D" Then
                                                .Item("DrAmt") = dsLdgrXML.Tables(1).Rows(intj)("Amount")
                                            Else
                                                .Item("DrAmt") = 0
                                            End If
                                            .Item("CyID") = dsLdgrXML.Tables(0).Rows(0)("CyFK")
                                            .Item("Narration") = dsLdgrXML.Tables(1).Rows(inti)("Narration")
                                            .Item("InitFrom") = ""
                                        End With
                                    End If
                                    intFASCnt = intFASCnt + 1
                                Next
                            End If
                        End If
                    Next

                End If
            End If
            ' Serializes the whole of dsFASXML. FnInitFASXML runs just before this leg, so only
            ' this leg's rows are in it.
            Return objTdll.FnXMLInAttrFrmt(dsFASXML)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the one-row summary that posting receives beside the voucher XML: branch, business
    ''' date, creator and creation date, with FASTxnID set to the current instruction's group ID
    ''' strInsGrpID. It is serialized with FnDSToXML rather than the attribute format the ledger and
    ''' voucher XMLs use.
    ''' </summary>
    Private Function FnBuildFASDet(strBrID As String, strBusnDt As String, strCrtdBy As String, strCrtdDt As String) As String
        Try

            Dim drow As DataRow
            dsResult = New DataSet
            dsResult.Tables.Add("Table1")
            With dsResult.Tables(0).Columns
                .Add("BrID", Type.GetType("System.String"))
                .Add("BusnDt", Type.GetType("System.String"))
                .Add("CrtdBy", Type.GetType("System.String"))
                .Add("CrtdDt", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
            End With

            drow = dsResult.Tables(0).NewRow
            dsResult.Tables(0).Rows.Add(drow)
            With dsResult.Tables(0).Rows(0)
                .Item("BrID") = strBrID
                .Item("BusnDt") = strBusnDt
                .Item("CrtdBy") = strCrtdBy
                .Item("CrtdDt") = strCrtdDt
                .Item("FASTxnID") = strInsGrpID
            End With
            Return objTdll.FnDSToXML(dsResult)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Opens the connection keyed by strUniqueID and lists the branch's distinct debit accounts
    ''' with instructions due on strBusnsDt. It then handles each account's instructions one at a
    ''' time. Per instruction it allocates a group ID and transaction IDs, builds and serializes the
    ''' debit leg and then the credit leg, merges their vouchers, starts a read-committed
    ''' transaction, validates, posts, and records the outcome in the task log and on the
    ''' instruction. A refused or failed instruction is rolled back and logged and the loop goes on;
    ''' an exception ends the whole run.
    ''' </summary>
    Public Function FnReturnBOXML(ByVal strUniqueID As String, ByVal strBusnsDt As String, ByVal strBrID As String, ByVal strCyID As String, _
                                    ByVal strUserID As String, ByVal strLang As String) As String()
        Try
            Dim strRetval(2) As String
            strFASTxnID = ""
            strUserID = strUserID
            dsSI = New DataSet
            dsDetXML = New DataSet
            dsDisctAcc = New DataSet
            strConn = objBConfg.GetCnStr
            ' The connection is opened once for the whole run and closed in Finally, including
            ' when an exception escapes.
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            dsDisctAcc = Fn_SAM_sSelSIDistAcct(strUniqueID, strBrID, strBusnsDt)
            If dsDisctAcc.Tables.Count <> 0 Then
                If dsDisctAcc.Tables(0).Rows.Count <> 0 Then
                    ' These IDs only feed the comma-joined value strings written to the task log.
                    Dim strCrBrID, strDrPrdID, strCrPrdID As String
                    intDistAc1 = dsDisctAcc.Tables(0).Rows.Count - 1
                    For intDistAc = 0 To intDistAc1
                        dsSI = New DataSet
                        strDrPrdID = dsDisctAcc.Tables(0).Rows(intDistAc).Item("PrdID")
                        dsSI = Fn_SAM_sSelCrAccts(strUniqueID, strBrID, dsDisctAcc.Tables(0).Rows(intDistAc).Item("PrdID"), _
                                                  dsDisctAcc.Tables(0).Rows(intDistAc).Item("AcctID"), strBusnsDt)


                        If dsSI.Tables.Count > 0 Then
                            If dsSI.Tables(0).Rows.Count > 0 Then
                                Dim intSICnt As Integer
                                intSICnt = dsSI.Tables(0).Rows.Count
                                ' intPayCnt is a field, so as the For variable it is also the
                                ' cursor through which every builder reads this instruction's row
                                ' of dsSI.
                                For intPayCnt = 0 To intSICnt - 1
                                    strPayOutTypeID = dsSI.Tables(0).Rows(intPayCnt)("SIID")
                                    ' Operation IDs, the settlement mode, branch, product, account
                                    ' and amount are all taken from this instruction's own row.
                                    strDrOprID = dsSI.Tables(0).Rows(intPayCnt)("DrBOID")
                                    strCrOprID = dsSI.Tables(0).Rows(intPayCnt)("CrBOID")
                                    strMnSetlmntID = dsSI.Tables(0).Rows(intPayCnt)("AmtSetlmnt")
                                    ' From here on, the ByVal parameter strBrID holds the
                                    ' instruction's debit branch. The sequence and ID calls below,
                                    ' and the next debit account's query at the top of the outer
                                    ' loop, all use this value.
                                    strBrID = dsSI.Tables(0).Rows(intPayCnt)("DrBrID")
                                    strCrBrID = dsSI.Tables(0).Rows(intPayCnt)("CrBrID")
                                    strDrPrdID = dsSI.Tables(0).Rows(intPayCnt)("DrPrdID")
                                    strCrPrdID = dsSI.Tables(0).Rows(intPayCnt)("CrPrdID")
                                    dblTxnAmount = dsSI.Tables(0).Rows(intPayCnt)("TxnAmount")
                                    ' The group ID comes from the "IGRP" sequence of the debit
                                    ' branch. It becomes InsGrpID and FASTxnID of both legs and
                                    ' FASTxnID of the posting summary.
                                    strInsGrpID = FnSetAutoNum(strUniqueID, "IGRP", strBrID)
                                    strJVNo = ""
                                    ' Every ID is taken the same way: FuncGetTxnID reads the next
                                    ' ID for a purpose and FuncSetTxnID stores it. Only when both
                                    ' calls report "-1" is the new ID taken from element 1;
                                    ' otherwise the target field keeps its earlier value. Here the
                                    ' purpose is "FTXN" and the target is strFASTxnID.
                                    strRet = objBnkSys.FuncGetTxnID(strUniqueID, "FTXN", strBrID, strBusnsDt)
                                    If strRet(0) = "-1" Then
                                        strRet = objBnkSys.FuncSetTxnID(strUniqueID, "FTXN", strBrID, strRet(2), strBusnsDt)
                                        If strRet(0) = "-1" Then
                                            strFASTxnID = strRet(1)
                                        End If
                                    End If
                                    ' For example, the third instruction of an account, intPayCnt
                                    ' 2, gives 3, which becomes the string "3" on assignment.
                                    strHdrUniqueID = intPayCnt + 1
                                    strOprtnType = Fn_SAM_sSelOprtnType(strUniqueID, strDrOprID)
                                    strCrOprtnType = Fn_SAM_sSelOprtnType(strUniqueID, strCrOprID)
                                    strAcctID = dsSI.Tables(0).Rows(intPayCnt)("DrAcctID")
                                    strTxnAcctID = dsSI.Tables(0).Rows(intPayCnt)("CrAcctID")
                                    ' The debit operation's ledger type picks the ID series: "DEP"
                                    ' gives DEPTXN and "LON" gives LONTXN. Any other type keeps
                                    ' strPurpose from the previous instruction.
                                    strDrLdgr = Fn_SAM_sSelPayOutCrLdgr(strUniqueID, strDrOprID)
                                    Select Case strDrLdgr
                                        Case "DEP"
                                            strPurpose = "DEPTXN"
                                        Case "LON"
                                            strPurpose = "LONTXN"
                                    End Select
                                    strRet = objBnkSys.FuncGetTxnID(strUniqueID, strPurpose, strBrID, strBusnsDt)
                                    If strRet(0) = "-1" Then
                                        strRet = objBnkSys.FuncSetTxnID(strUniqueID, strPurpose, strBrID, strRet(2), strBusnsDt)
                                        If strRet(0) = "-1" Then
                                            strTxnID = strRet(1)
                                        End If
                                    End If
                                    ' Fresh tables for the debit leg. The header table is
                                    ' initialized before the detail table, and the header row is
                                    ' assigned before the detail rows, because the builders read
                                    ' the ID fields set above.
                                    FnInitHeaderXML()
                                    FnInitDetailXML()
                                    FnInitFASXML()
                                    intcnt = 0
                                    FnAssgnHeaderXML(strBusnsDt, strCyID, strUserID, strLang)
                                    intDetCnt = 0
                                    ' "0" in element 1 means there is nothing to post for this
                                    ' instruction. It jumps to Last without opening a transaction,
                                    ' and any message key in element 2 is logged there as a
                                    ' failure.
                                    strRet = FnAssgnDetailXML(strUniqueID, strBusnsDt)
                                    If strRet(1) = "0" Then
                                        GoTo Last
                                    End If
                                    ' The debit leg is serialized now, because the next
                                    ' FnInitHeaderXML replaces dsLdgrXML.
                                    strMnLdgrXML = "<Ledger>" & objTdll.FnXMLInAttrFrmt(dsLdgrXML) & "</Ledger>"
                                    intFASCnt = 0
                                    ' Voucher text from both legs is merged under one root by
                                    ' cutting the existing closing NewDataSet and the new opening
                                    ' one. For example, "<NewDataSet>A</NewDataSet>" and
                                    ' "<NewDataSet>B</NewDataSet>" become
                                    ' "<NewDataSet>AB</NewDataSet>". strFASXML is cleared after
                                    ' each instruction, and Nothing compares equal to "", so the
                                    ' debit leg takes the Else branch.
                                    If strFASXML <> "" Then
                                        strFASXML = strFASXML.Replace("</NewDataSet>", "") & FnBuildFASXML(strUniqueID, dsLdgrXML).Replace("<NewDataSet>", "")
                                    Else
                                        strFASXML = FnBuildFASXML(strUniqueID, dsLdgrXML)
                                    End If
                                    ' The credit leg's ID series is chosen by the same rule from
                                    ' the credit operation's ledger type. Its ID is still drawn on
                                    ' the debit branch strBrID.
                                    strCrLdgr = Fn_SAM_sSelPayOutCrLdgr(strUniqueID, strCrOprID)
                                    Select Case strCrLdgr
                                        Case "DEP"
                                            strPurpose = "DEPTXN"
                                        Case "LON"
                                            strPurpose = "LONTXN"
                                    End Select
                                    strRet = objBnkSys.FuncGetTxnID(strUniqueID, strPurpose, strBrID, strBusnsDt)
                                    If strRet(0) = "-1" Then
                                        strRet = objBnkSys.FuncSetTxnID(strUniqueID, strPurpose, strBrID, strRet(2), strBusnsDt)
                                        If strRet(0) = "-1" Then
                                            strOppTxnID = strRet(1)
                                        End If
                                    End If
                                    ' Re-initializing replaces dsLdgrXML and dsFASXML, so the
                                    ' credit leg's XML holds only its own rows. The debit leg
                                    ' survives as strMnLdgrXML and strFASXML.
                                    FnInitHeaderXML()
                                    FnInitDetailXML()
                                    FnInitFASXML()
                                    FnBuildOppLdgrHdr(strUniqueID, strBusnsDt, strCyID, strUserID, strPayOutTypeID, strLang)
                                    intDetCnt = 0
                                    strRet = FnBuildOppLdgrDet(strUniqueID, strBusnsDt)
                                    ' A credit-leg refusal also skips the transaction. The debit
                                    ' leg built above is dropped, because strFASXML is cleared
                                    ' after Last.
                                    If strRet(1) = "0" Then
                                        GoTo Last
                                    End If
                                    For intj = 0 To dsLdgrXML.Tables(0).Rows.Count - 1
                                        If dsLdgrXML.Tables(0).Rows(intj)("TxnID") Is System.DBNull.Value Then
                                            dsLdgrXML.Tables(0).Rows.RemoveAt(intj)
                                        End If
                                    Next
                                    strOppLdgrXML = "<Ledger>" & objTdll.FnXMLInAttrFrmt(dsLdgrXML) & "</Ledger>"
                                    intFASCnt = 0
                                    If strFASXML <> "" Then
                                        strFASXML = strFASXML.Replace("</NewDataSet>", "") & FnBuildOppFASXML(strUniqueID, dsLdgrXML).Replace("<NewDataSet>", "")
                                    Else
                                        strFASXML = FnBuildOppFASXML(strUniqueID, dsLdgrXML)
                                    End If
                                    ' Removes empty TransactionDetails elements from the merged
                                    ' voucher XML, so only filled lines reach validation and
                                    ' posting.
                                    strFASXML = strFASXML.Replace("<TransactionDetails />", "")
                                    ' The transaction starts only after both legs are built, so
                                    ' refusals found while building need no rollback. Validation
                                    ' and posting both run inside it.
                                    objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.ReadCommitted)
                                    ' Both ledger strings, each wrapped in Ledger and joined by a
                                    ' space, form the text that posting receives.
                                    strLdgrXML = strMnLdgrXML & " " & strOppLdgrXML

                                    ' The ledger XML is wrapped in one root for validation, and
                                    ' escaped markup, including doubly escaped "&amp;lt;" and
                                    ' "&amp;gt;", is turned back into tags, so "&amp;lt;" becomes
                                    ' "<". Posting receives strLdgrXML unchanged.
                                    strBrXML = "<NewLdgrDS>" & strLdgrXML & "</NewLdgrDS>"
                                    strBrXML = strBrXML.Replace("&lt;", "<")
                                    strBrXML = strBrXML.Replace("&gt;", ">")
                                    strBrXML = strBrXML.Replace("&amp;gt;", ">")
                                    strBrXML = strBrXML.Replace("&amp;lt;", "<")

                                    ' Has the same wrapper structure as the validation XML but an
                                    ' empty HeaderLdgr. Posting receives it as its third argument,
                                    ' beside the new ledger XML.
                                    strDelXML = "<NewLdgrDS><Ledger><NewDataSet><HeaderLdgr></HeaderLdgr>" _
                                                      & "</NewDataSet></Ledger></NewLdgrDS>"

                                    ' Validates the debit operation against both ledgers. Element
                                    ' 0 of "0" is a refusal whose element 1 holds the message XML;
                                    ' "-1" lets posting go ahead.
                                    strRetval = objBrVald.FnBrValidation(strDrOprID, strBrXML, "NC", strUniqueID, strLang, False, "", "", "", "", "")

                                    If strRetval(0) = "0" Then
                                        strErrMsg = FnGetErrMsg(strRetval(1))
                                        objTxn.FuncRollbackTransaction(strUniqueID)
                                        ' The task entry pairs a comma-joined list of six field
                                        ' names with a comma-joined list of their values in the
                                        ' same order.
                                        objTskSc.FnInsertTaskStatus(strPayOutTypeID, "Standing Instruction Settings", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", _
                                                                       strBrID & "," & strDrPrdID & "," & strAcctID & "," & strCrBrID & "," & strCrPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", strErrMsg, strUserID)
                                        ' The instruction itself is marked "F" for this date; a
                                        ' successful posting marks it "S".
                                        Fn_SI_sUPDTSKStat(strUniqueID, strBrID, strPayOutTypeID, strBrID, strCrOprID, strTxnAcctID, "F", strBusnsDt)
                                    End If
                                    If strRetval(0) = "-1" Then
                                        Dim dsInst As DataSet
                                        Dim strInsRet(2) As String
                                        ' Posting receives both ledgers, the empty-header
                                        ' document, the merged voucher XML and the summary built
                                        ' here. strErrMsg is passed in as well.
                                        strRtnVal = objILP.FnInsertInstLdgrEntry(strUniqueID, strLdgrXML, strDelXML, strFASXML, FnBuildFASDet(strBrID, strBusnsDt, strUserID, strBusnsDt) _
                                                                        , "SEI", strLang, strErrMsg, True, "", dblTxnAmount)
                                        ' Cleared at once, so a later instruction cannot append to
                                        ' this instruction's voucher text.
                                        strFASXML = ""
                                        If strRtnVal(0) = "0" Then
                                            dsInst = New DataSet
                                            dsInst = objTdll.FnXMLToDS(strRtnVal(1), "")
                                            If dsInst.Tables.Count <> 0 Then
                                                If dsInst.Tables(0).Rows.Count <> 0 Then
                                                    ' The same MSGVALUE text is appended once per row of
                                                    ' the error table, joined with "|". For example, two
                                                    ' rows and an empty strErrMsg give "m|m".
                                                    For inti = 0 To dsInst.Tables(0).Rows.Count - 1
                                                        If strErrMsg = "" Then
                                                            strErrMsg = FnGetErrMsg(strRtnVal(1))
                                                        Else
                                                            strErrMsg = strErrMsg & "|" & FnGetErrMsg(strRtnVal(1))
                                                        End If
                                                    Next
                                                End If
                                            End If

                                            objTxn.FuncRollbackTransaction(strUniqueID)
                                            objTskSc.FnInsertTaskStatus(strPayOutTypeID, "Standing Instruction Settings", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", _
                                                            strBrID & "," & strDrPrdID & "," & strAcctID & "," & strCrBrID & "," & strCrPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", strErrMsg, strUserID)
                                            Fn_SI_sUPDTSKStat(strUniqueID, strBrID, strPayOutTypeID, strBrID, strCrOprID, strTxnAcctID, "F", strBusnsDt)
                                        Else
                                            objTskSc.FnInsertTaskStatus(strPayOutTypeID, "Standing Instruction Settings", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", _
                                                            strBrID & "," & strDrPrdID & "," & strAcctID & "," & strCrBrID & "," & strCrPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Completed", "", strUserID)
                                            Fn_SI_sUPDTSKStat(strUniqueID, strBrID, strPayOutTypeID, strBrID, strCrOprID, strTxnAcctID, "S", strBusnsDt)
                                            objTxn.FuncCommitTransaction(strUniqueID)

                                        End If
                                    End If
' Reached after every instruction, whether it was posted, refused, or skipped by a builder.
Last:

                                    ' Only a message key left in element 2 by a builder refusal
                                    ' produces an entry here. After a normal pass, element 2 is
                                    ' Nothing, which VB string comparison treats as equal to "",
                                    ' so nothing is logged.
                                    If strRet(2) <> "" Then
                                        ' The key is resolved to message text for strLang with the
                                        ' "MSG" type before logging.
                                        strErrMsg = objTdll.FNReadResource(strRet(2), strLang, "MSG")
                                        objTskSc.FnInsertTaskStatus(strPayOutTypeID, "Standing Instruction Settings", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", _
                                                             strBrID & "," & strDrPrdID & "," & strAcctID & "," & strCrBrID & "," & strCrPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", strErrMsg, strUserID)
                                        strRet(2) = ""
                                    End If
                                    ' Reset so each instruction's failure text and voucher text start empty.
                                    strErrMsg = ""
                                    strFASXML = ""

                                Next
                                ' After an account's instructions, a "Started" entry records the
                                ' run parameters. By then intPayCnt has run one past the last
                                ' index, so for 3 instructions it logs 3, and strPayOutTypeID is
                                ' the last SIID.
                                strLdgrXML = ""
                                strFASXML = ""
                                objTskSc.FnInsertTaskStatus(strPayOutTypeID, "Standing Instruction Settings", "GRP", "strUniqueID,strBusnsDt,strBrID,strPrdID,strPayOutTypeID,strCyID,strUserID", _
                                                                   strUniqueID & "," & strBusnsDt & "," & strBrID & "," & strDrPrdID & "," & strPayOutTypeID _
                                                                    & "," & strCyID & "," & strUserID, intPayCnt, 0, strBusnsDt, "Started", "", strUserID)

                            End If
                        End If

                    Next

                End If
            End If


            ' Returns the shared strRet, which after a run holds the last builder or ID result,
            ' not a summary of all instructions. With no due accounts it is whatever strRet held
            ' before the call, initially three Nothing elements.
            Return strRet
        Catch ex As Exception
            ' Any exception from building, validation or posting rolls back, logs a failure with
            ' the exception text and rethrows, so the remaining instructions of the run are not
            ' processed.
            objTxn.FuncRollbackTransaction(strUniqueID)
            objTskSc.FnInsertTaskStatus(strPayOutTypeID, "Standing Instruction Settings", "GRP", "strAcctID,strTxnAcctID", _
                                                                   strAcctID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", Err.Description, strUserID)
            Throw
        Finally
            ' Closes the connection opened at the start, on success and on failure alike.
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
    ''' <summary>
    ''' The message is the content of the last MSGVALUE element in the XML.
    ''' </summary>
    Private Function FnGetErrMsg(StrXml As String) As String
        Return FnGetTagValue(StrXml, "MSGVALUE")
    End Function
    ''' <summary>
    ''' Finds the last occurrence of a tag by searching the reversed string for the reversed closing
    ''' and opening tags. CompareMethod.Text makes the tag name case-insensitive. For example, in
    ''' "&lt;A&gt;&lt;MSGVALUE&gt;X1&lt;/MSGVALUE&gt;&lt;/A&gt;" reversed, the reversed end tag sits
    ''' at 5 and the reversed start tag at 18. Mid from 5+11=16 for 18-5-10-1=2 characters gives
    ''' "1X", which reverses to "X1".
    ''' </summary>
    Private Function FnGetTagValue(Str As String, TagName As String) As String
        Try
            Dim intLoc1, intLoc2 As Integer
            Dim strTagRev, strTagValue, strEndTag, str1 As String
            str1 = StrReverse(Str)
            strEndTag = ">" & StrReverse(TagName) & "/<"
            strTagRev = ">" & StrReverse(TagName) & "<"
            intLoc2 = InStr(str1, strTagRev, CompareMethod.Text)
            intLoc1 = InStr(str1, strEndTag, CompareMethod.Text)
            ' Only the exact "<TagName>" form is matched, so an opening tag with attributes is not
            ' found. When a tag is absent, InStr returns 0, the computed length goes negative, Mid
            ' throws, and the Catch rethrows.
            strTagValue = StrReverse(Mid(str1, intLoc1 + Len(strEndTag), intLoc2 - intLoc1 - Len(strTagRev) - 1))
            Return strTagValue
        Catch
            Throw
        End Try
    End Function

#Region "Data calls."
    ''' <summary>
    ''' The distinct debit accounts (PrdID, AcctID) of the branch's standing instructions due on
    ''' strBusnsDt (SAM_sSelSIDistAcct).
    ''' </summary>
    Private Function Fn_SAM_sSelSIDistAcct(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strBusnsDt As String) As DataSet
        ' Returns one row per debit account. The outer loop of FnReturnBOXML reads PrdID and
        ' AcctID from each row.
        Return FnRtnDS(strUniqueID, "SAM_sSelSIDistAcct", strBrID, strBusnsDt)
    End Function

    ''' <summary>
    ''' The instructions of one debit account due on strBusnsDt (SAM_sSelCrAccts): SIID, the debit
    ''' and credit operations, branches, products and accounts, TxnAmount, AmtSetlmnt, OprtnType.
    ''' </summary>
    Private Function Fn_SAM_sSelCrAccts(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As Object, ByVal strAcctID As Object, ByVal strBusnsDt As String) As DataSet
        ' PrdID and AcctID are typed Object, so DataRow items pass straight through from
        ' dsDisctAcc.
        Return FnRtnDS(strUniqueID, "SAM_sSelCrAccts", strBrID, strPrdID, strAcctID, strBusnsDt)
    End Function

    ''' <summary>
    ''' The heads of the debit operation on the debit account, one row per option in the order of
    ''' the appropriation (SAM_sSIDrOprAcctDetl): OptnType, OptnTypeID, GLHeadID, GLHeadIDCD.
    ''' </summary>
    Private Function Fn_SAM_sSIDrOprAcctDetl(ByVal strUniqueID As String, ByVal strBrID As Object, ByVal strPrdID As Object, ByVal strAcctID As Object, ByVal strOprID As String, ByVal dblTxnAmount As Double) As DataSet
        ' Receives the same dblTxnAmount that FnGetODAmt receives in FnAssgnDetailXML, whose rows
        ' it is paired with by position.
        Return FnRtnDS(strUniqueID, "SAM_sSIDrOprAcctDetl", strBrID, strPrdID, strAcctID, strOprID, dblTxnAmount)
    End Function

    ''' <summary>
    ''' The heads of the credit operation on the credit account (SAM_sSelSICrOprAcctDetl).
    ''' </summary>
    Private Function Fn_SAM_sSelSICrOprAcctDetl(ByVal strUniqueID As String, ByVal strBrID As Object, ByVal strPrdID As Object, ByVal strAcctID As Object, ByVal strOprID As Object) As DataSet
        ' No amount is passed here. FnBuildOppLdgrDet matches these heads to the appropriation by
        ' OptnTypeID instead of by position.
        Return FnRtnDS(strUniqueID, "SAM_sSelSICrOprAcctDetl", strBrID, strPrdID, strAcctID, strOprID)
    End Function

    ''' <summary>
    ''' Marks the instruction executed (S) or failed (F) on strBusnsDt (SI_sUPDTSKStat).
    ''' </summary>
    Private Sub Fn_SI_sUPDTSKStat(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strSIID As String, ByVal strTxnBrID As String, ByVal strCrOprID As String, ByVal strTxnAcctID As String, ByVal strStatus As String, ByVal strBusnsDt As String)
        ' Any result of the call is discarded; only its effect on the instruction's status is
        ' used.
        FnRtnDS(strUniqueID, "SI_sUPDTSKStat", strBrID, strSIID, strTxnBrID, strCrOprID, strTxnAcctID, strStatus, strBusnsDt)
    End Sub

#End Region
End Class
