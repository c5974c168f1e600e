' Posts scheduled pay-outs as paired ledger entries. For each account due on a business date, the
' code builds a debit-side ledger (header and detail rows) and a matching credit-side ledger,
' turns both into voucher lines, and hands them together to objILP.FnInsertInstLdgrEntry inside
' one database transaction per account. FnReturnBOXMLPayOut drives this from the detail rows of
' one pay-out type, while FnReturnBOXML walks the branch's distribution accounts and then credits
' each one's excess amount. The private builders take no row argument: they read pay-out row
' intPayCnt of dsPayOut and the ids held in class fields, so a driver must set those fields and
' call FnInitHeaderXML, FnInitDetailXML and FnInitFASXML before each header or detail builder.
' Progress and failures are recorded through objTskSc.FnInsertTaskStatus rather than returned, and
' each account's transaction is committed or rolled back on its own.
Imports System.Data.SqlClient
Partial Public Class clsDALPayOuts
    ''' <summary>
    ''' Connection and transaction handle keyed by the caller's strUniqueID. The drivers open the
    ''' connection first, begin and then commit or roll back one transaction per account, and close
    ''' the connection in their Finally blocks.
    ''' </summary>
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    ''' <summary>
    ''' Sequence source that FnSetAutoNum reads and advances to produce the IGRP insert-group id for
    ''' each account.
    ''' </summary>
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    ''' <summary>
    ''' Conversion helper used throughout: FnXMLToDS turns returned XML into a DataSet,
    ''' FnXMLInAttrFrmt and FnDSToXML serialise the built DataSets, and FNReadResource turns a
    ''' message key into text in the caller's language.
    ''' </summary>
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Issues transaction ids per purpose, branch and business date through the FuncGetTxnID then
    ''' FuncSetTxnID pair that the drivers call for FTXN and for the ledger purposes.
    ''' </summary>
    Dim objBnkSys As New DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Supplies the connection string (GetCnStr) that each driver passes to objTxn before any query
    ''' runs.
    ''' </summary>
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objFAS As New FAS.clsDAL_VoucherEntry
    ''' <summary>
    ''' Splits an amount over an account's heads through FnGetODAmt; the XML it returns is converted
    ''' into dsApprop by the detail builders.
    ''' </summary>
    Dim ObjApprptn As New DALAppropriation.clsDALAppropriation
    ''' <summary>
    ''' Shared split result. It holds either one row per head with an OptnAmt column, or a row whose
    ''' only column is a message key. FnAssgnDetailXML reads whatever the last FnGetODAmt call left
    ''' here.
    ''' </summary>
    Dim dsApprop As New DataSet
    ''' <summary>
    ''' Writes Started, Completed and Failed records for a run and for each account pair; it is the
    ''' only place failures of single accounts are reported.
    ''' </summary>
    Dim objTskSc As New clsTaskStatusUpdation
    ''' <summary>
    ''' Receives the combined ledger XML, voucher XML and voucher header and posts them; its result
    ''' array decides commit or rollback in the drivers.
    ''' </summary>
    Dim objILP As New clsInstLdgrPosting
    Dim objBrVald As New BRValidation.ClsBRValidation
    Dim colParam As Collection
    Dim colParamName As Collection
    Dim strPayOutTypeID As String
    ''' <summary>
    ''' Working DataSets shared by the builders. dsPayOut holds the accounts being paid and is
    ''' indexed by intPayCnt, dsLdgrXML is the ledger being built (table 0 HeaderLdgr, table 1
    ''' DetailLdgr), dsFASXML holds the voucher lines, dsHdrDet the heads of the current operation
    ''' and dsDisctAcc the branch's distribution accounts.
    ''' </summary>
    Dim dsExcess, dsResult, dsPayOut, dsDetXML, dsHdrDet, dsLdgrXML, dsFASXML, dsGLHD, dsOppLdgrHdr, dsPayOutDet, dsAmt, dsDisctAcc As DataSet
    ''' <summary>
    ''' Per-account state the drivers set before the builders run: debit and credit operation ids,
    ''' insert-group id, debit and credit transaction ids, the JV number (always set to ""), the
    ''' amount-ledger code "C" or "D", and the purpose used to draw transaction ids.
    ''' </summary>
    Dim strBrXML, strDrOprID, strCrOprID, strInsGrpID, strFASTxnID, strTxnID, strOppTxnID, strJVNo, strAmtLdgr, strPurpose As String
    ''' <summary>
    ''' Operation types, ledger codes (DEP, LON, INT) and the serialised ledger and voucher XML.
    ''' strMnLdgrXML and strOppLdgrXML keep each side as text once built, because dsLdgrXML is
    ''' re-created for the credit side.
    ''' </summary>
    Dim strOprtnType, strCrOprtnType, strCrLdgr, strDrLdgr, strLdgrXML, strMnLdgrXML, strOppLdgrXML, strDelXML, strFASXML, strConn As String
    ''' <summary>
    ''' strHdrUniqueID is the 1-based position of the current pay-out row written into every header
    ''' and detail row. strMnSetlmntID and strMnSetNm are the debit-side settlement, and strAcctID
    ''' and strTxnAcctID are the debit and credit accounts named in status records.
    ''' </summary>
    Dim strHdrUniqueID, strTxnAmount, strMnSetlmntID, strOppSetlmntID, strPayOutID, strMnSetNm, strAmtField, strAcctID, strTxnAcctID, strUserID As String
    Dim strErrMsg, strDelLdgrXml As String
    ''' <summary>
    ''' strRet carries builder results: element 1 is "0" when nothing is to be posted and "-1" when
    ''' detail rows were built, and element 2 holds a message key when the split returned one.
    ''' strRtnVal receives FnInsertInstLdgrEntry's result; the drivers roll back when its element 0
    ''' is "0".
    ''' </summary>
    Dim strRet(2), strRtnVal(3) As String
    ''' <summary>
    ''' Loop counters kept as fields. intPayCnt selects the dsPayOut row every builder reads, and
    ''' intDetCnt and intFASCnt are the row indexes the builders fill next. inti and intj are reused
    ''' by several methods, so a caller loop on them does not keep its value across a call into a
    ''' builder.
    ''' </summary>
    Dim inti, intj, intcnt, intDetCnt, intFASCnt, intPayCnt, intACCnt, intDistAc, intDistAc1 As Integer
    ''' <summary>
    ''' dblTxnAmount is the current row's TxnAmount; dblPerAmount is its share after
    ''' CreditPercentage is applied for the "D" amount ledger.
    ''' </summary>
    Dim dblTxnAmount, dblPerAmount As Double

#Region " Functions "
    ''' <summary>
    ''' Draws the next value of sequence strUnqID for a purpose and branch and stores it back. The
    ''' value returned by SetNextValue wins when it reports a change, so the caller gets the number
    ''' actually recorded. If GetNextValue yields no table or no row, the function reaches its end
    ''' without a Return and yields Nothing.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strUnqID As String, ByVal strPurpose As String, ByVal strBrID As String)
        Try
            Dim strValue As String
            Dim dsValue As New DataSet
            Dim dsResult As New DataSet
            With objseq
                ' GetNextValue returns XML; the first row's Value column is the candidate number.
                dsValue = objTdll.FnXMLToDS(.GetNextValue(strUnqID, strPurpose, strBrID), "")
                If dsValue.Tables.Count > 0 Then
                    If dsValue.Tables(0).Rows.Count > 0 Then
                        strValue = dsValue.Tables(0).Rows(0).Item("Value")
                        ' SetNextValue commits the candidate. A Changed flag other than "0" means
                        ' the stored value differs from the candidate, so the stored Value
                        ' replaces it.
                        dsResult = objTdll.FnXMLToDS(.SetNextValue(strUnqID, strValue, strPurpose, "", strBrID), "")
                        If dsResult.Tables(0).Rows(0).Item("Changed") <> "0" Then
                            strValue = dsResult.Tables(0).Rows(0).Item("Value")
                        End If
                        Return strValue
                    End If
                End If
            End With
        Catch
            Throw
        Finally
        End Try
    End Function

    Private Function FnInitBOXMLDS(ByVal strUniqueID As String, ByVal strOprID As String)
        Dim strArOPrtions(2) As String
        Dim dc As DataColumnCollection
        Try
            dsHdrDet = New DataSet
            dsResult = Fn_SAM_sSelOprsOptions(strUniqueID, strOprID)
            With dc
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
    ''' Replaces dsLdgrXML with a new DataSet whose only table, HeaderLdgr, becomes table 0. Any
    ''' rows built earlier are discarded, which is why the drivers serialise the debit side to a
    ''' string before calling this again for the credit side.
    ''' </summary>
    Private Function FnInitHeaderXML()
        Dim strArOPrtions(2) As String
        Dim dc As DataColumnCollection
        Try
            dsLdgrXML = New DataSet
            dsLdgrXML.Tables.Add("HeaderLdgr")
            dc = dsLdgrXML.Tables(0).Columns
            With dc
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                ' InsGrpID, MnLdgrInsGrpID and MnLdgrInsGrpSlNo are Int32, so the insert-group id
                ' written into them must be numeric text or the assignment throws; every other
                ' column is a string.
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
                .Add("SunRevBrId", Type.GetType("System.String"))
                .Add("SunRevBusnsDt", Type.GetType("System.String"))
                .Add("SunRevTxnId", Type.GetType("System.String"))
                .Add("SunReversed", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds DetailLdgr as table 1 of the DataSet FnInitHeaderXML just created. It must follow
    ''' FnInitHeaderXML: on an older DataSet that already has DetailLdgr, adding the same table name
    ''' again throws, and the builders address this table by index 1.
    ''' </summary>
    Private Function FnInitDetailXML()
        Dim strArOPrtions(2) As String
        Dim dc As DataColumnCollection
        Try
            dsLdgrXML.Tables.Add("DetailLdgr")
            dc = dsLdgrXML.Tables(1).Columns
            With dc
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
    ''' Replaces dsFASXML with one TransactionDetails table for voucher lines. It is re-created for
    ''' each side because FnBuildFASXML and FnBuildOppFASXML serialise the whole DataSet.
    ''' </summary>
    Private Function FnInitFASXML()
        Dim dc As DataColumnCollection
        Try
            dsFASXML = New DataSet
            dsFASXML.Tables.Add("TransactionDetails")
            dc = dsFASXML.Tables(0).Columns
            With dc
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
                ' Debit and credit amounts are string columns. The FAS builders write the line
                ' amount into one of them and 0 into the other.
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
    ''' Adds the single debit-side header row for pay-out row intPayCnt, using the Dr branch,
    ''' product and account and the ids the driver has just drawn. It expects HeaderLdgr to be
    ''' freshly initialised, so the new row is at index 0.
    ''' </summary>
    Private Function FnAssgnHeaderXML(ByVal strBusnsDt As String, ByVal strCyID As String, ByVal strUserID As String, ByVal strLang As String)
        Try
            Dim dr As DataRow
            Dim intRowIdx As Integer
            dr = dsLdgrXML.Tables(0).NewRow
            dsLdgrXML.Tables(0).Rows.Add(dr)
            intRowIdx = 0
            With dsLdgrXML.Tables(0).Rows(intRowIdx)
                .Item("BrID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBrID")
                .Item("PrdID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrPrdID")
                .Item("AcctID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrAcctID")
                ' Also records the debit account in strAcctID, which the drivers use in their
                ' status records.
                strAcctID = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrAcctID")
                .Item("OprBrID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBrID")
                .Item("TxnID") = strTxnID
                ' FASTxnID is filled with the insert-group id, the same value as InsGrpID, and not
                ' with the FTXN id held in strFASTxnID.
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
                ' The header is written as already approved by "AUTO" on the business date, with
                ' Reject and SendToEdit set to "N".
                .Item("LstApprvdBy") = "AUTO"
                .Item("LstApprvdDt") = strBusnsDt
                .Item("Approve") = "Y"
                .Item("Reject") = "N"
                .Item("SendToEdit") = "N"
                ' A main-ledger id and serial of 0 mark this as the debit (main) side; the credit
                ' header built by FnBuildOppLdgrHdr points back through MnLdgrInsGrpID =
                ' strInsGrpID.
                .Item("MnLdgrInsGrpID") = 0
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("Ldgr") = strDrLdgr
                .Item("HdrUnqID") = strHdrUniqueID
                .Item("Lang") = strLang
                ' TxnSrc "S" and Type "SEI" match the "SEI" type the drivers pass to
                ' FnInsertInstLdgrEntry.
                .Item("TxnSrc") = "S"
                .Item("Type") = "SEI"
                .Item("RVersion") = ""
                .Item("SunRevBrId") = "0"
                .Item("SunRevBusnsDt") = strBusnsDt
                .Item("SunRevTxnId") = "0"
                .Item("SunReversed") = "0"
            End With
        Catch
            Throw
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Builds the debit-side detail rows: it asks objApprptn to split the amount over the debit
    ''' account's heads, then writes one DetailLdgr row per returned head. It returns strRet:
    ''' element 1 is "0" with element 2 set to a message key when the split returned a message, "0"
    ''' with no key when there was nothing to split, and "-1" after rows were added.
    ''' </summary>
    Private Function FnAssgnDetailXML(ByVal strUniqueID As String, ByVal strBusnsDt As String, ByVal strPayOutTypeID As String)
        Dim dr As DataRow
        Dim strRet(2) As String
        Try
            ' For "C" the full row amount is split; for "D" only the CreditPercentage share is
            ' split. For any other code neither branch runs, and dsApprop keeps what an earlier
            ' call left in it.
            If strAmtLdgr = "C" Then
                dblPerAmount = dblTxnAmount
                dsApprop = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBOID"), _
                                dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBrID"), _
                                 dsPayOut.Tables(0).Rows(intPayCnt).Item("DrPrdID"), _
                                    dsPayOut.Tables(0).Rows(intPayCnt).Item("DrAcctID"), dblTxnAmount), "")
            ElseIf strAmtLdgr = "D" Then
                ' A null or zero CreditPercentage is written back into the pay-out row as 100. The
                ' credit side reads the same row later and sees 100.
                If dsPayOut.Tables(0).Rows(intPayCnt).IsNull("CreditPercentage") OrElse dsPayOut.Tables(0).Rows(intPayCnt).Item("CreditPercentage") = "0" Then
                    dsPayOut.Tables(0).Rows(intPayCnt).Item("CreditPercentage") = 100
                End If
                ' Worked case: a TxnAmount of 1000 with CreditPercentage 25 gives 1000 * (25 /
                ' 100) = 250; with the default of 100 the full 1000 is split.
                dblPerAmount = dblTxnAmount * (dsPayOut.Tables(0).Rows(intPayCnt).Item("CreditPercentage") / 100)
                dsApprop = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBOID"), _
                                 dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBrID"), _
                                  dsPayOut.Tables(0).Rows(intPayCnt).Item("DrPrdID"), _
                                     dsPayOut.Tables(0).Rows(intPayCnt).Item("DrAcctID"), dblPerAmount), "")
            End If

            ' Fetches the heads of the debit operation on the debit account. Row intj of this
            ' result is paired with row intj of the split, so both must list the heads in the same
            ' order and dsHdrDet needs at least as many rows.
            dsHdrDet = Fn_SAM_sSelPayOutDrOprAcctDetl(strUniqueID, dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBrID"), _
                                                            dsPayOut.Tables(0).Rows(intPayCnt).Item("DrPrdID"), _
                                                            dsPayOut.Tables(0).Rows(intPayCnt).Item("DrAcctID"), _
                                                            strDrOprID, strAmtField)

            If dsApprop.Tables.Count <> 0 Then
                If dsApprop.Tables(0).Rows.Count <> 0 Then
                    ' A split result with exactly one column is read as a message key, not
                    ' amounts; the caller turns strRet(2) into a Failed status record.
                    If dsApprop.Tables(0).Columns.Count = 1 Then
                        strRet(1) = "0"
                        strRet(2) = dsApprop.Tables(0).Rows(0).Item(0)
                        Return strRet
                    Else
                        strRet(1) = "-1"
                        ' One detail row per split row; rows with a zero OptnAmt are kept here,
                        ' unlike on the credit side.
                        For intj = 0 To dsApprop.Tables(0).Rows.Count - 1
                            dr = dsLdgrXML.Tables(1).NewRow
                            dsLdgrXML.Tables(1).Rows.Add(dr)
                            ' intDetCnt is reset to 0 by the caller before this runs and advances
                            ' with each added row, so it always indexes the row just added.
                            With dsLdgrXML.Tables(1).Rows(intDetCnt)
                                .Item("OptnType") = dsHdrDet.Tables(0).Rows(intj).Item("OptnType")
                                .Item("OptnTypeID") = dsHdrDet.Tables(0).Rows(intj).Item("OptnTypeID")
                                .Item("OptnName") = dsHdrDet.Tables(0).Rows(intj).Item("OptnType")
                                .Item("OptnID") = dsHdrDet.Tables(0).Rows(intj).Item("GLHeadID")
                                .Item("SetlmntID") = strMnSetlmntID
                                .Item("SetlmntOptnName") = strMnSetNm
                                ' The amount comes from the split, so the head rows together carry
                                ' the split total instead of dblTxnAmount itself.
                                .Item("Amount") = dsApprop.Tables(0).Rows(intj).Item("OptnAmt")

                                .Item("TxnID") = strTxnID
                                .Item("FASTxnID") = strInsGrpID
                                .Item("GrdRecStatus") = "I"
                                ' The contra fields point at the credit operation, branch, product
                                ' and account of the same pay-out row, tying this entry to the
                                ' credit side.
                                .Item("ContraOprtnID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBOID")
                                .Item("TxnBrID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBrID")
                                .Item("TxnPrdID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrPrdID")
                                .Item("TxnACNo") = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrAcctID")
                                strTxnAcctID = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrAcctID")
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
                                ' InsGrpSlNo is always 1. FnReturnBOXML reads it back from the
                                ' first row as the main-ledger serial.
                                .Item("InsGrpSlNo") = 1
                                .Item("MnLdgrInsGrpID") = 0
                                .Item("MnLdgrInsGrpSlNo") = 0
                                .Item("Ldgr") = strDrLdgr

                                .Item("Realised") = ""
                                .Item("RealisedDt") = ""
                                ' Sub-serials run 1, 2, 3 in split order; TxnType takes the head's
                                ' GLHeadIDCD, which is "C" or "D" as the FAS builders read it.
                                .Item("TxnIDSubSlNo") = intj + 1
                                .Item("TxnType") = dsHdrDet.Tables(0).Rows(intj).Item("GLHeadIDCD")

                            End With
                            intDetCnt = intDetCnt + 1
                        Next
                        Return strRet
                    End If
                End If
            End If
            ' Reached when the split returned no table or no row; "0" with no message key makes
            ' the driver skip the account without a status record.
            strRet(1) = "0"
            Return strRet
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds the single credit-side header row for pay-out row intPayCnt, using the Cr branch,
    ''' product and account, the credit transaction id and the credit operation. It expects
    ''' HeaderLdgr to be freshly initialised, so its row is at index 0. strUniqueID and strPayOutID
    ''' are not read here.
    ''' </summary>
    Private Function FnBuildOppLdgrHdr(ByVal strUniqueID As String, ByVal strBusnsDt As String, ByVal strCyID As String, ByVal strUserID As String, ByVal strPayOutID As String, ByVal strlang As String)
        Try
            Dim dr As DataRow
            Dim intRowIdx As Integer
            dr = dsLdgrXML.Tables(0).NewRow
            dsLdgrXML.Tables(0).Rows.Add(dr)
            intRowIdx = 0
            With dsLdgrXML.Tables(0).Rows(intRowIdx)
                .Item("BrID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBrID")
                .Item("PrdID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrPrdID")
                .Item("AcctID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrAcctID")
                .Item("OprBrID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBrID")
                ' The credit side gets its own transaction id (strOppTxnID) but shares the
                ' insert-group id and JV number with the debit side.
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
                ' MnLdgrInsGrpID links this header to the debit side's insert group.
                .Item("MnLdgrInsGrpID") = strInsGrpID
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("Ldgr") = strCrLdgr
                .Item("HdrUnqID") = strHdrUniqueID
                .Item("Lang") = strlang
                .Item("TxnSrc") = "S"
                .Item("Type") = "SEI"
                .Item("RVersion") = ""
                .Item("SunRevBrId") = "0"
                .Item("SunRevBusnsDt") = strBusnsDt
                .Item("SunRevTxnId") = "0"
                .Item("SunReversed") = "0"
            End With
            intRowIdx = intRowIdx + 1
        Catch
            Throw
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Builds the credit-side detail rows. It splits the amount over the credit account's heads and
    ''' writes one DetailLdgr row per head with a non-zero amount. Its return follows
    ''' FnAssgnDetailXML, except that "0" without a key means the credit operation has no heads.
    ''' </summary>
    Private Function FnBuildOppLdgrDet(ByVal strUniqueID As String, ByVal strBusnsDt As String, ByVal strPayOutID As String)
        Dim dr As DataRow
        Dim dblAmount As Double
        Dim strRet(2) As String
        Try
            dsOppLdgrHdr = New DataSet
            dsHdrDet = New DataSet
            dsApprop = New DataSet
            ' The settlement is the mirror of the debit side's: TTFR becomes BTFR and BTFR becomes
            ' TTFR. Any other code leaves strOppSetlmntID as the previous account set it.
            If strMnSetlmntID = "TTFR" Then
                strOppSetlmntID = "BTFR"
            ElseIf strMnSetlmntID = "BTFR" Then
                strOppSetlmntID = "TTFR"
            End If
            ' Starts the credit detail rows from an empty table, so intDetCnt = 0 indexes the
            ' first row added.
            If dsLdgrXML.Tables(1).Rows.Count > 0 Then
                dsLdgrXML.Tables(1).Rows.Clear()
            End If
            ' Same amount rule as the debit side, applied to the credit account. By now a missing
            ' CreditPercentage has already been set to 100 in the row.
            If strAmtLdgr = "C" Then
                dsApprop = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBOID"), _
                                   dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBrID"), _
                                    dsPayOut.Tables(0).Rows(intPayCnt).Item("CrPrdID"), _
                                       dsPayOut.Tables(0).Rows(intPayCnt).Item("CrAcctID"), dblTxnAmount), "")
            ElseIf strAmtLdgr = "D" Then

                If dsPayOut.Tables(0).Rows(intPayCnt).IsNull("CreditPercentage") OrElse dsPayOut.Tables(0).Rows(intPayCnt).Item("CreditPercentage") = "0" Then
                    dsPayOut.Tables(0).Rows(intPayCnt).Item("CreditPercentage") = 100
                End If
                dblPerAmount = dblTxnAmount * (dsPayOut.Tables(0).Rows(intPayCnt).Item("CreditPercentage") / 100)

                dsApprop = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBOID"), _
                               dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBrID"), _
                                dsPayOut.Tables(0).Rows(intPayCnt).Item("CrPrdID"), _
                                   dsPayOut.Tables(0).Rows(intPayCnt).Item("CrAcctID"), dblPerAmount), "")
            End If

            ' Heads of the credit operation on the credit account. Unlike the debit side, the
            ' check below gates on this result rather than on the split.
            dsHdrDet = Fn_SAM_sSelPayOutCrOprAcctDetl(strUniqueID, dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBrID"), _
                                                            dsPayOut.Tables(0).Rows(intPayCnt).Item("CrPrdID"), _
                                                            dsPayOut.Tables(0).Rows(intPayCnt).Item("CrAcctID"), _
                                                            dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBOID"))
            If dsHdrDet.Tables.Count <> 0 Then
                If dsHdrDet.Tables(0).Rows.Count <> 0 Then
                    ' A single-column split is read as a message key, exactly as on the debit
                    ' side.
                    If dsApprop.Tables(0).Columns.Count = 1 Then
                        strRet(1) = "0"
                        strRet(2) = dsApprop.Tables(0).Rows(0).Item(0)
                        Return strRet
                    Else
                        strRet(1) = "-1"
                        strRet(1) = "-1"
                        ' Loops over the credit heads and reads the split row at the same index,
                        ' so the split must have at least as many rows as dsHdrDet.
                        For intj = 0 To dsHdrDet.Tables(0).Rows.Count - 1
                            ' Heads whose split amount is zero are not written. Element 1 is still
                            ' "-1" even when every amount is zero and no row is added.
                            If CDbl(dsApprop.Tables(0).Rows(intj).Item("OptnAmt")) <> 0 Then
                                dr = dsLdgrXML.Tables(1).NewRow
                                dsLdgrXML.Tables(1).Rows.Add(dr)
                                With dsLdgrXML.Tables(1).Rows(intDetCnt)
                                    .Item("OptnType") = dsHdrDet.Tables(0).Rows(intj).Item("OptnType")
                                    .Item("OptnTypeID") = dsHdrDet.Tables(0).Rows(intj).Item("OptnTypeID")
                                    .Item("OptnName") = dsHdrDet.Tables(0).Rows(intj).Item("OptnType")
                                    .Item("OptnID") = dsHdrDet.Tables(0).Rows(intj).Item("GLHeadID")
                                    ' The settlement name is looked up per row from the mirrored
                                    ' settlement id.
                                    .Item("SetlmntID") = strOppSetlmntID
                                    .Item("SetlmntOptnName") = Fn_SAM_sSelPayOutOppSetlmnt(strUniqueID, strOppSetlmntID)
                                    .Item("Amount") = dsApprop.Tables(0).Rows(intj).Item("OptnAmt")

                                    .Item("TxnID") = strOppTxnID
                                    .Item("FASTxnID") = strInsGrpID
                                    .Item("GrdRecStatus") = "I"
                                    ' The contra fields point back at the debit operation and the
                                    ' debit branch, product and account.
                                    .Item("ContraOprtnID") = strDrOprID
                                    .Item("TxnBrID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBrID")
                                    .Item("TxnPrdID") = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrPrdID")
                                    .Item("TxnACNo") = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrAcctID")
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
                                    .Item("MnLdgrInsGrpID") = strInsGrpID
                                    ' Main-ledger serials run 1, 2, 3 by head position.
                                    ' FnReturnBOXML later overwrites them all with the debit
                                    ' side's serial, while FnReturnBOXMLPayOut keeps them.
                                    .Item("MnLdgrInsGrpSlNo") = intj + 1

                                    .Item("Ldgr") = strCrLdgr

                                    .Item("Realised") = ""
                                    .Item("RealisedDt") = ""
                                    ' Sub-serials keep the head position even when zero rows are
                                    ' skipped. Amounts 100, 0, 50 give two rows with sub-serials 1
                                    ' and 3.
                                    .Item("TxnIDSubSlNo") = intj + 1
                                    .Item("TxnType") = dsHdrDet.Tables(0).Rows(intj).Item("GLHeadIDCD")
                                End With
                                intDetCnt = intDetCnt + 1
                            End If
                        Next
                        Return strRet
                    End If
                End If
            End If
            strRet(1) = "0"
            Return strRet
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns the credit-side ledger into voucher lines and returns dsFASXML serialised. The body
    ''' matches FnBuildFASXML; the parameter dsLdgrXML shadows the field, and the drivers pass the
    ''' field itself.
    ''' </summary>
    Private Function FnBuildOppFASXML(ByVal strUniqueID As String, ByVal dsLdgrXML As DataSet) As String
        Try
            dsGLHD = New DataSet
            Dim dr As DataRow
            If dsLdgrXML.Tables.Count <> 0 Then
                If dsLdgrXML.Tables(0).Rows.Count <> 0 And dsLdgrXML.Tables(1).Rows.Count <> 0 Then
                    For inti = 0 To dsLdgrXML.Tables(1).Rows.Count - 1
                        ' The header's operation options are fetched again for every detail row.
                        ' Each option whose OptnTypeID matches the detail row yields one voucher
                        ' line.
                        dsGLHD = Fn_SAM_sSelOprsOptions(strUniqueID, dsLdgrXML.Tables(0).Rows(0).Item("OprID"))
                        If dsGLHD.Tables.Count <> 0 Then
                            If dsGLHD.Tables(0).Rows.Count <> 0 Then
                                For intj = 0 To dsGLHD.Tables(0).Rows.Count - 1
                                    dr = dsFASXML.Tables(0).NewRow
                                    ' A row is appended for every option, matching or not, but
                                    ' values are written at intFASCnt, which advances only on a
                                    ' match. Matched lines therefore pack into the first rows and
                                    ' the rest stay empty; the drivers strip the resulting empty
                                    ' TransactionDetails elements.
                                    dsFASXML.Tables(0).Rows.Add(dr)
                                    If dsGLHD.Tables(0).Rows(intj).Item("OptnTypeID") = dsLdgrXML.Tables(1).Rows(inti).Item("OptnTypeID") Then
                                        With dsFASXML.Tables(0).Rows(intFASCnt)
                                            .Item("OprtngBrID") = dsLdgrXML.Tables(0).Rows(0).Item("BrID")
                                            .Item("VchType") = "JV"
                                            .Item("VchNo") = dsLdgrXML.Tables(0).Rows(0).Item("JVNo")
                                            .Item("PrdID") = dsLdgrXML.Tables(0).Rows(0).Item("PrdID")
                                            .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intj).Item("GLHeadID")
                                            .Item("AcctID") = dsLdgrXML.Tables(0).Rows(0).Item("AcctID")
                                            .Item("AcctBrID") = dsLdgrXML.Tables(0).Rows(0).Item("BrID")
                                            ' Value and available dates both take the header's
                                            ' CrtdDt, which the header builders set to the
                                            ' business date.
                                            If Not dsLdgrXML.Tables(0).Rows(0).IsNull("CrtdDt") Then
                                                .Item("ValDt") = dsLdgrXML.Tables(0).Rows(0).Item("CrtdDt")
                                            Else
                                                .Item("ValDt") = dsLdgrXML.Tables(0).Rows(0).Item("CrtdDt")
                                            End If
                                            If Not dsLdgrXML.Tables(0).Rows(0).IsNull("CrtdDt") Then
                                                .Item("AvalDt") = dsLdgrXML.Tables(0).Rows(0).Item("CrtdDt")
                                            Else
                                                .Item("AvalDt") = dsLdgrXML.Tables(0).Rows(0).Item("CrtdDt")
                                            End If
                                            .Item("TxnType") = dsGLHD.Tables(0).Rows(intj).Item("GLHeadIdCD")
                                            ' A head coded "C" puts the amount in CrAmt and a head
                                            ' coded "D" puts it in DrAmt; the other column gets 0,
                                            ' and any other code leaves both at 0.
                                            If dsGLHD.Tables(0).Rows(intj).Item("GLHeadIdCD") = "C" Then
                                                .Item("CrAmt") = dsLdgrXML.Tables(1).Rows(inti).Item("Amount")
                                            Else
                                                .Item("CrAmt") = 0
                                            End If

                                            If dsGLHD.Tables(0).Rows(intj).Item("GLHeadIdCD") = "D" Then
                                                .Item("DrAmt") = dsLdgrXML.Tables(1).Rows(inti).Item("Amount")
                                            Else
                                                .Item("DrAmt") = 0
                                            End If
                                            .Item("CyID") = dsLdgrXML.Tables(0).Rows(0).Item("CyFK")
                                            .Item("Narration") = dsLdgrXML.Tables(1).Rows(inti).Item("Narration")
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
            ' Returns the whole DataSet as XML. The drivers splice successive results together by
            ' removing the closing and opening NewDataSet tags.
            Return objTdll.FnXMLInAttrFrmt(dsFASXML)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns the debit-side ledger into voucher lines: one JV line per matching pair of detail row
    ''' and operation option, on the header's branch, product and account. The parameter dsLdgrXML
    ''' shadows the field, and the drivers pass the field itself.
    ''' </summary>
    Private Function FnBuildFASXML(ByVal strUniqueID As String, ByVal dsLdgrXML As DataSet) As String
        Try
            dsGLHD = New DataSet
            Dim dr As DataRow
            If dsLdgrXML.Tables.Count <> 0 Then
                If dsLdgrXML.Tables(0).Rows.Count <> 0 And dsLdgrXML.Tables(1).Rows.Count <> 0 Then
                    For inti = 0 To dsLdgrXML.Tables(1).Rows.Count - 1
                        dsGLHD = Fn_SAM_sSelOprsOptions(strUniqueID, dsLdgrXML.Tables(0).Rows(0).Item("OprID"))
                        If dsGLHD.Tables.Count <> 0 Then
                            If dsGLHD.Tables(0).Rows.Count <> 0 Then
                                ' Worked case: one detail row and three options where only the
                                ' second matches. The loop appends rows 0, 1 and 2, fills row 0
                                ' when intFASCnt is 0, and leaves rows 1 and 2 empty.
                                For intj = 0 To dsGLHD.Tables(0).Rows.Count - 1
                                    dr = dsFASXML.Tables(0).NewRow
                                    dsFASXML.Tables(0).Rows.Add(dr)
                                    If dsGLHD.Tables(0).Rows(intj).Item("OptnTypeID") = dsLdgrXML.Tables(1).Rows(inti).Item("OptnTypeID") Then
                                        With dsFASXML.Tables(0).Rows(intFASCnt)
                                            .Item("OprtngBrID") = dsLdgrXML.Tables(0).Rows(0).Item("BrID")
                                            .Item("VchType") = "JV"
                                            .Item("VchNo") = dsLdgrXML.Tables(0).Rows(0).Item("JVNo")
                                            .Item("PrdID") = dsLdgrXML.Tables(0).Rows(0).Item("PrdID")
                                            .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intj).Item("GLHeadID")
                                            .Item("AcctID") = dsLdgrXML.Tables(0).Rows(0).Item("AcctID")
                                            .Item("AcctBrID") = dsLdgrXML.Tables(0).Rows(0).Item("BrID")
                                            If Not dsLdgrXML.Tables(0).Rows(0).IsNull("CrtdDt") Then
                                                .Item("ValDt") = dsLdgrXML.Tables(0).Rows(0).Item("CrtdDt")
                                            Else
                                                .Item("ValDt") = dsLdgrXML.Tables(0).Rows(0).Item("CrtdDt")
                                            End If
                                            If Not dsLdgrXML.Tables(0).Rows(0).IsNull("CrtdDt") Then
                                                .Item("AvalDt") = dsLdgrXML.Tables(0).Rows(0).Item("CrtdDt")
                                            Else
                                                .Item("AvalDt") = dsLdgrXML.Tables(0).Rows(0).Item("CrtdDt")
                                            End If
                                            .Item("TxnType") = dsGLHD.Tables(0).Rows(intj).Item("GLHeadIdCD")
                                            ' The debit or credit column is chosen by the option's
                                            ' GLHeadIdCD, so a pay-out whose heads are coded "C"
                                            ' and "D" yields balancing lines.
                                            If dsGLHD.Tables(0).Rows(intj).Item("GLHeadIdCD") = "C" Then
                                                .Item("CrAmt") = dsLdgrXML.Tables(1).Rows(inti).Item("Amount")
                                            Else
                                                .Item("CrAmt") = 0
                                            End If

                                            If dsGLHD.Tables(0).Rows(intj).Item("GLHeadIdCD") = "D" Then
                                                .Item("DrAmt") = dsLdgrXML.Tables(1).Rows(inti).Item("Amount")
                                            Else
                                                .Item("DrAmt") = 0
                                            End If
                                            .Item("CyID") = dsLdgrXML.Tables(0).Rows(0).Item("CyFK")
                                            .Item("Narration") = dsLdgrXML.Tables(1).Rows(inti).Item("Narration")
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
    ''' Builds the one-row voucher header that accompanies the voucher lines in
    ''' FnInsertInstLdgrEntry: branch, business date, creator, creation date and the insert-group id
    ''' as FASTxnID. It replaces the shared dsResult.
    ''' </summary>
    Private Function FnBuildFASDet(ByVal strBrID As String, ByVal strBusnDt As String, ByVal strCrtdBy As String, ByVal strCrtdDt As String) As String
        Try
            Dim dr As DataRow
            dsResult = New DataSet
            With dsResult.Tables
                .Add("Table1")
                Dim DC As DataColumnCollection = .Item(0).Columns
                With DC
                    .Add("BrID", Type.GetType("System.String"))
                    .Add("BusnDt", Type.GetType("System.String"))
                    .Add("CrtdBy", Type.GetType("System.String"))
                    .Add("CrtdDt", Type.GetType("System.String"))
                    .Add("FASTxnID", Type.GetType("System.String"))
                End With
            End With
            dr = dsResult.Tables(0).NewRow
            dsResult.Tables(0).Rows.Add(dr)
            With dsResult.Tables(0).Rows(0)
                .Item("BrID") = strBrID
                .Item("BusnDt") = strBusnDt
                .Item("CrtdBy") = strCrtdBy
                .Item("CrtdDt") = strCrtdDt
                ' The insert-group id is used here, which matches the FASTxnID written into every
                ' ledger header and detail row.
                .Item("FASTxnID") = strInsGrpID
            End With
            Return objTdll.FnDSToXML(dsResult)
        Catch
            Throw
        End Try
    End Function
