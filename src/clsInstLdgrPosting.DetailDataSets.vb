' Builds and fills in-memory DataTables that hold detail rows for ledger postings. FnDetlDs adds
' the posting-detail columns to a table the caller supplies. FnAssgnDs then copies one source row
' into an existing row of that table, working out settlement, account and status values as it
' goes. FnAssgnDs writes by column name and indexes Rows(intIdx) without adding rows, so the
' columns and the target row must exist before it is called. It also reads the class-level
' strActMnLdgr, strJVNo and OLedgr. FnInitDelDs replaces the caller's table with a new one that
' has a different, overlapping column set.
Imports System.Data.SqlClient
Partial Public Class clsInstLdgrPosting

    ''' <summary>
    ''' Fills row intIdx of DTblDet in place from DIPRow and returns nothing. It throws if intIdx is
    ''' out of range or if a column it names is missing from either table.
    ''' </summary>
    Private Function FnAssgnDs(ByRef DTblDet As DataTable, ByVal intIdx As Integer, ByVal Dsindx As Integer, ByVal strTxnID As String, ByVal DIPRow As DataRow, ByVal intInsGrpID As Integer, ByVal strFASTxnID As String, ByVal strMnLdgr As String)

        Try


            Dim DRGetTxn As DataRow = DTblDet.Rows(intIdx)

            ' When AutoCr is anything other than "N", BTFR and TTFR are swapped. For example,
            ' Option "BTFR" with AutoCr "Y" gives SetlmntID "TTFR". Every other option is copied
            ' through unchanged.
            If DIPRow("Option") = "BTFR" And DIPRow("AutoCr") <> "N" Then
                DRGetTxn("SetlmntID") = "TTFR"

            ElseIf DIPRow("Option") = "TTFR" And DIPRow("AutoCr") <> "N" Then
                DRGetTxn("SetlmntID") = "BTFR"

            Else
                DRGetTxn("SetlmntID") = DIPRow("Option")

            End If


            ' When strMnLdgr differs from strActMnLdgr, the swap is worked out again from the
            ' original Option, whatever AutoCr holds. This overrides the block above for BTFR and
            ' TTFR. For example, Option "TTFR" with AutoCr "N" becomes "BTFR" here.
            If strMnLdgr <> strActMnLdgr Then
                If DIPRow("Option") = "TTFR" Then
                    DRGetTxn("SetlmntID") = "BTFR"
                ElseIf DIPRow("Option") = "BTFR" Then
                    DRGetTxn("SetlmntID") = "TTFR"
                End If

            End If

            DRGetTxn("AutoCr") = DIPRow("AutoCr")
            DRGetTxn("TxnAmount") = DIPRow("TxnAmount")
            DRGetTxn("TxnID") = strTxnID
            DRGetTxn("FASTxnID") = strFASTxnID

            DRGetTxn("TxnJVNo") = strJVNo

            ' BRSID is copied only when the source table has that column. Otherwise the target
            ' keeps whatever value it already held.
            If DIPRow.Table.Columns.Contains("BRSID") = True Then
                DRGetTxn("BRSID") = DIPRow("BRSID")
            End If

            DRGetTxn("TxnChqNo") = DIPRow("TxnChqNo")
            DRGetTxn("TxnChqDt") = DIPRow("TxnChqDt")

            ' Cheque type and MICR number are copied together, but only the presence of
            ' CBOChequeType is checked. A source table with CBOChequeType but no TXTMICRNO throws
            ' here.
            If Not DIPRow.Table.Columns("CBOChequeType") Is Nothing Then
                DRGetTxn("CBOChequeType") = DIPRow("CBOChequeType")
                DRGetTxn("TXTMICRNO") = DIPRow("TXTMICRNO")
            End If

            DRGetTxn("TxnDraweeBnk") = DIPRow("TxnDraweeBnk")
            DRGetTxn("TxnDraweeBrn") = DIPRow("TxnDraweeBrn")

            ' The source column TxnInFavour maps to the target column TxnInFavourof.
            DRGetTxn("TxnInFavourof") = DIPRow("TxnInFavour")
            DRGetTxn("ValueDt") = DIPRow("ValueDt")
            DRGetTxn("AvailDt") = DIPRow("AvailDt")
            DRGetTxn("Narration") = DIPRow("Narration")
            DRGetTxn("HdrUnqID") = DIPRow("HdrUnqID")
            DRGetTxn("TmpVch") = DIPRow("TmpVch")
            DRGetTxn("IsIDH") = DIPRow("IsIDH")
            ' TxnType is taken from the source column GLType.
            DRGetTxn("TxnType") = DIPRow("GLType")

            ' Realisation fields are reset to empty strings on every row this method assigns.
            DRGetTxn("Realised") = ""
            DRGetTxn("RealisedDt") = ""

            DRGetTxn("InsGrpSlNo") = DIPRow("InsGrpSlNo")
            ' The group ID comes from the parameter, while the main-ledger serial reuses the row's
            ' own InsGrpSlNo.
            DRGetTxn("MnLdgrInsGrpID") = intInsGrpID
            DRGetTxn("MnLdgrInsGrpSlNo") = DIPRow("InsGrpSlNo")

            DRGetTxn("OLedgr") = OLedgr

            ' Only strMnLdgr = "CSH" decides this branch, and Dsindx has no effect on the result.
            ' For cash, branch, product, account and contra operation come from BrID, PrdID,
            ' AcctID and OprID.
            If strMnLdgr = "CSH" Or (strMnLdgr = "CSH" And Dsindx = 5) Then
                DRGetTxn("TxnBrID") = DIPRow("BrID")
                DRGetTxn("TxnPrdID") = DIPRow("PrdID")
                DRGetTxn("TxnACNo") = DIPRow("AcctID")
                DRGetTxn("ContraOprtnID") = DIPRow("OprID")
            Else
                DRGetTxn("TxnBrID") = DIPRow("TxnBranch")
                DRGetTxn("TxnPrdID") = DIPRow("TxnProduct")
                DRGetTxn("TxnACNo") = DIPRow("TxnACNo")
                ' For other ledgers, ContraOprtnID is OprID when the ledger differs from
                ' strActMnLdgr and AOprtnID when they match.
                If Not strMnLdgr = strActMnLdgr Then
                    DRGetTxn("ContraOprtnID") = DIPRow("OprID")
                Else
                    DRGetTxn("ContraOprtnID") = DIPRow("AOprtnID")
                End If
            End If

            ' NI and MI both collapse to "I"; for example, "MI" becomes "I". Any other status
            ' passes through as is.
            If DIPRow("GrdRecStatus") = "NI" Or DIPRow("GrdRecStatus") = "MI" Then
                DRGetTxn("GrdRecStatus") = "I"
            Else
                DRGetTxn("GrdRecStatus") = DIPRow("GrdRecStatus")
            End If

            DRGetTxn("TokenNo") = DIPRow("TokenNo")

            DRGetTxn = Nothing

        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Adds columns to the table passed in, so calling it twice on the same table throws a
    ''' DuplicateNameException. Amount and date columns are strings. TokenNo and the three group
    ''' serial columns are Int32, so a non-numeric source value fails when FnAssgnDs assigns it.
    ''' </summary>
    Private Function FnDetlDs(ByRef DTblDet As DataTable)
        Try
            Dim dcs As DataColumnCollection
            dcs = DTblDet.Columns
            dcs.Add("SetlmntID", Type.GetType("System.String"))
            dcs.Add("AutoCr", Type.GetType("System.String"))
            dcs.Add("TxnAmount", Type.GetType("System.String"))
            dcs.Add("ContraOprtnID", Type.GetType("System.String"))
            dcs.Add("TxnID", Type.GetType("System.String"))
            dcs.Add("FASTxnID", Type.GetType("System.String"))
            dcs.Add("GrdRecStatus", Type.GetType("System.String"))
            dcs.Add("TokenNo", Type.GetType("System.Int32"))
            dcs.Add("BRSID", Type.GetType("System.String"))
            dcs.Add("TxnBrID", Type.GetType("System.String"))
            dcs.Add("TxnPrdID", Type.GetType("System.String"))
            dcs.Add("TxnACNo", Type.GetType("System.String"))
            dcs.Add("TxnJVNo", Type.GetType("System.String"))
            dcs.Add("TxnChqNo", Type.GetType("System.String"))
            dcs.Add("TxnChqDt", Type.GetType("System.String"))
            dcs.Add("TXTMICRNO", Type.GetType("System.String"))
            dcs.Add("CBOChequeType", Type.GetType("System.String"))
            dcs.Add("TxnDraweeBnk", Type.GetType("System.String"))
            dcs.Add("TxnDraweeBrn", Type.GetType("System.String"))
            dcs.Add("TxnInFavourof", Type.GetType("System.String"))
            dcs.Add("ValueDt", Type.GetType("System.String"))
            dcs.Add("AvailDt", Type.GetType("System.String"))
            dcs.Add("Narration", Type.GetType("System.String"))
            dcs.Add("HdrUnqID", Type.GetType("System.String"))
            dcs.Add("TmpVch", Type.GetType("System.String"))
            dcs.Add("IsIDH", Type.GetType("System.String"))
            dcs.Add("TxnType", Type.GetType("System.String"))
            dcs.Add("Realised", Type.GetType("System.String"))
            dcs.Add("RealisedDt", Type.GetType("System.String"))
            dcs.Add("InsGrpSlNo", Type.GetType("System.Int32"))
            dcs.Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
            dcs.Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
            dcs.Add("OLedgr", Type.GetType("System.String"))
            dcs = Nothing
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Because DTblDet is ByRef, the caller's variable is replaced by a new table and any table it
    ''' held before is dropped. Compared with FnDetlDs, this set adds option type, name, ID and
    ''' settlement-name columns. It lacks AutoCr, FASTxnID, TokenNo, BRSID, TmpVch, Realised,
    ''' RealisedDt and OLedgr, and it types InsGrpSlNo as String. FnAssgnDs therefore cannot fill a
    ''' table built here.
    ''' </summary>
    Private Function FnInitDelDs(ByRef DTblDet As DataTable)
        Try
            DTblDet = New DataTable
            Dim dcs As DataColumnCollection

            dcs = DTblDet.Columns


            dcs.Add("OptnType", Type.GetType("System.String"))
            dcs.Add("OptnTypeID", Type.GetType("System.String"))
            dcs.Add("OptnName", Type.GetType("System.String"))
            dcs.Add("OptnID", Type.GetType("System.String"))
            dcs.Add("TxnType", Type.GetType("System.String"))
            dcs.Add("SetlmntID", Type.GetType("System.String"))
            dcs.Add("TxnAmount", Type.GetType("System.String"))
            dcs.Add("SetlmntOptnName", Type.GetType("System.String"))
            dcs.Add("ContraOprtnID", Type.GetType("System.String"))
            dcs.Add("TxnID", Type.GetType("System.String"))
            dcs.Add("GrdRecStatus", Type.GetType("System.String"))
            dcs.Add("TxnBrID", Type.GetType("System.String"))
            dcs.Add("TxnPrdID", Type.GetType("System.String"))
            dcs.Add("TxnACNo", Type.GetType("System.String"))
            dcs.Add("TxnJVNo", Type.GetType("System.String"))
            dcs.Add("TxnChqNo", Type.GetType("System.String"))
            dcs.Add("TxnChqDt", Type.GetType("System.String"))
            dcs.Add("TXTMICRNO", Type.GetType("System.String"))
            dcs.Add("CBOChequeType", Type.GetType("System.String"))
            dcs.Add("TxnDraweeBnk", Type.GetType("System.String"))
            dcs.Add("TxnDraweeBrn", Type.GetType("System.String"))
            dcs.Add("TxnInFavourof", Type.GetType("System.String"))
            dcs.Add("ValueDt", Type.GetType("System.String"))
            dcs.Add("AvailDt", Type.GetType("System.String"))
            dcs.Add("Narration", Type.GetType("System.String"))
            dcs.Add("HdrUnqID", Type.GetType("System.String"))
            dcs.Add("IsIDH", Type.GetType("System.String"))
            dcs.Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
            dcs.Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
            dcs.Add("InsGrpSlNo", Type.GetType("System.String"))

            dcs = Nothing
        Catch
            Throw
        End Try
    End Function

End Class
