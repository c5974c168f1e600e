#Region "Imports"

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONO.DAL_WELNONO
Imports WELNONO.FAS
Imports WELNONO.DALAppropriation
Imports WELNONOFRW.FRW.TTSeqCreator
Imports TTDataAccess.FRW.TTDataAccess
#End Region

Partial Public Class clsDEPInstLdgrPosting

    ''' <summary>
    ''' Supplies the FnXMLToDS, FnDSToXML and FnXMLInAttrFrmt calls used to parse incoming XML and
    ''' to serialise built records. The private FnXMLInAttrFrmt near the end of this class is a
    ''' different method, and the entry points use it for header, detail and FAS XML.
    ''' </summary>
    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objVchEntry As New FAS.clsDAL_VoucherEntry
    ''' <summary>
    ''' Used only by FnSetAutoNum, which reads the next value of a named sequence with GetNextValue
    ''' and then stores it back with SetNextValue.
    ''' </summary>
    Private objseq As New DAComCon_SeqCreator
    Private objTxn As New DAComCon
    Private objApprval As New TTUnAuthorized
    ''' <summary>
    ''' GetTagValue reads the NewDataSet element of each row's FAS XML, so that the per-row results
    ''' can be joined into one strFasRecs string.
    ''' </summary>
    Private objXMLMsg As New clsXMLMessage
    ''' <summary>
    ''' Encode is applied to narration text before it is written into detail or FAS rows, both here
    ''' and in the FnGen* builders.
    ''' </summary>
    Private objEncodr As New Encoder
    Private objBRVld As New BRValidation.ClsBRValidation
    ''' <summary>
    ''' FnGetODAmt on this object returns the per-option amounts that FnBuildDetlXML spreads over
    ''' the GL head rows of each settlement.
    ''' </summary>
    Private ObjApprptn As New DALAppropriation.clsDALAppropriation
    ''' <summary>
    ''' Provides the transfer-menu lookup that decides whether a charge is posted, and prepares the
    ''' DsChrgXMlDS set that the charge XML is built in.
    ''' </summary>
    Private ObjCtoLdgr As New clsCommonToLdgr
    ''' <summary>
    ''' Fn_SAM_sOnTxnDmdChrg_INS on this object posts the single charge row built in the insert and
    ''' approve loops.
    ''' </summary>
    Private objDmdChrg As New clsDmdChrgCalc
    ''' <summary>
    ''' Banking service object behind transaction-ID allocation, charge and options lookups, the
    ''' interest-purpose call and the final FnCallFrmILP posting. It also receives the screen
    ''' caption schema before that posting.
    ''' </summary>
    Private objBnkSys As New DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Culture used by Convert.ToString whenever a date-like field is turned into text, so dates in
    ''' the built XML follow hi-IN formatting, not the server's current culture.
    ''' </summary>
    Private cul As New System.Globalization.CultureInfo("hi-IN", True)

    Private colParam, colParamName As Collection
    ''' <summary>
    ''' Business input parsed to a DataSet. Table 0 has one row per header entry, and the helpers
    ''' address that table by row index (the HdrID argument), so its row order must not change
    ''' during a call.
    ''' </summary>
    Private dsBsns As DataSet
    ''' <summary>
    ''' Working table of GL head rows for the current business row. FnBuildDetlXML fills it, and
    ''' FnAssignDetlDS and FnBuildFASRecs read it. The entry points replace it with an empty one
    ''' before each row.
    ''' </summary>
    Private dsGLHD As DataSet
    ''' <summary>
    ''' DetailLdgr set for the current business row. FnInitDetlDS recreates it and FnAssignDetlDS
    ''' fills and serialises it.
    ''' </summary>
    Private dsResult As DataSet
    Private dsobj As DataSet
    ''' <summary>
    ''' HeaderLdgr set for the current business row, recreated by FnInitHdrDS and filled in its
    ''' first row by FnAssignHdrDS.
    ''' </summary>
    Private DsHdr As DataSet
    Private DsDet As DataSet
    ''' <summary>
    ''' Result of FnGetODAmt for the current settlement. Its OptnTypeID and OptnAmt columns supply
    ''' the amounts written into dsGLHD.
    ''' </summary>
    Private dsTXNAmt As DataSet
    ''' <summary>
    ''' TransactionDetails set shared by FnBuildFASRecs and the FnGenFAS* builders. Each of them, or
    ''' its caller, resets it through FnInitDSForFAS before adding rows.
    ''' </summary>
    Private DsFas As DataSet
    ''' <summary>
    ''' Settlement input for the current call. Its rows are linked to business rows through
    ''' HdrUnqID, and all of its columns are copied onto the GL head rows.
    ''' </summary>
    Private DsSetlmnt As DataSet
    Private DsHdrUnqId As DataSet
    Private DsApproval As DataSet
    Private DsSetl As DataSet
    ''' <summary>
    ''' Head rows returned by the options or GL-head lookup for one settlement inside
    ''' FnBuildDetlXML.
    ''' </summary>
    Private DsTest As DataSet
    ''' <summary>
    ''' One DTbl row per processed business row, each holding that row's combined header-and-detail
    ''' XML in DSet. It is handed to FnCallFrmILP together with the concatenated string form.
    ''' </summary>
    Private DsLdgr As DataSet
    ''' <summary>
    ''' DsChrgXMlDS holds the single ITEMDET row of a charge posting. DSChrgID holds the charges
    ''' returned by Fn_SAM_sGetChrgs.
    ''' </summary>
    Private DsChrgXMlDS, DSChrgID As DataSet
    Private drFlds As DataRow
    Private intSlno As Integer = 1
    ''' <summary>
    ''' dblTotal is the sum of the non-zero detail amounts, reset and recomputed by FnAssignDetlDS.
    ''' It is passed to Fn_SAM_sGetIntCalcPurpose for the same business row.
    ''' </summary>
    Private intRet As Integer = -1, dblTotal As Double, strActMnuId As String
    Private StrChrg, StrChrgXML As String, StrRet(2) As String, intiFAS As Integer, intResult, p_Result As Integer
    ''' <summary>
    ''' IntIGrpSlNo carries the group serial number from one business row to the next inside the
    ''' insert and approve loops, and is returned in element 3 of the result.
    ''' </summary>
    Private intBsns, intGLHD, intcnt As Integer, IntIGrpSlNo As Integer
    ''' <summary>
    ''' StrLclRet is shared: the entry points, the charge and interest-purpose calls and
    ''' FnBuildDetlXML's lookups all overwrite it. StrLclRetIns is the four-element array handed
    ''' back to callers, and because it is a field, elements that a call does not set keep their
    ''' earlier values.
    ''' </summary>
    Private strHdrFldsList(), StrLclRet(2), StrOprType(), StrLclRetIns(3) As String
    ''' <summary>
    ''' IntInsGrp is declared String here, so the group number from FnSetAutoNum or from InsGrpID is
    ''' kept as text. strTxnID is read by FnAssignHdrDS and FnAssignDetlDS, so it must be set before
    ''' they run.
    ''' </summary>
    Private strOprID, strVchEntry, strUsrID, StrLogDt, StrAppTag, strBusnDt, strOprBrID, IntInsGrp, strJVNo, strFASTxnID, StrSetlmntID, strTxnID, strUniqueID As String
    Private ScrCaptnSchema As String
    ''' <summary>
    ''' Appropriation XML built up by FnBuildDetlXML across the header rows of one posting call. The
    ''' entry points copy it into strAppropXml for the ledger call.
    ''' </summary>
    Dim StrOppApprXML As String
    ''' <summary>
    ''' Caption schema that the entry points copy to objBnkSys.ScrXmlCaption just before calling
    ''' FnCallFrmILP. Set it before posting.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal Value As String)
            ScrCaptnSchema = Value
        End Set
    End Property
    ''' <summary>
    ''' Insert path. For the business rows in turn it builds the header and detail XML and appends
    ''' it to DsLdgr and strDtlAssignLdgr. When Apprv is "Y" it also gathers FAS voucher XML, posts
    ''' a transfer charge if one is configured and calls Fn_SAM_sGetIntCalcPurpose for each row. A
    ''' "0" from the charge or interest-purpose call ends the loop and its message is returned.
    ''' Otherwise FnCallFrmILP receives all rows in mode "NC". The result holds the status code, the
    ''' message, the FAS XML and the serial number reached.
    ''' </summary>
    Public Function FnInsertInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, _
                                          ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()

        Try
            Dim intBsns As Integer
            Dim StrReturn(2) As String
            Dim dsTemp As DataSet
            Dim dsXml, dsDtl, XmlDs, dsSet As DataSet
            Dim dr As DataRow
            Dim dtGLDtl As DataTable
            Dim strHdrDtls, strDetlDtls As String
            Dim strFasRecs, strDtlAssignLdgr, strHdrAssignLdgr As String
            Dim strDataSetName, strXmlattr As String
            Dim strTxnsID, strContraXML, StrContraType As String
            Dim StrOprType As String

            ' The shared DataSets are reset so nothing from an earlier call on this instance is
            ' reused. dtGLDtl is replaced again with a copy for each row further down.
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            XmlDs = New DataSet
            dsSet = New DataSet
            dtGLDtl = New DataTable
            dtGLDtl = New DataTable("Table")
            ' Seeding element 0 with "-1" means that, if nothing else overwrites StrLclRet, the
            ' check after the loop still makes the ledger call. FnBuildDetlXML overwrites this
            ' field with its lookup results, so when Apprv is "N" that check sees the last
            ' lookup's code.
            StrLclRet(0) = "-1"
            DsLdgr = New DataSet
            ' DSet receives the attribute-format XML of one business row: its HeaderLdgr table
            ' plus a copy of its DetailLdgr table.
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))

            ' Only table 0 of each input is read. Settlement rows are matched to business rows by
            ' HdrUnqID inside FnBuildDetlXML, not by position.
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            ' Branch, business date, creator, creation date and the Lang value (kept as
            ' strDataSetName) are taken from row 0 and used for every row of the call, so the rows
            ' of one call are expected to share them.
            strOprBrID = dsBsns.Tables(0).Rows(0)("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0)("BusnsDt")
            strUsrID = dsBsns.Tables(0).Rows(0)("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0)("CrtdDt")
            strDataSetName = dsBsns.Tables(0).Rows(0)("Lang")
            ' strUniqueID is the field that FnBuildDetlXML and FnSetAutoNum read, so it has to be
            ' assigned before either of them runs.
            strUniqueID = StrUnqID
            StrOppApprXML = ""
            ' The local intBsns hides the field of the same name and is still 0 here, so the JV
            ' number and the group check below both read row 0.
            strJVNo = dsBsns.Tables(0).Rows(intBsns)("JVNo")

            ' A group ID of 0 means none was supplied, so a new number is drawn from the "IGRP"
            ' sequence for the operating branch. Otherwise the supplied ID is kept, and the one
            ' value goes into the header of every row.
            If dsBsns.Tables(0).Rows(intBsns)("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(intBsns)("InsGrpID")
            End If
            strDtlAssignLdgr = ""
            ' The row index also serves as HdrID for the helpers. The serial-number logic below
            ' depends on index 0 being processed first.
            For intBsns = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(intBsns)("OprID")
                ' The operation type is looked up for each row and written into dsBsns as column
                ' OprType, which FnAssignHdrDS reads next. FnAssignToDS creates that column when
                ' row 0 is handled.
                StrOprType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(intBsns)("OprID"))
                ' Fresh header and detail sets are needed for each row: FnAssignHdrDS adds a row
                ' but fills only row 0, so a reused set would keep an extra row.
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                FnAssignToDS(dsBsns, "OprType", StrOprType, intBsns)
                ' dsGLHD gets one empty table with no columns. FnBuildDetlXML adds the columns
                ' while it writes the first row, and FnAssignDetlDS and FnBuildFASRecs read the
                ' result.
                dsGLHD = New DataSet
                Dim IntGLTb As New DataTable
                dsGLHD.Tables.Add(IntGLTb)

                ' When FuncGetTxnID returns "-1", FuncSetTxnID is called with element 2 of that
                ' result, and a "-1" from that second call puts its element 1 into strTxnID. In
                ' any other case strTxnID keeps whatever an earlier row or call left in the field.
                StrReturn = objBnkSys.FuncGetTxnID(StrUnqID, "DEPTXN", strOprBrID, strBusnDt)
                If StrReturn(0) = "-1" Then
                    StrReturn = objBnkSys.FuncSetTxnID(StrUnqID, "DEPTXN", strOprBrID, StrReturn(2), strBusnDt)
                    If StrReturn(0) = "-1" Then strTxnID = StrReturn(1)
                End If

                ' The order matters. The header XML is built first, FnBuildDetlXML then fills
                ' dsGLHD for this row, and FnAssignDetlDS turns it into detail XML and sets
                ' dblTotal for the interest-purpose call below.
                strHdrDtls = FnAssignHdrDS(Apprv, intBsns)
                FnBuildDetlXML(intBsns, StrOprType)
                strDetlDtls = FnAssignDetlDS()

                ' DsFas is reset before FnBuildFASRecs so the returned XML holds only this row's
                ' vouchers. Its NewDataSet content is then appended to strFasRecs, which starts as
                ' Nothing and is treated as empty by &=.
                If Apprv = "Y" Then
                    FnInitDSForFAS(DsFas)
                    strFasRecs &= objXMLMsg.GetTagValue(FnBuildFASRecs(intBsns), "NewDataSet")
                End If

                ' Both XML strings are parsed back, and the detail table is copied before being
                ' added because a DataTable can belong to only one DataSet. The result is one set
                ' with HeaderLdgr and DetailLdgr.
                dsXml = objTdll.FnXMLToDS(strHdrDtls, "")
                dsDtl = objTdll.FnXMLToDS(strDetlDtls, "")
                dtGLDtl = dsDtl.Tables(0).Copy
                dsXml.Tables.Add(dtGLDtl)
                ' The combined XML becomes a new DTbl row and is also appended to
                ' strDtlAssignLdgr, which keeps the two forms passed to FnCallFrmILP in step.
                strXmlattr = FnXMLInAttrFrmt(dsXml)
                dr = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(dr)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = strXmlattr
                strDtlAssignLdgr &= strXmlattr
                'CALLING CHARGES CONFIG  IF EXISTS  WHEN TRANSFERING AMOUNT TO ANOTHER A/C
                If Apprv = "Y" Then
                    ' The transfer menu is looked up from the operation and from the contra
                    ' operation and settlement of the first detail line. An empty result means no
                    ' charge is posted. Rows(0) needs at least one detail line for this row.
                    strActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, dsDtl.Tables("DetailLdgr").Rows(0)("ContraOprtnID"), dsDtl.Tables("DetailLdgr").Rows(0)("SetlmntID"))
                    If strActMnuId <> "" Then
                        ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                        ' Charges are requested for the header's branch, product and account on
                        ' the business date. An XML with no tables, or with an empty first table,
                        ' skips the charge posting.
                        StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strActMnuId, strOprID, dsDtl.Tables("DetailLdgr").Rows(0)("SetlmntID"), dsXml.Tables("HeaderLdgr").Rows(0)("BrID"), dsXml.Tables("HeaderLdgr").Rows(0)("PrdID"), dsXml.Tables("HeaderLdgr").Rows(0)("AcctID"), strBusnDt)
                        DSChrgID = objTdll.FnXMLToDS(StrChrg, "")
                        If DSChrgID.Tables.Count > 0 Then
                            If DSChrgID.Tables(0).Rows.Count > 0 Then
                                ' One ITEMDET row is filled from the header and from the first
                                ' charge row returned. The rows of the first table are cleared
                                ' after serialising, so the set is empty if it is used again.
                                drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow
                                DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("BrID") = dsXml.Tables("HeaderLdgr").Rows(0)("BrID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdID") = dsXml.Tables("HeaderLdgr").Rows(0)("PrdID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("AcctID") = dsXml.Tables("HeaderLdgr").Rows(0)("AcctID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("CyID") = dsXml.Tables("HeaderLdgr").Rows(0)("CyFK")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("TxnAmount") = DSChrgID.Tables(0).Rows(0)("Amt")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdChrgID") = DSChrgID.Tables(0).Rows(0)("PrdChrgID")
                                StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                                DsChrgXMlDS.Tables(0).Rows.Clear()
                                ' The charge is posted with zeros for the four numeric arguments
                                ' and the charge's PrdChrgID, using the XML built just above.
                                StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, dsXml.Tables("HeaderLdgr").Rows(0)("BrID"), dsXml.Tables("HeaderLdgr").Rows(0)("PrdID"), dsXml.Tables("HeaderLdgr").Rows(0)("AcctID"), StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0, DSChrgID.Tables(0).Rows(0)("PrdChrgID"), "")
                                ' A "0" here leaves the outer business-row loop and keeps the
                                ' message as the returned text. Because StrLclRet(0) is then "0",
                                ' the FnCallFrmILP call after the loop is skipped.
                                If StrLclRet(0) = "0" Then
                                    StrRet(0) = StrLclRet(0)
                                    strHdrAssignLdgr = StrLclRet(1)
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                    ' The group serial number starts from row 0's LstIGrpSlNo plus 1 on the first
                    ' row and advances by one per row.
                    If intBsns = 0 Then IntIGrpSlNo = dsBsns.Tables(0).Rows(0)("LstIGrpSlNo") + 1
                    ' Called with the header's branch, product and account, the first detail
                    ' line's value date, dblTotal from FnAssignDetlDS, the group ID and the
                    ' current serial number.
                    StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, StrOprType, dsXml.Tables(0).Rows(0)("BrID"), dsXml.Tables(0).Rows(0)("PrdID"), dsXml.Tables(0).Rows(0)("AcctID"), strBusnDt, dsDtl.Tables("DetailLdgr").Rows(0)("ValueDt"), strUsrID, dblTotal, strDataSetName, IntInsGrp, IntIGrpSlNo)
                    ' A "0" ends the loop in the same way as a charge result of "0", and its
                    ' element 1 becomes the message returned.
                    If StrLclRet(0) = "0" Then
                        strHdrAssignLdgr = StrLclRet(1)
                        Exit For
                    Else
                        ' The next row takes the next serial number, and the last one is returned
                        ' in element 3 of the result.
                        IntIGrpSlNo = IntIGrpSlNo + 1
                    End If
                End If
            Next

            ' The ByVal strAppropXml is overwritten with the XML built by FnBuildDetlXML, so
            ' whatever the caller passed is not what reaches the ledger call.
            strAppropXml = StrOppApprXML
            If StrLclRet(0) <> "0" Then
                objBnkSys.ScrXmlCaption = ScrCaptnSchema
                ' One call posts all the collected rows. It receives the "DEP" ledger code, the
                ' concatenated XML, DsLdgr, the approval flag, the mode "NC", the last row's
                ' OprID, the appropriation XML, strDataSetName and the override flag. Its element
                ' 1 becomes the returned message.
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "DEP", strDtlAssignLdgr, DsLdgr, Apprv, "NC", strOprID, strAppropXml, strDataSetName, AllowOverride)
                strHdrAssignLdgr = StrLclRet(1)
            End If

            ' StrLclRet(0) is compared with the number 0, so VB converts the string to a number
            ' and "-1" takes a non-zero branch. An Apprv other than "Y" or "N" together with a
            ' non-zero code matches no branch, and StrLclRetIns keeps the values of the previous
            ' call.
            If (Apprv = "N" And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strHdrAssignLdgr
                StrLclRetIns(2) = ""
            ElseIf (Apprv = "Y" And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strHdrAssignLdgr
                ' The FAS XML and the serial number are returned only on this branch. The "0"
                ' branch does not clear element 3, which keeps its earlier value.
                StrLclRetIns(2) = strFasRecs
                StrLclRetIns(3) = IntIGrpSlNo
            ElseIf (StrLclRet(0) = 0) Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strHdrAssignLdgr
                StrLclRetIns(2) = ""
            End If

            Return StrLclRetIns

        Catch

            Throw

        End Try

    End Function
    ''' <summary>
    ''' Update path. It builds rows in the same way as the insert, but makes no charge or
    ''' interest-purpose calls. It builds FAS XML only when Apprv is "Y", allocates a new
    ''' transaction ID only for rows whose header status is "I", and always makes the FnCallFrmILP
    ''' call, in mode "MC".
    ''' </summary>
    Public Function FnUpdateInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, _
                                          ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()

        Try
            Dim intBsns As Integer
            Dim dr As DataRow
            Dim StrGLXML As String
            Dim dsTemp, dsSet As DataSet
            Dim StrReturn(2) As String
            Dim dsXml, dsDtl, XmlDs As DataSet
            Dim dtGLDtl As DataTable
            Dim strHdrDtls, strDetlDtls, strDtlAssignLdgr, strHdrAssignLdgr, strDataSetName, strXmlattr, strFasRecs As String
            Dim StrOprType As String

            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            XmlDs = New DataSet
            dsSet = New DataSet
            dtGLDtl = New DataTable
            dtGLDtl = New DataTable("Table")
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))

            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            ' OprID is also read from row 0 here, but the loop overwrites it for each row, so the
            ' last row's OprID is the one passed to FnCallFrmILP.
            strOprBrID = dsBsns.Tables(0).Rows(0)("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0)("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0)("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0)("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0)("CrtdDt")
            strDataSetName = dsBsns.Tables(0).Rows(0)("Lang")
            strUniqueID = StrUnqID
            StrOppApprXML = ""

            ' The local intBsns is still 0 at this point, so row 0 decides whether a new group
            ' number is drawn from the "IGRP" sequence.
            If dsBsns.Tables(0).Rows(intBsns)("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(intBsns)("InsGrpID")
            End If
            For intBsns = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(intBsns)("OprID")
                StrOprType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(intBsns)("OprID"))
                FnAssignToDS(dsBsns, "OprType", StrOprType, intBsns)

                dsGLHD = New DataSet
                Dim IntGLTb As New DataTable
                dsGLHD.Tables.Add(IntGLTb)

                ' strTxnID is cleared for each row, so rows not marked "I" carry an empty TxnID in
                ' both header and detail.
                strTxnID = ""
                strFASTxnID = dsBsns.Tables(0).Rows(intBsns)("FASTxnID")

                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                strHdrDtls = FnAssignHdrDS(Apprv, intBsns)
                FnBuildDetlXML(intBsns, StrOprType)
                strDetlDtls = FnAssignDetlDS()

                If (Apprv = "Y") Then
                    FnInitDSForFAS(DsFas)
                    strFasRecs &= objXMLMsg.GetTagValue(FnBuildFASRecs(intBsns), "NewDataSet")
                End If

                dsXml = objTdll.FnXMLToDS(strHdrDtls, "")
                dsDtl = objTdll.FnXMLToDS(strDetlDtls, "")

                ' A null GrdRecStatus skips the allocation. After allocation, mode "N" of
                ' FnAssignToDS writes TxnID into every row of the header and detail tables.
                ' Because RowID is 1, no column is created, so TxnID must already be present in
                ' both parsed sets.
                If Not IsDBNull(dsXml.Tables(0).Rows(0)("GrdRecStatus")) Then
                    If dsXml.Tables(0).Rows(0)("GrdRecStatus") = "I" Then
                        StrReturn = objBnkSys.FuncGetTxnID(StrUnqID, "DEPTXN", strOprBrID, strBusnDt)
                        If StrReturn(0) = "-1" Then
                            StrReturn = objBnkSys.FuncSetTxnID(StrUnqID, "DEPTXN", strOprBrID, StrReturn(2), strBusnDt)
                            If StrReturn(0) = "-1" Then strTxnID = StrReturn(1)
                        End If
                        FnAssignToDS(dsXml, "TxnID", strTxnID, 1, "N")
                        FnAssignToDS(dsDtl, "TxnID", strTxnID, 1, "N")
                    End If
                End If

                ' As in the insert, the detail table is copied into the header set, and the
                ' combined XML goes both into DsLdgr and into strDtlAssignLdgr.
                dtGLDtl = dsDtl.Tables(0).Copy
                dsXml.Tables.Add(dtGLDtl)
                strXmlattr = FnXMLInAttrFrmt(dsXml)
                dr = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(dr)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = strXmlattr
                strDtlAssignLdgr &= strXmlattr
            Next
            ' The caller's strAppropXml is again replaced by the appropriation XML built during
            ' this call.
            strAppropXml = StrOppApprXML
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' No "0" check comes first here, so the ledger call is made in every update. Its code
            ' and message alone decide the result.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "DEP", strDtlAssignLdgr, DsLdgr, Apprv, "MC", strOprID, strAppropXml, strDataSetName, AllowOverride)
            strHdrAssignLdgr = StrLclRet(1)

            ' The result mapping is the insert's, except that element 3 is never set here and so
            ' keeps whatever an earlier call on this instance stored.
            If (Apprv = "N" And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strHdrAssignLdgr
                StrLclRetIns(2) = ""
            ElseIf (Apprv = "Y" And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strHdrAssignLdgr
                StrLclRetIns(2) = strFasRecs
            ElseIf (StrLclRet(0) = 0) Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strHdrAssignLdgr
                StrLclRetIns(2) = ""

            End If

            Return StrLclRetIns

        Catch

            Throw

        End Try

    End Function
    ''' <summary>
    ''' Approve path. The group ID, JV number and FAS transaction ID come from row 0 with no
    ''' auto-numbering fallback. FAS XML is built for every row whatever Apprv is, and the charge
    ''' and interest-purpose steps run for every row unless a "0" stops the loop. The ledger call is
    ''' skipped after a "0"; otherwise it passes "A" as both the approval flag and the mode.
    ''' </summary>
    Public Function FnApproveInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, _
                                            ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()

        Try
            Dim intBsns As Integer
            Dim dr As DataRow
            Dim dsTemp As DataSet
            Dim dsXml, dsDtl, XmlDs, dsSet As DataSet
            Dim dtGLDtl As DataTable
            Dim i As Integer
            Dim StrReturn(2) As String
            Dim strHdrDtls, strDetlDtls, strDataSetName, strXmlattr As String
            Dim strDtlAssignLdgr, strHdrAssignLdgr, strFasRecs As String
            Dim StrOprType As String


            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            dtGLDtl = New DataTable
            XmlDs = New DataSet
            dsSet = New DataSet
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))

            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")

            strOprBrID = dsBsns.Tables(0).Rows(0)("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0)("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0)("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0)("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0)("CrtdDt")
            ' The supplied InsGrpID is used as it is, even when it is 0, because FnSetAutoNum is
            ' not called on this path.
            IntInsGrp = dsBsns.Tables(0).Rows(0)("InsGrpID")
            strJVNo = dsBsns.Tables(0).Rows(0)("JVNo")
            strFASTxnID = dsBsns.Tables(0).Rows(0)("FASTxnID")
            strDataSetName = dsBsns.Tables(0).Rows(0)("Lang")
            strUniqueID = StrUnqID
            StrOppApprXML = ""

            For intBsns = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(intBsns)("OprID")
                StrOprType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(intBsns)("OprID"))
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                ' strTxnID is set to a single space for each row, and FnAssignHdrDS and
                ' FnAssignDetlDS write that value as TxnID.
                strTxnID = " "
                dsGLHD = New DataSet
                Dim IntGLTb As New DataTable
                dsGLHD.Tables.Add(IntGLTb)
                FnAssignToDS(dsBsns, "OprType", StrOprType, intBsns)

                strHdrDtls = FnAssignHdrDS(Apprv, intBsns)
                FnBuildDetlXML(intBsns, StrOprType)
                strDetlDtls = FnAssignDetlDS()
                'APPROVED ENTRIES AND FAS Y/N ARE COLLECTED TO PASS IT TO FAS SYSTEM
                FnInitDSForFAS(DsFas)
                ' DsFas is reset on the line above, so this XML holds only the current row's
                ' vouchers before being appended to strFasRecs.
                strFasRecs &= objXMLMsg.GetTagValue(FnBuildFASRecs(intBsns), "NewDataSet")
                dsXml = objTdll.FnXMLToDS(strHdrDtls, "")
                dsDtl = objTdll.FnXMLToDS(strDetlDtls, "")
                dtGLDtl = dsDtl.Tables(0).Copy
                dsXml.Tables.Add(dtGLDtl)
                strXmlattr = FnXMLInAttrFrmt(dsXml)
                dr = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(dr)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = strXmlattr
                strDtlAssignLdgr &= strXmlattr
                'CALLING CHARGES CONFIG  IF EXISTS  WHEN TRANSFERING AMOUNT TO ANOTHER A/C
                strActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, dsDtl.Tables("DetailLdgr").Rows(0)("ContraOprtnID"), dsDtl.Tables("DetailLdgr").Rows(0)("SetlmntID"))
                ' As in the insert, an empty menu ID skips charging. Otherwise only the first
                ' charge row returned is posted, and a "0" result leaves the loop.
                If strActMnuId <> "" Then
                    ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                    StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strActMnuId, strOprID, dsDtl.Tables("DetailLdgr").Rows(0)("SetlmntID"), dsXml.Tables("HeaderLdgr").Rows(0)("BrID"), dsXml.Tables("HeaderLdgr").Rows(0)("PrdID"), dsXml.Tables("HeaderLdgr").Rows(0)("AcctID"), strBusnDt)
                    DSChrgID = objTdll.FnXMLToDS(StrChrg, "")
                    If DSChrgID.Tables.Count > 0 Then
                        If DSChrgID.Tables(0).Rows.Count > 0 Then
                            drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow
                            DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("BrID") = dsXml.Tables("HeaderLdgr").Rows(0)("BrID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdID") = dsXml.Tables("HeaderLdgr").Rows(0)("PrdID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("AcctID") = dsXml.Tables("HeaderLdgr").Rows(0)("AcctID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("CyID") = dsXml.Tables("HeaderLdgr").Rows(0)("CyFK")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("TxnAmount") = DSChrgID.Tables(0).Rows(0)("Amt")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdChrgID") = DSChrgID.Tables(0).Rows(0)("PrdChrgID")
                            StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                            DsChrgXMlDS.Tables(0).Rows.Clear()
                            StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, dsXml.Tables("HeaderLdgr").Rows(0)("BrID"), dsXml.Tables("HeaderLdgr").Rows(0)("PrdID"), dsXml.Tables("HeaderLdgr").Rows(0)("AcctID"), StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0, DSChrgID.Tables(0).Rows(0)("PrdChrgID"), "")
                            If StrLclRet(0) = "0" Then
                                StrRet(0) = StrLclRet(0)
                                strHdrAssignLdgr = StrLclRet(1)
                                Exit For
                            End If
                        End If
                    End If
                End If
                ' Row 0 seeds the serial number from LstIGrpSlNo plus one. Later rows go on from
                ' the value left by the previous row's increment.
                If intBsns = 0 Then IntIGrpSlNo = dsBsns.Tables(0).Rows(0)("LstIGrpSlNo") + 1
                StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, StrOprType, dsXml.Tables(0).Rows(0)("BrID"), dsXml.Tables(0).Rows(0)("PrdID"), dsXml.Tables(0).Rows(0)("AcctID"), strBusnDt, dsDtl.Tables("DetailLdgr").Rows(0)("ValueDt"), strUsrID, dblTotal, strDataSetName, IntInsGrp, IntIGrpSlNo)
                If StrLclRet(0) = "0" Then
                    strHdrAssignLdgr = StrLclRet(1)
                    Exit For
                Else
                    IntIGrpSlNo = IntIGrpSlNo + 1
                End If
            Next
            strAppropXml = StrOppApprXML
            ' Only when neither the charge step nor the interest-purpose step returned "0" is the
            ' ledger call made, with "A" in place of both the approval flag and the mode.
            If StrLclRet(0) <> "0" Then
                objBnkSys.ScrXmlCaption = ScrCaptnSchema
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "DEP", strDtlAssignLdgr, DsLdgr, "A", "A", strOprID, strAppropXml, strDataSetName, AllowOverride)
                strHdrAssignLdgr = StrLclRet(1)
            End If
            ' Apprv still decides the shape of the result: with "Y" and a non-zero code the FAS
            ' XML and serial number are returned, with "N" only the message.
            If (Apprv = "N" And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strHdrAssignLdgr
                StrLclRetIns(2) = ""
            ElseIf (Apprv = "Y" And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strHdrAssignLdgr
                StrLclRetIns(2) = strFasRecs
                StrLclRetIns(3) = IntIGrpSlNo
            ElseIf (StrLclRet(0) = 0) Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strHdrAssignLdgr
                StrLclRetIns(2) = ""
            End If

            Return StrLclRetIns

        Catch

            Throw

        End Try

    End Function
    ''' <summary>
    ''' Builds a one-row HeaderLdgr XML for row introwcnt of dsHdr. Branch, product, account, DDCID,
    ''' GrdRecStatus and TxnSrc come from that row; the IDs, dates, user and currency come from the
    ''' arguments. strAppTag "Y" marks the row approved by "Auto" at strLogDt. Any other value
    ''' leaves it unapproved and flagged SendToEdit.
    ''' </summary>
    Public Function FnRtnHdrXmlString(ByVal strUnqID As String, ByVal introwcnt As Int32, ByVal dsHdr As DataSet, ByVal IntInsGrpID As String, ByVal strAppTag As String, _
                    ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strOprBrID As String, ByVal strJVNo As String, ByVal strOprID As String, _
                    ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strCyID As String) As String

        Dim StrOprType(2) As String
        Dim dr As DataRow
        Try
            Dim DBTable As DataTable
            Dim DSTemp As DataSet
            ' FnInitHdrDS assigns its ByRef argument, so the local DSTemp comes back as a fresh,
            ' empty HeaderLdgr set.
            FnInitHdrDS(DSTemp)
            dr = DSTemp.Tables(0).NewRow
            DSTemp.Tables(0).Rows.Add(dr)
            DSTemp.DataSetName = "NewDataSet"
            ' OprType is taken from element 1 of the array that FnSAM_sSelOprtnType returns for
            ' the operation.
            StrOprType = FnSAM_sSelOprtnType(strUnqID, strOprID)
            With DSTemp.Tables(0).Rows(0)
                .Item("BrID") = dsHdr.Tables(0).Rows(introwcnt).Item("BrID")
                .Item("PrdID") = dsHdr.Tables(0).Rows(introwcnt).Item("PrdID")
                .Item("AcctID") = dsHdr.Tables(0).Rows(introwcnt).Item("AcctID")
                .Item("OprBrID") = strOprBrID
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = strFASTxnID
                .Item("InsGrpID") = IntInsGrpID
                ' DDCID is copied only when the source has that column. Otherwise the column is
                ' removed after the With block, so the output has no DDCID.
                If dsHdr.Tables(0).Columns.Contains("DDCID") Then .Item("DDCID") = dsHdr.Tables(0).Rows(introwcnt).Item("DDCID")
                .Item("GrdRecStatus") = dsHdr.Tables(0).Rows(introwcnt).Item("GrdRecStatus")
                .Item("JVNo") = strJVNo
                .Item("OprID") = strOprID
                .Item("TxnSrc") = dsHdr.Tables(0).Rows(introwcnt).Item("TxnSrc")
                .Item("OprType") = StrOprType(1)
                .Item("BusnsDt") = strBusnDt
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("CyFK") = strCyID
                .Item("MnLdgrInsGrpID") = 0
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = "DEP"
                .Item("RVersion") = ""
                ' Only "Y" gives the auto-approved flags. The else branch sets Reject to "N" as
                ' well, which differs from FnAssignHdrDS, where it is left empty.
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
            If Not dsHdr.Tables(0).Columns.Contains("DDCID") Then DSTemp.Tables(0).Columns.Remove("DDCID")
            ' The XML is produced by the helper object's FnXMLInAttrFrmt, not by the private
            ' method of the same name in this class.
            Return objTdll.FnXMLInAttrFrmt(DSTemp)

        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Same as FnRtnHdrXmlString, except that GrdRecStatus is set to "U" instead of being copied
    ''' from dsHdr.
    ''' </summary>
    Public Function FnRtnHdrXmlString_ABB(ByVal strUnqID As String, ByVal introwcnt As Int32, ByVal dsHdr As DataSet, ByVal IntInsGrpID As String, ByVal strAppTag As String, _
                 ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strOprBrID As String, ByVal strJVNo As String, ByVal strOprID As String, _
                 ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strCyID As String) As String

        Dim StrOprType(2) As String
        Dim dr As DataRow
        Try
            Dim DBTable As DataTable
            Dim DSTemp As DataSet
            FnInitHdrDS(DSTemp)
            dr = DSTemp.Tables(0).NewRow
            DSTemp.Tables(0).Rows.Add(dr)
            DSTemp.DataSetName = "NewDataSet"
            StrOprType = FnSAM_sSelOprtnType(strUnqID, strOprID)
            With DSTemp.Tables(0).Rows(0)
                .Item("BrID") = dsHdr.Tables(0).Rows(introwcnt).Item("BrID")
                .Item("PrdID") = dsHdr.Tables(0).Rows(introwcnt).Item("PrdID")
                .Item("AcctID") = dsHdr.Tables(0).Rows(introwcnt).Item("AcctID")
                .Item("OprBrID") = strOprBrID
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = strFASTxnID
                .Item("InsGrpID") = IntInsGrpID
                If dsHdr.Tables(0).Columns.Contains("DDCID") Then .Item("DDCID") = dsHdr.Tables(0).Rows(introwcnt).Item("DDCID")
                .Item("GrdRecStatus") = "U"
                .Item("JVNo") = strJVNo
                .Item("OprID") = strOprID
                .Item("TxnSrc") = dsHdr.Tables(0).Rows(introwcnt).Item("TxnSrc")
                .Item("OprType") = StrOprType(1)
                .Item("BusnsDt") = strBusnDt
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("CyFK") = strCyID
                .Item("MnLdgrInsGrpID") = 0
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = "DEP"
                .Item("RVersion") = ""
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
            If Not dsHdr.Tables(0).Columns.Contains("DDCID") Then DSTemp.Tables(0).Columns.Remove("DDCID")
            Return objTdll.FnXMLInAttrFrmt(DSTemp)

        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Builds DetailLdgr XML for one header from a business XML and a GL-head XML. Each business
    ''' row whose HdrUnqID matches is crossed with each GL head. The head's GLHeadName names a
    ''' column of the business row, and a non-null, non-zero value in that column produces one
    ''' detail line carrying that value as Amount.
    ''' </summary>
    Public Function FnGenInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, _
                                  ByVal strHdrUnqID As String) As String

        Try
            'Build Ledger XML
            Dim dsBsns As New DataSet
            Dim dsGLHD As New DataSet
            Dim dsRes As New DataSet
            Dim intCnt, intSLNO, intHDRCnt As Integer
            Dim intCntBsns, intCntGLHD, intBsnsCnt, intGLHDCnt As Integer
            Dim StrGLXML, strInstLdgr As String

            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")

            ' The first GL head named ABB_CHARGES is removed before building. AcceptChanges takes
            ' the deleted row out of the table, and the jump ends the loop straight away, so the
            ' loop never indexes past the shortened row count. A second head of that name would
            ' stay.
            For intSLNO = 0 To dsGLHD.Tables(0).Rows.Count - 1
                If dsGLHD.Tables(0).Rows(intSLNO)("GLHeadName") = "ABB_CHARGES" Then
                    dsGLHD.Tables(0).Rows(intSLNO).Delete()
                    dsGLHD.Tables(0).AcceptChanges()
                    GoTo l1
                End If
            Next
l1:
            intBsnsCnt = dsBsns.Tables(0).Rows.Count
            intGLHDCnt = dsGLHD.Tables(0).Rows.Count

            FnInitDetlDS(dsRes)
            ' With no business rows or no GL heads, no lines are built and the empty detail set is
            ' returned.
            If intBsnsCnt <> 0 And intGLHDCnt <> 0 Then
                intHDRCnt = 0
                For intCntBsns = 0 To intBsnsCnt - 1
                    If dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID") = strHdrUnqID Then
                        For intCntGLHD = 0 To intGLHDCnt - 1
                            ' A head name with no matching column in the business row raises an
                            ' exception from the row indexer, which the Catch passes on. For
                            ' example, heads A with 500 and B with 0 give one line, Amount 500.
                            If Not IsDBNull(dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))) Then
                                If dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName")) <> 0 Then
                                    Dim dr As DataRow
                                    dr = dsRes.Tables(0).NewRow
                                    dsRes.Tables(0).Rows.Add(dr)
                                    With dsRes.Tables(0).Rows(dsRes.Tables(0).Rows.Count - 1)
                                        ' OptnName repeats OptnType here, while OptnID takes
                                        ' GLHeadID and TxnType takes GLHeadIdCD, the code the FAS
                                        ' builders use to choose CrAmt ("C") or DrAmt ("D").
                                        .Item("OptnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnTypeID")
                                        .Item("OptnName") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                                        ' Settlement, contra operation and settlement name come
                                        ' from the business row's Option, AOprtnID and HeadName
                                        ' columns.
                                        .Item("SetlmntID") = dsBsns.Tables(0).Rows(intCntBsns)("Option")
                                        .Item("ContraOprtnID") = dsBsns.Tables(0).Rows(intCntBsns)("AOprtnID")
                                        .Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(intCntBsns)("HeadName")
                                        .Item("Amount") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        .Item("TxnID") = strTxnID
                                        .Item("FASTxnID") = strFASTxnID
                                        .Item("TxnBrID") = dsBsns.Tables(0).Rows(intCntBsns)("TxnBranch")
                                        .Item("TxnPrdID") = dsBsns.Tables(0).Rows(intCntBsns)("TxnProduct")
                                        .Item("TxnACNo") = dsBsns.Tables(0).Rows(intCntBsns)("TxnACNo")
                                        .Item("TxnJVNo") = strJVNo
                                        .Item("TxnChqNo") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqNo")
                                        ' Non-null dates are converted to text with the hi-IN
                                        ' culture. A null is copied across unchanged.
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("TxnChqDt") Then
                                            .Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt"), cul)
                                        Else
                                            .Item("TxnChqDt") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt")
                                        End If
                                        .Item("CBOChequeType") = dsBsns.Tables(0).Rows(intCntBsns)("CBOChequeType")
                                        .Item("TXTMICRNO") = dsBsns.Tables(0).Rows(intCntBsns)("TXTMICRNO")
                                        .Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBnk")
                                        .Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBrn")
                                        .Item("TxnInFavourof") = dsBsns.Tables(0).Rows(intCntBsns)("TxnInFavour")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("ValueDt") Then
                                            .Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("ValueDt"), cul)
                                        Else
                                            .Item("ValueDt") = dsBsns.Tables(0).Rows(intCntBsns)("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("AvailDt") Then
                                            .Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("AvailDt"), cul)
                                        Else
                                            .Item("AvailDt") = dsBsns.Tables(0).Rows(intCntBsns)("AvailDt")
                                        End If
                                        ' Narration is encoded before it is stored. A null
                                        ' narration goes to Encode as it is.
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intCntBsns)("Narration"))
                                        .Item("HdrUnqID") = dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID")
                                        .Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(intCntBsns)("InsGrpSlNo")
                                        .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(intCntBsns)("GrdRecStatus")
                                        .Item("TokenNo") = dsBsns.Tables(0).Rows(intCntBsns)("TokenNo")
                                        ' Realised, RealisedDt and TxnIDSubSlNo are left empty,
                                        ' the main-ledger group fields are set to 0, and Ldgr is
                                        ' fixed to "DEP".
                                        .Item("Realised") = ""
                                        .Item("RealisedDt") = ""
                                        .Item("TxnIDSubSlNo") = ""
                                        .Item("MnLdgrInsGrpID") = 0
                                        .Item("MnLdgrInsGrpSlNo") = 0
                                        .Item("Ldgr") = "DEP"
                                    End With
                                    intHDRCnt = intHDRCnt + 1
                                End If
                            End If
                        Next
                    End If


                Next
            End If
            Return objTdll.FnXMLInAttrFrmt(dsRes)


        Catch

            Throw

        End Try

    End Function
    ''' <summary>
    ''' Builds lines in the same way as FnGenInsLdgrDet, but keeps the ABB_CHARGES head, and Amount
    ''' is the full value of the head's column.
    ''' </summary>
    Public Function FnGenInsLdgrDet_Csh(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, _
                                 ByVal strHdrUnqID As String) As String

        Try
            'Build Ledger XML
            Dim dsBsns As New DataSet
            Dim dsGLHD As New DataSet
            Dim dsRes As New DataSet
            Dim intCnt, intSLNO, intHDRCnt As Integer
            Dim intCntBsns, intCntGLHD, intBsnsCnt, intGLHDCnt As Integer
            Dim StrGLXML, strInstLdgr As String
            Dim dd1, ddd1, dddd1, ccash, ccash1, ccash2, ccash3 As Double
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intBsnsCnt = dsBsns.Tables(0).Rows.Count
            intGLHDCnt = dsGLHD.Tables(0).Rows.Count

            FnInitDetlDS(dsRes)
            If intBsnsCnt <> 0 And intGLHDCnt <> 0 Then
                intHDRCnt = 0
                For intCntBsns = 0 To intBsnsCnt - 1
                    If dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID") = strHdrUnqID Then
                        For intCntGLHD = 0 To intGLHDCnt - 1
                            If Not IsDBNull(dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))) Then
                                If dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName")) <> 0 Then
                                    Dim dr As DataRow
                                    dr = dsRes.Tables(0).NewRow
                                    dsRes.Tables(0).Rows.Add(dr)
                                    With dsRes.Tables(0).Rows(dsRes.Tables(0).Rows.Count - 1)
                                        .Item("OptnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnTypeID")
                                        .Item("OptnName") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                                        .Item("SetlmntID") = dsBsns.Tables(0).Rows(intCntBsns)("Option")
                                        .Item("ContraOprtnID") = dsBsns.Tables(0).Rows(intCntBsns)("AOprtnID")
                                        .Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(intCntBsns)("HeadName")
                                        'ABB_CHARGES_20151117
                                        dd1 = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        ddd1 = dd1 - 20000
                                        dddd1 = (ddd1 * 0.005) / 10
                                        ccash = Math.Round(dddd1 + 0.00000000005, 0)
                                        ccash1 = ccash * 10
                                        If ccash1 = 0 Then
                                            ccash1 = "10"
                                        End If
                                        ' Amount is copied straight from the business row's head
                                        ' column.
                                        .Item("Amount") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        .Item("TxnID") = strTxnID
                                        .Item("FASTxnID") = strFASTxnID
                                        .Item("TxnBrID") = dsBsns.Tables(0).Rows(intCntBsns)("TxnBranch")
                                        .Item("TxnPrdID") = dsBsns.Tables(0).Rows(intCntBsns)("TxnProduct")
                                        .Item("TxnACNo") = dsBsns.Tables(0).Rows(intCntBsns)("TxnACNo")
                                        .Item("TxnJVNo") = strJVNo
                                        .Item("TxnChqNo") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqNo")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("TxnChqDt") Then
                                            .Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt"), cul)
                                        Else
                                            .Item("TxnChqDt") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt")
                                        End If
                                        .Item("CBOChequeType") = dsBsns.Tables(0).Rows(intCntBsns)("CBOChequeType")
                                        .Item("TXTMICRNO") = dsBsns.Tables(0).Rows(intCntBsns)("TXTMICRNO")
                                        .Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBnk")
                                        .Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBrn")
                                        .Item("TxnInFavourof") = dsBsns.Tables(0).Rows(intCntBsns)("TxnInFavour")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("ValueDt") Then
                                            .Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("ValueDt"), cul)
                                        Else
                                            .Item("ValueDt") = dsBsns.Tables(0).Rows(intCntBsns)("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("AvailDt") Then
                                            .Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("AvailDt"), cul)
                                        Else
                                            .Item("AvailDt") = dsBsns.Tables(0).Rows(intCntBsns)("AvailDt")
                                        End If
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intCntBsns)("Narration"))
                                        .Item("HdrUnqID") = dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID")
                                        .Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(intCntBsns)("InsGrpSlNo")
                                        .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(intCntBsns)("GrdRecStatus")
                                        .Item("TokenNo") = dsBsns.Tables(0).Rows(intCntBsns)("TokenNo")
                                        .Item("Realised") = ""
                                        .Item("RealisedDt") = ""
                                        .Item("TxnIDSubSlNo") = ""
                                        .Item("MnLdgrInsGrpID") = 0
                                        .Item("MnLdgrInsGrpSlNo") = 0
                                        .Item("Ldgr") = "DEP"
                                    End With
                                    intHDRCnt = intHDRCnt + 1
                                End If
                            End If
                        Next
                    End If


                Next
            End If
            Return objTdll.FnXMLInAttrFrmt(dsRes)

        Catch

            Throw

        End Try

    End Function
    ''' <summary>
    ''' Like FnGenInsLdgrDet_Csh, except that a head amount above 20000 is reduced by a computed
    ''' deduction before it becomes Amount.
    ''' </summary>
    Public Function FnGenInsLdgrDet_ACsh(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, _
                                   ByVal strHdrUnqID As String) As String

        Try
            'Build Ledger XML
            Dim dsBsns As New DataSet
            Dim dsGLHD As New DataSet
            Dim dsRes As New DataSet
            Dim intCnt, intSLNO, intHDRCnt As Integer
            Dim intCntBsns, intCntGLHD, intBsnsCnt, intGLHDCnt As Integer
            Dim StrGLXML, strInstLdgr As String
            Dim dd1, ddd1, dddd1, ccash, ccash1, ccash2, ccash3 As Double
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intBsnsCnt = dsBsns.Tables(0).Rows.Count
            intGLHDCnt = dsGLHD.Tables(0).Rows.Count

            FnInitDetlDS(dsRes)
            If intBsnsCnt <> 0 And intGLHDCnt <> 0 Then
                intHDRCnt = 0
                For intCntBsns = 0 To intBsnsCnt - 1
                    If dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID") = strHdrUnqID Then
                        For intCntGLHD = 0 To intGLHDCnt - 1
                            If Not IsDBNull(dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))) Then
                                If dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName")) <> 0 Then
                                    Dim dr As DataRow
                                    dr = dsRes.Tables(0).NewRow
                                    dsRes.Tables(0).Rows.Add(dr)
                                    With dsRes.Tables(0).Rows(dsRes.Tables(0).Rows.Count - 1)
                                        .Item("OptnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnTypeID")
                                        .Item("OptnName") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                                        .Item("SetlmntID") = dsBsns.Tables(0).Rows(intCntBsns)("Option")
                                        .Item("ContraOprtnID") = dsBsns.Tables(0).Rows(intCntBsns)("AOprtnID")
                                        .Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(intCntBsns)("HeadName")
                                        'ABB_CHARGES_20151117
                                        dd1 = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        ' The deduction is (amount − 20000) × 0.005 / 10, nudged
                                        ' up by a tiny value, rounded to a whole number and
                                        ' multiplied by 10, with 0 replaced by 10. For 30000 this
                                        ' gives 5, so 50, and Amount becomes 29950. For 21000, 0.5
                                        ' plus the nudge rounds to 1, so 10. For 20500, 0.25
                                        ' rounds to 0, so 10 is used and Amount becomes 20490.
                                        If dd1 > 20000 Then
                                            ddd1 = dd1 - 20000
                                            dddd1 = (ddd1 * 0.005) / 10
                                            ccash = Math.Round(dddd1 + 0.00000000005, 0)
                                            ccash1 = ccash * 10
                                            If ccash1 = 0 Then
                                                ccash1 = "10"
                                            End If
                                            .Item("Amount") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName")) - (ccash1)
                                        Else
                                            ' Amounts of 20000 or less are copied unchanged.
                                            .Item("Amount") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        End If
                                        .Item("TxnID") = strTxnID
                                        .Item("FASTxnID") = strFASTxnID
                                        .Item("TxnBrID") = dsBsns.Tables(0).Rows(intCntBsns)("TxnBranch")
                                        .Item("TxnPrdID") = dsBsns.Tables(0).Rows(intCntBsns)("TxnProduct")
                                        .Item("TxnACNo") = dsBsns.Tables(0).Rows(intCntBsns)("TxnACNo")
                                        .Item("TxnJVNo") = strJVNo
                                        .Item("TxnChqNo") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqNo")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("TxnChqDt") Then
                                            .Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt"), cul)
                                        Else
                                            .Item("TxnChqDt") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt")
                                        End If
                                        .Item("CBOChequeType") = dsBsns.Tables(0).Rows(intCntBsns)("CBOChequeType")
                                        .Item("TXTMICRNO") = dsBsns.Tables(0).Rows(intCntBsns)("TXTMICRNO")
                                        .Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBnk")
                                        .Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBrn")
                                        .Item("TxnInFavourof") = dsBsns.Tables(0).Rows(intCntBsns)("TxnInFavour")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("ValueDt") Then
                                            .Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("ValueDt"), cul)
                                        Else
                                            .Item("ValueDt") = dsBsns.Tables(0).Rows(intCntBsns)("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("AvailDt") Then
                                            .Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("AvailDt"), cul)
                                        Else
                                            .Item("AvailDt") = dsBsns.Tables(0).Rows(intCntBsns)("AvailDt")
                                        End If
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intCntBsns)("Narration"))
                                        .Item("HdrUnqID") = dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID")
                                        .Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(intCntBsns)("InsGrpSlNo")
                                        .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(intCntBsns)("GrdRecStatus")
                                        .Item("TokenNo") = dsBsns.Tables(0).Rows(intCntBsns)("TokenNo")
                                        .Item("Realised") = ""
                                        .Item("RealisedDt") = ""
                                        .Item("TxnIDSubSlNo") = ""
                                        .Item("MnLdgrInsGrpID") = 0
                                        .Item("MnLdgrInsGrpSlNo") = 0
                                        .Item("Ldgr") = "DEP"
                                    End With
                                    intHDRCnt = intHDRCnt + 1
                                End If
                            End If
                        Next
                    End If


                Next
            End If
            Return objTdll.FnXMLInAttrFrmt(dsRes)

        Catch

            Throw

        End Try

    End Function
    ''' <summary>
    ''' Builds a line for every non-null head of the matching business rows, zero amounts included.
    ''' The ABB_CHARGES head gets fixed settlement, contra-operation, product and account values and
    ''' status "I". Other heads are built as in FnGenInsLdgrDet.
    ''' </summary>
    Public Function FnGenInsLdgrDet_ABB(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, _
                                ByVal strHdrUnqID As String) As String

        Try
            'Build Ledger XML
            Dim dsBsns As New DataSet
            Dim dsGLHD As New DataSet
            Dim dsRes As New DataSet
            Dim intCnt, intSLNO, intHDRCnt As Integer
            Dim intCntBsns, intCntGLHD, intBsnsCnt, intGLHDCnt As Integer
            Dim StrGLXML, strInstLdgr As String

            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intBsnsCnt = dsBsns.Tables(0).Rows.Count
            intGLHDCnt = dsGLHD.Tables(0).Rows.Count

            FnInitDetlDS(dsRes)
            If intBsnsCnt <> 0 And intGLHDCnt <> 0 Then
                intHDRCnt = 0
                For intCntBsns = 0 To intBsnsCnt - 1
                    If dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID") = strHdrUnqID Then
                        For intCntGLHD = 0 To intGLHDCnt - 1
                            If Not IsDBNull(dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))) Then
                                Dim dr As DataRow
                                dr = dsRes.Tables(0).NewRow
                                dsRes.Tables(0).Rows.Add(dr)
                                With dsRes.Tables(0).Rows(dsRes.Tables(0).Rows.Count - 1)
                                    ' The ABB_CHARGES branch keeps the business row's branch,
                                    ' cheque, date and narration fields and replaces only the
                                    ' settlement, contra, product, account and status values with
                                    ' literals.
                                    If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName") = "ABB_CHARGES" Then
                                        .Item("OptnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnTypeID")
                                        .Item("OptnName") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                                        .Item("SetlmntID") = "TTFR"
                                        .Item("ContraOprtnID") = "1630"
                                        .Item("SetlmntOptnName") = "To A/C Transfer"
                                        .Item("Amount") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        .Item("TxnID") = strTxnID
                                        .Item("FASTxnID") = strFASTxnID
                                        .Item("TxnBrID") = dsBsns.Tables(0).Rows(intCntBsns)("TxnBranch")
                                        .Item("TxnPrdID") = "1281"
                                        .Item("TxnACNo") = "1"
                                        .Item("TxnJVNo") = strJVNo
                                        .Item("TxnChqNo") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqNo")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("TxnChqDt") Then
                                            .Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt"), cul)
                                        Else
                                            .Item("TxnChqDt") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt")
                                        End If
                                        .Item("TXTMICRNO") = dsBsns.Tables(0).Rows(intCntBsns)("TXTMICRNO")
                                        .Item("CBOChequeType") = dsBsns.Tables(0).Rows(intCntBsns)("CBOChequeType")
                                        .Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBnk")
                                        .Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBrn")
                                        .Item("TxnInFavourof") = dsBsns.Tables(0).Rows(intCntBsns)("TxnInFavour")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("ValueDt") Then
                                            .Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("ValueDt"), cul)
                                        Else
                                            .Item("ValueDt") = dsBsns.Tables(0).Rows(intCntBsns)("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("AvailDt") Then
                                            .Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("AvailDt"), cul)
                                        Else
                                            .Item("AvailDt") = dsBsns.Tables(0).Rows(intCntBsns)("AvailDt")
                                        End If
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intCntBsns)("Narration"))
                                        .Item("HdrUnqID") = dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID")
                                        .Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(intCntBsns)("InsGrpSlNo")
                                        .Item("GrdRecStatus") = "I"
                                        .Item("TokenNo") = dsBsns.Tables(0).Rows(intCntBsns)("TokenNo")
                                        .Item("Realised") = ""
                                        .Item("RealisedDt") = ""
                                        .Item("TxnIDSubSlNo") = ""
                                        .Item("MnLdgrInsGrpID") = 0
                                        .Item("MnLdgrInsGrpSlNo") = 0
                                        .Item("Ldgr") = "DEP"
                                    Else
                                        .Item("OptnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnTypeID")
                                        .Item("OptnName") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                                        .Item("OptnID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                                        .Item("SetlmntID") = dsBsns.Tables(0).Rows(intCntBsns)("Option")
                                        .Item("ContraOprtnID") = dsBsns.Tables(0).Rows(intCntBsns)("AOprtnID")
                                        .Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(intCntBsns)("HeadName")
                                        .Item("Amount") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        .Item("TxnID") = strTxnID
                                        .Item("FASTxnID") = strFASTxnID
                                        .Item("TxnBrID") = dsBsns.Tables(0).Rows(intCntBsns)("TxnBranch")
                                        .Item("TxnPrdID") = dsBsns.Tables(0).Rows(intCntBsns)("TxnProduct")
                                        .Item("TxnACNo") = dsBsns.Tables(0).Rows(intCntBsns)("TxnACNo")
                                        .Item("TxnJVNo") = strJVNo
                                        .Item("TxnChqNo") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqNo")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("TxnChqDt") Then
                                            .Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt"), cul)
                                        Else
                                            .Item("TxnChqDt") = dsBsns.Tables(0).Rows(intCntBsns)("TxnChqDt")
                                        End If
                                        .Item("TXTMICRNO") = dsBsns.Tables(0).Rows(intCntBsns)("TXTMICRNO")
                                        .Item("CBOChequeType") = dsBsns.Tables(0).Rows(intCntBsns)("CBOChequeType")
                                        .Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBnk")
                                        .Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(intCntBsns)("TxnDraweeBrn")
                                        .Item("TxnInFavourof") = dsBsns.Tables(0).Rows(intCntBsns)("TxnInFavour")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("ValueDt") Then
                                            .Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("ValueDt"), cul)
                                        Else
                                            .Item("ValueDt") = dsBsns.Tables(0).Rows(intCntBsns)("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("AvailDt") Then
                                            .Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("AvailDt"), cul)
                                        Else
                                            .Item("AvailDt") = dsBsns.Tables(0).Rows(intCntBsns)("AvailDt")
                                        End If
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intCntBsns)("Narration"))
                                        .Item("HdrUnqID") = dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID")
                                        .Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(intCntBsns)("InsGrpSlNo")
                                        .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(intCntBsns)("GrdRecStatus")
                                        .Item("TokenNo") = dsBsns.Tables(0).Rows(intCntBsns)("TokenNo")
                                        .Item("Realised") = ""
                                        .Item("RealisedDt") = ""
                                        .Item("TxnIDSubSlNo") = ""
                                        .Item("MnLdgrInsGrpID") = 0
                                        .Item("MnLdgrInsGrpSlNo") = 0
                                        .Item("Ldgr") = "DEP"
                                    End If
                                End With
                                intHDRCnt = intHDRCnt + 1
                            End If
                        Next
                    End If


                Next
            End If
            Return objTdll.FnXMLInAttrFrmt(dsRes)


        Catch

            Throw

        End Try

    End Function
    ''' <summary>
    ''' Builds FAS TransactionDetails XML for one header. There is one row for each non-null,
    ''' non-zero head of each matching business row, with the head's value in CrAmt when its code is
    ''' "C" and in DrAmt when it is "D", and 0 in both otherwise. For example, code "D" with 250
    ''' gives DrAmt 250 and CrAmt 0.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, _
                                       ByVal strOprBrID As String, ByVal strJVNo As String) As String

        Try
            'Build Ledger XML
            Dim dsBsns As New DataSet
            Dim dsGLHD As New DataSet
            Dim dsRes As New DataSet
            Dim intCnt, intSLNO, intHDRCnt As Integer
            Dim intCntBsns, intCntGLHD, intBsnsCnt, intGLHDCnt As Integer
            Dim StrGLXML, strInstLdgr, strVchNo As String

            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intBsnsCnt = dsBsns.Tables(0).Rows.Count
            intGLHDCnt = dsGLHD.Tables(0).Rows.Count

            ' The shared DsFas field is replaced here, so any rows an entry point had collected in
            ' it are dropped.
            FnInitDSForFAS(DsFas)

            If intBsnsCnt <> 0 And intGLHDCnt <> 0 Then
                intHDRCnt = 0
                For intCntBsns = 0 To intBsnsCnt - 1
                    If dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID") = strHdrUnqID Then
                        For intCntGLHD = 0 To intGLHDCnt - 1
                            If Not IsDBNull(dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))) Then
                                If dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName")) <> 0 Then
                                    Dim dr As DataRow
                                    dr = DsFas.Tables(0).NewRow
                                    DsFas.Tables(0).Rows.Add(dr)
                                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                                        ' Branch and voucher number come from the arguments.
                                        ' Product, account, account branch, currency and voucher
                                        ' type come from the business row.
                                        .Item("OprtngBrID") = strOprBrID
                                        .Item("VchType") = dsBsns.Tables(0).Rows(intCntBsns)("VchType")
                                        .Item("VchNo") = strJVNo
                                        .Item("PrdID") = dsBsns.Tables(0).Rows(intCntBsns)("PrdID")
                                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                                        .Item("AcctID") = dsBsns.Tables(0).Rows(intCntBsns)("AcctID")
                                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(intCntBsns)("BrID")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("ValueDt") Then
                                            .Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("ValueDt"), cul)
                                        Else
                                            .Item("ValDt") = dsBsns.Tables(0).Rows(intCntBsns)("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("AvailDt") Then
                                            .Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("AvailDt"), cul)
                                        Else
                                            .Item("AvalDt") = dsBsns.Tables(0).Rows(intCntBsns)("AvailDt")
                                        End If
                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                                        If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD") = "C" Then
                                            .Item("CrAmt") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        Else
                                            .Item("CrAmt") = 0
                                        End If
                                        If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD") = "D" Then
                                            .Item("DrAmt") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        Else
                                            .Item("DrAmt") = 0
                                        End If
                                        .Item("CyID") = dsBsns.Tables(0).Rows(intCntBsns)("CyID")
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intCntBsns)("Narration"))
                                        .Item("InitFrom") = "DEP"
                                    End With
                                    intHDRCnt = intHDRCnt + 1
                                End If
                            End If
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
    ''' The FAS counterpart of FnGenInsLdgrDet_ABB: there is no zero check, so a head with a value
    ''' of 0 still gives a row with 0 amounts. The ABB_CHARGES branch and the other branch fill the
    ''' same fields from the same sources.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet_ABB(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, _
                                    ByVal strOprBrID As String, ByVal strJVNo As String) As String

        Try
            'Build Ledger XML
            Dim dsBsns As New DataSet
            Dim dsGLHD As New DataSet
            Dim dsRes As New DataSet
            Dim intCnt, intSLNO, intHDRCnt As Integer
            Dim intCntBsns, intCntGLHD, intBsnsCnt, intGLHDCnt As Integer
            Dim StrGLXML, strInstLdgr, strVchNo As String

            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intBsnsCnt = dsBsns.Tables(0).Rows.Count
            intGLHDCnt = dsGLHD.Tables(0).Rows.Count

            FnInitDSForFAS(DsFas)

            If intBsnsCnt <> 0 And intGLHDCnt <> 0 Then
                intHDRCnt = 0
                For intCntBsns = 0 To intBsnsCnt - 1
                    If dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID") = strHdrUnqID Then
                        For intCntGLHD = 0 To intGLHDCnt - 1
                            If Not IsDBNull(dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))) Then
                                Dim dr As DataRow
                                dr = DsFas.Tables(0).NewRow
                                DsFas.Tables(0).Rows.Add(dr)
                                With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                                    If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName") = "ABB_CHARGES" Then
                                        .Item("OprtngBrID") = strOprBrID
                                        .Item("VchType") = dsBsns.Tables(0).Rows(intCntBsns)("VchType")
                                        .Item("VchNo") = strJVNo
                                        .Item("PrdID") = dsBsns.Tables(0).Rows(intCntBsns)("PrdID")
                                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                                        .Item("AcctID") = dsBsns.Tables(0).Rows(intCntBsns)("AcctID")
                                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(intCntBsns)("BrID")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("ValueDt") Then
                                            .Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("ValueDt"), cul)
                                        Else
                                            .Item("ValDt") = dsBsns.Tables(0).Rows(intCntBsns)("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("AvailDt") Then
                                            .Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("AvailDt"), cul)
                                        Else
                                            .Item("AvalDt") = dsBsns.Tables(0).Rows(intCntBsns)("AvailDt")
                                        End If
                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                                        If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD") = "C" Then
                                            .Item("CrAmt") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        Else
                                            .Item("CrAmt") = 0
                                        End If
                                        If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD") = "D" Then
                                            .Item("DrAmt") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        Else
                                            .Item("DrAmt") = 0
                                        End If
                                        .Item("CyID") = dsBsns.Tables(0).Rows(intCntBsns)("CyID")
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intCntBsns)("Narration"))
                                        .Item("InitFrom") = "DEP"
                                    Else
                                        .Item("OprtngBrID") = strOprBrID
                                        .Item("VchType") = dsBsns.Tables(0).Rows(intCntBsns)("VchType")
                                        .Item("VchNo") = strJVNo
                                        .Item("PrdID") = dsBsns.Tables(0).Rows(intCntBsns)("PrdID")
                                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                                        .Item("AcctID") = dsBsns.Tables(0).Rows(intCntBsns)("AcctID")
                                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(intCntBsns)("BrID")
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("ValueDt") Then
                                            .Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("ValueDt"), cul)
                                        Else
                                            .Item("ValDt") = dsBsns.Tables(0).Rows(intCntBsns)("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("AvailDt") Then
                                            .Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("AvailDt"), cul)
                                        Else
                                            .Item("AvalDt") = dsBsns.Tables(0).Rows(intCntBsns)("AvailDt")
                                        End If
                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                                        If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD") = "C" Then
                                            .Item("CrAmt") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        Else
                                            .Item("CrAmt") = 0
                                        End If
                                        If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD") = "D" Then
                                            .Item("DrAmt") = dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))
                                        Else
                                            .Item("DrAmt") = 0
                                        End If
                                        .Item("CyID") = dsBsns.Tables(0).Rows(intCntBsns)("CyID")
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intCntBsns)("Narration"))
                                        .Item("InitFrom") = "DEP"
                                    End If
                                End With
                                intHDRCnt = intHDRCnt + 1
                            End If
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
    ''' Builds FAS rows only for the ABB_CHARGES head of the matching business rows. The amount does
    ''' not come from the business row but is computed from the txnamt argument.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet_ABBCsh(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, _
                                    ByVal strOprBrID As String, ByVal strJVNo As String, ByVal txnamt As String) As String

        Try
            'Build Ledger XML
            Dim dsBsns As New DataSet
            Dim dsGLHD As New DataSet
            Dim dsRes As New DataSet
            Dim intCnt, intSLNO, intHDRCnt As Integer
            Dim intCntBsns, intCntGLHD, intBsnsCnt, intGLHDCnt As Integer
            Dim StrGLXML, strInstLdgr, strVchNo As String
            Dim dd1, ddd1, dddd1, ccash, ccash1, ccash2, ccash3 As Double
            Dim ddd2, dddd2, ccash4, ccash7 As Double
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intBsnsCnt = dsBsns.Tables(0).Rows.Count
            intGLHDCnt = dsGLHD.Tables(0).Rows.Count

            FnInitDSForFAS(DsFas)

            If intBsnsCnt <> 0 And intGLHDCnt <> 0 Then
                intHDRCnt = 0
                For intCntBsns = 0 To intBsnsCnt - 1
                    If dsBsns.Tables(0).Rows(intCntBsns)("HdrUnqID") = strHdrUnqID Then
                        For intCntGLHD = 0 To intGLHDCnt - 1
                            If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName") = "ABB_CHARGES" Then
                                If Not IsDBNull(dsBsns.Tables(0).Rows(intCntBsns).Item(dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName"))) Then
                                    Dim dr As DataRow
                                    dr = DsFas.Tables(0).NewRow
                                    DsFas.Tables(0).Rows.Add(dr)
                                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                                        If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName") = "ABB_CHARGES" Then
                                            .Item("OprtngBrID") = strOprBrID
                                            .Item("VchType") = dsBsns.Tables(0).Rows(intCntBsns)("VchType")
                                            .Item("VchNo") = strJVNo
                                            .Item("PrdID") = dsBsns.Tables(0).Rows(intCntBsns)("PrdID")
                                            .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                                            .Item("AcctID") = dsBsns.Tables(0).Rows(intCntBsns)("AcctID")
                                            .Item("AcctBrID") = dsBsns.Tables(0).Rows(intCntBsns)("BrID")
                                            If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("ValueDt") Then
                                                .Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("ValueDt"), cul)
                                            Else
                                                .Item("ValDt") = dsBsns.Tables(0).Rows(intCntBsns)("ValueDt")
                                            End If
                                            If Not dsBsns.Tables(0).Rows(intCntBsns).IsNull("AvailDt") Then
                                                .Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(intCntBsns)("AvailDt"), cul)
                                            Else
                                                .Item("AvalDt") = dsBsns.Tables(0).Rows(intCntBsns)("AvailDt")
                                            End If
                                            .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                                            If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD") = "C" Then
                                                ddd2 = txnamt - 20000
                                                ' txnamt is converted from text, and the amount is
                                                ' txnamt × 0.005 / 10, rounded by Math.Round's
                                                ' default half-to-even rule, times 10, with 0
                                                ' replaced by 10. For 30000: 150 / 10 = 15, which
                                                ' rounds to 15 and gives 150. For 400: 2 / 10 = 0.2,
                                                ' which rounds to 0, so 10 is used.
                                                ccash4 = Math.Round((txnamt * 0.005) / 10) * 10
                                                If ccash4 = 0 Then
                                                    ccash4 = "10"
                                                End If
                                                .Item("CrAmt") = ccash4
                                            Else
                                                .Item("CrAmt") = 0
                                            End If

                                            ' The debit side uses the same calculation, so a head
                                            ' coded "D" gets the same figure in DrAmt and 0 in
                                            ' CrAmt.
                                            If dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD") = "D" Then
                                                dddd2 = txnamt - 20000
                                                ccash7 = Math.Round((txnamt * 0.005) / 10) * 10
                                                If ccash7 = 0 Then
                                                    ccash7 = "10"
                                                End If
                                                .Item("DrAmt") = ccash7
                                            Else
                                                .Item("DrAmt") = 0
                                            End If
                                            .Item("CyID") = dsBsns.Tables(0).Rows(intCntBsns)("CyID")
                                            .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intCntBsns)("Narration"))
                                            .Item("InitFrom") = "DEP"
                                        End If
                                    End With
                                    intHDRCnt = intHDRCnt + 1
                                End If
                            End If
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
    ''' Creates, through the ByRef argument, a "Table" detail schema like FnInitDetlDS but without
    ''' the TxnType, TxnIDSubSlNo, TokenNo and Ldgr columns. InsGrpSlNo and the two main-ledger
    ''' group columns are Int32.
    ''' </summary>
    Private Function FnInitResultDS(ByRef dsResult As DataSet)
        Try
            Dim StrRupee As Type
            dsResult = New DataSet
            dsResult.Tables.Add("Table")
            With dsResult.Tables(0).Columns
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
            End With
        Catch

            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills dsGLHD for business row HdrID. For each settlement row with the same HdrUnqID it
    ''' fetches per-option amounts, extends the appropriation XML, looks up the GL heads of the
    ''' settlement, and adds one dsGLHD row per head. Each added row carries the head's columns, the
    ''' settlement's columns and the amount matched by OptnTypeID. The caller must supply an empty
    ''' dsGLHD table, because row positions are counted from 0.
    ''' </summary>
    Private Function FnBuildDetlXML(ByVal HdrID As Integer, ByVal OprtnType As String)
        Try
            Dim dr As DataRow
            Dim intCntSetl, intCntChrgID, intCntGLHead, intCntGLDtl, intCntTxnDtl As Integer
            Dim intRowCnt, intHDRCnt As Integer
            Dim intCountOthHdRow, intCountOthDtlRow, intAppRowCnt As Integer
            Dim StrLclAppXML, StrLclAppXMLTmp, StrAppXML As String
            intHDRCnt = 0 : intCntSetl = 0 : dsTXNAmt = New DataSet
            For intCntSetl = 0 To DsSetlmnt.Tables(0).Rows.Count - 1
                If dsBsns.Tables(0).Rows(HdrID).Item("HdrUnqID") = DsSetlmnt.Tables(0).Rows(intCntSetl).Item("HdrUnqID") Then
                    ' FnGetODAmt receives the account, product and branch of the business row, the
                    ' settlement's TxnAmount and ValueDt, the operation, the business date and the
                    ' operation type. Its XML is parsed into dsTXNAmt.
                    dsTXNAmt = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsBsns.Tables(0).Rows(HdrID).Item("AcctID"), dsBsns.Tables(0).Rows(HdrID).Item("PrdID"), _
                                                dsBsns.Tables(0).Rows(HdrID).Item("BrID"), DsSetlmnt.Tables(0).Rows(intCntSetl)("TxnAmount"), _
                                                dsBsns.Tables(0).Rows(HdrID).Item("OprID"), strBusnDt, DsSetlmnt.Tables(0).Rows(intCntSetl)("ValueDt"), OprtnType, ""), "")

                    ' StrOppApprXML is cleared at the start of each posting call and keeps growing
                    ' across that call's header rows and settlements. The callers hand the whole
                    ' string on as strAppropXml.
                    If StrOppApprXML = "" Then
                        ' The first result is kept whole. Later ones lose their opening <Apprptn>
                        ' tag and replace the existing closing tag, so "<Apprptn><A/></Apprptn>"
                        ' plus "<Apprptn><B/></Apprptn>" becomes "<Apprptn><A/><B/></Apprptn>".
                        ' This relies on the tags appearing in exactly that literal form.
                        StrOppApprXML = objTdll.FnXMLInAttrFrmt(dsTXNAmt)
                    Else
                        StrLclAppXMLTmp = objTdll.FnXMLInAttrFrmt(dsTXNAmt).Replace("<Apprptn>", "")
                        StrOppApprXML = StrOppApprXML.Replace("</Apprptn>", StrLclAppXMLTmp)
                    End If

                    DsTest = New DataSet
                    StrSetlmntID = DsSetlmnt.Tables(0).Rows(intCntSetl).Item("SetlmntID")
                    ' Both lookups return an array whose element 1 is parsed as the head list when
                    ' element 0 is "-1". They also overwrite the shared StrLclRet that the entry
                    ' points test later.
                    If dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "CSH" Or dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "BRS" Then 'IF CASH CALL CSH STTLMNT 
                        StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUniqueID, strOprID, StrSetlmntID)
                    Else 'IF GL ACCOUNTING TO HAPPEN IN PARTICULAR PAYABLE ACCOUNT THEN GO AND GET ONLY GL ENTRY HEADS DONT CALL SETL/OPTN HEADS
                        StrLclRet = FnGetGLHeadDetl(strUniqueID, strOprID, StrSetlmntID, "")
                    End If
                    ' Only a "-1" code loads DsTest. Otherwise DsTest stays a set with no tables,
                    ' and the Tables(0) access below raises an exception, which the Catch passes
                    ' on.
                    If StrLclRet(0) = "-1" Then DsTest = objTdll.FnXMLToDS(StrLclRet(1), "")
                    intAppRowCnt = 0
                    ' Rows are appended after those of earlier settlements. With 3 heads for the
                    ' first settlement and 2 for the second, rows 0–2 and then 3–4 are written,
                    ' and intHDRCnt moves from 0 to 3 and then to 5. intAppRowCnt indexes DsTest
                    ' from 0.
                    For intRowCnt = intHDRCnt To DsTest.Tables(0).Rows.Count - 1 + intHDRCnt
                        dr = dsGLHD.Tables(0).NewRow
                        dsGLHD.Tables(0).Rows.Add(dr)
                        For intCntGLDtl = 0 To DsTest.Tables(0).Columns.Count - 1
                            ' FnAssignToDS creates columns only while row 0 is written. A later
                            ' settlement whose lookup brings a column that the first one lacked
                            ' would fail, because that column is never added.
                            FnAssignToDS(dsGLHD, CStr(DsTest.Tables(0).Columns(intCntGLDtl).ToString), DsTest.Tables(0).Rows(intAppRowCnt).Item(intCntGLDtl), intRowCnt)
                        Next
                        ' The settlement's columns are copied after the head's columns, so where a
                        ' name appears in both, the settlement value wins.
                        For intCntGLHead = 0 To DsSetlmnt.Tables(0).Columns.Count - 1
                            FnAssignToDS(dsGLHD, CStr(DsSetlmnt.Tables(0).Columns(intCntGLHead).ToString), DsSetlmnt.Tables(0).Rows(intCntSetl).Item(intCntGLHead), intRowCnt)
                        Next
                        ' The settlement's total TxnAmount, copied in by the loop above, is
                        ' replaced with "0". The head then receives only the OptnAmt whose
                        ' OptnTypeID matches, and if several match, the last one wins.
                        dsGLHD.Tables(0).Rows(intRowCnt)("TxnAmount") = "0"
                        For intCntTxnDtl = 0 To dsTXNAmt.Tables(0).Rows.Count - 1
                            If dsTXNAmt.Tables(0).Rows(intCntTxnDtl)("OptnTypeID") = dsGLHD.Tables(0).Rows(intRowCnt)("OptnTypeID") Then
                                dsGLHD.Tables(0).Rows(intRowCnt)("TxnAmount") = dsTXNAmt.Tables(0).Rows(intCntTxnDtl)("OptnAmt")
                            End If
                        Next
                        intAppRowCnt = intAppRowCnt + 1
                    Next
                    intHDRCnt = dsGLHD.Tables(0).Rows.Count
                    intSlno = intSlno + 1
                End If
            Next
        Catch

            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds one DsFas voucher row for each dsGLHD row with a non-zero TxnAmount and returns the
    ''' whole set as attribute-format XML. Branch, voucher number, product, account, account branch
    ''' and currency come from business row HdrID. DsFas must have been initialised first, because
    ''' rows are added to its TransactionDetails table.
    ''' </summary>
    Private Function FnBuildFASRecs(ByVal HdrID As Integer)
        Try
            Dim dr As DataRow
            Dim strFasRecs As String
            Dim intCntFasRec As Integer
            For intCntFasRec = 0 To dsGLHD.Tables(0).Rows.Count - 1
                ''''''''''BUILDING ACCOUNTING ENTRIES''''''''''''''''
                If dsGLHD.Tables(0).Rows(intCntFasRec)("TxnAmount") <> 0 Then
                    dr = DsFas.Tables("TransactionDetails").NewRow
                    DsFas.Tables("TransactionDetails").Rows.Add(dr)
                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                        .Item("OprtngBrID") = dsBsns.Tables(0).Rows(HdrID)("OprBrID")
                        .Item("VchType") = dsGLHD.Tables(0).Rows(intCntFasRec).Item("VchType")
                        .Item("VchNo") = dsBsns.Tables(0).Rows(HdrID)("JVNo")
                        .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID)("PrdID")
                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intCntFasRec)("GLHeadID")
                        .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID)("AcctID")
                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(HdrID)("BrID")
                        If Not dsGLHD.Tables(0).Rows(intCntFasRec).IsNull("ValueDt") Then
                            .Item("ValDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intCntFasRec)("ValueDt"), cul)
                        Else
                            .Item("ValDt") = dsGLHD.Tables(0).Rows(intCntFasRec)("ValueDt")
                        End If
                        If Not dsGLHD.Tables(0).Rows(intCntFasRec).IsNull("AvailDt") Then
                            .Item("AvalDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intCntFasRec)("AvailDt"), cul)
                        Else
                            .Item("AvalDt") = dsGLHD.Tables(0).Rows(intCntFasRec)("AvailDt")
                        End If
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntFasRec)("GLHeadIDCD")
                        ' Code "D" puts the amount in DrAmt and code "C" puts it in CrAmt. Any
                        ' other code leaves both at 0 but still adds the row.
                        If dsGLHD.Tables(0).Rows(intCntFasRec)("GLHeadIDCD") = "D" Then
                            .Item("DrAmt") = dsGLHD.Tables(0).Rows(intCntFasRec)("TxnAmount")
                        Else : .Item("DrAmt") = 0
                        End If
                        If dsGLHD.Tables(0).Rows(intCntFasRec)("GLHeadIDCD") = "C" Then
                            .Item("CrAmt") = dsGLHD.Tables(0).Rows(intCntFasRec)("TxnAmount")
                        Else : .Item("CrAmt") = 0
                        End If
                        .Item("CyID") = dsBsns.Tables(0).Rows(HdrID)("CyFK")
                        ' A null narration becomes an empty string; otherwise the text is encoded.
                        If dsGLHD.Tables(0).Rows(intCntFasRec).IsNull("Narration") Then .Item("Narration") = "" Else .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(intCntFasRec)("Narration"))
                        .Item("InitFrom") = "DEP"
                    End With
                    '''''''''''''''''ENDS HERE''''''''''''''''''''''

                End If
            Next

            ' The private FnXMLInAttrFrmt also switches DsFas's columns to attribute mapping.
            ' strVchEntry keeps a copy of the result.
            strVchEntry = FnXMLInAttrFrmt(DsFas)
            FnBuildFASRecs = strVchEntry
            Return FnBuildFASRecs

        Catch

            Throw

        End Try



    End Function
    ''' <summary>
    ''' The ByRef parameter has the same name as the DsFas field. Callers pass the field, so it is
    ''' the field that ends up holding the new set. TransactionDetails is table 0, which
    ''' FnBuildFASRecs relies on when it writes through Tables(0).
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
    ''' <summary>
    ''' Fills the single HeaderLdgr row from business row HdrID and returns its attribute-format
    ''' XML. TxnID comes from the shared strTxnID and InsGrpID from IntInsGrp, so both must be set
    ''' before the call. FnInitHdrDS must also have run, because this method writes row 0 after
    ''' adding a row.
    ''' </summary>
    Private Function FnAssignHdrDS(ByVal StrAppTag As String, Optional ByVal HdrID As Integer = 0) As String
        Try

            Dim strHdrDtls As String
            Dim dr As DataRow
            dr = DsHdr.Tables("HeaderLdgr").NewRow
            DsHdr.Tables("HeaderLdgr").Rows.Add(dr)
            ' Writing through Rows(0) is correct only on a freshly initialised DsHdr, where the
            ' row just added is row 0.
            With DsHdr.Tables(0).Rows(0)
                .Item("BrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                .Item("OprBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = dsBsns.Tables(0).Rows(HdrID).Item("FASTxnID")
                ' A null grid status is stored as an empty string so the attribute is still
                ' written.
                If Not dsBsns.Tables(0).Rows(HdrID).IsNull("GrdRecStatus") Then .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(HdrID).Item("GrdRecStatus") Else .Item("GrdRecStatus") = ""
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
                .Item("Ldgr") = "DEP"
                .Item("RVersion") = ""
                ' "N" gives an unapproved header flagged SendToEdit with Reject empty. Any other
                ' value marks the header approved and copies the last approver and date from the
                ' business row.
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
            DsHdr.DataSetName = "NewDataSet"
            Dim Xmlstr_main As String
            Xmlstr_main = FnXMLInAttrFrmt(DsHdr)
            strHdrDtls = Xmlstr_main
            FnAssignHdrDS = strHdrDtls
            Return FnAssignHdrDS

        Catch

            Throw

        End Try

    End Function
    ''' <summary>
    ''' Adds "Table" and renames it HeaderLdgr, so that FnAssignHdrDS can find it by name and the
    ''' XML element takes that name. InsGrpID and the two main-ledger group columns are Int32, so
    ''' values written to them must convert to integers.
    ''' </summary>
    Private Function FnInitHdrDS(ByRef DsHdr As DataSet)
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
                .Add("DDCID", Type.GetType("System.String"))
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
    ''' <summary>
    ''' Turns the non-zero dsGLHD rows into DetailLdgr lines and returns their attribute-format XML.
    ''' dblTotal is reset and summed here, so the interest-purpose call made after this for the same
    ''' row receives the total.
    ''' </summary>
    Private Function FnAssignDetlDS() As String
        Try
            Dim i, intSlNo As Integer
            Dim intCntGLHD As Integer
            Dim dr As DataRow
            Dim strDtlDtls, StrXmldtl As String
            i = 0 : Dim strRupee As Type : dblTotal = 0
            For intCntGLHD = 0 To dsGLHD.Tables(0).Rows.Count - 1
                If dsGLHD.Tables(0).Rows(intCntGLHD)("TxnAmount") <> 0 Then
                    dr = dsResult.Tables("DetailLdgr").NewRow
                    dsResult.Tables("DetailLdgr").Rows.Add(dr)
                    With dsResult.Tables(0).Rows(dsResult.Tables("DetailLdgr").Rows.Count - 1)
                        .Item("OptnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnType")
                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intCntGLHD)("OptnTypeID")
                        .Item("OptnName") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadName")
                        .Item("OptnID") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadID")
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intCntGLHD)("GLHeadIdCD")
                        ' The sub serial number is the row's position in dsGLHD plus one, so
                        ' skipped zero rows leave gaps. Amounts "100", "0" and "50" give lines
                        ' numbered 1 and 3, and dblTotal becomes 150.
                        .Item("TxnIDSubSlNo") = intCntGLHD + 1
                        .Item("SetlmntID") = dsGLHD.Tables(0).Rows(intCntGLHD)("SetlmntID")
                        .Item("SetlmntOptnName") = dsGLHD.Tables(0).Rows(intCntGLHD)("SetlmntOptnName")
                        .Item("Amount") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnAmount")
                        dblTotal = dblTotal + dsGLHD.Tables(0).Rows(intCntGLHD)("TxnAmount")
                        .Item("TxnID") = strTxnID
                        ' FASTxnID, status, token, dates, cheque fields and the main-ledger group
                        ' fields are read from dsGLHD. Those columns must therefore have arrived
                        ' through the head lookup or the settlement row.
                        .Item("FASTxnID") = dsGLHD.Tables(0).Rows(intCntGLHD)("FASTxnID")
                        If Not dsGLHD.Tables(0).Rows(intCntGLHD).IsNull("GrdRecStatus") Then .Item("GrdRecStatus") = dsGLHD.Tables(0).Rows(intCntGLHD)("GrdRecStatus") Else .Item("GrdRecStatus") = ""
                        .Item("TokenNo") = dsGLHD.Tables(0).Rows(intCntGLHD)("TokenNo")
                        .Item("ContraOprtnID") = dsGLHD.Tables(0).Rows(intCntGLHD)("ContraOprtnID")
                        If Not dsGLHD.Tables(0).Rows(intCntGLHD).IsNull("ValueDt") Then
                            .Item("ValueDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intCntGLHD)("ValueDt"), cul)
                        Else
                            .Item("ValueDt") = dsGLHD.Tables(0).Rows(intCntGLHD)("ValueDt")
                        End If
                        If Not dsGLHD.Tables(0).Rows(intCntGLHD).IsNull("AvailDt") Then
                            .Item("AvailDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intCntGLHD)("AvailDt"), cul)
                        Else
                            .Item("AvailDt") = dsGLHD.Tables(0).Rows(intCntGLHD)("AvailDt")
                        End If
                        If dsGLHD.Tables(0).Rows(intCntGLHD).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(intCntGLHD)("Narration"))
                        End If
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnBrID")
                        .Item("TxnJVNo") = strJVNo
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnBrID")
                        .Item("TxnPrdID") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnPrdID")
                        .Item("TxnACNo") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnACNo")
                        .Item("TxnChqNo") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnChqNo")
                        If Not dsGLHD.Tables(0).Rows(intCntGLHD).IsNull("TxnChqDt") Then
                            .Item("TxnChqDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intCntGLHD)("TxnChqDt"), cul)
                        Else
                            .Item("TxnChqDt") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnChqDt")
                        End If
                        .Item("TXTMICRNO") = dsGLHD.Tables(0).Rows(intCntGLHD)("TXTMICRNO")
                        .Item("CBOChequeType") = dsGLHD.Tables(0).Rows(intCntGLHD)("CBOChequeType")
                        .Item("TxnDraweeBnk") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnDraweeBrn")
                        .Item("TxnInFavourof") = dsGLHD.Tables(0).Rows(intCntGLHD)("TxnInFavourof")
                        .Item("Realised") = dsGLHD.Tables(0).Rows(intCntGLHD)("Realised")
                        .Item("RealisedDt") = dsGLHD.Tables(0).Rows(intCntGLHD)("RealisedDt")
                        .Item("HdrUnqID") = dsGLHD.Tables(0).Rows(intCntGLHD)("HdrUnqID")
                        .Item("InsGrpSlNo") = dsGLHD.Tables(0).Rows(intCntGLHD)("InsGrpSlNo")
                        .Item("MnLdgrInsGrpID") = dsGLHD.Tables(0).Rows(intCntGLHD)("MnLdgrInsGrpID")
                        .Item("MnLdgrInsGrpSlNo") = dsGLHD.Tables(0).Rows(intCntGLHD)("MnLdgrInsGrpSlNo")
                        .Item("Ldgr") = "DEP"
                    End With
                    i = i + 1
                End If
            Next
            ' The table is named DetailLdgr again before serialising, so the XML element name
            ' matches the entry points' Tables("DetailLdgr") lookups.
            dsResult.DataSetName = "NewDataSet"
            dsResult.Tables(0).TableName = "DetailLdgr"
            StrXmldtl = FnXMLInAttrFrmt(dsResult)
            strDtlDtls = StrXmldtl
            FnAssignDetlDS = strDtlDtls
            Return FnAssignDetlDS


        Catch

            Throw

        End Try

    End Function
    ''' <summary>
    ''' Recreates the DetailLdgr set through the ByRef argument. TokenNo, InsGrpSlNo and the two
    ''' main-ledger group columns are Int32, and the remaining columns are strings.
    ''' </summary>
    Private Function FnInitDetlDS(ByRef dsResult As DataSet)
        Try
            dsResult = New DataSet
            dsResult.Tables.Add("DetailLdgr")
            Dim StrRupee As Type
            With dsResult.Tables(0).Columns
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
    ''' <summary>
    ''' Writes ItmVal as text into column ItmName of table 0. With IsThisRw "Y" it writes only row
    ''' RowID; any other value writes every row.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, _
                        ByVal RowID As Integer, Optional ByVal IsThisRw As String = "Y")
        Try
            Dim intCnt As Integer
            ' A missing column is added only when RowID is 0. Writes to other rows therefore need
            ' the column to exist already, or the indexer raises an exception.
            If RowID = 0 Then
                If Not DSet.Tables(0).Columns.Contains(ItmName) Then
                    DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                End If
            End If
            If IsThisRw = "Y" Then
                DSet.Tables(0).Rows(RowID).Item(ItmName) = ItmVal.ToString
            Else
                For intCnt = 0 To DSet.Tables(0).Rows.Count - 1
                    DSet.Tables(0).Rows(intCnt).Item(ItmName) = ItmVal.ToString
                Next
            End If

        Catch

            Throw

        End Try
    End Function
    ''' <summary>
    ''' Takes the next value of sequence strPurpose for branch strBrID and stores it back through
    ''' SetNextValue. If that update reports Changed other than "0", the value it returns is used
    ''' instead. When no table or no row comes back, the function returns Nothing.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strPurpose As String, ByVal strBrID As String) As Object
        Dim DsAutoNum, dsUpdate As DataSet
        Dim strAutoNum As String
        Try

            DsAutoNum = New DataSet
            dsUpdate = New DataSet
            DsAutoNum = objTdll.FnXMLToDS(objseq.GetNextValue(Me.strUniqueID, strPurpose, strBrID), "")
            If DsAutoNum.Tables.Count > 0 Then
                If DsAutoNum.Tables(0).Rows.Count > 0 Then
                    strAutoNum = DsAutoNum.Tables(0).Rows(0)("Value")
                    dsUpdate = objTdll.FnXMLToDS(objseq.SetNextValue(Me.strUniqueID, strAutoNum, strPurpose, strBrID, ""), "")
                    ' SetNextValue's result must contain at least one row, because row 0 is read
                    ' without a check.
                    If dsUpdate.Tables(0).Rows(0)("Changed") <> "0" Then
                        strAutoNum = dsUpdate.Tables(0).Rows(0)("Value")
                    End If
                    FnSetAutoNum = strAutoNum
                End If
            End If
        Catch

            Throw

        Finally
        End Try
    End Function
    ''' <summary>
    ''' Switches every column of every table in Dset to attribute mapping and returns the set's XML,
    ''' so each row becomes one element whose fields are attributes. The mapping change stays on the
    ''' caller's set. A set with no tables raises an exception at Tables(0).
    ''' </summary>
    Private Function FnXMLInAttrFrmt(ByVal Dset As DataSet) As String
        Try
            Dim i As Integer
            Dim objcolum As New DataColumn
            For i = 0 To Dset.Tables.Count - 1
                With Dset.Tables(i)
                    For Each objcolum In .Columns
                        objcolum.ColumnMapping = MappingType.Attribute
                    Next
                End With
            Next
            Return Dset.Tables(0).DataSet.GetXml
        Catch

            Throw

        End Try
    End Function
End Class