#End Region
    '=======================================================
    'Purpose	:	 To Return the Box XML
    'Date		:	18/06/2010
    '=======================================================
    Public Function FnReturnBOXMLPayOut(ByVal strUniqueID As String, ByVal strBusnsDt As String, ByVal strBrID As String, _
                                        ByVal strPrdID As String, ByVal strPayOutTypeID As String, ByVal strCyID As String, _
                                        ByVal strUserID As String, ByVal strLang As String) As String()
        ' Posts every account due at the branch for one pay-out type. Each detail row of the type
        ' sets the debit and credit operations and amount rules, and each due account is then
        ' posted as a debit and credit ledger pair in its own transaction. A failure of one
        ' account is logged and the run moves on; an exception stops the run.
        Try
            Dim strArLdgrXML(2) As String
            strFASTxnID = ""
            strUserID = strUserID
            dsPayOut = New DataSet
            dsDetXML = New DataSet
            ' The connection is opened under strUniqueID; every later objTxn call and data call in
            ' the run uses that same key.
            strConn = objBConfg.GetCnStr
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            ' Each row of the type's detail supplies DrBOID, CrBOID, AmtLdgr, AmtSetlmnt,
            ' SetlmntName and AmtField; an empty result leaves intACCnt at 0 and the run does
            ' nothing.
            dsDetXML = Fn_SAM_sPayOutTypeDetl(strUniqueID, strPayOutTypeID)
            Dim intLoopCount As Integer
            If dsDetXML.Tables.Count <> 0 Then
                If dsDetXML.Tables(0).Rows.Count <> 0 Then
                    intACCnt = dsDetXML.Tables(0).Rows.Count
                Else
                    intACCnt = 0
                End If
            Else
                intACCnt = 0
            End If

            For intcnt = 0 To intACCnt - 1
                strDrOprID = dsDetXML.Tables(0).Rows(intcnt).Item("DrBOID")
                strCrOprID = dsDetXML.Tables(0).Rows(intcnt).Item("CrBOID")
                strAmtLdgr = dsDetXML.Tables(0).Rows(intcnt).Item("AmtLdgr")
                strMnSetlmntID = dsDetXML.Tables(0).Rows(intcnt).Item("AmtSetlmnt")
                strMnSetNm = dsDetXML.Tables(0).Rows(intcnt).Item("SetlmntName")
                strAmtField = dsDetXML.Tables(0).Rows(intcnt).Item("AmtField")
                With objTskSc
                    ' Logs the start of the type with a comma-separated list of parameter names, a
                    ' parallel comma-separated list of their values and the number of detail rows.
                    .FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strUniqueID,strBusnsDt,strBrID,strPrdID,strPayOutTypeID,DrBOID,CrBOID,strCyID,strUserID", strUniqueID & "," & strBusnsDt & "," & strBrID & "," & strPrdID & "," & strPayOutTypeID & "," & strDrOprID & "," & strCrOprID & "," & strCyID & "," & strUserID, dsDetXML.Tables(0).Rows.Count, 0, strBusnsDt, "Started", "", strUserID)
                End With
                ' Product and account are passed as "", and the query does not depend on intcnt,
                ' so each detail row of the type runs over the same list of branch accounts for
                ' the date.
                dsPayOut = Fn_SAM_sSelPayOutAccts(strUniqueID, strBrID, "", "", strBusnsDt)
                If dsPayOut.Tables.Count > 0 Then
                    If dsPayOut.Tables(0).Rows.Count > 0 Then
                        intLoopCount = dsPayOut.Tables(0).Rows.Count
                        For intPayCnt = 0 To intLoopCount - 1
                            ' The row amount drives the split in the detail builders; a null
                            ' TxnAmount cannot convert to Double and raises an exception that ends
                            ' the run.
                            dblTxnAmount = dsPayOut.Tables(0).Rows(intPayCnt).Item("TxnAmount")

                            ' A new insert group is drawn per account, shared by both sides'
                            ' headers, details and voucher header.
                            strInsGrpID = FnSetAutoNum(strUniqueID, "IGRP", strBrID)
                            strJVNo = ""
                            ' Ids are drawn in two steps. FuncGetTxnID returns "-1" with a
                            ' candidate in element 2, and FuncSetTxnID confirms it and returns the
                            ' id in element 1. If either step does not return "-1", the id field
                            ' keeps its previous value.
                            strRet = objBnkSys.FuncGetTxnID(strUniqueID, "FTXN", strBrID, strBusnsDt)
                            If strRet(0) = "-1" Then
                                strRet = objBnkSys.FuncSetTxnID(strUniqueID, "FTXN", strBrID, strRet(2), strBusnsDt)
                                If strRet(0) = "-1" Then
                                    strFASTxnID = strRet(1)
                                End If
                            End If
                            ' The header unique id is the 1-based row position; the third account
                            ' gives "3".
                            strHdrUniqueID = intPayCnt + 1
                            strOprtnType = Fn_SAM_sSelOprtnType(strUniqueID, strDrOprID)
                            strCrOprtnType = Fn_SAM_sSelOprtnType(strUniqueID, strCrOprID)
                            strAcctID = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrAcctID")
                            strTxnAcctID = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrAcctID")

                            ' The debit operation's ledger code picks the transaction purpose: DEP
                            ' gives DEPTXN and LON gives LONTXN. Other codes keep the purpose left
                            ' by the previous account.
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

                            ' The three init calls must precede the header and detail builders,
                            ' which assume empty tables and write at fixed indexes.
                            FnInitHeaderXML()
                            FnInitDetailXML()
                            FnInitFASXML()
                            FnAssgnHeaderXML(strBusnsDt, strCyID, strUserID, strLang)
                            intDetCnt = 0
                            ' intDetCnt is reset so the detail builder fills rows from 0. A result
                            ' of "0" skips the account, and only a returned message key is logged
                            ' further down.
                            strRet = FnAssgnDetailXML(strUniqueID, strBusnsDt, strPayOutTypeID)
                            If strRet(1) = "0" Then
                            Else
                                ' The debit ledger is serialised now because the re-initialisation
                                ' below replaces dsLdgrXML for the credit side.
                                strMnLdgrXML = "<Ledger>" & objTdll.FnXMLInAttrFrmt(dsLdgrXML) & "</Ledger>"
                                intFASCnt = 0
                                If strFASXML <> "" Then
                                    strFASXML = strFASXML.Replace("</NewDataSet>", "") & FnBuildFASXML(strUniqueID, dsLdgrXML).Replace("<NewDataSet>", "")
                                Else
                                    strFASXML = FnBuildFASXML(strUniqueID, dsLdgrXML)
                                End If

                                'Else to Build the Opposite Descr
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
                                ' From here dsLdgrXML holds only the credit side; the debit side
                                ' survives as strMnLdgrXML and in strFASXML.
                                FnInitHeaderXML()
                                FnInitDetailXML()
                                FnInitFASXML()
                                FnBuildOppLdgrHdr(strUniqueID, strBusnsDt, strCyID, strUserID, strPayOutTypeID, strLang)
                                intDetCnt = 0
                                ' If the credit side yields nothing, the debit vouchers already
                                ' built are dropped and nothing is posted for this account.
                                strRet = FnBuildOppLdgrDet(strUniqueID, strBusnsDt, strPayOutTypeID)
                                If strRet(1) = "0" Then
                                    strFASXML = ""
                                    GoTo SkipAccProc
                                End If
                                ' Header rows that have no TxnID value are removed before the
                                ' credit ledger is serialised.
                                For intj = 0 To dsLdgrXML.Tables(0).Rows.Count - 1
                                    If dsLdgrXML.Tables(0).Rows(intj).Item("TxnID") Is DBNull.Value Then
                                        dsLdgrXML.Tables(0).Rows.RemoveAt(intj)
                                    End If
                                Next

                                strOppLdgrXML = "<Ledger>" & objTdll.FnXMLInAttrFrmt(dsLdgrXML) & "</Ledger>"
                                intFASCnt = 0
                                If strFASXML <> "" Then
                                    ' Worked case: if the accumulated text is
                                    ' <NewDataSet>A</NewDataSet> and the new result is
                                    ' <NewDataSet>B</NewDataSet>, removing the inner tags gives
                                    ' <NewDataSet>AB</NewDataSet>, one root holding both sides'
                                    ' lines.
                                    strFASXML = strFASXML.Replace("</NewDataSet>", "") & FnBuildOppFASXML(strUniqueID, dsLdgrXML).Replace("<NewDataSet>", "")
                                Else
                                    strFASXML = FnBuildOppFASXML(strUniqueID, dsLdgrXML)
                                End If


                                ' Removes the empty voucher rows left by the FAS builders, which
                                ' append a row for every non-matching option.
                                strFASXML = strFASXML.Replace("<TransactionDetails />", "")

                                ' One read-committed transaction per account, opened only after
                                ' both sides are built, so an account skipped above never opens a
                                ' transaction.
                                objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.txReadCommitted)

                                ' Both ledgers go to the posting call as one string, debit first,
                                ' separated by a space.
                                strLdgrXML = strMnLdgrXML & " " & strOppLdgrXML
                                strBrXML = "<BrDataSet>" & strLdgrXML & "</BrDataSet>"
                                strBrXML = strBrXML.Replace("&lt;", "<")
                                strBrXML = strBrXML.Replace("&gt;", ">")
                                strBrXML = strBrXML.Replace("&amp;gt;", ">")
                                strBrXML = strBrXML.Replace("&amp;lt;", "<")
                                ' The delete XML argument carries an empty HeaderLdgr, so it names
                                ' no entries.
                                strDelXML = "<NewLdgrDS><Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger></NewLdgrDS>"

                                ' Posts ledgers and vouchers together; the voucher header comes
                                ' from FnBuildFASDet with the business date as both business and
                                ' creation date, and "SEI" matches the headers' Type column.
                                strRtnVal = objILP.FnInsertInstLdgrEntry(strUniqueID, strLdgrXML, strDelXML, strFASXML, FnBuildFASDet(strBrID, strBusnsDt, strUserID, strBusnsDt), "SEI", strLang, strErrMsg, False, "", Nothing)
                                strErrMsg = ""
                                ' Vouchers are cleared so the next account starts its splice from
                                ' an empty string.
                                strFASXML = ""
                                ' A result of "0" is the failure case: element 1 then holds XML
                                ' carrying the error text.
                                If strRtnVal(0) = "0" Then
                                    Dim dtst As New DataSet
                                    dtst = objTdll.FnXMLToDS(strRtnVal(1), "")
                                    If dtst.Tables.Count <> 0 Then
                                        If dtst.Tables(0).Rows.Count <> 0 Then
                                            ' One copy of the MSGVALUE text is added per row of
                                            ' the first table, joined with "|"; two rows give
                                            ' "text|text".
                                            For inti = 0 To dtst.Tables(0).Rows.Count - 1
                                                If strErrMsg = "" Then
                                                    strErrMsg = FnGetErrMsg(strRtnVal(1))
                                                Else
                                                    strErrMsg = strErrMsg & "|" & FnGetErrMsg(strRtnVal(1))
                                                End If
                                            Next
                                        End If
                                    End If
                                    ' On failure the rollback precedes the status record; on
                                    ' success the Completed record is written before the commit.
                                    objTxn.FuncRollbackTransaction(strUniqueID)
                                    objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strAcctID,strTxnAcctID", strAcctID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", strErrMsg, strUserID)

                                Else
                                    objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strAcctID,strTxnAcctID", strAcctID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Completed", "", strUserID)
                                    objTxn.FuncCommitTransaction(strUniqueID)
                                End If
