' Turns business and deletion XML into header DataSets for ledger posting, and builds or fills the
' detail tables that go with them. FnGenHdrDetails and FnGenDelHdrDetails both start with
' FnInitHdrDS, which replaces dsResult. They then add one header row per distinct HdrUnqID and
' leave the first row's JVNo, AutoCr and IsIDH in the class fields strJVNo, strAutoCr and
' IsExists. FnRtnIndxOnPrd writes the ledger code to the shared strLedgr field, which
' FnGenDelHdrDetails later reads to pick intMnLdgr. FnMnLdgrXml stamps the first header row's
' branch, product, account and operation onto detail rows, while FnDescrRow and FnAssgnDelDs build
' detail tables row by row, with results passed back through ByRef arguments and class fields.
Partial Public Class clsInstLdgrPosting

    ''' <summary>
    ''' Looks up the product category for strUnqID and strPrdID, stores the ledger code from the
    ''' third element in strLedgr, and maps it to a ledger index in intLdgrIdx; for example "LON"
    ''' sets 4, and both "INT" and "SUN" set 10.
    ''' </summary>
    Private Function FnRtnIndxOnPrd(ByRef intLdgrIdx As Integer, ByVal strUnqID As String, ByVal strPrdID As String)
        Try
            Dim strRes(2) As String
            strRes = FnSAM_sGetPrdCatgy(strUnqID, strPrdID)
            ' Only a first element of "-1" is acted on; any other value leaves strLedgr and
            ' intLdgrIdx untouched, and a code not listed below still sets strLedgr but leaves
            ' intLdgrIdx as the caller passed it.
            If strRes(0) = "-1" Then
                strLedgr = strRes(2)
                Select Case strLedgr
                    Case "BRS"
                        intLdgrIdx = 2
                    Case "DEP"
                        intLdgrIdx = 3
                    Case "LON"
                        intLdgrIdx = 4
                    Case "FAM"
                        intLdgrIdx = 7
                    Case "INS"
                        intLdgrIdx = 8
                    Case "CUS"
                        intLdgrIdx = 9
                    Case "INT", "SUN"
                        intLdgrIdx = 10
                End Select
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds dsResult as a header table with one row per distinct HdrUnqID in the first table of
    ''' strBsnsXML, copying the fields named in strHdrFlds plus fixed audit and transaction columns.
    ''' </summary>
    Private Function FnGenHdrDetails(ByRef dsResult As DataSet, ByVal strBsnsXML As String, ByVal strHdrFlds As String, ByVal strOprBrID As String, ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strMnLdgr As String)
        Try
            Dim dsBsnsXML As New DataSet, drHd As DataRow
            Dim IsFound As Boolean
            Dim i, j, k As Integer
            Dim strTmpFlds(), strTmpSngl() As String
            ' Reset first so that empty input leaves strAutoCr as an empty string instead of a
            ' value from an earlier call.
            strAutoCr = ""
            dsBsnsXML = objTdll.FnXMLToDS(strBsnsXML, "")
            ' FnInitHdrDS creates a fresh DataSet, so whatever dsResult held on entry is
            ' discarded.
            FnInitHdrDS(dsResult, strHdrFlds)
            strTmpFlds = strHdrFlds.Split(",")
            j = 0
            If dsBsnsXML.Tables(0).Rows.Count > 0 Then
                For i = 0 To dsBsnsXML.Tables(0).Rows.Count - 1
                    IsFound = False
                    ' Linear search of the header rows built so far: with HdrUnqID values 1, 1, 2
                    ' the second XML row matches the first and is skipped, giving two header rows,
                    ' even if the duplicate's other fields differ.
                    If dsResult.Tables(0).Rows.Count > 0 Then
                        For k = 0 To dsResult.Tables(0).Rows.Count - 1
                            If dsBsnsXML.Tables(0).Rows(i)("HdrUnqID") = dsResult.Tables(0).Rows(k)("HdrUnqID") Then
                                IsFound = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not IsFound Then
                        drHd = dsResult.Tables(0).NewRow
                        dsResult.Tables(0).Rows.Add(drHd)
                        ' j starts at 0 and grows once per added row on a freshly built table, so
                        ' it is the index of the row just added.
                        With dsResult.Tables(0).Rows(j)
                            For k = 0 To strTmpFlds.Length - 1
                                strTmpSngl = strTmpFlds(k).Split(":")
                                ' Each entry of strHdrFlds is split on ":" and only the part
                                ' before the colon is used as a column name; BusnDt, CyID and
                                ' InsGrpID are skipped, as in FnInitHdrDS, and InsGrpID and CyFk
                                ' (from CyID) are set below instead.
                                If strTmpSngl(0) <> "BusnDt" And strTmpSngl(0) <> "CyID" And strTmpSngl(0) <> "InsGrpID" Then
                                    .Item(strTmpSngl(0)) = dsBsnsXML.Tables(0).Rows(i).Item(strTmpSngl(0))
                                End If
                            Next

                            ' A row whose GrdRecStatus is "NI" gets empty TxnID and FASTxnID
                            ' unless its IsIDH is "Y"; strTxnID is set to match, so it reflects
                            ' the last header row added.
                            If dsBsnsXML.Tables(0).Rows(i)("GrdRecStatus") = "NI" And dsBsnsXML.Tables(0).Rows(i)("IsIDH") <> "Y" Then
                                .Item("TxnID") = ""
                                .Item("FASTxnID") = ""
                                strTxnID = ""
                            Else
                                .Item("TxnID") = dsBsnsXML.Tables(0).Rows(i)("TxnID")
                                .Item("FASTxnID") = dsBsnsXML.Tables(0).Rows(i)("FASTxnID")
                                strTxnID = dsBsnsXML.Tables(0).Rows(i)("TxnID")
                            End If
                            ' For CSH and VAULT the CshrID column has to come from strHdrFlds,
                            ' because FnInitHdrDS does not add it among its fixed columns.
                            If strMnLdgr = "CSH" Or strMnLdgr = "VAULT" Then
                                .Item("CshrID") = dsBsnsXML.Tables(0).Rows(i)("CshrID")
                            End If
                            .Item("InsGrpID") = 0
                            .Item("JVNo") = dsBsnsXML.Tables(0).Rows(i)("TxnJVNo")
                            .Item("VchType") = dsBsnsXML.Tables(0).Rows(i)("VchType")
                            .Item("BusnsDt") = strBusnDt
                            .Item("CrtdDt") = strLogDt
                            .Item("CrtdBy") = strUserID
                            .Item("PKID") = dsBsnsXML.Tables(0).Rows(i)("PKID")
                            ' IsIDH is taken from the XML only when it is "Y"; otherwise the class
                            ' field strIDHFetch is stored.
                            If dsBsnsXML.Tables(0).Rows(i)("IsIDH") = "Y" Then
                                .Item("IsIDH") = dsBsnsXML.Tables(0).Rows(i)("IsIDH")
                            Else
                                .Item("IsIDH") = strIDHFetch
                            End If
                            .Item("TxnSrc") = strTxnSrc
                            .Item("AutoCr") = dsBsnsXML.Tables(0).Rows(i)("AutoCr")
                            .Item("GrdRecStatus") = dsBsnsXML.Tables(0).Rows(i)("GrdRecStatus")
                            .Item("CyFk") = dsBsnsXML.Tables(0).Rows(i)("CyID")
                            .Item("HdrUnqID") = dsBsnsXML.Tables(0).Rows(i)("HdrUnqID")
                        End With
                        j = j + 1
                    End If
                Next i

                ' Only the first header row feeds strJVNo, strAutoCr and IsExists, so with several
                ' headers the later rows' values are not reflected there.
                If dsResult.Tables(0).Rows.Count > 0 Then
                    If dsResult.Tables(0).Rows.Count > 0 Then
                        strJVNo = dsResult.Tables(0).Rows(0).Item("JVNo")
                        strAutoCr = dsResult.Tables(0).Rows(0).Item("AutoCr")
                        IsExists = dsResult.Tables(0).Rows(0).Item("IsIDH")
                    End If
                End If
                ' TmpVch is optional; IsChlnPrnt is set from the first XML row only when the
                ' column exists and that value is not null, otherwise it keeps its earlier value.
                If dsBsnsXML.Tables(0).Columns.Contains("TmpVch") Then
                    If Not dsBsnsXML.Tables(0).Rows(0).IsNull("TmpVch") Then
                        IsChlnPrnt = dsBsnsXML.Tables(0).Rows(0).Item("TmpVch")
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deletion counterpart of FnGenHdrDetails: builds dsResult from strDelXML with the same dedupe
    ''' on HdrUnqID, adds OprBrID, MnLdgrInsGrpID, MnLdgrInsGrpSlNo and Ldgr columns, and returns
    ''' strMnLdgr through strLdgr. Business date, log date, user, branch, operation and InsGrpID
    ''' come from class fields here rather than from parameters.
    ''' </summary>
    Private Function FnGenDelHdrDetails(ByVal strUnqID As String, ByRef dsResult As DataSet, ByRef strLdgr As String, ByVal strDelXML As String, ByVal strHdrFlds As String, ByVal strMnLdgr As String)
        Try
            Dim dsDelXML As New DataSet
            Dim i, j, k As Integer, IsFound As Boolean, drHd As DataRow
            Dim strTmpFlds(), strTmpSngl(), strRes(2) As String
            strLdgr = strMnLdgr
            ' The switch reads the class field strLedgr, as left by FnRtnIndxOnPrd, not strMnLdgr;
            ' CSH and VAULT give 1, and a code not listed leaves intMnLdgr unchanged.
            Select Case strLedgr
                Case "CSH", "VAULT"
                    intMnLdgr = 1
                Case "BRS"
                    intMnLdgr = 2
                Case "DEP"
                    intMnLdgr = 3
                Case "LON"
                    intMnLdgr = 4
                Case "FAM"
                    intMnLdgr = 7
                Case "INS"
                    intMnLdgr = 8
                Case "CUS"
                    intMnLdgr = 9
                Case "INT", "SUN"
                    intMnLdgr = 10
            End Select
            dsDelXML = objTdll.FnXMLToDS(strDelXML, "")
            FnInitHdrDS(dsResult, strHdrFlds)
            ' These four columns exist only in the deletion header, added after FnInitHdrDS has
            ' built the common set.
            With dsResult.Tables(0).Columns
                .Add("OprBrID", System.Type.GetType("System.String"))
                .Add("MnLdgrInsGrpID", System.Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.Int32"))
                .Add("Ldgr", System.Type.GetType("System.String"))
            End With
            strTmpFlds = strHdrFlds.Split(",")
            j = 0
            If dsDelXML.Tables(0).Rows.Count > 0 Then
                For i = 0 To dsDelXML.Tables(0).Rows.Count - 1
                    IsFound = False
                    If dsResult.Tables(0).Rows.Count > 0 Then
                        For k = 0 To dsResult.Tables(0).Rows.Count - 1
                            If dsDelXML.Tables(0).Rows(i)("HdrUnqID") = dsResult.Tables(0).Rows(k)("HdrUnqID") Then
                                IsFound = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not IsFound Then
                        drHd = dsResult.Tables(0).NewRow
                        dsResult.Tables(0).Rows.Add(drHd)
                        With dsResult.Tables(0).Rows(j)
                            For k = 0 To strTmpFlds.Length - 1
                                strTmpSngl = strTmpFlds(k).Split(":")
                                If strTmpSngl(0) <> "BusnDt" And strTmpSngl(0) <> "CyID" And strTmpSngl(0) <> "InsGrpID" Then
                                    .Item(strTmpSngl(0)) = dsDelXML.Tables(0).Rows(i).Item(strTmpSngl(0))
                                End If
                            Next
                            If strMnLdgr = "CSH" Or strMnLdgr = "VAULT" Then
                                .Item("CshrID") = dsDelXML.Tables(0).Rows(i)("CshrID")
                            End If
                            ' Unlike FnGenHdrDetails, TxnID and FASTxnID are copied as given
                            ' whatever GrdRecStatus is, and IsIDH is taken straight from the XML.
                            .Item("TxnID") = dsDelXML.Tables(0).Rows(i)("TxnID")
                            .Item("FASTxnID") = dsDelXML.Tables(0).Rows(i)("FASTxnID")
                            .Item("InsGrpID") = intInsGrpID
                            .Item("JVNo") = dsDelXML.Tables(0).Rows(i)("TxnJVNo")
                            .Item("VchType") = dsDelXML.Tables(0).Rows(i)("VchType")
                            .Item("BusnsDt") = strBusnDt
                            .Item("CrtdDt") = strLogDt
                            .Item("CrtdBy") = strUserID
                            .Item("PKID") = dsDelXML.Tables(0).Rows(i)("PKID")
                            .Item("IsIDH") = dsDelXML.Tables(0).Rows(i)("IsIDH")
                            .Item("TxnSrc") = strTxnSrc
                            .Item("AutoCr") = dsDelXML.Tables(0).Rows(i)("AutoCr")
                            .Item("GrdRecStatus") = dsDelXML.Tables(0).Rows(i)("GrdRecStatus")
                            .Item("HdrUnqID") = dsDelXML.Tables(0).Rows(i)("HdrUnqID")
                            .Item("OprBrID") = strOprBrID
                            .Item("CyFk") = dsDelXML.Tables(0).Rows(i)("CyID")
                            .Item("OprID") = strOprID
                            ' Main-ledger instrument group fields start at 0 on every deletion
                            ' header row.
                            .Item("MnLdgrInsGrpID") = 0
                            .Item("MnLdgrInsGrpSlNo") = 0
                            .Item("Ldgr") = strLdgr
                        End With
                        j = j + 1
                    End If
                Next i

                ' As in FnGenHdrDetails, the first header row sets strJVNo, strAutoCr and
                ' IsExists; strAutoCr is not reset in this method, so empty input keeps its
                ' earlier value.
                If dsResult.Tables(0).Rows.Count > 0 Then
                    If dsResult.Tables(0).Rows.Count > 0 Then
                        strJVNo = dsResult.Tables(0).Rows(0).Item("JVNo")
                        strAutoCr = dsResult.Tables(0).Rows(0).Item("AutoCr")
                        IsExists = dsResult.Tables(0).Rows(0).Item("IsIDH")
                    End If
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Copies BrID, PrdID, AcctID and OprID from the first header row into every detail row in
    ''' place; DsHdr needs at least one row, or Rows(0) throws.
    ''' </summary>
    Private Function FnMnLdgrXml(ByRef DsHdr As DataSet, ByRef DsDet As DataSet)
        Try
            Dim i As Integer
            Dim drHd As DataRow
            drHd = DsHdr.Tables(0).Rows(0)
            For i = 0 To DsDet.Tables(0).Rows.Count - 1
                ' The detail table's naming decides the targets: with a TxnBranch column the
                ' values go to TxnBranch, TxnProduct, TxnACNo and AOprtnID, otherwise to TxnBrID,
                ' TxnPrdID, TxnACNo and ContraOprtnID.
                If DsDet.Tables(0).Columns.Contains("TxnBranch") Then
                    DsDet.Tables(0).Rows(i).Item("TxnBranch") = drHd("BrID")
                    DsDet.Tables(0).Rows(i).Item("TxnProduct") = drHd("PrdID")
                    DsDet.Tables(0).Rows(i).Item("TxnACNo") = drHd("AcctID")
                    DsDet.Tables(0).Rows(i).Item("AOprtnID") = drHd("OprID")
                Else
                    DsDet.Tables(0).Rows(i).Item("TxnBrID") = drHd("BrID")
                    DsDet.Tables(0).Rows(i).Item("TxnPrdID") = drHd("PrdID")
                    DsDet.Tables(0).Rows(i).Item("TxnACNo") = drHd("AcctID")
                    DsDet.Tables(0).Rows(i).Item("ContraOprtnID") = drHd("OprID")
                End If
            Next
            drHd = Nothing
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces dsResult with a new DataSet holding one table named "Table" with the fixed header
    ''' columns, then adds a String column for each name in strHdrFlds; for example
    ''' "AcctID:x,BusnDt:y" adds only AcctID.
    ''' </summary>
    Private Function FnInitHdrDS(ByRef dsResult As DataSet, ByVal strHdrFlds As String)
        Try
            Dim i As Integer, strTmpFlds(), strTmpSngl() As String
            Dim dcCol As DataColumnCollection

            dsResult = New DataSet
            dsResult.Tables.Add("Table")
            dcCol = dsResult.Tables(0).Columns
            strTmpFlds = strHdrFlds.Split(",")
            With dcCol
                .Add("HdrUnqID", System.Type.GetType("System.String"))
                .Add("TxnID", System.Type.GetType("System.String"))
                .Add("FASTxnID", System.Type.GetType("System.String"))
                .Add("InsGrpID", System.Type.GetType("System.Int32"))
                .Add("JVNo", System.Type.GetType("System.String"))
                .Add("VchType", System.Type.GetType("System.String"))
                .Add("BusnsDt", System.Type.GetType("System.String"))
                .Add("CrtdDt", System.Type.GetType("System.String"))
                .Add("CrtdBy", System.Type.GetType("System.String"))
                .Add("PKID", System.Type.GetType("System.String"))
                .Add("IsIDH", System.Type.GetType("System.String"))
                .Add("TxnSrc", System.Type.GetType("System.String"))
                .Add("AutoCr", System.Type.GetType("System.String"))
                .Add("GrdRecStatus", System.Type.GetType("System.String"))
                .Add("CyFk", System.Type.GetType("System.String"))
                For i = 0 To strTmpFlds.Length - 1
                    strTmpSngl = strTmpFlds(i).Split(":")
                    ' These three names are left out because the fixed columns already hold their
                    ' values as BusnsDt, CyFk and InsGrpID.
                    If strTmpSngl(0) <> "BusnDt" And strTmpSngl(0) <> "CyID" And strTmpSngl(0) <> "InsGrpID" Then
                        .Add(strTmpSngl(0), System.Type.GetType("System.String"))
                    End If
                Next
            End With
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Adds one detail row for ledger slot indx: the first call for a slot creates an ITEMDET table
    ''' through FnDetlDs and stores it in DSetLdgr(indx), and later calls append to that table. The
    ''' row's values come from FnAssgnDs, with strFASTxnID taken from the class field.
    ''' </summary>
    Private Function FnDescrRow(ByRef DSetLdgr() As DataSet, ByVal indx As Integer, ByVal DIPRow As DataRow, ByVal strTxnID As String, ByVal intInsGrpID As Integer, ByVal strMnLdgr As String)
        Try
            Dim DRw As DataRow
            Dim DSet As New DataSet
            ' DTblDet is replaced on every call, but it only ends up in DSetLdgr when the slot was
            ' still empty.
            DTblDet = New DataTable
            If DSetLdgr(indx) Is Nothing Then
                FnDetlDs(DTblDet)
                DRw = DTblDet.NewRow()
                DTblDet.Rows.Add(DRw)
                FnAssgnDs(DTblDet, 0, indx, strTxnID, DIPRow, intInsGrpID, strFASTxnID, strMnLdgr)
                DTblDet.TableName = "ITEMDET"
                DSet.Tables.Add(DTblDet)
                DSetLdgr(indx) = DSet
            Else
                If DSetLdgr(indx).Tables.Count > 0 Then
                    DRw = DSetLdgr(indx).Tables(0).NewRow()
                    DSetLdgr(indx).Tables(0).Rows.Add(DRw)
                    ' The new row is the last one, so its index is Rows.Count - 1; a slot whose
                    ' DataSet has no tables gets no row.
                    FnAssgnDs(DSetLdgr(indx).Tables(0), DSetLdgr(indx).Tables(0).Rows.Count - 1, indx, strTxnID, DIPRow, intInsGrpID, strFASTxnID, strMnLdgr)
                End If
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DTblDet through FnInitDelDs and adds one detail row for each deletion row whose
    ''' HdrUnqID equals the given value; rows for other headers are ignored, so no match leaves the
    ''' table empty.
    ''' </summary>
    Private Function FnAssgnDelDs(ByRef DTblDet As DataTable, ByVal DsDel As DataSet, ByVal HdrUnqID As Integer)
        Try
            Dim DRw As DataRow, i As Integer
            FnInitDelDs(DTblDet)
            For i = 0 To DsDel.Tables(0).Rows.Count - 1
                If DsDel.Tables(0).Rows(i).Item("HdrUnqID") = HdrUnqID Then
                    DRw = DTblDet.NewRow()
                    DTblDet.Rows.Add(DRw)
                    With DTblDet.Rows(DTblDet.Rows.Count - 1)
                        ' Option fields are blank for deletion rows; the settlement ID and name
                        ' come from GLHead and HeadName.
                        .Item("OptnType") = ""
                        .Item("OptnTypeID") = ""
                        .Item("OptnName") = ""
                        .Item("OptnID") = ""
                        .Item("SetlmntID") = DsDel.Tables(0).Rows(i).Item("GLHead")
                        .Item("TxnAmount") = DsDel.Tables(0).Rows(i).Item("TxnAmount")
                        .Item("SetlmntOptnName") = DsDel.Tables(0).Rows(i).Item("HeadName")
                        ' AOprtnID, TxnBranch and TxnProduct, the names FnMnLdgrXml fills when a
                        ' TxnBranch column exists, are mapped onto ContraOprtnID, TxnBrID and
                        ' TxnPrdID.
                        .Item("ContraOprtnID") = DsDel.Tables(0).Rows(i).Item("AOprtnID")
                        .Item("TxnID") = DsDel.Tables(0).Rows(i).Item("TxnID")
                        .Item("GrdRecStatus") = DsDel.Tables(0).Rows(i).Item("GrdRecStatus")
                        .Item("TxnBrID") = DsDel.Tables(0).Rows(i).Item("TxnBranch")
                        .Item("TxnPrdID") = DsDel.Tables(0).Rows(i).Item("TxnProduct")
                        .Item("TxnACNo") = DsDel.Tables(0).Rows(i).Item("TxnACNo")

                        .Item("TxnJVNo") = DsDel.Tables(0).Rows(i).Item("TxnJVNo")
                        .Item("TxnChqNo") = DsDel.Tables(0).Rows(i).Item("TxnChqNo")
                        .Item("TxnChqDt") = DsDel.Tables(0).Rows(i).Item("TxnChqDt")
                        .Item("TxnDraweeBnk") = DsDel.Tables(0).Rows(i).Item("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = DsDel.Tables(0).Rows(i).Item("TxnDraweeBrn")
                        .Item("TxnInFavourof") = DsDel.Tables(0).Rows(i).Item("TxnInFavour")
                        .Item("ValueDt") = DsDel.Tables(0).Rows(i).Item("ValueDt")
                        .Item("AvailDt") = DsDel.Tables(0).Rows(i).Item("AvailDt")
                        .Item("Narration") = DsDel.Tables(0).Rows(i).Item("Narration")
                        .Item("HdrUnqID") = DsDel.Tables(0).Rows(i).Item("HdrUnqID")
                        .Item("IsIDH") = DsDel.Tables(0).Rows(i).Item("IsIDH")
                        .Item("MnLdgrInsGrpID") = 0
                        .Item("MnLdgrInsGrpSlNo") = 0
                        .Item("InsGrpSlNo") = DsDel.Tables(0).Rows(i).Item("InsGrpSlNo")
                    End With
                End If
            Next i
        Catch
            Throw
        End Try
    End Function

End Class
