' Turns caller-supplied XML for business rows and their settlement rows into ledger header and
' detail XML, plus voucher rows on approval, and posts the batch through objBnkSys.FnCallFrmILP.
' Each entry point parses its XML into dsBsns and DsSetlmnt. Then, for each business row, it
' resets DsHdr, dsResult and dsGLHD, builds the header, expands matching settlement rows into
' dsGLHD and serializes the non-zero rows as detail XML. These steps share class fields such as
' strTxnID, strJVNo, IntInsGrp and strUniqueID, so they must run in that order and calls on one
' instance must not overlap. The other public builders return XML built mainly from their
' parameters, without posting.
Imports WELNONO.FAS
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Imports System.Xml
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class clsBRSInstLdgrPosting


    ''' <summary>
    ''' objTdll supplies FnXMLToDS, which every method here uses to parse its incoming XML, and the
    ''' FnXMLInAttrFrmt used by the stand-alone builders; the entry-point chain serializes through
    ''' the private FnXMLInAttrFrmt below instead.
    ''' </summary>
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objVchEntry As New clsDAL_VoucherEntry
    ''' <summary>
    ''' objseq is the sequence source behind FnSetAutoNum, used for the instrument group number
    ''' ("IGRP") and for BRDID values.
    ''' </summary>
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objApprval As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' objEncodr.Encode is applied to every Narration before it goes into detail or voucher rows;
    ''' in FnAssignDetlDS and FnBuildFASRecs a null narration becomes an empty string instead of
    ''' being encoded.
    ''' </summary>
    Dim objEncodr As New WELNONOFRW.FRW.TTDeveloper.Encoder
    Dim objBRVld As New BRValidation.ClsBRValidation
    Dim ObjApprptn As New DALAppropriation.clsDALAppropriation
    ''' <summary>
    ''' objBnkSys issues transaction IDs through FuncGetTxnID and FuncSetTxnID and receives each
    ''' finished batch through FnCallFrmILP; its ScrXmlCaption is copied from this class's property
    ''' right before every FnCallFrmILP call.
    ''' </summary>
    Dim objBnkSys As New DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Dates written into detail and voucher rows are turned into strings with Convert.ToString
    ''' under this fixed culture, with user overrides allowed, so their text does not follow the
    ''' server's current culture; DBNull dates are copied across as DBNull.
    ''' </summary>
    Private cul As CultureInfo = New CultureInfo("hi-IN", True)

    Dim colParam As Collection
    Dim colParamName As Collection
    ''' <summary>
    ''' dsBsns holds the parsed business rows and DsSetlmnt the parsed settlement rows of the
    ''' current call; dsGLHD, DsHdr, dsResult and DsFas are rebuilt for every business row, and
    ''' DsLdgr collects one XML string per row. The private helpers read these fields directly, so
    ''' each sees whatever the running entry point last put there.
    ''' </summary>
    Dim dsBsns, dsGLHD, dsResult, dsobj, DsHdr, DsDet, dsTXNAmt, DsFas,
        DsSetlmnt, DsHdrUnqId, DsApproval, DsSetl, DsTest, DsLdgr As DataSet
    Dim intSlno As Integer = 1

    Dim strHdrFldsList() As String
    Dim intRet As Integer = -1
    ''' <summary>
    ''' StrLclRet is reused within one call: FnBuildDetlXML stores FnGetGLHeadDetl's result in it,
    ''' and the entry points later overwrite it with FnCallFrmILP's result, whose element 0 is read
    ''' with CDbl and element 1 as the message.
    ''' </summary>
    Dim StrLclRet(2) As String
    ''' <summary>
    ''' StrLclRetIns is the array every entry point returns: element 0 is "0" or "-1", element 1 the
    ''' message, element 2 voucher XML or empty. It is one field, so a later call on this instance
    ''' rewrites the contents of arrays returned earlier.
    ''' </summary>
    Dim StrLclRetIns(2) As String
    Dim dblTotal() As Double
    Dim intiFAS, intResult, p_Result, intBsns, intGLHD, intcnt As Integer
    Dim StrOprType() As String
    Dim strOprID, strVchEntry, strUsrID, StrLogDt, StrAppTag, strBusnDt As String
    ''' <summary>
    ''' IntInsGrp is a string but is stored into the Int32 InsGrpID header column, so its value must
    ''' convert to an integer when FnAssignHdrDS assigns it. strJVNo is set only by the insert and
    ''' approval paths and is read by FnAssignDetlDS for every detail row's TxnJVNo.
    ''' </summary>
    Dim strOprBrID, IntInsGrp, strJVNo, strFASTxnID, StrSetlmntID As String
    Dim strUniqueID, strTxnID As String
    ''' <summary>
    ''' Set this before calling an entry point; its value is forwarded to objBnkSys.ScrXmlCaption
    ''' just before FnCallFrmILP.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property
    Dim ScrCaptnSchema As String
    ''' <summary>
    ''' Builds and posts a new batch: every business row in StrXMLMain becomes one
    ''' header-plus-detail XML document, and all of them go to FnCallFrmILP together with mode "NC".
    ''' With Apprv "Y" voucher rows are built too and returned in element 2 when the result is
    ''' non-zero.
    ''' </summary>
    Public Function FnInsertInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String,
                                          ByVal StrXMLSetlmt As String, ByVal Apprv As String,
                                          ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim StrErr(2) As String
            Dim strVchEntry As String
            ' The class DataSets are replaced at the start so nothing from an earlier call on this
            ' instance carries into this batch.
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            Dim DsBRS As New DataSet
            Dim DsBRSLdgr As New DataSet
            Dim dtBRSLdgr As New DataTable
            dtBRSLdgr = New DataTable("Table")
            ' DsLdgr gets one table DTbl with a single string column DSet; the loop adds one row
            ' per business row holding that row's combined XML, so FnCallFrmILP receives both this
            ' per-row list and the concatenated string.
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            ' Branch, business date, creator, creation date and language come from row 0 only and
            ' count for the whole batch; OprID is re-read for each row inside the loop, so the
            ' value later passed to FnCallFrmILP is the last row's.
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            Dim StrLng As String = dsBsns.Tables(0).Rows(0).Item("Lang")
            strUniqueID = StrUnqID

            Dim i As Integer = 0
            ' Only row 0's JVNo goes into strJVNo, which FnAssignDetlDS writes into TxnJVNo of
            ' every row's details, whereas each header takes JVNo from its own business row.
            strJVNo = dsBsns.Tables(0).Rows(i).Item("JVNo")

            Dim StrOprType As String
            Dim strSQLClean As String
            Dim strFinSQL As String
            Dim dtGLHD As DataTable
            ' Row 0 decides the instrument group for the whole batch: an InsGrpID of 0 draws a
            ' fresh number from the "IGRP" sequence for the operating branch, and any other value
            ' is reused unchanged.
            If dsBsns.Tables(0).Rows(i).Item("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(i).Item("InsGrpID")
            End If
            strFinSQL = ""


            For i = 0 To (dsBsns.Tables(0).Rows.Count - 1)
                strOprID = dsBsns.Tables(0).Rows(i).Item("OprID")
                '------------------>>FnSelOprtnType
                StrOprType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(i).Item("OprID"))
                ' Both DataSets are rebuilt for every row because FnAssignHdrDS always fills row 0
                ' of DsHdr and FnAssignDetlDS indexes dsResult from 0; reusing them would keep the
                ' previous row's data.
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)

                ' The operation type is stored in dsBsns under OprType for FnAssignHdrDS to copy.
                ' FnAssignToDS adds that column only when the row index is 0, so row 0 must be
                ' handled first or later rows have no column to write to.
                FnAssignToDS(dsBsns, "OprType", StrOprType, i)
                ' Each row needs a new dsGLHD holding one empty table without columns, because
                ' FnBuildDetlXML creates the columns while writing its first row and appends from
                ' index 0.
                dsGLHD = New DataSet
                dtGLHD = New DataTable
                dsGLHD.Tables.Add(dtGLHD)
                ' strTxnID changes only when FuncGetTxnID and then FuncSetTxnID both return "-1"
                ' in element 0, taking element 1 of the second reply. It is not cleared here,
                ' unlike the update and approval paths, so otherwise the header keeps the previous
                ' row's or previous call's value.
                StrErr = objBnkSys.FuncGetTxnID(StrUnqID, "BRSTXN", strOprBrID, strBusnDt)
                If StrErr(0) = "-1" Then
                    StrErr = objBnkSys.FuncSetTxnID(StrUnqID, "BRSTXN", strOprBrID, StrErr(2), strBusnDt)
                    If StrErr(0) = "-1" Then
                        strTxnID = StrErr(1)
                    End If
                End If

                ' Order matters: the header reads strTxnID and the OprType just stored,
                ' FnBuildDetlXML must fill dsGLHD before FnAssignDetlDS reads it, and passing the
                ' header's BrID is what allows FnAssignDetlDS to generate BRDID values.
                Dim StrXMLHdr As String = FnAssignHdrDS(Apprv, i)
                FnBuildDetlXML(i, StrOprType)
                Dim StrXMLDet As String = FnAssignDetlDS(DsHdr.Tables(0).Rows(0).Item("BrID"))
                ' For approval, DsFas is reset and voucher rows are built from this row's dsGLHD;
                ' GetTagValue takes the NewDataSet tag value of each row's voucher XML and the
                ' pieces are appended, so strVchEntry spans every row.
                If Apprv = "Y" Then
                    FnInitDSForFAS(DsFas)
                    strVchEntry = strVchEntry & WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(FnBuildFASRecs(i), "NewDataSet")
                End If
                ' Header and detail XML are parsed back and merged into one DataSet. The detail
                ' table is copied because a DataTable that already belongs to one DataSet cannot
                ' be added to another.
                DsBRS = objTdll.FnXMLToDS(StrXMLHdr, "")
                DsBRSLdgr = objTdll.FnXMLToDS(StrXMLDet, "")
                dtBRSLdgr = DsBRSLdgr.Tables(0).Copy
                DsBRS.Tables.Add(dtBRSLdgr)
                ' strFinSQL holds XML: each row contributes a complete attribute-format document,
                ' and the documents are concatenated in row order.
                strSQLClean = FnXMLInAttrFrmt(DsBRS)
                Dim DRNewRw As DataRow
                DRNewRw = DsLdgr.Tables("DTbl").NewRow
                DsLdgr.Tables("DTbl").Rows.Add(DRNewRw)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = strSQLClean
                strFinSQL = strFinSQL & strSQLClean
            Next
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' The batch goes to FnCallFrmILP for ledger "BRS" in mode "NC", with the caller's
            ' Apprv, the last row's OprID and the appropriation XML passed through.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "BRS", strFinSQL, DsLdgr, Apprv, "NC",
                                                   strOprID, strAppropXml, StrLng, AllowOverride)

            Dim StrEror As String = StrLclRet(1)

            ' A non-zero element 0 gives "-1" plus the message, with the accumulated voucher XML
            ' only when Apprv is "Y"; zero gives "0". A non-zero result with Apprv other than "Y"
            ' or "N" matches no branch, leaving the array's earlier contents. Non-numeric text
            ' makes CDbl throw. Example: {"3","msg",…} with Apprv "Y" returns {"-1","msg",voucher
            ' XML}.
            If Apprv = "N" And Not CDbl(StrLclRet(0)) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrEror
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not CDbl(StrLclRet(0)) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrEror
                StrLclRetIns(2) = strVchEntry
            ElseIf CDbl(StrLclRet(0)) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrEror
                StrLclRetIns(2) = ""
            End If
            Return StrLclRetIns
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds and posts an edited batch with mode "MC". Unlike the insert path, strJVNo is not
    ''' read from the input, and a transaction ID is requested only for headers whose GrdRecStatus
    ''' is "I"; all other headers carry an empty TxnID.
    ''' </summary>
    Public Function FnUpdateInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String,
                                          ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strVchEntry As String
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            Dim StrErr(2) As String
            Dim DsBRS As New DataSet
            Dim DsBRSLdgr As New DataSet
            Dim dtBRSLdgr As New DataTable
            dtBRSLdgr = New DataTable("Table")
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            Dim StrLng As String = dsBsns.Tables(0).Rows(0).Item("Lang")
            strUniqueID = StrUnqID
            Dim i As Integer = 0


            Dim StrOprType As String
            Dim strSQLClean As String
            Dim strFinSQL As String
            Dim dtGLHD As DataTable

            ' As in the insert path, row 0's InsGrpID decides the group for the whole batch, with
            ' 0 meaning a fresh "IGRP" number.
            If dsBsns.Tables(0).Rows(i).Item("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(i).Item("InsGrpID")
            End If

            strFinSQL = ""

            For i = 0 To (dsBsns.Tables(0).Rows.Count - 1)
                strOprID = dsBsns.Tables(0).Rows(i).Item("OprID")
                '------------------END--->>FnSelOprtnType
                StrOprType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(i).Item("OprID"))
                FnAssignToDS(dsBsns, "OprType", StrOprType, i)
                dsGLHD = New DataSet
                dtGLHD = New DataTable
                dsGLHD.Tables.Add(dtGLHD)
                ' strTxnID is cleared per row, so headers and details of rows that are not "I"
                ' carry an empty TxnID.
                strTxnID = ""

                strFASTxnID = dsBsns.Tables(0).Rows(i).Item("FASTxnID")
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)

                Dim StrXMLHdr As String = FnAssignHdrDS(Apprv, i)
                FnBuildDetlXML(i, StrOprType)
                ' FnAssignDetlDS reads strJVNo, which this path never sets, so TxnJVNo holds
                ' whatever an earlier call on this instance left there, or nothing.
                Dim StrXMLDet As String = FnAssignDetlDS(DsHdr.Tables(0).Rows(0).Item("BrID"))
                If Apprv = "Y" Then
                    FnInitDSForFAS(DsFas)
                    strVchEntry = strVchEntry & WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(FnBuildFASRecs(i), "NewDataSet")
                End If
                DsBRS = objTdll.FnXMLToDS(StrXMLHdr, "")
                DsBRSLdgr = objTdll.FnXMLToDS(StrXMLDet, "")
                ' Only a parsed header whose GrdRecStatus is "I" gets a transaction ID, after its
                ' XML is already built. FnAssignToDS with row 1 and "N" writes the ID into every
                ' row of the header and detail tables without adding a column, so TxnID must
                ' already exist in both parsed tables.
                If Not IsDBNull(DsBRS.Tables(0).Rows(0).Item("GrdRecStatus")) Then
                    If DsBRS.Tables(0).Rows(0).Item("GrdRecStatus") = "I" Then
                        StrErr = objBnkSys.FuncGetTxnID(StrUnqID, "BRSTXN", strOprBrID, strBusnDt)
                        If StrErr(0) = "-1" Then
                            StrErr = objBnkSys.FuncSetTxnID(StrUnqID, "BRSTXN", strOprBrID, StrErr(2), strBusnDt)
                            If StrErr(0) = "-1" Then
                                strTxnID = StrErr(1)
                            End If
                        End If
                        FnAssignToDS(DsBRS, "TxnID", strTxnID, 1, "N")
                        FnAssignToDS(DsBRSLdgr, "TxnID", strTxnID, 1, "N")
                    End If
                End If

                dtBRSLdgr = DsBRSLdgr.Tables(0).Copy
                DsBRS.Tables.Add(dtBRSLdgr)
                strSQLClean = FnXMLInAttrFrmt(DsBRS)
                Dim DRNewRw As DataRow
                DRNewRw = DsLdgr.Tables("DTbl").NewRow
                DsLdgr.Tables("DTbl").Rows.Add(DRNewRw)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = strSQLClean
                strFinSQL = strFinSQL & strSQLClean
            Next
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' Mode "MC" is passed here; the rest of the call and the result mapping below match
            ' the insert path.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "BRS", strFinSQL, DsLdgr, Apprv, "MC",
                                                   strOprID, strAppropXml, StrLng, AllowOverride)
            Dim StrEror As String = StrLclRet(1)

            If Apprv = "N" And Not CDbl(StrLclRet(0)) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrEror
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not CDbl(StrLclRet(0)) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrEror
                StrLclRetIns(2) = strVchEntry
            ElseIf CDbl(StrLclRet(0)) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrEror
                StrLclRetIns(2) = ""
            End If

            Return StrLclRetIns
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Posts approval of an existing batch: InsGrpID, JVNo and FASTxnID are taken from row 0 as
    ''' given, voucher rows are built for every row whatever Apprv is, and FnCallFrmILP receives "A"
    ''' for both its approval and mode arguments. Apprv still sets the header approval fields and
    ''' whether voucher XML is returned.
    ''' </summary>
    Public Function FnApproveInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String,
                                           ByVal StrXMLSetlmt As String, ByVal Apprv As String,
                                           ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strVchEntry As String
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            Dim DsBRS As New DataSet
            Dim dtBRSLdgr As New DataTable
            Dim DsBRSLdgr As New DataSet
            Dim StrErr(2) As String
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            ' No auto-numbering happens here, so an InsGrpID of 0 is passed through as 0.
            IntInsGrp = dsBsns.Tables(0).Rows(0).Item("InsGrpID")
            strJVNo = dsBsns.Tables(0).Rows(0).Item("JVNo")
            strFASTxnID = dsBsns.Tables(0).Rows(0).Item("FASTxnID")
            Dim StrLng As String = dsBsns.Tables(0).Rows(0).Item("Lang")
            strUniqueID = StrUnqID
            Dim i As Integer = 0
            Dim StrOprType As String
            Dim strSQLClean As String
            Dim strFinSQL As String
            Dim dtGLHD As DataTable

            For i = 0 To (dsBsns.Tables(0).Rows.Count - 1)
                strOprID = dsBsns.Tables(0).Rows(i).Item("OprID")
                '------------------END--->>FnSelOprtnType
                StrOprType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(i).Item("OprID"))
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                ' No transaction ID is requested on approval, so every header and detail row
                ' carries an empty TxnID.
                strTxnID = ""

                dsGLHD = New DataSet
                dtGLHD = New DataTable
                dsGLHD.Tables.Add(dtGLHD)
                FnAssignToDS(dsBsns, "OprType", StrOprType, i)
                ' FnAssignHdrDS receives the caller's Apprv rather than "A", so with "N" the
                ' header is written unapproved and sent to edit even though FnCallFrmILP is told
                ' "A".
                Dim StrXMLHdr As String = FnAssignHdrDS(Apprv, i)
                FnBuildDetlXML(i, StrOprType)
                Dim StrXMLDet As String = FnAssignDetlDS(DsHdr.Tables(0).Rows(0).Item("BrID"))
                ' Voucher rows are built here without checking Apprv, unlike the insert and update
                ' paths.
                FnInitDSForFAS(DsFas)
                strVchEntry = strVchEntry & WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.GetTagValue(FnBuildFASRecs(i), "NewDataSet")
                DsBRS = objTdll.FnXMLToDS(StrXMLHdr, "")
                DsBRSLdgr = objTdll.FnXMLToDS(StrXMLDet, "")
                dtBRSLdgr = DsBRSLdgr.Tables(0).Copy
                DsBRS.Tables.Add(dtBRSLdgr)
                strSQLClean = FnXMLInAttrFrmt(DsBRS)
                Dim DRNewRw As DataRow
                DRNewRw = DsLdgr.Tables("DTbl").NewRow
                DsLdgr.Tables("DTbl").Rows.Add(DRNewRw)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = strSQLClean
                strFinSQL = strFinSQL & strSQLClean
            Next
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' Apprv is replaced by "A" in this call only; the result mapping below still tests the
            ' caller's Apprv, so voucher XML is returned only when Apprv is "Y" and the result is
            ' non-zero.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "BRS", strFinSQL, DsLdgr, "A", "A", strOprID, strAppropXml, StrLng, AllowOverride)

            Dim StrEror As String = StrLclRet(1)

            If Apprv = "N" And Not CDbl(StrLclRet(0)) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrEror
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not CDbl(StrLclRet(0)) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrEror
                StrLclRetIns(2) = strVchEntry
            ElseIf CDbl(StrLclRet(0)) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrEror
                StrLclRetIns(2) = ""
            End If
            Return StrLclRetIns
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds a single header row from the passed values in its own DataSet, without touching
    ''' DsHdr or the other class DataSets. Fields come from row introwcnt of dsHdr. OprType is
    ''' element 1 of the FnSAM_sSelOprtnType result.
    ''' </summary>
    Public Function FnRtnHdrXmlString(ByVal strUnqID As String, ByVal introwcnt As Integer, ByVal dsHdr As DataSet, ByVal IntInsGrpID As Integer,
                                      ByVal strAppTag As String, ByVal strTxnID As String, ByVal strFASTxnID As String,
                                      ByVal strOprBrID As String, ByVal strJVNo As String, ByVal strOprID As String, ByVal strBusnDt As String,
                                      ByVal strLogDt As String, ByVal strUserID As String, ByVal strCyID As String) As String
        Try
            Dim StrOprTp(2) As String
            Dim DrNwRw As DataRow
            Dim DsHdrXML As DataSet
            FnInitHdrDS(DsHdrXML)
            DrNwRw = DsHdrXML.Tables(0).NewRow
            DsHdrXML.Tables(0).Rows.Add(DrNwRw)
            DsHdrXML.DataSetName = "NewDataSet"

            ' Element 1 of FnSAM_sSelOprtnType's result becomes OprType, so the returned array
            ' needs at least two elements.
            StrOprTp = FnSAM_sSelOprtnType(strUnqID, strOprID)
            With DsHdrXML.Tables(0).Rows(0)
                .Item("BrID") = dsHdr.Tables(0).Rows(introwcnt).Item("BrID")
                .Item("PrdID") = dsHdr.Tables(0).Rows(introwcnt).Item("PrdID")
                .Item("AcctID") = dsHdr.Tables(0).Rows(introwcnt).Item("AcctID")
                .Item("OprBrID") = strOprBrID
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = strFASTxnID
                .Item("InsGrpID") = IntInsGrpID
                .Item("GrdRecStatus") = dsHdr.Tables(0).Rows(introwcnt).Item("GrdRecStatus")
                .Item("JVNo") = strJVNo
                .Item("OprID") = strOprID
                .Item("TxnSrc") = dsHdr.Tables(0).Rows(introwcnt).Item("TxnSrc")
                .Item("OprType") = StrOprTp(1)
                .Item("BusnsDt") = strBusnDt
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("CyFK") = strCyID
                ' The main-ledger group fields are fixed at 0 here, while FnAssignHdrDS copies
                ' them from the business row.
                .Item("MnLdgrInsGrpID") = 0
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = "BRS"
                .Item("RVersion") = ""

                ' The test runs the other way from FnAssignHdrDS: only "Y" approves the header, by
                ' "Auto", with the log date as approval date; any other tag, "A" included, leaves
                ' it unapproved with Reject "N" and SendToEdit "Y".
                If strAppTag = "Y" Then

                    .Item("LstApprvdBy") = "Auto"
                    .Item("LstApprvdDt") = strLogDt
                    .Item("Approve") = "Y"
                    .Item("Reject") = "N"
                    .Item("SendToEdit") = "N"
                Else
                    .Item("LstApprvdBy") = ""
                    .Item("LstApprvdDt") = ""
                    .Item("Approve") = "N"
                    .Item("Reject") = "N"
                    .Item("SendToEdit") = "Y"
                End If
            End With
            ' Serialized with objTdll's FnXMLInAttrFrmt rather than this class's private one.
            Return objTdll.FnXMLInAttrFrmt(DsHdrXML)

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds detail XML from a flat business XML in which each GL head is a column named by its
    ''' GLHeadName. Each business row whose HdrUnqID equals strHdrUnqID yields one detail row per GL
    ''' head whose column is non-zero. Example: heads Cash and Fee with a row holding Cash 100 and
    ''' Fee 0 give one row, OptnName Cash, Amount 100. If either input has no rows, only the empty
    ''' schema is returned.
    ''' </summary>
    Public Function FnGenInsLdgrDet(ByVal strUnqID As String, ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String,
                                    ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strHdrUnqID As String, ByVal strOprBrID As String) As String
        Try

            Dim dsInsLdgrBsns As New DataSet
            Dim dsInslLdgrGLHead As New DataSet
            Dim dsInsLdgrDet As New DataSet
            ' strUniqueID is set first because FnSetAutoNum reads it when BRDID values are
            ' generated below.
            strUniqueID = strUnqID
            dsInsLdgrBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsInslLdgrGLHead = objTdll.FnXMLToDS(strGLHeadXML, "")
            Dim IntBsnsRwCnt As Integer = dsInsLdgrBsns.Tables(0).Rows.Count
            Dim IntGLRwCnt As Integer = dsInslLdgrGLHead.Tables(0).Rows.Count
            Dim i As Integer
            Dim j As Integer
            Dim Count As Integer
            Dim DrNwRw As DataRow
            FnInitDetlDS(dsInsLdgrDet)
            If Not IntBsnsRwCnt = 0 And Not IntGLRwCnt = 0 Then
                Count = 0
                For i = 0 To (IntBsnsRwCnt - 1)
                    If dsInsLdgrBsns.Tables(0).Rows(i).Item("HdrUnqID") = strHdrUnqID Then
                        For j = 0 To (IntGLRwCnt - 1)
                            ' Every GLHeadName must be a column of the business table holding
                            ' numeric text, or the lookup or CDbl throws.
                            If Not CDbl(dsInsLdgrBsns.Tables(0).Rows(i).Item(dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadName"))) = 0 Then
                                DrNwRw = dsInsLdgrDet.Tables(0).NewRow()
                                dsInsLdgrDet.Tables(0).Rows.Add(DrNwRw)
                                ' Count is the index of the row just added; it is needed because
                                ' rows are only added for non-zero amounts, so i and j do not
                                ' track it.
                                With dsInsLdgrDet.Tables(0).Rows(Count)
                                    .Item("OptnType") = dsInslLdgrGLHead.Tables(0).Rows(j).Item("OptnType")
                                    .Item("OptnTypeID") = dsInslLdgrGLHead.Tables(0).Rows(j).Item("OptnTypeID")
                                    .Item("OptnName") = dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadName")
                                    .Item("OptnID") = dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadID")
                                    .Item("TxnType") = dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadIdCD")
                                    ' Business and detail column names differ: Option feeds
                                    ' SetlmntID, AOprtnID feeds ContraOprtnID, HeadName feeds
                                    ' SetlmntOptnName, TxnBranch and TxnProduct feed TxnBrID and
                                    ' TxnPrdID, and TxnInFavour feeds TxnInFavourof.
                                    .Item("SetlmntID") = dsInsLdgrBsns.Tables(0).Rows(i).Item("Option")
                                    .Item("ContraOprtnID") = dsInsLdgrBsns.Tables(0).Rows(i).Item("AOprtnID")
                                    .Item("SetlmntOptnName") = dsInsLdgrBsns.Tables(0).Rows(i).Item("HeadName")
                                    .Item("Amount") = dsInsLdgrBsns.Tables(0).Rows(i).Item(dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadName"))
                                    .Item("TxnID") = strTxnID
                                    .Item("FASTxnID") = strFASTxnID
                                    .Item("TxnBrID") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TxnBranch")
                                    .Item("TxnPrdID") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TxnProduct")
                                    .Item("TxnACNo") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TxnACNo")
                                    .Item("TxnJVNo") = strJVNo
                                    .Item("TxnChqNo") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TxnChqNo")
                                    If Not dsInsLdgrBsns.Tables(0).Rows(i).IsNull("TxnChqDt") Then
                                        .Item("TxnChqDt") = Convert.ToString(dsInsLdgrBsns.Tables(0).Rows(i).Item("TxnChqDt"), cul)
                                    Else
                                        .Item("TxnChqDt") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TxnChqDt")
                                    End If
                                    ' Cheque type and MICR number are copied only when the
                                    ' business table has a CBOChequeType column, and TXTMICRNO is
                                    ' then expected alongside it.
                                    If Not dsInsLdgrBsns.Tables(0).Columns("CBOChequeType") Is Nothing Then
                                        .Item("CBOChequeType") = dsInsLdgrBsns.Tables(0).Rows(i).Item("CBOChequeType")
                                        .Item("TXTMICRNO") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TXTMICRNO")
                                    End If
                                    .Item("TxnDraweeBnk") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TxnDraweeBnk")
                                    .Item("TxnDraweeBrn") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TxnDraweeBrn")
                                    .Item("TxnInFavourof") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TxnInFavour")

                                    If Not dsInsLdgrBsns.Tables(0).Rows(i).IsNull("ValueDt") Then
                                        .Item("ValueDt") = Convert.ToString(dsInsLdgrBsns.Tables(0).Rows(i).Item("ValueDt"), cul)
                                    Else
                                        .Item("ValueDt") = dsInsLdgrBsns.Tables(0).Rows(i).Item("ValueDt")
                                    End If
                                    If Not dsInsLdgrBsns.Tables(0).Rows(i).IsNull("AvailDt") Then
                                        .Item("AvailDt") = Convert.ToString(dsInsLdgrBsns.Tables(0).Rows(i).Item("AvailDt"), cul)
                                    Else
                                        .Item("AvailDt") = dsInsLdgrBsns.Tables(0).Rows(i).Item("AvailDt")
                                    End If
                                    .Item("Narration") = objEncodr.Encode(dsInsLdgrBsns.Tables(0).Rows(i).Item("Narration"))
                                    .Item("HdrUnqID") = dsInsLdgrBsns.Tables(0).Rows(i).Item("HdrUnqID")
                                    .Item("InsGrpSlNo") = dsInsLdgrBsns.Tables(0).Rows(i).Item("InsGrpSlNo")
                                    .Item("GrdRecStatus") = dsInsLdgrBsns.Tables(0).Rows(i).Item("GrdRecStatus")

                                    ' BRDID is a non-blank BRSID, trimmed; otherwise rows with
                                    ' GrdRecStatus "NI", "MI" or "I" get a number from the "BRDID"
                                    ' sequence for strOprBrID. Example: a BRSID of only spaces
                                    ' passes the untrimmed check, is stored as "" after Trim, and
                                    ' so an "I" row still gets a generated BRDID.
                                    .Item("BRDID") = ""
                                    If dsInsLdgrBsns.Tables(0).Columns.Contains("BRSID") = True Then
                                        If Not dsInsLdgrBsns.Tables(0).Rows(i).Item("BRSID") = "" Then
                                            .Item("BRDID") = Trim(dsInsLdgrBsns.Tables(0).Rows(i).Item("BRSID"))
                                        End If
                                    End If
                                    If .Item("BRDID") = "" And (.Item("GrdRecStatus") = "NI" Or .Item("GrdRecStatus") = "MI" Or .Item("GrdRecStatus") = "I") Then
                                        .Item("BRDID") = FnSetAutoNum("BRDID", strOprBrID)
                                    End If

                                    .Item("TokenNo") = dsInsLdgrBsns.Tables(0).Rows(i).Item("TokenNo")
                                    ' Realisation fields and the sub serial number start empty,
                                    ' and the main-ledger group fields start at 0, for every row
                                    ' built here.
                                    .Item("Realised") = ""
                                    .Item("RealisedDt") = ""
                                    .Item("TxnIDSubSlNo") = ""
                                    .Item("MnLdgrInsGrpID") = 0
                                    .Item("MnLdgrInsGrpSlNo") = 0
                                    .Item("Ldgr") = "BRS"

                                End With
                                Count += 1
                            End If
                        Next
                    End If
                Next
            End If
            Return objTdll.FnXMLInAttrFrmt(dsInsLdgrDet)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds voucher XML in the TransactionDetails layout from the same flat business and GL head
    ''' XML, without a zero filter: each matching business row yields one row per GL head. The
    ''' amount goes to CrAmt for code "C" and DrAmt for "D", the other side 0; another code leaves
    ''' both 0. Example: Cash (C) 100 and Fee (D) 10 give a 100 credit and a 10 debit.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, ByVal strOprBrID As String, ByVal strJVNo As String) As String
        Try

            Dim dsInsLdgrBsns As New DataSet
            Dim dsInslLdgrGLHead As New DataSet
            Dim dsInsLdgrDet As New DataSet
            dsInsLdgrBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsInslLdgrGLHead = objTdll.FnXMLToDS(strGLHeadXML, "")
            Dim IntBsnsRwCnt As Integer = dsInsLdgrBsns.Tables(0).Rows.Count
            Dim IntGLRwCnt As Integer = dsInslLdgrGLHead.Tables(0).Rows.Count
            Dim i As Integer
            Dim j As Integer
            Dim Count As Integer
            Dim DrNwRw As DataRow
            ' FnInitDSForFAS replaces the class-level DsFas, which this method then fills and
            ' serializes, so any voucher rows already held there are discarded.
            FnInitDSForFAS(DsFas)

            If Not IntBsnsRwCnt = 0 And Not IntGLRwCnt = 0 Then
                For i = 0 To (IntBsnsRwCnt - 1)
                    If dsInsLdgrBsns.Tables(0).Rows(i).Item("HdrUnqID") = strHdrUnqID Then
                        For j = 0 To (IntGLRwCnt - 1)
                            DrNwRw = DsFas.Tables(0).NewRow()
                            DsFas.Tables(0).Rows.Add(DrNwRw)
                            ' Count starts at 0 by default and equals the index of the row just
                            ' added, since a row is added on every inner pass.
                            With DsFas.Tables(0).Rows(Count)

                                .Item("OprtngBrID") = strOprBrID
                                .Item("VchType") = dsInsLdgrBsns.Tables(0).Rows(i).Item("VchType")
                                .Item("VchNo") = strJVNo
                                .Item("PrdID") = dsInsLdgrBsns.Tables(0).Rows(i).Item("PrdID")
                                .Item("GLHeadID") = dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadID")
                                .Item("AcctID") = dsInsLdgrBsns.Tables(0).Rows(i).Item("AcctID")
                                ' Account and its branch come from the business row's AcctID and
                                ' BrID; operating branch and voucher number come from the
                                ' parameters.
                                .Item("AcctBrID") = dsInsLdgrBsns.Tables(0).Rows(i).Item("BrID")
                                If Not dsInsLdgrBsns.Tables(0).Rows(i).IsNull("ValueDt") Then
                                    .Item("ValDt") = Convert.ToString(dsInsLdgrBsns.Tables(0).Rows(i).Item("ValueDt"), cul)
                                Else
                                    .Item("ValDt") = dsInsLdgrBsns.Tables(0).Rows(i).Item("ValueDt")
                                End If
                                If Not dsInsLdgrBsns.Tables(0).Rows(i).IsNull("AvailDt") Then
                                    .Item("AvalDt") = Convert.ToString(dsInsLdgrBsns.Tables(0).Rows(i).Item("AvailDt"), cul)
                                Else
                                    .Item("AvalDt") = dsInsLdgrBsns.Tables(0).Rows(i).Item("AvailDt")
                                End If
                                .Item("TxnType") = dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadIdCD")
                                If dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadIdCD") = "C" Then
                                    .Item("CrAmt") = dsInsLdgrBsns.Tables(0).Rows(i).Item(dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadName"))
                                Else
                                    .Item("CrAmt") = 0
                                End If
                                If dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadIdCD") = "D" Then
                                    .Item("DrAmt") = dsInsLdgrBsns.Tables(0).Rows(i).Item(dsInslLdgrGLHead.Tables(0).Rows(j).Item("GLHeadName"))
                                Else
                                    .Item("DrAmt") = 0
                                End If
                                .Item("CyID") = dsInsLdgrBsns.Tables(0).Rows(i).Item("CyID")
                                .Item("Narration") = objEncodr.Encode(dsInsLdgrBsns.Tables(0).Rows(i).Item("Narration"))
                                .Item("InitFrom") = "BRS"



                            End With
                            Count = Count + 1
                        Next
                    End If
                Next
            End If
            Return objTdll.FnXMLInAttrFrmt(DsFas)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills dsGLHD for business row HdrID: each settlement row with the same HdrUnqID expands into
    ''' one dsGLHD row per GL head returned by FnGetGLHeadDetl, holding that head's columns followed
    ''' by the settlement row's columns. The result stays in dsGLHD for FnAssignDetlDS and
    ''' FnBuildFASRecs.
    ''' </summary>
    Private Function FnBuildDetlXML(ByVal HdrID As Integer, ByVal OprtnType As String)
        Try

            Dim DrNwRw As DataRow
            Dim j, K, L, m As Integer
            Dim GLSlNo As Integer = 0
            j = 0
            dsTXNAmt = New DataSet
            ' The whole settlement table is scanned for each business row; rows belonging to other
            ' headers are skipped by the HdrUnqID comparison.
            For m = 0 To (DsSetlmnt.Tables(0).Rows.Count - 1) Step 1
                ''---------------------------16.10.2015------------------

                If dsBsns.Tables(0).Rows(HdrID).Item("HdrUnqID") = DsSetlmnt.Tables(0).Rows(m).Item("HdrUnqID") Then

                    DsTest = New DataSet
                    StrSetlmntID = DsSetlmnt.Tables(0).Rows(m).Item("SetlmntID")
                    ' The GL head lookup uses the class fields strUniqueID and strOprID, so the
                    ' calling loop must already have set strOprID to this row's OprID; element 1
                    ' of the reply is parsed into DsTest.
                    StrLclRet = FnGetGLHeadDetl(strUniqueID, strOprID, StrSetlmntID,
                                                           dsBsns.Tables(0).Rows(HdrID).Item("PrdID"))
                    DsTest = objTdll.FnXMLToDS(StrLclRet(1), "")
                    '------------------------------------------------------------------
                    j = 0
                    ' GLSlNo offsets K so new rows append after earlier settlements' rows while j
                    ' walks DsTest from 0. Example: a first settlement with 2 GL heads fills rows
                    ' 0-1 and sets GLSlNo to 2; a second with 3 heads writes K 2 to 4 with j 0 to
                    ' 2.
                    For K = GLSlNo To ((DsTest.Tables(0).Rows.Count + GLSlNo) - 1) Step 1
                        DrNwRw = dsGLHD.Tables(0).NewRow
                        dsGLHD.Tables(0).Rows.Add(DrNwRw)

                        ' FnAssignToDS creates string columns only while K is 0, so the column set
                        ' comes from the first settlement that yields a GL head; a later
                        ' settlement bringing a new column name would have no column to write to.
                        For L = 0 To (DsTest.Tables(0).Columns.Count) - 1 Step 1
                            FnAssignToDS(dsGLHD, DsTest.Tables(0).Columns(L).ToString, DsTest.Tables(0).Rows(j).Item(L),
                                         K, "Y")

                        Next

                        ' Settlement columns are written after the GL head columns, so where both
                        ' share a name the settlement value is kept.
                        For L = 0 To (DsSetlmnt.Tables(0).Columns.Count - 1) Step 1
                            FnAssignToDS(dsGLHD, DsSetlmnt.Tables(0).Columns(L).ToString, DsSetlmnt.Tables(0).Rows(m).Item(L),
                                        K, "Y")
                        Next
                        j = j + 1
                    Next

                    GLSlNo = dsGLHD.Tables(0).Rows.Count

                    intSlno = intSlno + 1
                End If
            Next

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns each dsGLHD row with a non-zero TxnAmount into a voucher row in DsFas, with
    ''' account-level values from business row HdrID. Example: amounts 500 D, 0 C and 500 C give two
    ''' rows, a 500 debit and a 500 credit. DsFas must be reset by FnInitDSForFAS first, or the
    ''' previous business row's voucher rows remain.
    ''' </summary>
    Private Function FnBuildFASRecs(ByVal HdrID As Integer)
        Try
            Dim IntGLCnt As Integer
            Dim DrNwRw As DataRow
            Dim DrCrnt As DataRow
            Dim dblTTAmt(), dblTTSetlAmt(), dblSerTax(), dblSwchBhrt(), dblKKC(), TxnAmnt As Double

            For IntGLCnt = 0 To (dsGLHD.Tables(0).Rows.Count - 1) Step 1

                ' CDbl needs numeric text in every row's TxnAmount; an empty value throws as well.
                If Not CDbl(dsGLHD.Tables(0).Rows(IntGLCnt).Item("TxnAmount")) = 0 Then
                    DrNwRw = DsFas.Tables("TransactionDetails").NewRow()
                    DsFas.Tables("TransactionDetails").Rows.Add(DrNwRw)
                    ' TransactionDetails is DsFas's only table, so the last row of Tables(0) is
                    ' the row just added.
                    DrCrnt = DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)

                    DrCrnt.Item("OprtngBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                    DrCrnt.Item("VchType") = dsGLHD.Tables(0).Rows(IntGLCnt).Item("VchType")
                    DrCrnt.Item("VchNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")
                    DrCrnt.Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                    DrCrnt.Item("GLHeadID") = dsGLHD.Tables(0).Rows(IntGLCnt).Item("GLHeadID")
                    DrCrnt.Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                    DrCrnt.Item("AcctBrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                    If Not dsGLHD.Tables(0).Rows(IntGLCnt).IsNull("ValueDt") Then
                        DrCrnt.Item("ValDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntGLCnt).Item("ValueDt"), cul)
                    Else
                        DrCrnt.Item("ValDt") = dsGLHD.Tables(0).Rows(IntGLCnt).Item("ValueDt")
                    End If
                    If Not dsGLHD.Tables(0).Rows(IntGLCnt).IsNull("AvailDt") Then
                        DrCrnt.Item("AvalDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntGLCnt).Item("AvailDt"), cul)
                    Else
                        DrCrnt.Item("AvalDt") = dsGLHD.Tables(0).Rows(IntGLCnt).Item("AvailDt")
                    End If
                    ' FnAssignDetlDS spells this column GLHeadIdCD; DataTable column lookup falls
                    ' back to a case-insensitive match, so both spellings reach the same column.
                    DrCrnt.Item("TxnType") = dsGLHD.Tables(0).Rows(IntGLCnt).Item("GLHeadIDCD")
                    If dsGLHD.Tables(0).Rows(IntGLCnt).Item("GLHeadIDCD") = "D" Then
                        DrCrnt.Item("DrAmt") = dsGLHD.Tables(0).Rows(IntGLCnt).Item("TxnAmount")
                    Else
                        DrCrnt.Item("DrAmt") = 0
                    End If
                    If dsGLHD.Tables(0).Rows(IntGLCnt).Item("GLHeadIDCD") = "C" Then
                        DrCrnt.Item("CrAmt") = dsGLHD.Tables(0).Rows(IntGLCnt).Item("TxnAmount")
                    Else
                        DrCrnt.Item("CrAmt") = 0
                    End If
                    DrCrnt.Item("CyID") = dsBsns.Tables(0).Rows(HdrID).Item("CyFK")
                    If dsGLHD.Tables(0).Rows(IntGLCnt).IsNull("Narration") Then
                        DrCrnt.Item("Narration") = ""
                    Else
                        DrCrnt.Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(IntGLCnt).Item("Narration"))
                    End If
                    DrCrnt.Item("InitFrom") = "BRS"
                    DrCrnt = Nothing
                End If
            Next
            ' This sets the class field strVchEntry; the entry points keep their own local
            ' strVchEntry and append the returned text to it.
            strVchEntry = FnXMLInAttrFrmt(DsFas)
            Return strVchEntry
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces the DataSet passed by reference with a fresh one holding an empty
    ''' TransactionDetails table of string columns; callers pass the class field DsFas, so the field
    ''' itself is replaced.
    ''' </summary>
    Private Function FnInitDSForFAS(ByRef DsFas As DataSet)
        Try
            DsFas = New DataSet
            DsFas.Tables.Add("TransactionDetails")
            With DsFas.Tables(0).Columns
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
    '''------->>Begin FnAssignHdrDS <<-------
    'This Function is to assign the required values into Header DataSet and also returns the XML 
    '*************************************************************************************
    '* Function Name     :  FnAssignHdrDS
    '* Description       :  To fill Header DataSet and return the XML 
    '*************************************************************************************
    Private Function FnAssignHdrDS(ByVal StrAppTag As String, Optional ByVal HdrID As Integer = 0)
        Try
            Dim DrNwRw As DataRow
            Dim StrXMLHdrAs As String
            ' One row is added but row 0 is filled, so DsHdr must be freshly initialised by
            ' FnInitHdrDS; calling again without a reset would overwrite row 0 and leave an empty
            ' second row.
            DrNwRw = DsHdr.Tables("HeaderLdgr").NewRow()
            DsHdr.Tables("HeaderLdgr").Rows.Add(DrNwRw)
            With DsHdr.Tables(0).Rows(0)
                .Item("BrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                .Item("OprBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                ' TxnID comes from strTxnID and InsGrpID from IntInsGrp, both set by the calling
                ' entry point beforehand; every other value is read from business row HdrID.
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = dsBsns.Tables(0).Rows(HdrID).Item("FASTxnID")
                ' A null GrdRecStatus becomes an empty string, so the update path's "I" test later
                ' compares against text rather than a null.
                If Not dsBsns.Tables(0).Rows(HdrID).IsNull("GrdRecStatus") Then
                    .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(HdrID).Item("GrdRecStatus")
                Else
                    .Item("GrdRecStatus") = ""
                End If

                .Item("InsGrpID") = IntInsGrp
                .Item("JVNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")
                .Item("OprType") = dsBsns.Tables(0).Rows(HdrID).Item("OprType")
                .Item("OprID") = dsBsns.Tables(0).Rows(HdrID).Item("OprID")
                .Item("TxnSrc") = dsBsns.Tables(0).Rows(HdrID).Item("TxnSrc")
                .Item("BusnsDt") = dsBsns.Tables(0).Rows(HdrID).Item("BusnsDt")
                .Item("CrtdDt") = dsBsns.Tables(0).Rows(HdrID).Item("CrtdDt")
                .Item("CrtdBy") = dsBsns.Tables(0).Rows(HdrID).Item("CrtdBy")
                .Item("CyFK") = dsBsns.Tables(0).Rows(HdrID).Item("CyFK")
                .Item("MnLdgrInsGrpID") = dsBsns.Tables(0).Rows(HdrID).Item("MnLdgrInsGrpID")
                .Item("MnLdgrInsGrpSlNo") = dsBsns.Tables(0).Rows(HdrID).Item("MnLdgrInsGrpSlNo")
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = "BRS"
                .Item("RVersion") = ""
                ' Only "N" writes an unapproved header, with Reject empty and SendToEdit "Y"; any
                ' other tag marks it approved and copies LstApprvdBy and LstApprvdDt from the
                ' business row, which must then have those columns.
                If StrAppTag = "N" Then
                    .Item("LstApprvdBy") = ""
                    .Item("LstApprvdDt") = ""
                    .Item("Approve") = "N"
                    .Item("Reject") = ""
                    .Item("SendToEdit") = "Y"
                Else
                    .Item("LstApprvdBy") = dsBsns.Tables(0).Rows(HdrID).Item("LstApprvdBy")
                    .Item("LstApprvdDt") = dsBsns.Tables(0).Rows(HdrID).Item("LstApprvdDt")
                    .Item("Approve") = "Y"
                    .Item("Reject") = "N"
                    .Item("SendToEdit") = "N"
                End If
            End With
            ' The returned XML therefore has a NewDataSet root with one HeaderLdgr element whose
            ' values are attributes.
            DsHdr.DataSetName = "NewDataSet"
            StrXMLHdrAs = FnXMLInAttrFrmt(DsHdr)
            Return StrXMLHdrAs
        Catch
            Throw
        End Try
    End Function

    'This Function is to initialize the Header DataSet
    '*************************************************************************************
    '* Function Name     :  FnInitHdrDS
    '* Description       :  To initialize Header DataSet
    '*************************************************************************************
    Private Function FnInitHdrDS(ByRef DsHdr As DataSet)
        ' Replaces the DataSet passed by reference with a fresh one whose single table is renamed
        ' HeaderLdgr. InsGrpID and the two main-ledger group columns are Int32, so values assigned
        ' to them must convert to integers; all other columns are strings.
        Try
            DsHdr = New DataSet
            DsHdr.Tables.Add("Table")
            DsHdr.Tables(0).TableName = "HeaderLdgr"
            With DsHdr.Tables(0).Columns
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                .Add("InsGrpID", Type.GetType("System.Int32"))
                .Add("JVNo", Type.GetType("System.String"))
                .Add("OprType", Type.GetType("System.String"))
                .Add("OprID", Type.GetType("System.String"))
                .Add("TxnSrc", Type.GetType("System.String"))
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
                .Add("FrmIDH", Type.GetType("System.String"))
                .Add("Ldgr", Type.GetType("System.String"))
                .Add("RVersion", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function
    '''------->>Begin FnAssignDetlDS <<-------
    'This Function is to assign the required values into Detail DataSet and also returns the XML
    '*************************************************************************************
    '* Function Name     :  FnAssignDetlDS
    '* Description       :  To Add more rows and fill the values into Detail
    '*                      DataSet and return the XML
    '*************************************************************************************
    Private Function FnAssignDetlDS(Optional ByVal BrID As String = "")
        Try
            Dim DrNwRw As DataRow
            Dim IntCnt, IntLclSlno, IntSetlmntOptnID As Integer
            Dim StrTxnDetlXML As String
            ' IntLclSlno counts the rows actually added to dsResult and indexes the one being
            ' filled, while IntCnt walks every dsGLHD row, including zero-amount ones that are
            ' skipped.
            IntLclSlno = 0
            IntCnt = 0
            For IntCnt = 0 To (dsGLHD.Tables(0).Rows.Count - 1) Step 1
                If Not CDbl(dsGLHD.Tables(0).Rows(IntCnt).Item("TxnAmount")) = 0 Then

                    DrNwRw = dsResult.Tables("DetailLdgr").NewRow
                    dsResult.Tables("DetailLdgr").Rows.Add(DrNwRw)
                    With dsResult.Tables(0).Rows(IntLclSlno)
                        .Item("OptnType") = dsGLHD.Tables(0).Rows(IntCnt).Item("OptnType")
                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(IntCnt).Item("OptnTypeID")
                        .Item("OptnName") = dsGLHD.Tables(0).Rows(IntCnt).Item("GLHeadName")
                        .Item("OptnID") = dsGLHD.Tables(0).Rows(IntCnt).Item("GLHeadID")
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(IntCnt).Item("GLHeadIdCD")
                        ' TxnIDSubSlNo is the dsGLHD position plus one, so skipped rows leave
                        ' gaps. Example: amounts 100, 0 and 50 give two detail rows numbered 1 and
                        ' 3.
                        .Item("TxnIDSubSlNo") = IntCnt + 1
                        .Item("SetlmntID") = dsGLHD.Tables(0).Rows(IntCnt).Item("SetlmntOptnID")
                        .Item("SetlmntOptnName") = dsGLHD.Tables(0).Rows(IntCnt).Item("SetlmntOptnName")
                        .Item("Amount") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnAmount")
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = dsGLHD.Tables(0).Rows(IntCnt).Item("FASTxnID")
                        If Not dsGLHD.Tables(0).Rows(IntCnt).IsNull("GrdRecStatus") Then
                            .Item("GrdRecStatus") = dsGLHD.Tables(0).Rows(IntCnt).Item("GrdRecStatus")
                        Else
                            .Item("GrdRecStatus") = ""
                        End If

                        .Item("TokenNo") = dsGLHD.Tables(0).Rows(IntCnt).Item("TokenNo")
                        ' A non-blank BRSID is copied untrimmed, unlike FnGenInsLdgrDet. Otherwise
                        ' a BRDID is generated only when BrID is non-empty and the row's
                        ' GrdRecStatus is "NI", "MI" or "I"; the entry points pass the header's
                        ' BrID.
                        .Item("BRDID") = ""
                        If dsGLHD.Tables(0).Columns.Contains("BRSID") = True Then
                            If Not Trim(dsGLHD.Tables(0).Rows(IntCnt).Item("BRSID")) = "" Then
                                .Item("BRDID") = dsGLHD.Tables(0).Rows(IntCnt).Item("BRSID")
                            End If
                        End If
                        If Not BrID = "" And .Item("BRDID") = "" And (.Item("GrdRecStatus") = "NI" Or .Item("GrdRecStatus") = "MI" Or .Item("GrdRecStatus") = "I") Then
                            .Item("BRDID") = FnSetAutoNum("BRDID", strOprBrID)
                        End If

                        ' ContraOprtnID, the Txn fields, Realised, RealisedDt, HdrUnqID,
                        ' InsGrpSlNo and the main-ledger group fields must exist as columns in
                        ' dsGLHD, coming from the GL head or settlement data, or the lookup
                        ' throws.
                        .Item("ContraOprtnID") = dsGLHD.Tables(0).Rows(IntCnt).Item("ContraOprtnID")
                        If Not dsGLHD.Tables(0).Rows(IntCnt).IsNull("ValueDt") Then
                            .Item("ValueDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntCnt).Item("ValueDt"), cul)
                        Else
                            .Item("ValueDt") = dsGLHD.Tables(0).Rows(IntCnt).Item("ValueDt")
                        End If
                        If Not dsGLHD.Tables(0).Rows(IntCnt).IsNull("AvailDt") Then
                            .Item("AvailDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntCnt).Item("AvailDt"), cul)
                        Else
                            .Item("AvailDt") = dsGLHD.Tables(0).Rows(IntCnt).Item("AvailDt")
                        End If
                        If dsGLHD.Tables(0).Rows(IntCnt).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(IntCnt).Item("Narration"))
                        End If
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnBrID")
                        ' TxnJVNo is the class field strJVNo, the same for every detail row of the
                        ' batch.
                        .Item("TxnJVNo") = strJVNo
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnBrID")
                        .Item("TxnPrdID") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnPrdID")
                        .Item("TxnACNo") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnACNo")
                        .Item("TxnChqNo") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnChqNo")
                        If Not dsGLHD.Tables(0).Rows(IntCnt).IsNull("TxnChqDt") Then
                            .Item("TxnChqDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntCnt).Item("TxnChqDt"), cul)
                        Else
                            .Item("TxnChqDt") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnChqDt")
                        End If
                        ' Cheque type and MICR number are copied only when dsGLHD has a
                        ' CBOChequeType column.
                        If Not dsGLHD.Tables(0).Columns("CBOChequeType") Is Nothing Then
                            .Item("TXTMICRNO") = dsGLHD.Tables(0).Rows(IntCnt).Item("TXTMICRNO")
                            .Item("CBOChequeType") = dsGLHD.Tables(0).Rows(IntCnt).Item("CBOChequeType")
                        End If
                        .Item("TxnDraweeBnk") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnDraweeBrn")
                        .Item("TxnInFavourof") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnInFavourof")
                        .Item("Realised") = dsGLHD.Tables(0).Rows(IntCnt).Item("Realised")
                        .Item("RealisedDt") = dsGLHD.Tables(0).Rows(IntCnt).Item("RealisedDt")
                        .Item("HdrUnqID") = dsGLHD.Tables(0).Rows(IntCnt).Item("HdrUnqID")
                        .Item("InsGrpSlNo") = dsGLHD.Tables(0).Rows(IntCnt).Item("InsGrpSlNo")
                        .Item("MnLdgrInsGrpID") = dsGLHD.Tables(0).Rows(IntCnt).Item("MnLdgrInsGrpID")
                        .Item("MnLdgrInsGrpSlNo") = dsGLHD.Tables(0).Rows(IntCnt).Item("MnLdgrInsGrpSlNo")
                        .Item("Ldgr") = "BRS"
                    End With
                    IntLclSlno = IntLclSlno + 1
                End If
            Next
            ' The result is a NewDataSet root holding DetailLdgr elements with attribute values;
            ' with no non-zero rows it holds no DetailLdgr element.
            dsResult.DataSetName = "NewDataSet"
            dsResult.Tables(0).TableName = "DetailLdgr"
            StrTxnDetlXML = FnXMLInAttrFrmt(dsResult)
            Return StrTxnDetlXML

        Catch
            Throw
        End Try
    End Function


    ''' FnInitDetlDS <====
    'This Function is to initialize the Detail DataSet
    '*************************************************************************************
    '* Function Name     :  FnInitDetlDS
    '* Description       :  To initialize Detail DataSet
    '*************************************************************************************
    Private Function FnInitDetlDS(ByRef dsResult As DataSet)
        ' Replaces the DataSet passed by reference with a fresh one holding an empty DetailLdgr
        ' table; TokenNo, InsGrpSlNo and the main-ledger group columns are Int32, the rest
        ' strings. Entry points pass the class field dsResult, while FnGenInsLdgrDet passes its
        ' own local DataSet.
        Try
            dsResult = New DataSet
            dsResult.Tables.Add("DetailLdgr")
            With dsResult.Tables(0).Columns
                .Add("BRDID", Type.GetType("System.String"))
                .Add("OptnType", Type.GetType("System.String"))
                .Add("OptnTypeID", Type.GetType("System.String"))
                .Add("OptnName", Type.GetType("System.String"))
                .Add("OptnID", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
                .Add("TxnIDSubSlNo", Type.GetType("System.String"))
                .Add("SetlmntID", Type.GetType("System.String"))
                .Add("SetlmntOptnName", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                .Add("TokenNo", Type.GetType("System.Int32"))
                .Add("ContraOprtnID", Type.GetType("System.String"))
                .Add("TxnBrID", Type.GetType("System.String"))
                .Add("TxnPrdID", Type.GetType("System.String"))
                .Add("TxnACNo", Type.GetType("System.String"))
                .Add("TxnJVNo", Type.GetType("System.String"))
                .Add("TxnChqNo", Type.GetType("System.String"))
                .Add("TxnChqDt", Type.GetType("System.String"))
                .Add("CBOChequeType", Type.GetType("System.String"))
                .Add("TXTMICRNO", Type.GetType("System.String"))
                .Add("TxnDraweeBnk", Type.GetType("System.String"))
                .Add("TxnDraweeBrn", Type.GetType("System.String"))
                .Add("TxnInFavourof", Type.GetType("System.String"))
                .Add("ValueDt", Type.GetType("System.String"))
                .Add("AvailDt", Type.GetType("System.String"))
                .Add("Narration", Type.GetType("System.String"))
                .Add("Realised", Type.GetType("System.String"))
                .Add("RealisedDt", Type.GetType("System.String"))
                .Add("HdrUnqID", Type.GetType("System.String"))
                .Add("InsGrpSlNo", Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
                .Add("Ldgr", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function

    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, ByVal RowID As Integer, Optional ByVal IsThisRw As String = "Y")
        ' Writes ItmVal into column ItmName of row RowID, or of every row when IsThisRw is not
        ' "Y". A missing column is added as a string only when RowID is 0. Example: RowID 2 on a
        ' table lacking the column throws, RowID 0 adds it first. ItmVal must not be Nothing,
        ' since ToString is called on it.
        Try

            Dim m As Integer
            If RowID = 0 Then
                If DSet.Tables(0).Columns.Contains(ItmName) = False Then
                    DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                End If
            End If
            If IsThisRw = "Y" Then
                DSet.Tables(0).Rows(RowID).Item(ItmName) = ItmVal.ToString
            Else
                For m = 0 To (DSet.Tables(0).Rows.Count - 1) Step 1
                    DSet.Tables(0).Rows(m).Item(ItmName) = ItmVal.ToString
                Next
            End If

        Catch
            Throw
        End Try
    End Function
    Private Function FnSetAutoNum(ByVal strPurpose As String, ByVal strBrID As String) As String

        Dim dsSeq, dsSeqval As DataSet
        Dim strAutoVal As String
        Try
            ' GetNextValue's value is reported back through SetNextValue, and if that reply's
            ' Changed is not "0" its Value replaces it. Example: Value 41, then a reply of Changed
            ' 1 with Value 42, returns 42; with Changed 0 it returns 41. An empty first reply
            ' returns Nothing. strUniqueID must already be set.
            dsSeq = New DataSet
            dsSeqval = New DataSet
            With objseq
                dsSeq = objTdll.FnXMLToDS(.GetNextValue(strUniqueID, strPurpose, strBrID), "")
                If dsSeq.Tables.Count > 0 Then
                    If dsSeq.Tables(0).Rows.Count > 0 Then
                        strAutoVal = dsSeq.Tables(0).Rows(0).Item("Value")
                        dsSeqval = objTdll.FnXMLToDS(.SetNextValue(strUniqueID, strAutoVal, strPurpose, "", strBrID), "")
                        If dsSeqval.Tables(0).Rows(0).Item("Changed") <> "0" Then
                            strAutoVal = dsSeqval.Tables(0).Rows(0).Item("Value")
                        End If

                        FnSetAutoNum = strAutoVal
                        Exit Function
                    End If
                End If
            End With
        Catch
            Throw
        Finally

        End Try


    End Function

    ''' <summary>
    ''' Switches every column of every table in Dset to attribute mapping, a change that stays on
    ''' the passed DataSet, then returns the whole DataSet's XML, in which null cells produce no
    ''' attribute. Dset needs at least one table, since Tables(0) is the route to the DataSet.
    ''' </summary>
    Private Function FnXMLInAttrFrmt(ByVal Dset As DataSet) As String
        Try
            Dim dcol As New DataColumn
            Dim i As Integer
            For i = 0 To (Dset.Tables.Count - 1) Step 1
                For Each dcol In Dset.Tables(i).Columns
                    dcol.ColumnMapping = MappingType.Attribute
                Next
            Next
            Return Dset.Tables(0).DataSet.GetXml
        Catch
            Throw
        End Try
    End Function
End Class
