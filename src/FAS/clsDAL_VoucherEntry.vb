' Posts accounting vouchers for a branch. Voucher XML is parsed into a DataSet, and each voucher
' is checked so that its debits equal its credits. Each row is then written with one
' FAS_sVoucher_INS call under a transaction number. Numbers come from a sequence in two steps: a
' Get call proposes a value, and a Set call confirms it, possibly returning a different one.
' Results are three-element string arrays, "-1" with a value or "0" with a message. Modify deletes
' the old rows by voucher and then inserts. Reverse writes sign-swapped rows under fresh numbers
' and then inserts the replacements.
Namespace FAS
Partial Public Class clsDAL_VoucherEntry
    ''' <summary>
    ''' Holds the result that FuncModifyVoucherEntry and FuncReverseVoucherEntry return, so it is
    ''' overwritten by each call to either on the same instance.
    ''' </summary>
    Dim strRes(2) As String
    ''' <summary>
    ''' Language passed to FNReadResource when the unbalanced-voucher message FAS001 is looked up.
    ''' </summary>
    Dim strLang As String = "en-US"
    Dim P_cnStr As String
    Dim P_strType As String
    ''' <summary>
    ''' Empty message envelope that FuncAppendMessage adds error entries to, so each failure result
    ''' carries its text inside ERRMSG.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    Dim strJulienDate As String
    Dim cnSQL As New System.Data.SqlClient.SqlConnection
    Dim cnOLE As System.Data.OleDb.OleDbConnection
    Dim objBnkSys As New DAL_WELNONO.clsWELNONO
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objDB As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objSeq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim objTTDev As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage

    ''' <summary>
    ''' Returns the day of the year as three digits. It adds up the lengths of the months before the
    ''' date's month and then adds the day. For example, 15 March 2024 counts February as 29 days
    ''' (2024 Mod 4 = 0), giving 31 + 29 + 15 = 75, which is returned as "075".
    ''' </summary>
    Public Function FuncGetJulienDate(ByVal strJulienDt As String) As String
        Try
            Dim i, iRet, iDay, iMonth, iMonthNo, iDaysInFeb As Integer
            Dim strDt As DateTime
            Dim iYear As Double
            ' CDate parses with the current culture, so the input must be a date string valid
            ' there, or an exception reaches the caller.
            strDt = CDate(strJulienDt)
            iYear = Year(strDt)
            If Mid(iYear, 2, 3) = "000" Then
                iDaysInFeb = 30
            ElseIf iYear Mod 4 = 0 Then
                iDaysInFeb = 29
            Else
                iDaysInFeb = 28
            End If
            iMonth = Month(CDate(strJulienDt))
            iRet = 0
            ' In January the loop does not run, so 5 January yields "005".
            For iMonthNo = 1 To iMonth - 1
                iDay = 0
                If iMonthNo = 2 Then
                    iDay = Val(iDaysInFeb)
                ElseIf iMonthNo = 1 Or iMonthNo = 3 Or iMonthNo = 5 Or iMonthNo = 7 Or iMonthNo = 8 Or iMonthNo = 10 Or iMonthNo = 12 Then
                    iDay = 31
                Else
                    iDay = 30
                End If
                iRet += iDay
            Next
            Return Format((Day(CDate(strJulienDt)) + iRet), "000")
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Proposes the next TRN-style number from the sequence for the purpose and branch. The local
    ''' strRes hides the shared field, so this call leaves the field alone.
    ''' </summary>
    Public Function FuncGetTxnID(ByVal UniqueId As String, ByVal strPurpose As String, ByVal strBranchID As String, ByVal strTransDate As String) As String()
        Try
            Dim strRes(2) As String
            Dim dsChk As New DataSet
            Dim strRst As String

            With objSeq
                strRst = .GetNextValue(UniqueId, strPurpose, strBranchID)
                dsChk = objTTDev.FnXMLToDS(strRst, "")

                ' When the sequence result has no table, every element of the returned array stays
                ' Nothing, so callers testing element 0 for "-1" treat that as failure.
                If dsChk.Tables.Count > 0 Then
                    If dsChk.Tables(0).Rows.Count > 0 Then
                        ' An empty ErrMsg marks success, and Value then holds the proposed number.
                        If dsChk.Tables(0).Rows(0).Item("ErrMsg") = "" Then
                            strRes(0) = "-1"
                            strRes(1) = dsChk.Tables(0).Rows(0).Item("Value")
                        Else
                            strRes(0) = "0"
                            strRes(1) = dsChk.Tables(0).Rows(0).Item("ErrMsg")
                        End If
                    Else
                        strRes(0) = "0"
                        strRes(1) = "No Such Detail found"
                    End If
                End If
            End With
            Return strRes
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Confirms a number obtained from FuncGetTxnID. Element 0 is "-1" in both branches, and
    ''' element 2 tells whether the sequence replaced the number.
    ''' </summary>
    Public Function FuncSetTxnID(ByVal UniqueId As String, ByVal strPurpose As String, ByVal strBranchID As String, ByVal strTranID As String, ByVal strTransDate As String) As String()
        Try
            Dim strRes(2) As String
            Dim dsChk As New DataSet
            Dim strRst, strNewTranId As String

            With objSeq
                ' The proposed number is handed back to the sequence, which may reply with a
                ' different one if the proposed value can no longer be used.
                strRst = .SetNextValue(UniqueId, strTranID, strPurpose, "", strBranchID)
                dsChk = objTTDev.FnXMLToDS(strRst, "")

                ' Tables(0).Rows(0) is read without a check, so a result with no table or no row
                ' throws to the caller.
                If dsChk.Tables(0).Rows(0).Item("Changed") = "1" Then
                    strRes(0) = "-1"
                    strRes(1) = dsChk.Tables(0).Rows(0).Item("Value")
                    strRes(2) = "Changed"
                Else
                    strRes(0) = "-1"
                    strRes(1) = strTranID
                    strRes(2) = "0"
                End If
            End With
            Return strRes
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as FuncGetTxnID but with no date parameter; FuncReverseVoucherEntry uses it for
    ''' the VCH voucher-number sequence.
    ''' </summary>
    Public Function FuncGetID(ByVal UniqueId As String, ByVal strPurpose As String, ByVal strBranchID As String) As String()
        Try
            Dim strRes(2) As String
            Dim dsChk As New DataSet
            Dim strRst As String

            With objSeq
                strRst = .GetNextValue(UniqueId, strPurpose, strBranchID)
                dsChk = objTTDev.FnXMLToDS(strRst, "")

                If dsChk.Tables.Count > 0 Then
                    If dsChk.Tables(0).Rows.Count > 0 Then
                        If dsChk.Tables(0).Rows(0).Item("ErrMsg") = "" Then
                            strRes(0) = "-1"
                            strRes(1) = dsChk.Tables(0).Rows(0).Item("Value")
                        Else
                            strRes(0) = "0"
                            strRes(1) = dsChk.Tables(0).Rows(0).Item("ErrMsg")
                        End If
                    Else
                        strRes(0) = "0"
                        strRes(1) = "No Such Detail found"
                    End If
                End If
            End With
            Return strRes
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Confirms a number from FuncGetID in the same way FuncSetTxnID does. When Changed is not "1",
    ''' strGenID is returned unchanged in element 1.
    ''' </summary>
    Public Function FuncSetID(ByVal UniqueId As String, ByVal strPurpose As String, ByVal strBranchID As String, ByVal strGenID As String) As String()
        Try
            Dim strRes(2) As String
            Dim dsChk As New DataSet
            Dim strRst, strGetId As String

            With objSeq
                strRst = .SetNextValue(UniqueId, strGenID, strPurpose, "", strBranchID)
                dsChk = objTTDev.FnXMLToDS(strRst, "")

                If dsChk.Tables(0).Rows(0).Item("Changed") = "1" Then
                    strRes(0) = "-1"
                    strRes(1) = dsChk.Tables(0).Rows(0).Item("Value")
                    strRes(2) = "Changed"
                Else
                    strRes(0) = "-1"
                    strRes(1) = strGenID
                    strRes(2) = "0"
                End If
            End With
            Return strRes
        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FuncModifyVoucherEntry(ByVal UniqueId As String, ByVal strBranchID As String, ByVal strBranchDate As String, ByVal strVoucherDetails As String, ByVal CreatedBy As String, ByVal CreatedDate As String, Optional ByVal strTxnId As String = "")
        Try
            Dim i, j As Integer
            Dim dsGet As New DataSet
            Dim ColChild As New Collection
            ' Modifying a voucher goes through the insert path, and the result is kept in the
            ' shared strRes field.
            ' The rows stored under the transaction and voucher numbers are replaced by the new ones.
            Dim dsVch As DataSet = FnVchDS(strVoucherDetails)
            ' The old rows are deleted only when the new details parse and balance.
            ' FuncInsertVoucherEntry repeats the same test, so an unbalanced modification deletes
            ' nothing and returns "0" with the FAS001 message.
            If dsVch.Tables.Count <> 0 AndAlso FnVchBalanced(dsVch) Then
                ' ToTable(True, "VchNo") gives the distinct voucher numbers, so rows with VchNo 5,
                ' 5 and 6 lead to two delete calls, one for 5 and one for 6.
                For Each drVch As DataRow In dsVch.Tables(0).DefaultView.ToTable(True, "VchNo").Rows
                    ColChild = New Collection
                    ColChild.Add(strTxnId)
                    ColChild.Add(strBranchID)
                    ColChild.Add(drVch("VchNo"))
                    objDB.FuncSPRtnDS(UniqueId, "FAS_sVoucher_DEL", ColChild)
                Next
            End If
            ' Passing strTxnId keeps the new rows under the same transaction. When it is empty,
            ' the insert draws a new TRN number instead.
            strRes = FuncInsertVoucherEntry(UniqueId, strBranchID, strBranchDate, strVoucherDetails, CreatedBy, CreatedDate, strTxnId)
            Return strRes

        Catch Ex As Exception
            Throw
        Finally
        End Try
    End Function

    '*******************************************************************************************************

    Public Function FuncReverseVoucherEntry(ByVal UniqueId As String, ByVal strBranchID As String, ByVal strBranchDate As String, ByVal strVchRevDetails As String, ByVal strVchNewDetails As String, ByVal CreatedBy As String, ByVal CreatedDate As String)
        Try

            Dim iVchNo, iRet As Integer
            Dim strTxnID As String
            Dim strTxnRes(2), strRes1(2) As String
            ' A TRN number is reserved first with Get and then confirmed with Set. If either step
            ' fails, strTxnID stays Nothing and the reversal rows are written without a
            ' transaction id.
            strTxnRes = objBnkSys.FuncGetTxnID(UniqueId, "TRN", strBranchID, strBranchDate)
            If strTxnRes(0) = "-1" Then
                strTxnRes = objBnkSys.FuncSetTxnID(UniqueId, "TRN", strBranchID, strTxnRes(1), strBranchDate)
                If strTxnRes(0) = "-1" Then
                    strTxnID = strTxnRes(1)
                End If
            End If
            strRes1 = FuncGetID(UniqueId, "VCH", strBranchID)
            If strRes1(0) = "-1" Then
                strRes1 = FuncSetID(UniqueId, "VCH", strBranchID, strRes1(1))
                ' The confirmed voucher number is converted implicitly to Integer, so a
                ' non-numeric value throws. If allocation fails, iVchNo stays 0.
                If strRes1(0) = "-1" Then iVchNo = strRes1(1)
            End If
            ' The reversal rows all share the new TRN and VCH numbers, whatever voucher numbers
            ' they carried before.
            iRet = FuncRevVchDetails(UniqueId, strBranchID, strTxnID, iVchNo, strVchRevDetails, CreatedBy, CreatedDate, strBranchDate)
            ' The replacement rows are inserted under a separate transaction, because "" makes
            ' FuncInsertVoucherEntry draw another TRN number.
            strRes = FuncInsertVoucherEntry(UniqueId, strBranchID, strBranchDate, strVchNewDetails, CreatedBy, CreatedDate, "")
            Return strRes

        Catch Ex As Exception
            Throw
        End Try

    End Function
    '****************************************************************************************************

    ''' <summary>
    ''' Writes the voucher rows of strVoucherDetails (TransactionDetails rows, with or without
    ''' their NewDataSet root) under the transaction strTxnId, or a new TRN number when it is
    ''' empty (FAS_sVoucher_INS, one call a row). The debits of each voucher must equal its
    ''' credits. Returns "-1" and the transaction id, or "0" and the message.
    ''' </summary>
    Public Function FuncInsertVoucherEntry(ByVal UniqueId As String, ByVal strBranchID As String, ByVal strBranchDate As String, ByVal strVoucherDetails As String, ByVal CreatedBy As String, ByVal CreatedDate As String, Optional ByVal strTxnId As String = "") As String()
        Dim dsVch As DataSet = FnVchDS(strVoucherDetails)
        Dim strRet(2) As String
        If dsVch.Tables.Count = 0 Then
            ' With no voucher data nothing is written, and success is reported with whatever
            ' transaction id was passed in, possibly "".
            Return New String() {"-1", strTxnId, ""}
        End If
        If Not FnVchBalanced(dsVch) Then
            Return New String() {"0", objXMLMsg.FuncAppendMessage(StrErrMsg, "FAS001", "Error", objTTDev.FNReadResource("FAS001", strLang, "MSG"), ""), ""}
        End If
        If strTxnId = "" Then
            strRet = objBnkSys.FuncGetTxnID(UniqueId, "TRN", strBranchID, strBranchDate)
            ' A failed Get result is returned as it stands, so the caller receives the sequence's
            ' "0" and its message.
            If strRet(0) <> "-1" Then Return strRet
            ' Element 1 of the Set result is either the changed number or the proposed one, so it
            ' is always the number to use.
            strTxnId = objBnkSys.FuncSetTxnID(UniqueId, "TRN", strBranchID, strRet(1), strBranchDate)(1)
        End If
        ' An empty voucher number keeps each row's own VchNo, and False keeps each row's debit and
        ' credit on their original sides.
        FnInsVchRows(UniqueId, strBranchID, strBranchDate, strTxnId, "", dsVch, CreatedBy, CreatedDate, False)
        Return New String() {"-1", strTxnId, ""}
    End Function

    ''' <summary>
    ''' Writes the reversal of the voucher rows in strVchRevDetails under the transaction
    ''' strTxnID and voucher number iVchNo on the business date strBranchDate: each row with its
    ''' debit and credit, and its side, swapped. Returns the number of rows written.
    ''' </summary>
    Public Function FuncRevVchDetails(ByVal UniqueId As String, ByVal strBranchID As String, ByVal strTxnID As String, ByVal iVchNo As Integer, ByVal strVchRevDetails As String, ByVal CreatedBy As String, ByVal CreatedDate As String, ByVal strBranchDate As String) As Integer
        Dim dsVch As DataSet = FnVchDS(strVchRevDetails)
        If dsVch.Tables.Count = 0 Then Return 0
        ' CStr(0) is "0", which is not empty, so a zero iVchNo still overrides every row's VchNo
        ' with "0".
        Return FnInsVchRows(UniqueId, strBranchID, strBranchDate, strTxnID, CStr(iVchNo), dsVch, CreatedBy, CreatedDate, True)
    End Function

    ''' <summary>
    ''' Whether the debits of each voucher of dsVch equal its credits.
    ''' </summary>
    Private Function FnVchBalanced(ByVal dsVch As DataSet) As Boolean
        ' Running totals are keyed by voucher number. A VB Collection compares keys without regard
        ' to case, so "A1" and "a1" share one total.
        Dim colTot As New Collection
        For Each drVch As DataRow In dsVch.Tables(0).Rows
            ' Rows whose VchNo is null are totalled together under the key "".
            Dim strVchNo As String = CStr(If(IsDBNull(drVch("VchNo")), "", drVch("VchNo")))
            If Not colTot.Contains(strVchNo) Then colTot.Add(0D, strVchNo)
            ' Val reads the leading number of the text and gives 0 for text that is not a number.
            ' For example, a voucher with rows Dr 100 / Cr 0 and Dr 0 / Cr 100 totals 100, then 0,
            ' so it is balanced.
            Dim decTot As Decimal = colTot(strVchNo) + Val(drVch("DrAmt")) - Val(drVch("CrAmt"))
            ' Collection items cannot be reassigned in place, so the total is removed and then
            ' re-added under the same key.
            colTot.Remove(strVchNo)
            colTot.Add(decTot, strVchNo)
        Next
        ' A table with no rows leaves the collection empty, so the check returns True.
        For Each decTot As Decimal In colTot
            If decTot <> 0 Then Return False
        Next
        Return True
    End Function

    Private Function FnVchDS(ByVal strVoucherDetails As String) As DataSet
        ' Nothing or blank input gives a DataSet with no tables, which every caller tests through
        ' Tables.Count before reading Tables(0).
        If strVoucherDetails Is Nothing OrElse strVoucherDetails.Trim = "" Then Return New DataSet
        ' Bare sibling fragments such as two TransactionDetails elements are wrapped in one root,
        ' so they can be parsed as a single document.
        If Not strVoucherDetails.TrimStart.StartsWith("<NewDataSet") Then strVoucherDetails = "<NewDataSet>" & strVoucherDetails & "</NewDataSet>"
        Return objTTDev.FnXMLToDS(strVoucherDetails, "")
    End Function

    Private Function FnInsVchRows(ByVal UniqueId As String, ByVal strBranchID As String, ByVal strBranchDate As String, ByVal strTxnID As String, ByVal strVchNo As String, ByVal dsVch As DataSet, ByVal CreatedBy As String, ByVal CreatedDate As String, ByVal blnReverse As Boolean) As Integer
        Dim colParam As Collection
        ' There is one FAS_sVoucher_INS call per row, with 18 positional values in this order:
        ' transaction, branch, date, the 13 listed columns, then creator and creation date.
        For Each drVch As DataRow In dsVch.Tables(0).Rows
            colParam = New Collection
            colParam.Add(strTxnID)
            colParam.Add(strBranchID)
            colParam.Add(strBranchDate)
            For Each strCol As String In New String() {"VchType", "VchNo", "PrdID", "GLHeadID", "AcctID", "AcctBrID", "ValDt", "TxnType", "DrAmt", "CrAmt", "CyID", "Narration", "InitFrom"}
                ' A column missing from the input is sent as DBNull rather than failing.
                Dim objVal As Object = If(dsVch.Tables(0).Columns.Contains(strCol), drVch(strCol), DBNull.Value)
                If strCol = "VchNo" And strVchNo <> "" Then objVal = strVchNo
                ' The swap reads CrAmt, DrAmt and TxnType directly, so a reversal needs all three
                ' columns. For example, Dr 100 / Cr 0 / D is written as Dr 0 / Cr 100 / C.
                If blnReverse And strCol = "DrAmt" Then objVal = drVch("CrAmt")
                If blnReverse And strCol = "CrAmt" Then objVal = drVch("DrAmt")
                ' Any TxnType other than "D" is written as "D".
                If blnReverse And strCol = "TxnType" Then objVal = If(drVch("TxnType") = "D", "C", "D")
                colParam.Add(objVal)
            Next
            colParam.Add(CreatedBy)
            colParam.Add(CreatedDate)
            objDB.FuncSPRtnDS(UniqueId, "FAS_sVoucher_INS", colParam)
        Next
        ' The count is the number of rows sent to the procedure; the procedure's own results are
        ' not read.
        Return dsVch.Tables(0).Rows.Count
    End Function

End Class
End Namespace