SkipAccProc:
                            End If
                            ' strRet is whichever result came last. An unset element compares
                            ' equal to "" in Visual Basic, so only a message key returned by a
                            ' detail builder leads to a Failed record. The key is cleared so the
                            ' next account does not log it again.
                            If strRet(2) <> "" Then
                                strErrMsg = objTdll.FNReadResource(strRet(2), strLang, "MSG")
                                objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strAcctID,strTxnAcctID", strAcctID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", strErrMsg, strUserID)
                                strRet(2) = ""
                            End If
                        Next
                        ' Written once per detail row of the type after all its accounts, whatever
                        ' their individual outcomes.
                        With objTskSc
                            .FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strUniqueID,strBusnsDt,strBrID,strPrdID,strPayOutTypeID,strCyID,strUserID", strUniqueID & "," & strBusnsDt & "," & strBrID & "," & strPrdID & "," & strPayOutTypeID & "," & strCyID & "," & strUserID, dsDetXML.Tables(0).Rows.Count, 0, strBusnsDt, "Completed", "", strUserID)
                        End With
                    End If
                End If

            Next
            ' Returns the last strRet; element 2 is "" after any message has been logged.
            Return strRet
        Catch
            ' Any exception stops the whole run: the transaction is rolled back, the failure is
            ' logged against the current account pair with Err.Description, and the exception is
            ' rethrown. Accounts committed earlier stay committed.
            objTxn.FuncRollbackTransaction(strUniqueID)
            objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strAcctID,strTxnAcctID", strAcctID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", Err.Description, strUserID)
            Throw
        Finally
            ' The connection opened for strUniqueID is closed whether the run completed or threw.
            objTxn.FuncCloseConnection(strUniqueID)
        End Try
    End Function
    '=======================================================
    'Purpose	:	 To Return the Box XML
    'Date		:	18/06/2010
    'Modified  :   Adding Logic for Distributing Excess Amount To Diff Account - 23/09/2010
    '=======================================================
    Public Function FnReturnBOXML(ByVal strUniqueID As String, ByVal strBusnsDt As String, ByVal strBrID As String, _
                                        ByVal strCyID As String, ByVal strUserID As String, ByVal strLang As String) As String()
        ' Posts pay-outs account by account for each distribution account of the branch, taking
        ' the pay-out type, operations and amount rules from each account row itself. After each
        ' distribution account's rows, it posts the first row of that account's excess-amount
        ' credit the same way. Each posting runs in its own transaction and records Completed or
        ' Failed.
        Try
            Dim intLoopCount As Integer
            Dim strArLdgrXML(2) As String
            Dim strOppBrID, strOppPrdID As String
            Dim strArLdgrData(2) As String
            Dim strPrdID As String
            Dim intInsGrpSlNo As Integer = 0
            Dim dsLoc As New DataSet
            strFASTxnID = ""
            strUserID = strUserID
            dsPayOut = New DataSet
            dsDetXML = New DataSet
            dsDisctAcc = New DataSet
            strConn = objBConfg.GetCnStr
            ' The connection is opened under strUniqueID and serves every query and transaction of
            ' the run.
            objTxn.FuncCreateConnection(strUniqueID, strConn)
            'For Getting Account No. To Which Excess Amount Will Be Paid.

            dsDisctAcc = Fn_SAM_sSelPayOutDistAcct(strUniqueID, strBrID)
            ' Each distribution account supplies a PrdID and AcctID that narrow the pay-out
            ' accounts and the excess query below.
            If dsDisctAcc.Tables.Count <> 0 Then
                If dsDisctAcc.Tables(0).Rows.Count <> 0 Then
                    intDistAc1 = dsDisctAcc.Tables(0).Rows.Count - 1
                    For intDistAc = 0 To intDistAc1
                        dsPayOut = New DataSet
                        strPrdID = dsDisctAcc.Tables(0).Rows(intDistAc).Item("PrdID")
                        ' The query uses strBrID, which the loop below reassigns, so the next
                        ' distribution account is queried with the last row's debit branch.
                        dsPayOut = Fn_SAM_sSelPayOutAccts(strUniqueID, strBrID, dsDisctAcc.Tables(0).Rows(intDistAc).Item("PrdID"), dsDisctAcc.Tables(0).Rows(intDistAc).Item("AcctID"), strBusnsDt)
                        If dsPayOut.Tables.Count > 0 Then
                            If dsPayOut.Tables(0).Rows.Count > 0 Then
                                intLoopCount = dsPayOut.Tables(0).Rows.Count
                                For intPayCnt = 0 To intLoopCount - 1
                                    ' Unlike FnReturnBOXMLPayOut, every rule comes from the
                                    ' account row, so one distribution account can mix pay-out
                                    ' types.
                                    strPayOutTypeID = dsPayOut.Tables(0).Rows(intPayCnt).Item("PayOutType")
                                    strDrOprID = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBOID")
                                    strCrOprID = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBOID")
                                    strAmtLdgr = dsPayOut.Tables(0).Rows(intPayCnt).Item("AmtLdgr")
                                    strMnSetlmntID = dsPayOut.Tables(0).Rows(intPayCnt).Item("AmtSetlmnt")
                                    strMnSetNm = dsPayOut.Tables(0).Rows(intPayCnt).Item("SetlmntName")
                                    strAmtField = dsPayOut.Tables(0).Rows(intPayCnt).Item("AmtField")

                                    'Getting Payout,Txn Branch Code and Product Code according to Cursor Select 

                                    strBrID = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBrID")
                                    ' With the DrBrID assignment just above, the strBrID parameter
                                    ' now holds the row's debit branch. The sequence, transaction
                                    ' ids, voucher header and the excess query all use it from
                                    ' here on.
                                    strOppBrID = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBrID")
                                    strPrdID = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrPrdID")
                                    strOppPrdID = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrPrdID")

                                    dblTxnAmount = dsPayOut.Tables(0).Rows(intPayCnt).Item("TxnAmount")

                                    ' A new insert group per account, shared by both sides.
                                    strInsGrpID = FnSetAutoNum(strUniqueID, "IGRP", strBrID)
                                    strJVNo = ""
                                    strRet = objBnkSys.FuncGetTxnID(strUniqueID, "FTXN", strBrID, strBusnsDt)
                                    If strRet(0) = "-1" Then
                                        strRet = objBnkSys.FuncSetTxnID(strUniqueID, "FTXN", strBrID, strRet(2), strBusnsDt)
                                        If strRet(0) = "-1" Then
                                            strFASTxnID = strRet(1)
                                        End If
                                    End If
                                    strHdrUniqueID = intPayCnt + 1
                                    ' One call returns both operations' types and ledger codes;
                                    ' the row must exist, since row 0 is read without a check.
                                    strArLdgrXML = Fn_SAM_sSelPayOutOprLdgr(strUniqueID, strCrOprID, strDrOprID)
                                    dsLoc = objTdll.FnXMLToDS(strArLdgrXML(1), "")
                                    strOprtnType = dsLoc.Tables(0).Rows(0).Item("DrOprtnType")
                                    strCrOprtnType = dsLoc.Tables(0).Rows(0).Item("CrOprtnType")
                                    strDrLdgr = dsLoc.Tables(0).Rows(0).Item("DrLdgr")
                                    strCrLdgr = dsLoc.Tables(0).Rows(0).Item("CrLdgr")
                                    strAcctID = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrAcctID")
                                    strTxnAcctID = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrAcctID")
                                    ' INT is accepted here as well, giving INTTXN; other codes
                                    ' keep the previous purpose.
                                    Select Case strDrLdgr
                                        Case "DEP"
                                            strPurpose = "DEPTXN"
                                        Case "LON"
                                            strPurpose = "LONTXN"
                                        Case "INT"
                                            strPurpose = "INTTXN"
                                    End Select
                                    strRet = objBnkSys.FuncGetTxnID(strUniqueID, strPurpose, strBrID, strBusnsDt)
                                    If strRet(0) = "-1" Then
                                        strRet = objBnkSys.FuncSetTxnID(strUniqueID, strPurpose, strBrID, strRet(2), strBusnsDt)
                                        If strRet(0) = "-1" Then
                                            strTxnID = strRet(1)
                                        End If
                                    End If

                                    ' Tables are re-initialised and intDetCnt reset so the
                                    ' builders write from index 0; intcnt is reset but not read by
                                    ' them.
                                    FnInitHeaderXML()
                                    FnInitDetailXML()
                                    FnInitFASXML()
                                    intcnt = 0
                                    FnAssgnHeaderXML(strBusnsDt, strCyID, strUserID, strLang)
                                    intDetCnt = 0
                                    strRet = FnAssgnDetailXML(strUniqueID, strBusnsDt, strPayOutTypeID)
                                    If strRet(1) = "0" Then
                                    Else
                                        strMnLdgrXML = "<Ledger>" & objTdll.FnXMLInAttrFrmt(dsLdgrXML) & "</Ledger>"
                                        ' The main-ledger serial is read back from the first debit
                                        ' detail row. A result of "-1" guarantees at least one
                                        ' row, and FnAssgnDetailXML always writes 1.
                                        intInsGrpSlNo = dsLdgrXML.Tables(1).Rows(0).Item("InsGrpSlNo")
                                        intFASCnt = 0
                                        If strFASXML <> "" Then
                                            strFASXML = strFASXML.Replace("</NewDataSet>", "") & FnBuildFASXML(strUniqueID, dsLdgrXML).Replace("<NewDataSet>", "")
                                        Else
                                            strFASXML = FnBuildFASXML(strUniqueID, dsLdgrXML)
                                        End If


                                        'Else to Build the Opposite Descr
                                        Select Case strCrLdgr
                                            Case "DEP"
                                                strPurpose = "DEPTXN"
                                            Case "LON"
                                                strPurpose = "LONTXN"
                                            Case "INT"
                                                strPurpose = "INTTXN"
                                        End Select
                                        ' The credit transaction id is drawn on the debit branch
                                        ' strBrID, even when the credit account's branch differs.
                                        strRet = objBnkSys.FuncGetTxnID(strUniqueID, strPurpose, strBrID, strBusnsDt)
                                        If strRet(0) = "-1" Then
                                            strRet = objBnkSys.FuncSetTxnID(strUniqueID, strPurpose, strBrID, strRet(2), strBusnsDt)
                                            If strRet(0) = "-1" Then
                                                strOppTxnID = strRet(1)
                                            End If
                                        End If
                                        FnInitHeaderXML()
                                        FnInitDetailXML()
                                        FnInitFASXML()
                                        FnBuildOppLdgrHdr(strUniqueID, strBusnsDt, strCyID, strUserID, strPayOutTypeID, strLang)
                                        intDetCnt = 0
                                        ' If the credit side yields nothing, the debit vouchers
                                        ' are dropped and the account is skipped.
                                        strRet = FnBuildOppLdgrDet(strUniqueID, strBusnsDt, strPayOutTypeID)
                                        If strRet(1) = "0" Then
                                            strFASXML = ""
                                            GoTo next1

                                        End If
                                        ' Header rows without a TxnID value are removed; the
                                        ' others take the debit side's serial.
                                        For intj = 0 To dsLdgrXML.Tables(0).Rows.Count - 1
                                            If dsLdgrXML.Tables(0).Rows(intj).Item("TxnID") Is DBNull.Value Then
                                                dsLdgrXML.Tables(0).Rows.RemoveAt(intj)
                                            Else
                                                dsLdgrXML.Tables(0).Rows(intj).Item("MnLdgrInsGrpSlNo") = intInsGrpSlNo
                                            End If
                                        Next
                                        ' Every credit detail row gets the same serial. Credit
                                        ' heads numbered 1, 2, 3 by FnBuildOppLdgrDet all become
                                        ' 1.
                                        For intj = 0 To dsLdgrXML.Tables(1).Rows.Count - 1
                                            dsLdgrXML.Tables(1).Rows(intj).Item("MnLdgrInsGrpSlNo") = intInsGrpSlNo
                                        Next

                                        strOppLdgrXML = "<Ledger>" & objTdll.FnXMLInAttrFrmt(dsLdgrXML) & "</Ledger>"
                                        intFASCnt = 0
                                        If strFASXML <> "" Then
                                            strFASXML = strFASXML.Replace("</NewDataSet>", "") & FnBuildOppFASXML(strUniqueID, dsLdgrXML).Replace("<NewDataSet>", "")
                                        Else
                                            strFASXML = FnBuildOppFASXML(strUniqueID, dsLdgrXML)
                                        End If


                                        ' Strips the empty voucher rows the FAS builders leave
                                        ' behind.
                                        strFASXML = strFASXML.Replace("<TransactionDetails />", "")

                                        ' One read-committed transaction per account, opened after
                                        ' both sides are built.
                                        objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.txReadCommitted)
                                        strLdgrXML = strMnLdgrXML & " " & strOppLdgrXML
                                        strBrXML = "<BrDataSet>" & strLdgrXML & "</BrDataSet>"
                                        strBrXML = strBrXML.Replace("&lt;", "<")
                                        strBrXML = strBrXML.Replace("&gt;", ">")
                                        strBrXML = strBrXML.Replace("&amp;gt;", ">")
                                        strBrXML = strBrXML.Replace("&amp;lt;", "<")
                                        strDelXML = "<NewLdgrDS><Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger></NewLdgrDS>"


                                        ' Same posting as in FnReturnBOXMLPayOut, except that True
                                        ' is passed where that method passes False.
                                        strRtnVal = objILP.FnInsertInstLdgrEntry(strUniqueID, strLdgrXML, strDelXML, strFASXML, FnBuildFASDet(strBrID, strBusnsDt, strUserID, strBusnsDt), "SEI", strLang, strErrMsg, True, "", Nothing)
                                        strErrMsg = ""
                                        strFASXML = ""
                                        ' A result of "0" means failure. Each row of the returned
                                        ' XML adds the MSGVALUE text, joined with "|", and the
                                        ' transaction is rolled back.
                                        If strRtnVal(0) = "0" Then
                                            Dim dtst As New DataSet
                                            dtst = objTdll.FnXMLToDS(strRtnVal(1), "")
                                            If dtst.Tables.Count <> 0 Then
                                                If dtst.Tables(0).Rows.Count <> 0 Then
                                                    For inti = 0 To dtst.Tables(0).Rows.Count - 1
                                                        If strErrMsg = "" Then
                                                            strErrMsg = FnGetErrMsg(strRtnVal(1))
                                                        Else
                                                            strErrMsg = strErrMsg & "|" & FnGetErrMsg(strRtnVal(1))
                                                        End If
                                                    Next
                                                End If
                                            End If
                                            objTxn.FuncRollbackTransaction(strUniqueID)
                                            ' Failure records name both sides by branch, product
                                            ' and account as parallel comma-separated name and
                                            ' value lists.
                                            objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", strBrID & "," & strPrdID & "," & strAcctID & "," & strOppBrID & "," & strOppPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", strErrMsg, strUserID)

                                        Else

                                            ' On success the Completed record is written, then the
                                            ' transaction is committed.
                                            objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", strBrID & "," & strPrdID & "," & strAcctID & "," & strOppBrID & "," & strOppPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Completed", "", strUserID)
                                            objTxn.FuncCommitTransaction(strUniqueID)
                                        End If
