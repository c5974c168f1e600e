' Decides how one ledger entry set, picked by index from parallel header and detail DataSet
' arrays, is updated or prepared for deletion. FnCallUpdLdgrDetl reads the first header and detail
' rows and asks Fn_SAM_sSelEntryAllowed about entry and challan rules. From that it derives
' balance, temporary-voucher, voucher-generation and FAS flags, stamps approval columns, and sends
' both datasets as XML to one of several helper objects' FnUpdateInstLdgrEntry. FnCallDelLdgrDetl
' applies the same check and, when entry is allowed, wraps each header row with its matching
' detail rows as <Ledger> XML. Both read and write class-level fields (IsExists, strTmpVch,
' strBaln, IsEntryAllowd, IsChlnPrnt), so values left by one call can steer the next.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO.StringWriter
Partial Public Class clsInstLdgrPosting

    ''' <summary>
    ''' Returns four strings. Elements 0 to 2 come from the helper's result, or "-1" and "" when
    ''' entry is refused. Element 3 is strMnGenVch. When strBaln ends as "N", element 2 is replaced
    ''' by "N".
    ''' </summary>
    Private Function FnCallUpdLdgrDetl(ByVal StrUnqID As String, ByVal DsHdr() As DataSet, ByVal DsDet() As DataSet, ByVal Indx As Integer, ByVal strAppTag As String, ByVal strMnuID As String, ByVal strLogDt As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim i As Integer, strMnAutoCr As String, strErr(2) As String, strRtnVal(3) As String, strEntAlwd As String = "Y", strMnGenVch As String = "Y", _
            strShwToHO As String = "N", strMnAppVch As String = "N", strShwToResBr As String = "N", strOprID As String, strInstPost As String = "N", _
            strOrgEntry As String = "N", strReslEntryAlwd As String = "N", strDetSetlmntID As String
            ' strIsApprove is reset to "N" on every call and written below into the header's
            ' approval column.
            strIsApprove = "N"
            strBaln = "Y" : strMnFAS = "Y" : strOppFAS = "Y" : i = 0
            ' Only row 0 of the header and detail tables feeds the flag decisions, whatever the
            ' row count.
            strOprID = DsHdr(Indx).Tables(0).Rows(i).Item("OprID")
            strDetSetlmntID = DsDet(Indx).Tables(0).Rows(i).Item("SetlmntID")
            IsExists = DsDet(Indx).Tables(0).Rows(i).Item("IsIDH")
            strMnAutoCr = DsDet(Indx).Tables(0).Rows(i).Item("AutoCr")
            ' A first element of "-1" is treated as success here. Only then are IsEntryAllowd and
            ' IsChlnPrnt refreshed; otherwise they keep values from an earlier call.
            strErr = Fn_SAM_sSelEntryAllowed(StrUnqID, strOprID, strMnuID, strDetSetlmntID)
            If strErr(0) = "-1" Then IsEntryAllowd = strErr(1) : IsChlnPrnt = strErr(2)
            ''Installment functionality when Baln = No.

            If IsChlnPrnt = "Y" And strMnAutoCr = "N" Then
                ' Challan printing with manual credit is checked first, so it wins even for
                ' existing entries: the voucher becomes temporary and unbalanced, no main voucher
                ' is generated, and both FAS flags are off.
                strBaln = "N" : strTmpVch = "Y" : strMnGenVch = "N" : strEntAlwd = "Y" : strMnFAS = "N" : strOppFAS = "N"
            ElseIf strMnAutoCr = "Y" And IsExists = "N" Then
                strMnGenVch = "Y" : strEntAlwd = "Y" : strMnFAS = "Y" : strOppFAS = "Y"
            ElseIf strMnAutoCr = "N" And IsExists = "N" Then
                strMnGenVch = "Y" : strEntAlwd = "Y" : strMnFAS = "N" : strOppFAS = "N"
            ElseIf IsExists = "Y" Then
                ' strTmpVch is assigned in this method only by the first branch. Here it carries
                ' whatever earlier code left, for example the detail row value read by
                ' FnCallDelLdgrDetl.
                If strTmpVch = "Y" Then
                    strMnGenVch = "Y" : strEntAlwd = "Y" : strMnFAS = "Y" : strOppFAS = "Y"
                ElseIf strMnAutoCr = "N" And strActMnLdgr = "CSH" And (strSetlmntID = "TTFR" Or strSetlmntID = "BTFR") Then
                    strMnGenVch = "N" : strEntAlwd = "Y" : strMnFAS = "Y" : strOppFAS = "Y"
                Else
                    ' strEntAlwd "N" makes the returned code "-1" with an empty message, whatever
                    ' the helper reports.
                    strMnGenVch = "Y" : strEntAlwd = "N" : strMnFAS = "Y" : strOppFAS = "Y"
                End If
            End If

            ' With manual credit and strAppTag "N", every listed index except 5 sets strMnAppVch
            ' to "Y"; index 5 sets "N".
            If strMnAutoCr = "N" Then
                If strAppTag = "N" Then
                    Select Case Indx
                        Case 1
                            strMnAppVch = "Y"
                        Case 2, 3, 4, 6, 7, 8, 9, 10
                            strMnAppVch = "Y"
                        Case 5
                            strMnAppVch = "N"
                    End Select
                End If
            End If
            ' InstPost becomes "Y" only for index 5 on an existing entry. It reaches the dataset
            ' only on routes that assign InstPost.
            If IsExists = "Y" Then
                If Indx = 5 Then
                    strInstPost = "Y"
                End If
                If strAppTag = "N" Then
                    Select Case Indx
                        Case 1
                            strMnAppVch = "Y"
                        Case 2, 6
                            strMnAppVch = "Y"
                        Case 5
                            strMnAppVch = "N"
                        Case 3, 4, 7, 8, 9, 10
                            strMnAppVch = "Y"

                    End Select
                End If
            Else
                If (IsEntryAllowd = "Y" Or strMnAutoCr = "Y") Then
                    If strAppTag = "N" Then
                        Select Case Indx
                            Case 1
                                strMnAppVch = "Y"
                            ' Indexes 2 and 6 leave strMnAppVch as the earlier manual-credit block
                            ' set it.
                            Case 2, 6

                            Case 5
                                strMnAppVch = "N"
                            Case 3, 4, 7, 8, 9, 10
                                strMnAppVch = "Y"
                        End Select
                    End If
                End If
            End If

            ' Index 1 headers carry approval in column AcctApprvl; all other indexes use Approve.
            If Indx = 1 Then
                Call FnAssignToDS(DsHdr(Indx), "AcctApprvl", strIsApprove, 1, "N")
            Else
                Call FnAssignToDS(DsHdr(Indx), "Approve", strIsApprove, 1, "N")
            End If

            ' Clears the last-approver name and date when strAppTag is "Y".
            If strAppTag = "Y" Then
                Call FnAssignToDS(DsHdr(Indx), "LstApprvdBy", "", 1, "N")
                Call FnAssignToDS(DsHdr(Indx), "LstApprvdDt", "", 1, "N")
            End If

            ' Goes to ObjIDHilp when the entry exists as a temporary voucher, or when MnLdgr and
            ' ActMnLdgr are both CSH. It is blocked when the old ledger, the actual ledger and the
            ' temp flag all point to cash. Example: old "BNK", MnLdgr and ActMnLdgr "CSH",
            ' strTmpVch "N" gives Not(False) And True, so ObjIDHilp is used.
            If Not (UCase(strOldMnLdgr) = "CSH" And DsHdr(Indx).Tables(0).Rows(0).Item("ActMnLdgr") = "CSH" _
             And strTmpVch = "Y") And ((IsExists = "Y" And strTmpVch = "Y") Or (DsHdr(Indx).Tables(0).Rows(0).Item("MnLdgr") = "CSH" And DsHdr(Indx).Tables(0).Rows(0).Item("ActMnLdgr") = "CSH")) Then
                ' The flags are written into the datasets before FnXMLInAttrFrmt runs, so they
                ' travel inside the XML.
                Call FnAssignToDS(DsDet(Indx), "InstPost", strInstPost, 0, "N")
                Call FnAssignToDS(DsHdr(Indx), "Baln", strBaln, 0, "N")
                Call FnAssignToDS(DsHdr(Indx), "TmpVch", strTmpVch, 0, "N")
                Call FnAssignToDS(DsHdr(Indx), "IsExists", IsExists, 0, "N")
                ObjIDHilp.ScrXmlCaption = strSchemaCaptn
                strErr = ObjIDHilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
            Else
                ' The index selects the helper object. An index outside 1 to 10 calls nothing,
                ' leaving strErr as the entry-allowed check returned it.
                Select Case Indx
                    Case 1
                        ObjCSHilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjCSHilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case 2
                        ObjBRSilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjBRSilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case 3
                        ObjDEPilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjDEPilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case 4
                        ObjLONilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjLONilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case 7
                        ObjFAMilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjFAMilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case 8
                        ObjINSilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjINSilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case 9
                        ObjCUSilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjCUSilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case 10
                        ObjINTilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjINTilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case 5
                        Call FnAssignToDS(DsDet(Indx), "InstPost", strInstPost, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "Baln", strBaln, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "TmpVch", strTmpVch, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "IsExists", IsExists, 0, "N")
                        ObjIDHilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjIDHilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                    Case 6
                        ' These show and entry flags are always their declared "N" values at this
                        ' point.
                        Call FnAssignToDS(DsHdr(Indx), "ShowToHO", strShwToHO, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "ShowToResBr", strShwToResBr, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "ResEntry", strReslEntryAlwd, 0, "N")
                        Call FnAssignToDS(DsHdr(Indx), "OrgEntry", strOrgEntry, 0, "N")
                        Call FnAssignToDS(DsDet(Indx), "InstPost", strInstPost, 0, "N")
                        ObjIBTilp.ScrXmlCaption = strSchemaCaptn
                        strErr = ObjIBTilp.FnUpdateInstLdgrEntry(StrUnqID, FnXMLInAttrFrmt(DsHdr(Indx)), FnXMLInAttrFrmt(DsDet(Indx)), strAppTag, strAppXml, AllowOverride)
                End Select
            End If

            If strEntAlwd = "Y" Then
                strRtnVal(0) = strErr(0)
                strRtnVal(1) = strErr(1)
                strRtnVal(2) = strErr(2)
                strRtnVal(3) = strMnGenVch
            Else
                strRtnVal(0) = "-1"
                strRtnVal(1) = ""
                strRtnVal(2) = strErr(2)
                strRtnVal(3) = strMnGenVch
            End If


            ' strBaln is "N" only after the challan-print branch, which forces that marker into
            ' element 2.
            If strBaln = "N" Then
                strRtnVal(2) = strBaln
            End If
            FnCallUpdLdgrDetl = strRtnVal
        Catch
            ' A bare Throw rethrows with the original stack trace intact.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns three strings: a status code, the concatenated &lt;Ledger&gt; XML (empty when
    ''' refused) and strMnGenVch.
    ''' </summary>
    Private Function FnCallDelLdgrDetl(ByVal StrUnqID As String, ByVal DsHdr() As DataSet, ByVal DsDet() As DataSet, _
    ByVal Indx As Integer, ByVal strAppTag As String, ByVal strLedgr As String, ByVal strMnuID As String, ByVal strLogDt As String) As String()
        ' i is declared outside Try and starts at 0, so the reads below take row 0. It is reused
        ' later as the detail loop counter.
        Dim i As Integer
        Try
            Dim Irow As DataRow, IDsHdr1 As DataSet, IDsDet1 As DataSet, IDt As DataTable, _
            intRows, intCols, CntRow As Integer, strOprID, strSetlmntID As String, strMnGenVch, strEntAlwd As String

            Dim strErr(2) As String

            strOprID = DsHdr(Indx).Tables(0).Rows(i).Item("OprID")
            strSetlmntID = DsDet(Indx).Tables(0).Rows(i).Item("SetlmntID")
            IsExists = DsDet(Indx).Tables(0).Rows(i).Item("IsIDH")
            ' Unlike the update path, strTmpVch and strAutoCr are refreshed here from the detail
            ' row.
            strTmpVch = DsDet(Indx).Tables(0).Rows(i).Item("TmpVch")
            strAutoCr = DsDet(Indx).Tables(0).Rows(i).Item("AutoCr")
            strBaln = "Y" : strEntAlwd = "Y" : strMnGenVch = "Y"
            strErr = Fn_SAM_sSelEntryAllowed(StrUnqID, strOprID, strMnuID, strSetlmntID)
            If strErr(0) = "-1" Then IsEntryAllowd = strErr(1) : IsChlnPrnt = strErr(2)
            If IsChlnPrnt = "Y" And strAutoCr = "N" Then
                strTmpVch = "Y" : strMnGenVch = "N" : strEntAlwd = "Y"
            End If
            ' The condition holds for any strTmpVch other than "Y": an existing, non-temporary
            ' entry yields "-1" and no XML.
            If IsExists = "Y" And (strTmpVch = "N" Or strTmpVch <> "Y") Then
                strMnGenVch = "Y" : strEntAlwd = "N"
            End If

            If strEntAlwd = "Y" Then
                ' strErr(1) becomes the XML accumulator, while strErr(0) keeps the code from the
                ' entry-allowed check.
                strErr(1) = ""

                ' Each header row gets its own one-row dataset, so every <Ledger> element holds a
                ' single header.
                For CntRow = 0 To DsHdr(Indx).Tables(0).Rows.Count - 1

                    IDsHdr1 = New DataSet
                    IDt = New DataTable
                    IDsHdr1.Tables.Add(IDt)
                    Irow = IDsHdr1.Tables(0).NewRow()
                    IDsHdr1.Tables(0).Rows.Add(Irow)
                    intRows = IDsHdr1.Tables(0).Rows.Count - 1

                    For intCols = 0 To DsHdr(Indx).Tables(0).Columns.Count - 1
                        ' Null header cells are copied as "" instead of DBNull.
                        If DsHdr(Indx).Tables(0).Rows(CntRow).IsNull(DsHdr(Indx).Tables(0).Columns(intCols)) Then
                            FnAssignToDS(IDsHdr1, DsHdr(Indx).Tables(0).Columns(intCols).ToString, "", intRows, "N")
                        Else
                            FnAssignToDS(IDsHdr1, DsHdr(Indx).Tables(0).Columns(intCols).ToString, DsHdr(Indx).Tables(0).Rows(CntRow).Item(intCols), intRows, "N")
                        End If
                    Next
                    ' The class field intHdrUnqID holds this header's key, which selects its
                    ' detail rows below.
                    intHdrUnqID = IDsHdr1.Tables(0).Rows(intRows).Item("HdrUnqID")
                    ' TxnID is blanked, and the table is renamed HeaderLdgr with Ldgr set to
                    ' strLedgr.
                    FnAssignToDS(IDsHdr1, "TxnID", "", 1, "N")
                    IDsHdr1.Tables(0).TableName = "HeaderLdgr" : FnAssignToDS(IDsHdr1, "Ldgr", strLedgr, 0, "N")

                    IDsDet1 = New DataSet
                    IDt = New DataTable
                    IDsDet1.Tables.Add(IDt)
                    ' Copies only detail rows whose HdrUnqID matches. Example: header 7 with
                    ' details keyed 7, 7 and 8 gives two detail rows.
                    For i = 0 To DsDet(Indx).Tables(0).Rows.Count - 1
                        If DsDet(Indx).Tables(0).Rows(i).Item("HdrUnqID") = intHdrUnqID Then
                            Irow = IDsDet1.Tables(0).NewRow()
                            IDsDet1.Tables(0).Rows.Add(Irow) : intRows = IDsDet1.Tables(0).Rows.Count - 1
                            For intCols = 0 To DsDet(Indx).Tables(0).Columns.Count - 1
                                If DsDet(Indx).Tables(0).Rows(i).IsNull(intCols) Then
                                    ' Null cells are replaced with "" in the caller's DsDet
                                    ' itself, not just in the copy.
                                    DsDet(Indx).Tables(0).Rows(i).Item(intCols) = ""
                                End If
                                FnAssignToDS(IDsDet1, DsDet(Indx).Tables(0).Columns(intCols).ToString, DsDet(Indx).Tables(0).Rows(i).Item(intCols), intRows, "Y")
                            Next
                            FnAssignToDS(IDsDet1, "Ldgr", strLedgr, intRows, "Y")
                            IDsDet1.Tables(0).Rows(intRows).Item("TxnID") = ""
                        End If
                    Next i

                    ' A DataTable can belong to only one DataSet, so a copy renamed DetailLdgr is
                    ' added beside HeaderLdgr.
                    IDt = IDsDet1.Tables(0).Copy()
                    IDt.TableName = "DetailLdgr"
                    IDsHdr1.Tables.Add(IDt)
                    ' Two header rows produce "<Ledger>…</Ledger><Ledger>…</Ledger>" in strErr(1).
                    strErr(1) += "<Ledger>" & FnXMLInAttrFrmt(IDsHdr1) & "</Ledger>"

                Next CntRow

            Else
                strErr(0) = "-1"
                strErr(1) = ""
            End If
            ' Element 2 ends as strMnGenVch, replacing the challan flag returned by the check.
            strErr(2) = strMnGenVch
            FnCallDelLdgrDetl = strErr

        Catch
            Throw
        End Try
    End Function

End Class
