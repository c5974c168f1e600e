' Turns XML-described business rows and GL head rows into flat result tables and returns them as
' XML strings. Each public method parses its XML inputs into the shared dsBsns and dsGLHD fields.
' It then rebuilds dsResult through one of the FnInit helpers, fills it by looping over the
' business rows that carry the requested HdrUnqID, and serializes it with objTdll.FnXMLInAttrFrmt.
' The ledger methods cross every matching business row with every GL head row, reading each amount
' from the business column whose name equals the head's GLHeadName, while the header method keeps
' one row per distinct HdrUnqID. The datasets and loop counters are instance fields, so each call
' overwrites what the previous one left and one instance should serve one call at a time.
Imports WELNONOFRW.FRW
Imports TTDataAccess
Imports WELNONOFRW.FRW.TTErrorHandler
Public Class clsBusnsOprtnComp
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    Dim objBnkSysConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objVchEntry As New FAS.clsDAL_VoucherEntry
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    ''' <summary>
    ''' Non-null dates go through Convert.ToString with this culture: a DateTime value is formatted
    ''' by it, while a value already held as a string passes through unchanged.
    ''' </summary>
    Dim cul As New System.Globalization.CultureInfo("hi-IN", True)
    Dim colParam As Collection
    ''' <summary>
    ''' Working sets shared by the methods below: each public method replaces them at its start, and
    ''' dsResult holds usable columns only after an FnInit helper has built them.
    ''' </summary>
    Dim dsBsns, dsGLHD, dsResult As DataSet
    Dim intBsns, intGLHD As Integer
    ''' <summary>
    ''' Loop counters kept as fields; FnInitHdrDS uses the intcnt field as its loop counter, while
    ''' FnGenHdrDetails declares its own local intcnt.
    ''' </summary>
    Dim inti, intj, intk, intcnt As Integer
    Dim dblTotal() As Double
    Dim strInsGrp As String
    Dim strHdrFldsList() As String
    ''' <summary>
    ''' Builds one row per pair of matching business row and GL head row. Example: 2 business rows
    ''' whose HdrUnqID equals strUnqID and 3 head rows give 6 rows, ordered by business row first
    ''' and head second; business rows with other IDs add nothing. Every row gets strJVNo as
    ''' TxnJVNo, and if either input has no rows the result keeps only its columns.
    ''' </summary>
    Public Function FnGenInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strUnqID As String) As String
        Try
            dsBsns = New DataSet
            dsGLHD = New DataSet
            ' Only Tables(0) of each parsed dataset is read, so the business data and the head
            ' data must each arrive as the first table of their XML.
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intBsns = dsBsns.Tables(0).Rows.Count
            intGLHD = dsGLHD.Tables(0).Rows.Count
            ' Must run before the loop: it replaces dsResult with an empty table whose columns
            ' carry exactly the names written below.
            Call FnInitResultDS()
            Dim newRow As DataRow
            If intBsns <> 0 And intGLHD <> 0 Then
                intcnt = 0
                For inti = 0 To intBsns - 1
                    If dsBsns.Tables(0).Rows(inti)("HdrUnqID") = strUnqID Then
                        For intj = 0 To intGLHD - 1
                            newRow = dsResult.Tables(0).NewRow()
                            dsResult.Tables(0).Rows.Add(newRow)
                            ' intcnt is the index of the row just added, because the table starts
                            ' empty and gains one row per inner pass.
                            With dsResult.Tables(0).Rows(intcnt)
                                .Item("OptnType") = dsGLHD.Tables(0).Rows(intj)("OptnType")
                                .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intj)("OptnTypeID")
                                .Item("OptnName") = dsGLHD.Tables(0).Rows(intj)("GLHeadName")
                                .Item("OptnID") = dsGLHD.Tables(0).Rows(intj)("GLHeadID")
                                .Item("SetlmntID") = dsBsns.Tables(0).Rows(inti)("Option")
                                .Item("ContraOprtnID") = dsBsns.Tables(0).Rows(inti)("AOprtnID")
                                .Item("TxnAmount") = dsBsns.Tables(0).Rows(inti)("TxnAmount")
                                .Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(inti)("HeadName")
                                ' The head's GLHeadName names a column of the business row, and
                                ' that column supplies the amount; a head name with no such column
                                ' makes Item throw ArgumentException.
                                .Item("Amount") = dsBsns.Tables(0).Rows(inti).Item(dsGLHD.Tables(0).Rows(intj)("GLHeadName"))
                                .Item("TxnBrID") = dsBsns.Tables(0).Rows(inti)("TxnBranch")
                                .Item("TxnPrdID") = dsBsns.Tables(0).Rows(inti)("TxnProduct")
                                .Item("TxnACNo") = dsBsns.Tables(0).Rows(inti)("TxnACNo")
                                .Item("TxnJVNo") = strJVNo
                                .Item("TxnChqNo") = dsBsns.Tables(0).Rows(inti)("TxnChqNo")
                                ' A DBNull date is copied through unchanged in the Else branch, so
                                ' the result keeps the null instead of an empty string.
                                If dsBsns.Tables(0).Rows(inti).IsNull("TxnChqDt") = False Then
                                    .Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(inti)("TxnChqDt"), cul)
                                Else
                                    .Item("TxnChqDt") = dsBsns.Tables(0).Rows(inti)("TxnChqDt")
                                End If
                                .Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(inti)("TxnDraweeBnk")
                                .Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(inti)("TxnDraweeBrn")
                                .Item("TxnInFavourof") = dsBsns.Tables(0).Rows(inti)("TxnInFavour")

                                If dsBsns.Tables(0).Rows(inti).IsNull("ValueDt") = False Then
                                    .Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(inti)("ValueDt"), cul)
                                Else
                                    .Item("ValueDt") = dsBsns.Tables(0).Rows(inti)("ValueDt")
                                End If
                                If dsBsns.Tables(0).Rows(inti).IsNull("AvailDt") = False Then
                                    .Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(inti)("AvailDt"), cul)
                                Else
                                    .Item("AvailDt") = dsBsns.Tables(0).Rows(inti)("AvailDt")
                                End If
                                .Item("Narration") = dsBsns.Tables(0).Rows(inti)("Narration")
                                .Item("HdrUnqID") = dsBsns.Tables(0).Rows(inti)("HdrUnqID")
                                .Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(inti)("InsGrpSlNo")
                                .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(inti)("GrdRecStatus")
                            End With
                            intcnt = intcnt + 1
                        Next
                    End If
                Next
            End If
            FnGenInsLdgrDet = objTdll.FnXMLInAttrFrmt(dsResult)
            Return FnGenInsLdgrDet
        Catch ex As Exception
            ' Throw rethrows the original exception with its stack, so the Catch adds no handling
            ' of its own.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds voucher lines in two passes: first one line per matching business row and GL head,
    ''' then one settlement line per matching business row carrying the net of that row's heads. The
    ''' settlement line posts on the side named by the business row's GLType, which balances the
    ''' voucher. Example: heads D 100 and C 40 give a net of 60; with GLType C the settlement
    ''' credits 60, so debits of 100 equal credits of 40 + 60.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String) As String
        Try
            ' Holds the net per business row, indexed by the row's position in dsBsns rather than
            ' by the number of matches; the declared bound gives slots 0 to 100.
            Dim dblBsnsAmt(100) As Double
            dsBsns = New DataSet
            dsGLHD = New DataSet
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intBsns = dsBsns.Tables(0).Rows.Count
            intGLHD = dsGLHD.Tables(0).Rows.Count
            ' Enlarges the array for more than 101 business rows so every inti fits; with 101 rows
            ' or fewer, the default range 0 to 100 already covers them.
            If intBsns > 101 Then ReDim dblBsnsAmt(intBsns - 1)
            ' Replaces dsResult with the TransactionDetails table before any line is added.
            Call FnInitDSForFAS()
            Dim newRow As DataRow
            If intBsns <> 0 And intGLHD <> 0 Then
                intcnt = 0
                For inti = 0 To intBsns - 1
                    If dsBsns.Tables(0).Rows(inti)("HdrUnqID") = strHdrUnqID Then
                        ' Resets this row's net before its heads add to it; the second pass reads
                        ' it back at the same inti.
                        dblBsnsAmt(inti) = 0
                        For intj = 0 To intGLHD - 1
                            newRow = dsResult.Tables(0).NewRow()
                            dsResult.Tables(0).Rows.Add(newRow)
                            With dsResult.Tables(0).Rows(intcnt)
                                .Item("VchType") = dsBsns.Tables(0).Rows(inti)("VchType")
                                .Item("VchNo") = dsBsns.Tables(0).Rows(inti)("TxnJVNo")
                                .Item("GLHeadId") = dsGLHD.Tables(0).Rows(intj)("GLHeadID")
                                .Item("AcctID") = dsBsns.Tables(0).Rows(inti)("AcctID")
                                .Item("AcctBrId") = dsBsns.Tables(0).Rows(inti)("TxnBranch")
                                If dsBsns.Tables(0).Rows(inti).IsNull("ValueDt") = False Then
                                    .Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(inti)("ValueDt"), cul)
                                Else
                                    .Item("ValDt") = dsBsns.Tables(0).Rows(inti)("ValueDt")
                                End If
                                If dsBsns.Tables(0).Rows(inti).IsNull("AvailDt") = False Then
                                    .Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(inti)("AvailDt"), cul)
                                Else
                                    .Item("AvalDt") = dsBsns.Tables(0).Rows(inti)("AvailDt")
                                End If
                                ' TxnType records the head's own D/C code, so each line states its
                                ' side next to its amount.
                                .Item("TxnType") = dsGLHD.Tables(0).Rows(intj)("GLHeadIDCD")
                                ' A head code other than "D" or "C" gets 0 on both sides. Its
                                ' amount is left out of the settlement total below.
                                If dsGLHD.Tables(0).Rows(intj)("GLHeadIDCD") = "D" Then
                                    .Item("DrAmt") = dsBsns.Tables(0).Rows(inti).Item(dsGLHD.Tables(0).Rows(intj)("GLHeadName"))
                                Else
                                    .Item("DrAmt") = 0
                                End If
                                If dsGLHD.Tables(0).Rows(intj)("GLHeadIDCD") = "C" Then
                                    .Item("CrAmt") = dsBsns.Tables(0).Rows(inti).Item(dsGLHD.Tables(0).Rows(intj)("GLHeadName"))
                                Else
                                    .Item("CrAmt") = 0
                                End If
                                ' CyId and InitFrom are written as empty strings on every line,
                                ' head and settlement alike.
                                .Item("CyId") = ""
                                .Item("Narration") = dsBsns.Tables(0).Rows(inti)("Narration")
                                .Item("InitFrom") = ""
                                ' The settlement total is the net of the heads: D amounts add and
                                ' C amounts subtract, so heads D 100 and C 40 give a net of 60. CDbl
                                ' fails on DBNull or on text that is not a number.
                                If dsGLHD.Tables(0).Rows(intj)("GLHeadIDCD") = "D" Then
                                    dblBsnsAmt(inti) = dblBsnsAmt(inti) + CDbl(dsBsns.Tables(0).Rows(inti).Item(dsGLHD.Tables(0).Rows(intj)("GLHeadName")))
                                ElseIf dsGLHD.Tables(0).Rows(intj)("GLHeadIDCD") = "C" Then
                                    dblBsnsAmt(inti) = dblBsnsAmt(inti) - CDbl(dsBsns.Tables(0).Rows(inti).Item(dsGLHD.Tables(0).Rows(intj)("GLHeadName")))
                                End If
                            End With
                            intcnt = intcnt + 1
                        Next
                    End If
                Next
            End If
            '***********************************GLHeadName Amount Finished*************************************
            '***********************************Settlement Amount*************************************
            If intBsns <> 0 And intGLHD <> 0 Then
                ' The second pass repeats the HdrUnqID filter, so exactly the rows that got head
                ' lines also get one settlement line each. These lines are appended after all head
                ' lines because intcnt carries on from the first pass.
                For inti = 0 To intBsns - 1
                    If dsBsns.Tables(0).Rows(inti)("HdrUnqID") = strHdrUnqID Then
                        newRow = dsResult.Tables(0).NewRow()
                        dsResult.Tables(0).Rows.Add(newRow)
                        With dsResult.Tables(0).Rows(intcnt)
                            .Item("VchType") = dsBsns.Tables(0).Rows(inti)("VchType")
                            .Item("VchNo") = dsBsns.Tables(0).Rows(inti)("TxnJVNo")
                            ' The settlement posts to the business row's Option value as GL head
                            ' and TxnACNo as account, where head lines used GLHeadID and AcctID.
                            .Item("GLHeadId") = dsBsns.Tables(0).Rows(inti)("Option")
                            .Item("AcctID") = dsBsns.Tables(0).Rows(inti)("TxnACNo")
                            .Item("AcctBrId") = dsBsns.Tables(0).Rows(inti)("TxnBranch")
                            If dsBsns.Tables(0).Rows(inti).IsNull("ValueDt") = False Then
                                .Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(inti)("ValueDt"), cul)
                            Else
                                .Item("ValDt") = dsBsns.Tables(0).Rows(inti)("ValueDt")
                            End If
                            If dsBsns.Tables(0).Rows(inti).IsNull("AvailDt") = False Then
                                .Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(inti)("AvailDt"), cul)
                            Else
                                .Item("AvalDt") = dsBsns.Tables(0).Rows(inti)("AvailDt")
                            End If
                            .Item("TxnType") = dsBsns.Tables(0).Rows(inti)("GLType")
                            ' With GLType D and the same net of 60, DrAmt becomes -60, so debits
                            ' of 100 - 60 equal credits of 40. A GLType other than C or D leaves
                            ' both sides 0.
                            If dsBsns.Tables(0).Rows(inti)("GLType") = "C" Then
                                .Item("CrAmt") = dblBsnsAmt(inti)
                            Else
                                .Item("CrAmt") = 0
                            End If
                            If dsBsns.Tables(0).Rows(inti)("GLType") = "D" Then
                                ' The net is debits minus credits, so the debit side takes its negation.
                                .Item("DrAmt") = -dblBsnsAmt(inti)
                            Else
                                .Item("DrAmt") = 0
                            End If

                            .Item("CyId") = ""
                            .Item("Narration") = dsBsns.Tables(0).Rows(inti)("Narration")
                            .Item("InitFrom") = ""
                        End With
                        intcnt = intcnt + 1
                    End If

                Next
            End If

            FnGenFASInsLdgrDet = objTdll.FnXMLInAttrFrmt(dsResult)
            Return FnGenFASInsLdgrDet
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Produces one header row per distinct HdrUnqID, taken from the first business row with that
    ''' ID; later rows with the same ID are skipped. Example: rows with IDs A, B, A give two header
    ''' rows, A from the first row and B from the second. Columns are the fixed header set plus the
    ''' comma-separated names in strHdrFlds, whose values are copied from business columns of the
    ''' same names.
    ''' </summary>
    Public Function FnGenHdrDetails(ByVal strUniqueID As String, ByVal strBsnsXML As String, ByVal strHdrFlds As String, ByVal strOprBrID As String, ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String) As String

        Try
            Dim newRow As DataRow
            Dim intcnt As Integer
            dsBsns = New DataSet
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            intBsns = dsBsns.Tables(0).Rows.Count
            ' Must precede the loop: it builds dsResult with the fixed columns and one column per
            ' name in strHdrFlds.
            Call FnInitHdrDS(strHdrFlds)
            ' Split keeps surrounding spaces, so "A, B" yields the name " B"; each name must match
            ' a business column exactly, or Item throws.
            strHdrFldsList = strHdrFlds.Split(",")

            intcnt = 0
            If intBsns > 0 Then

                For inti = 0 To intBsns - 1
                    Dim blnIsExist As Boolean = False
                    ' Scans the header rows built so far in a linear pass, so the total cost grows
                    ' with the square of the row count.
                    If dsResult.Tables(0).Rows.Count > 0 Then
                        For intj = 0 To dsResult.Tables(0).Rows.Count - 1
                            If dsBsns.Tables(0).Rows(inti)("HdrUnqID") = dsResult.Tables(0).Rows(intj)("HdrUnqID") Then
                                blnIsExist = True
                                Exit For
                            End If
                        Next
                    End If
                    If blnIsExist = False Then
                        newRow = dsResult.Tables(0).NewRow()
                        dsResult.Tables(0).Rows.Add(newRow)
                        ' intcnt counts only added rows, so it indexes the row added just above
                        ' even after duplicates were skipped.
                        With dsResult.Tables(0).Rows(intcnt)
                            For intj = 0 To strHdrFldsList.Length - 1
                                .Item(strHdrFldsList(intj)) = dsBsns.Tables(0).Rows(inti)(strHdrFldsList(intj))
                            Next
                            .Item("TxnID") = ""
                            .Item("InsGrpID") = ""
                            .Item("JVNo") = dsBsns.Tables(0).Rows(inti)("TxnJVNo")
                            .Item("VchType") = dsBsns.Tables(0).Rows(inti)("VchType")
                            ' BusnsDt, CrtdDt and CrtdBy come from the caller and are identical on
                            ' every header row.
                            .Item("BusnsDt") = strBusnDt
                            .Item("CrtdDt") = strLogDt
                            .Item("CrtdBy") = strUserID
                            .Item("PKID") = dsBsns.Tables(0).Rows(inti)("PKID")
                            .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(inti)("GrdRecStatus")
                            .Item("HdrUnqID") = dsBsns.Tables(0).Rows(inti)("HdrUnqID")
                        End With
                        intcnt = intcnt + 1
                    End If
                Next
            End If

            FnGenHdrDetails = objTdll.FnXMLInAttrFrmt(dsResult)
            Return FnGenHdrDetails
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces dsResult with a single table named "Table" whose string columns match the names
    ''' FnGenInsLdgrDet writes; writing any other name would throw.
    ''' </summary>
    Private Function FnInitResultDS()
        Try
            dsResult = New DataSet
            dsResult.Tables.Add("Table")
            With dsResult.Tables(0).Columns
                .Add("OptnType", Type.GetType("System.String"))
                .Add("OptnTypeID", Type.GetType("System.String"))
                .Add("OptnName", Type.GetType("System.String"))
                .Add("OptnID", Type.GetType("System.String"))
                .Add("SetlmntID", Type.GetType("System.String"))
                .Add("ContraOprtnID", Type.GetType("System.String"))
                .Add("TxnAmount", Type.GetType("System.String"))
                .Add("SetlmntOptnName", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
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
                .Add("GrdRecStatus", Type.GetType("System.String"))
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces dsResult with the voucher-line table; DrAmt and CrAmt are string columns too, so
    ''' the Double values written to them are stored as text.
    ''' </summary>
    Private Function FnInitDSForFAS()
        Try
            dsResult = New DataSet
            dsResult.Tables.Add("TransactionDetails")
            With dsResult.Tables(0).Columns
                .Add("VchType", Type.GetType("System.String"))
                .Add("VchNo", Type.GetType("System.String"))
                .Add("GLHeadId", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("AcctBrId", Type.GetType("System.String"))
                .Add("ValDt", Type.GetType("System.String"))
                .Add("AvalDt", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
                .Add("DrAmt", Type.GetType("System.String"))
                .Add("CrAmt", Type.GetType("System.String"))
                .Add("CyId", Type.GetType("System.String"))
                .Add("Narration", Type.GetType("System.String"))
                .Add("InitFrom", Type.GetType("System.String"))
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the header table with its fixed columns first, then one string column per
    ''' comma-separated name. A name that repeats a fixed column or another entry makes Columns.Add
    ''' throw DuplicateNameException.
    ''' </summary>
    Private Function FnInitHdrDS(ByVal strHdrFlds As String)
        Try
            dsResult = New DataSet
            dsResult.Tables.Add("Table")
            With dsResult.Tables(0).Columns
                strHdrFldsList = strHdrFlds.Split(",")
                .Add("HdrUnqID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("InsGrpID", Type.GetType("System.String"))
                .Add("JVNo", Type.GetType("System.String"))
                .Add("VchType", Type.GetType("System.String"))
                .Add("BusnsDt", Type.GetType("System.String"))
                .Add("CrtdDt", Type.GetType("System.String"))
                .Add("CrtdBy", Type.GetType("System.String"))
                .Add("PKID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                ' Uses the shared intcnt field as the loop counter.
                For intcnt = 0 To strHdrFldsList.Length - 1
                    .Add(strHdrFldsList(intcnt), Type.GetType("System.String"))
                Next
            End With
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Returns the next value of the sequence keyed by strUniqueID, strPurpose and strBrID via
    ''' objseq. If the current-value XML parses to a table with no rows, it first calls
    ''' InitializeSeqProperties and reads a next value only when that call returns a positive
    ''' number. When no path reaches a Value, the function ends without assigning a result and
    ''' returns Nothing.
    ''' </summary>
    Private Function FnGenInsGrpID(ByVal strUniqueID As String, ByVal strPurpose As String, ByVal strBrID As String) As String
        Try
            Dim ds, dsNVal As New DataSet
            Dim strCVal, strNVal As String
            Dim inti As Integer
            With objseq
                strCVal = .GetCurrentValue(strUniqueID, strPurpose, strBrID)
                ds = objTdll.FnXMLToDS(strCVal, "")
                ' A current value with at least one row means the sequence already exists, so only
                ' the next value is fetched; XML that yields no table at all leads to no fetch.
                If ds.Tables.Count > 0 Then
                    If ds.Tables(0).Rows.Count > 0 Then
                        dsNVal = objTdll.FnXMLToDS(.GetNextValue(strUniqueID, strPurpose, strBrID), "")
                        If dsNVal.Tables.Count > 0 Then
                            If dsNVal.Tables(0).Rows.Count > 0 Then
                                ' The first row's Value column holds the generated ID.
                                strNVal = dsNVal.Tables(0).Rows(0).Item("Value")
                                FnGenInsGrpID = strNVal
                                Exit Function
                            End If
                        End If
                    Else
                        inti = .InitializeSeqProperties(strUniqueID, strPurpose, 1, 1, "100000", "", "", "", strBrID, 0, 0, 0)
                        If inti > 0 Then
                            dsNVal = objTdll.FnXMLToDS(.GetNextValue(strUniqueID, strPurpose, strBrID), "")
                            If dsNVal.Tables.Count > 0 Then
                                If dsNVal.Tables(0).Rows.Count > 0 Then
                                    strNVal = dsNVal.Tables(0).Rows(0).Item("Value")
                                    FnGenInsGrpID = strNVal
                                    Exit Function
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
End Class