next1:
                                    End If
                                    ' Only a message key returned by a detail builder is logged
                                    ' here; an unset element equals "" in Visual Basic. Clearing
                                    ' it keeps the next row from logging it again.
                                    If strRet(2) <> "" Then
                                        strErrMsg = objTdll.FNReadResource(strRet(2), strLang, "MSG")
                                        objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", strBrID & "," & strPrdID & "," & strAcctID & "," & strOppBrID & "," & strOppPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", strErrMsg, strUserID)
                                        strRet(2) = ""
                                    End If
                                    ' Cleared after every row so failure texts do not carry over
                                    ' between accounts.
                                    strErrMsg = ""
                                Next
                                strLdgrXML = ""
                                ' After the For loop, intPayCnt equals the number of rows
                                ' processed, so four account rows are logged with a count of 4.
                                objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strUniqueID,strBusnsDt,strBrID,strPrdID,strPayOutTypeID,strCyID,strUserID", strUniqueID & "," & strBusnsDt & "," & strBrID & "," & strPrdID & "," & strPayOutTypeID & "," & strCyID & "," & strUserID, intPayCnt, 0, strBusnsDt, "Completed", "", strUserID)

                            End If
                        End If
                        dsExcess = New DataSet
                        dsPayOut = New DataSet

                        ' The excess credit is looked up with strBrID and strPrdID as the loop
                        ' left them. With no pay-out rows, these are the branch from the previous
                        ' distribution account or the parameter, and the distribution account's
                        ' PrdID.
                        dsPayOut = Fn_SAM_sSelPayOutExcessAmtCr(strUniqueID, strBrID, strPrdID, dsDisctAcc.Tables(0).Rows(intDistAc).Item("AcctID"))
                        If dsPayOut.Tables.Count <> 0 Then
                            If dsPayOut.Tables(0).Rows.Count <> 0 Then
                                ' Only the first excess row is posted. intPayCnt is reset to 0
                                ' because every builder reads row intPayCnt of dsPayOut.
                                intPayCnt = 0
                                strPayOutTypeID = dsPayOut.Tables(0).Rows(0).Item("PayOutType")

                                strDrOprID = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBOID")

                                strCrOprID = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBOID")
                                strAmtLdgr = dsPayOut.Tables(0).Rows(intPayCnt).Item("AmtLdgr")
                                strMnSetlmntID = dsPayOut.Tables(0).Rows(intPayCnt).Item("AmtSetlmnt")
                                strMnSetNm = dsPayOut.Tables(0).Rows(intPayCnt).Item("SetlmntName")
                                strAmtField = dsPayOut.Tables(0).Rows(intPayCnt).Item("AmtField")


                                strBrID = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrBrID")
                                strOppBrID = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrBrID")
                                strPrdID = dsPayOut.Tables(0).Rows(intPayCnt).Item("DrPrdID")
                                strOppPrdID = dsPayOut.Tables(0).Rows(intPayCnt).Item("CrPrdID")

                                ' The excess amount feeds the same split rules as a regular
                                ' pay-out row.
                                dblTxnAmount = dsPayOut.Tables(0).Rows(0).Item("TxnAmount")

                                strInsGrpID = FnSetAutoNum(strUniqueID, "IGRP", strBrID)
                                strJVNo = ""
                                strRet = objBnkSys.FuncGetTxnID(strUniqueID, "FTXN", strBrID, strBusnsDt)
                                If strRet(0) = "-1" Then
                                    strRet = objBnkSys.FuncSetTxnID(strUniqueID, "FTXN", strBrID, strRet(2), strBusnsDt)
                                    If strRet(0) = "-1" Then
                                        strFASTxnID = strRet(1)
                                    End If
                                End If
                                strHdrUniqueID = intPayCnt + 1
                                'Only For Account Number 
                                strArLdgrXML = Fn_SAM_sSelPayOutOprLdgr(strUniqueID, strCrOprID, strDrOprID)
                                ' The excess row's operation types and ledger codes come from the
                                ' same one-row lookup as the regular rows.
                                dsLoc = objTdll.FnXMLToDS(strArLdgrXML(1), "")
                                strOprtnType = dsLoc.Tables(0).Rows(0).Item("DrOprtnType")
                                strCrOprtnType = dsLoc.Tables(0).Rows(0).Item("CrOprtnType")
                                strDrLdgr = dsLoc.Tables(0).Rows(0).Item("DrLdgr")
                                strCrLdgr = dsLoc.Tables(0).Rows(0).Item("CrLdgr")
                                strAcctID = dsPayOut.Tables(0).Rows(0).Item("DrAcctID")
                                strTxnAcctID = dsPayOut.Tables(0).Rows(0).Item("CrAcctID")
                                Select Case strDrLdgr
                                    Case "DEP"
                                        strPurpose = "DEPTXN"
                                    Case "LON"
                                        strPurpose = "LONTXN"
                                    Case "INT"
                                        strPurpose = "INTTXN"
                                End Select
                                strRet = objBnkSys.FuncGetTxnID(strUniqueID, strPurpose, strBrID, strBusnsDt)
                                If strRet(0) = "-1" Then
                                    strRet = objBnkSys.FuncSetTxnID(strUniqueID, strPurpose, strBrID, strRet(2), strBusnsDt)
                                    If strRet(0) = "-1" Then
                                        strTxnID = strRet(1)
                                    End If
                                End If
                                FnInitHeaderXML()
                                FnInitDetailXML()
                                FnInitFASXML()
                                intcnt = 0
                                FnAssgnHeaderXML(strBusnsDt, strCyID, strUserID, strLang)
                                intDetCnt = 0
                                ' Builders run in the same order as for regular rows; "0" skips
                                ' posting and is followed only by the message-key check.
                                strRet = FnAssgnDetailXML(strUniqueID, strBusnsDt, strPayOutTypeID)
                                If strRet(1) = "0" Then
                                Else
                                    strMnLdgrXML = "<Ledger>" & objTdll.FnXMLInAttrFrmt(dsLdgrXML) & "</Ledger>"
                                    ' The debit side's serial is taken again from its first detail
                                    ' row and applied to every credit detail row below.
                                    intInsGrpSlNo = dsLdgrXML.Tables(1).Rows(0).Item("InsGrpSlNo")
                                    intFASCnt = 0
                                    If strFASXML <> "" Then
                                        strFASXML = strFASXML.Replace("</NewDataSet>", "") & FnBuildFASXML(strUniqueID, dsLdgrXML).Replace("<NewDataSet>", "")
                                    Else
                                        strFASXML = FnBuildFASXML(strUniqueID, dsLdgrXML)
                                    End If
                                    'Else to Build the Opposite Descr
                                    Select Case strCrLdgr
                                        Case "DEP"
                                            strPurpose = "DEPTXN"
                                        Case "LON"
                                            strPurpose = "LONTXN"
                                        Case "INT"
                                            strPurpose = "INTTXN"
                                    End Select
                                    strRet = objBnkSys.FuncGetTxnID(strUniqueID, strPurpose, strBrID, strBusnsDt)
                                    If strRet(0) = "-1" Then
                                        strRet = objBnkSys.FuncSetTxnID(strUniqueID, strPurpose, strBrID, strRet(2), strBusnsDt)
                                        If strRet(0) = "-1" Then
                                            strOppTxnID = strRet(1)
                                        End If
                                    End If
                                    FnInitHeaderXML()
                                    FnInitDetailXML()
                                    FnInitFASXML()
                                    FnBuildOppLdgrHdr(strUniqueID, strBusnsDt, strCyID, strUserID, strPayOutTypeID, strLang)
                                    intDetCnt = 0
                                    strRet = FnBuildOppLdgrDet(strUniqueID, strBusnsDt, strPayOutTypeID)
                                    If strRet(1) = "0" Then
                                        strFASXML = ""
                                        GoTo next2

                                    End If
                                    For intj = 0 To dsLdgrXML.Tables(0).Rows.Count - 1
                                        If dsLdgrXML.Tables(0).Rows(intj).Item("TxnID") Is DBNull.Value Then
                                            dsLdgrXML.Tables(0).Rows.RemoveAt(intj)
                                        End If
                                        dsLdgrXML.Tables(0).Rows(intj).Item("MnLdgrInsGrpSlNo") = intInsGrpSlNo
                                    Next
                                    ' Every credit detail row gets the debit side's serial, as in
                                    ' the loop above.
                                    For intj = 0 To dsLdgrXML.Tables(1).Rows.Count - 1
                                        dsLdgrXML.Tables(1).Rows(intj).Item("MnLdgrInsGrpSlNo") = intInsGrpSlNo
                                    Next

                                    strOppLdgrXML = "<Ledger>" & objTdll.FnXMLInAttrFrmt(dsLdgrXML) & "</Ledger>"
                                    intFASCnt = 0
                                    If strFASXML <> "" Then
                                        strFASXML = strFASXML.Replace("</NewDataSet>", "") & FnBuildOppFASXML(strUniqueID, dsLdgrXML).Replace("<NewDataSet>", "")
                                    Else
                                        strFASXML = FnBuildOppFASXML(strUniqueID, dsLdgrXML)
                                    End If

                                    strFASXML = strFASXML.Replace("<TransactionDetails />", "")

                                    objTxn.FuncBeginTransaction(strUniqueID, TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.txReadCommitted)
                                    strLdgrXML = strMnLdgrXML & " " & strOppLdgrXML
                                    strDelXML = "<NewLdgrDS><Ledger><NewDataSet><HeaderLdgr></HeaderLdgr></NewDataSet></Ledger></NewLdgrDS>"
                                    ' Posts the excess pair in its own transaction, with the same
                                    ' arguments as the regular rows.
                                    strRtnVal = objILP.FnInsertInstLdgrEntry(strUniqueID, strLdgrXML, strDelXML, strFASXML, FnBuildFASDet(strBrID, strBusnsDt, strUserID, strBusnsDt), "SEI", strLang, strErrMsg, True, "", Nothing)
                                    strFASXML = ""
                                    ' A result of "0" means failure: the MSGVALUE texts are joined
                                    ' with "|", the transaction is rolled back and Failed is
                                    ' recorded.
                                    If strRtnVal(0) = "0" Then
                                        Dim dtst As New DataSet
                                        dtst = objTdll.FnXMLToDS(strRtnVal(1), "")
                                        If dtst.Tables.Count <> 0 Then
                                            If dtst.Tables(0).Rows.Count <> 0 Then
                                                For inti = 0 To dtst.Tables(0).Rows.Count - 1
                                                    If strErrMsg = "" Then
                                                        strErrMsg = FnGetErrMsg(strRtnVal(1))
                                                    Else
                                                        strErrMsg = strErrMsg & "|" & FnGetErrMsg(strRtnVal(1))
                                                    End If
                                                Next
                                            End If
                                        End If
                                        objTxn.FuncRollbackTransaction(strUniqueID)
                                        objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", strBrID & "," & strPrdID & "," & strAcctID & "," & strOppBrID & "," & strOppPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", strErrMsg, strUserID)

                                    Else
                                        objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", strBrID & "," & strPrdID & "," & strAcctID & "," & strOppBrID & "," & strOppPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Completed", "", strUserID)
                                        objTxn.FuncCommitTransaction(strUniqueID)
                                    End If
next2:
                                End If
                                ' A message key from a detail builder is turned into text and
                                ' logged, then cleared.
                                If strRet(2) <> "" Then
                                    strErrMsg = objTdll.FNReadResource(strRet(2), strLang, "MSG")
                                    objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strBrID,strPrdID,strAcctID,StrTxnBrID,StrTxnPrdID,strTxnAcctID", strBrID & "," & strPrdID & "," & strAcctID & "," & strOppBrID & "," & strOppPrdID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", strErrMsg, strUserID)
                                    strRet(2) = ""
                                End If

                            End If
                        End If
                    Next
                End If
            End If
            ' Returns the last builder or id result; element 2 is "" after any message has been
            ' logged.
            Return strRet
        Catch
            ' Any exception ends the run after rolling back and logging Err.Description against
            ' the current account pair; earlier commits stand.
            objTxn.FuncRollbackTransaction(strUniqueID)
            objTskSc.FnInsertTaskStatus(strPayOutTypeID, "", "GRP", "strAcctID,strTxnAcctID", strAcctID & "," & strTxnAcctID, 0, 0, strBusnsDt, "Failed", Err.Description, strUserID)
            Throw
        Finally
            ' Closes the connection opened for strUniqueID on every exit path.
            objTxn.FuncCloseConnection(strUniqueID)
        End Try

    End Function
    ''' <summary>
    ''' Extracts the error text of a posting result from its MSGVALUE element.
    ''' </summary>
    Private Function FnGetErrMsg(ByVal StrXml As String) As String
        Return FnGetTagValue(StrXml, "MSGVALUE")
    End Function
    ''' <summary>
    ''' Returns the text of the last TagName element in Str, matching the tag name without regard to
    ''' case. If the tag is missing, both searches return 0, the length given to Mid is negative and
    ''' an exception is raised and rethrown.
    ''' </summary>
    Private Function FnGetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim pos2, pos1 As Integer
        Dim Tag1, Tag2 As String
        Try
            Dim strReversed As String
            ' Searching the reversed string finds the last closing tag first, then the opening tag
            ' that precedes it in the original text.
            strReversed = StrReverse(Str)
            Tag1 = ">" & StrReverse(TagName) & "/<"
            Tag2 = ">" & StrReverse(TagName) & "<"
            ' Worked case: in "<MSGVALUE>Err</MSGVALUE>" reversed, the reversed closing tag is at
            ' 1 and the reversed opening tag at 15. Mid then takes 15 - 1 - 10 - 1 = 3 characters
            ' from 1 + 11 = 12, giving "rrE", which reverses to "Err".
            pos1 = InStr(strReversed, Tag2, CompareMethod.Text)
            pos2 = InStr(strReversed, Tag1, CompareMethod.Text)
            Dim StrValue As String
            StrValue = StrReverse(Mid(strReversed, pos2 + Len(Tag1), pos1 - pos2 - Len(Tag2) - 1))
            Return StrValue
        Catch
            Throw
        End Try
    End Function

#Region "Data calls."
    ''' <summary>
    ''' A pay-out type (SAM_sPayOutTypeDetl): its products, operations, settlement and amount field.
    ''' </summary>
    Private Function Fn_SAM_sPayOutTypeDetl(ByVal strUniqueID As String, ByVal strPayOutTypeID As String) As DataSet
        ' Each returned row feeds one pass of FnReturnBOXMLPayOut's outer loop through DrBOID,
        ' CrBOID, AmtLdgr, AmtSetlmnt, SetlmntName and AmtField.
        Return FnRtnDS(strUniqueID, "SAM_sPayOutTypeDetl", strPayOutTypeID)
    End Function

    ''' <summary>
    ''' The accounts due for a pay-out at the branch on strBusnsDt, of one distribution account
    ''' (PrdID, AcctID) or of every one when both are "" (SAM_sSelPayOutAccts).
    ''' </summary>
    Private Function Fn_SAM_sSelPayOutAccts(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnsDt As String) As DataSet
        ' FnReturnBOXMLPayOut passes "" for product and account; FnReturnBOXML passes a
        ' distribution account's. Rows must carry the Dr and Cr branch, product, account,
        ' operation, TxnAmount and CreditPercentage columns that the builders read.
        Return FnRtnDS(strUniqueID, "SAM_sSelPayOutAccts", strBrID, strPrdID, strAcctID, strBusnsDt)
    End Function

    ''' <summary>
    ''' The distribution accounts (PrdID, AcctID) of the branch (SAM_sSelPayOutDistAcct).
    ''' </summary>
    Private Function Fn_SAM_sSelPayOutDistAcct(ByVal strUniqueID As String, ByVal strBrID As String) As DataSet
        ' The row count sets how many distribution accounts FnReturnBOXML processes; no rows means
        ' nothing is posted.
        Return FnRtnDS(strUniqueID, "SAM_sSelPayOutDistAcct", strBrID)
    End Function

    ''' <summary>
    ''' The heads of the debit operation on the debit account (SAM_sSelPayOutDrOprAcctDetl).
    ''' </summary>
    Private Function Fn_SAM_sSelPayOutDrOprAcctDetl(ByVal strUniqueID As String, ByVal strBrID As Object, ByVal strPrdID As Object, ByVal strAcctID As Object, ByVal strOprID As String, ByVal strAmtField As String) As DataSet
        ' Result rows are paired by position with the split rows in FnAssgnDetailXML and must
        ' carry OptnType, OptnTypeID, GLHeadID and GLHeadIDCD.
        Return FnRtnDS(strUniqueID, "SAM_sSelPayOutDrOprAcctDetl", strBrID, strPrdID, strAcctID, strOprID, strAmtField)
    End Function

    ''' <summary>
    ''' The heads of the credit operation on the credit account (SAM_sSelPayOutCrOprAcctDetl).
    ''' </summary>
    Private Function Fn_SAM_sSelPayOutCrOprAcctDetl(ByVal strUniqueID As String, ByVal strBrID As Object, ByVal strPrdID As Object, ByVal strAcctID As Object, ByVal strOprID As Object) As DataSet
        ' Its rows drive the credit detail loop; an empty result makes FnBuildOppLdgrDet return
        ' "0" and the account is skipped.
        Return FnRtnDS(strUniqueID, "SAM_sSelPayOutCrOprAcctDetl", strBrID, strPrdID, strAcctID, strOprID)
    End Function

    ''' <summary>
    ''' The credit of the excess amount of a distribution account (SAM_sSelPayOutExcessAmtCr).
    ''' </summary>
    Private Function Fn_SAM_sSelPayOutExcessAmtCr(ByVal strUniqueID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As Object) As DataSet
        ' Only the first row is posted, and it must carry the same columns as a regular pay-out
        ' row, including PayOutType.
        Return FnRtnDS(strUniqueID, "SAM_sSelPayOutExcessAmtCr", strBrID, strPrdID, strAcctID)
    End Function

    ''' <summary>
    ''' The types and ledgers of a debit and a credit operation (SAM_sSelPayOutOprLdgr): "-1" and the
    ''' XML of one row DrOprtnType, CrOprtnType, DrLdgr, CrLdgr.
    ''' </summary>
    Private Function Fn_SAM_sSelPayOutOprLdgr(ByVal strUniqueID As String, ByVal strCrOprID As String, ByVal strDrOprID As String) As String()
        ' Element 0 is always "-1" and element 2 always ""; the drivers read only element 1 and
        ' take row 0 of its first table.
        Return New String() {"-1", FnRtnDS(strUniqueID, "SAM_sSelPayOutOprLdgr", strCrOprID, strDrOprID).GetXml(), ""}
    End Function

#End Region
End Class
