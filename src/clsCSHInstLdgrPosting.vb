' Builds cash-ledger postings for one request from XML input and passes them to
' objBnkSys.FnCallFrmILP for insert, update or approval. Each entry point parses the business XML
' and the settlement XML into datasets and copies request-wide values from the first business row
' into class fields. It then loops over the business rows. For each row, FnBuildDetlXML fills
' dsGLHD with one row per general-ledger head of every matching settlement and gathers
' appropriation XML, FnAssignHdrDS and FnAssignDetlDS turn the row and dsGLHD into HeaderLdgr and
' DetailLdgr XML, and FnBuildFASRecs can add TransactionDetails voucher rows. The private builders
' share fields such as dsBsns, DsSetlmnt, dsGLHD, DsHdr, dsResult, DsFas, strTxnID, IntInsGrp and
' StrLclRet, so they must run after an entry point has set those fields and in the order the entry
' points use. The public FnGen methods and FnRtnHdrXmlString work mainly from their arguments and
' each return one attribute-format XML block.
Option Strict Off
Imports System.IO
Imports System.Data
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Xml
Imports WELNONOFRW.FRW.TTXMLMessage
Partial Public Class clsCSHInstLdgrPosting
    ''' <summary>
    ''' objTdll parses every incoming XML string into a DataSet with FnXMLToDS. FnRtnHdrXmlString
    ''' and the public FnGen methods also use its FnXMLInAttrFrmt to serialize their results.
    ''' </summary>
    Dim objTdll As WELNONOFRW.FRW.TTDeveloper.StrManip = New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objVchEntry As WELNONO.FAS.clsDAL_VoucherEntry = New WELNONO.FAS.clsDAL_VoucherEntry
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator()
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon()
    Dim objApprval As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized()
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage()
    Dim objBRVld As New WELNONO.BRValidation.ClsBRValidation()
    Dim ObjApprptn As New WELNONO.DALAppropriation.clsDALAppropriation()
    Dim objEncodr As WELNONOFRW.FRW.TTDeveloper.Encoder = New WELNONOFRW.FRW.TTDeveloper.Encoder
    Dim objBnkSys As WELNONO.DAL_WELNONO.clsWELNONO = New WELNONO.DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' This culture is passed to Convert.ToString for every non-null ValueDt, AvailDt and TxnChqDt
    ''' copied into ledger and voucher rows, so those dates are written with hi-IN formatting
    ''' whatever the server's own culture is.
    ''' </summary>
    Dim cul As New System.Globalization.CultureInfo("hi-IN", True)
    ''' <summary>
    ''' colParam is reused by Fn_SAM_sSelGLHeadDetls, which gives it a new Collection on every call
    ''' before adding the procedure arguments.
    ''' </summary>
    Dim colParam As Collection, colParamName As Collection
    ''' <summary>
    ''' dsBsns holds the parsed business XML of the current request, one row per ledger record.
    ''' dsGLHD is recreated for each record and filled by FnBuildDetlXML with one row per head.
    ''' dsResult is the DetailLdgr set that FnInitDetlDS creates and FnAssignDetlDS fills.
    ''' </summary>
    Dim dsBsns As DataSet, dsGLHD As DataSet, dsResult As DataSet
    Dim dsobj As DataSet
    ''' <summary>
    ''' DsHdr and DsFas are replaced through ByRef by FnInitHdrDS and FnInitDSForFAS before each
    ''' record. DsSetlmnt holds the parsed settlement XML that FnBuildDetlXML matches by HdrUnqID.
    ''' DsLdgr collects one combined XML string per record for FnCallFrmILP.
    ''' </summary>
    Dim DsHdr As DataSet, DsDet As DataSet, dsTXNAmt As DataSet, DsFas As DataSet,
        DsSetlmnt As DataSet, DsHdrUnqId As DataSet, DsApproval As DataSet, DsSetl As DataSet, DsTest As DataSet, DsLdgr As DataSet
    Private intSlno As Integer = 1, intRet As Integer = -1, dblTotal() As Double, strIDHFetch As String
    Private intiFAS As Integer, intResult As Integer, p_Result As Integer, intBsns As Integer, intGLHD As Integer, intcnt As Integer
    Private strHdrFldsList() As String
    ''' <summary>
    ''' StrLclRet is reused in two ways. FnBuildDetlXML stores each head-lookup result in it. After
    ''' the record loop, every entry point overwrites it with FnCallFrmILP's result, whose element 0
    ''' is tested against 0 and whose element 1 is returned as the message. StrLclRetIns is the
    ''' array every entry point returns, so its contents persist between calls on one instance.
    ''' </summary>
    Private StrLclRet(2) As String, StrOprType() As String, StrLclRetIns(2) As String
    ''' <summary>
    ''' These request-wide values are copied from the first business row by each entry point.
    ''' FnBuildDetlXML, FnAssignDetlDS and FnBuildXMLForApprvl read them, so those methods give
    ''' meaningful results only after an entry point has set them. IntInsGrp is a String, but it is
    ''' stored in the Int32 InsGrpID column of HeaderLdgr, so it must hold a whole number.
    ''' </summary>
    Private strOprID As String, strVchEntry As String, strUsrID As String, StrLogDt As String, StrAppTag As String, strBusnDt As String, strOprBrID As String,
            IntInsGrp As String, strJVNo As String, strFASTxnID As String, StrSetlmntID As String
    ''' <summary>
    ''' strTxnID is the transaction number that FnAssignHdrDS and FnAssignDetlDS write into TxnID,
    ''' so it must be set before they run. strUniqueID is the first argument to every lookup,
    ''' including FnSetAutoNum's. StrOppApprXML gathers the appropriation XML of all records; each
    ''' entry point resets it to empty and later passes it to FnCallFrmILP.
    ''' </summary>
    Private strTxnID As String, strUniqueID As String, ScrCaptnSchema As String, StrOppApprXML As String
    ''' <summary>
    ''' This value is copied onto objBnkSys.ScrXmlCaption just before each FnCallFrmILP call, so set
    ''' it before calling an entry point.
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
    ''' Insert entry point. On success it returns "0" with the operation name in element 1. On
    ''' failure it returns "-1" with the name, and when Apprv is "Y" element 2 also holds the
    ''' concatenated voucher XML of all records. Apprv "Y" marks each header approved and builds
    ''' voucher rows. The incoming strAppropXml is replaced by the appropriation XML gathered while
    ''' building the records. Exceptions are rethrown unchanged.
    ''' </summary>
    Public Function FnInsertInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim StrLclResult(2) As String
            Dim StrLclHdrCrt As String
            Dim StrLclDtlCrt As String
            Dim StrXML As String
            ' The shared sets are recreated so that nothing from an earlier call on this instance
            ' is read. DsSetlmnt and dsBsns are then replaced again by the parsed XML.
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            Dim dhs As DataSet, dsl As DataSet, dtbl As DataTable
            Dim clCode As String, clName As String, glCode As String, glName As String, GrpCode As String, SubCode As String
            Dim DrAmt As String, CrAmt As String
            Dim StrLclActNm As String, StrLclOPType As String
            Dim StrLclOprName As String, StrLclSrc As String, StrLstAppBy As String, StrLstAppDt As String, StrLclLang As String
            Dim x As Integer, XD As Integer, q As Integer
            Dim dsXMLInsertparam As DataSet
            Dim IntFn As Integer, intDet As Integer
            Dim strBrID As String, msg As String, strSubHead As String, Cond As String, strProdID As String,
               strAcct As String, strAcctBrID As String, strGLHD As String, Opr As String, strType As String, StrRet As String
            Dim Amount As String, strCnt As String, StrPrnt As String
            dhs = New DataSet()
            dsl = New DataSet()
            dtbl = New DataTable()
            dtbl = New DataTable("Table")
            DsLdgr = New DataSet()
            ' DsLdgr has one string column, DSet. Each record's combined header-and-detail XML
            ' becomes one row of it, and FnCallFrmILP receives it together with the plain
            ' concatenation held in strFinalHdr.
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))

            Dim dsDetlTemp As DataSet
            ' The settlement XML is parsed first. Its rows are later tied to business rows by
            ' HdrUnqID in FnBuildDetlXML.
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")

            ' Branch, business date, creator, creation date, language and FrmIDH are read from row
            ' 0 only, so every business row in the request is treated as sharing them.
            strOprBrID = dsBsns.Tables(0).Rows(0)("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0)("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0)("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0)("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0)("CrtdDt")
            StrLclLang = dsBsns.Tables(0).Rows(0)("Lang")
            strIDHFetch = dsBsns.Tables(0).Rows(0)("FrmIDH")
            strUniqueID = StrUnqID
            StrOppApprXML = ""
            ' IntFn has not been assigned yet and is 0, so JVNo and InsGrpID also come from the
            ' first row.
            strJVNo = dsBsns.Tables(0).Rows(IntFn)("JVNo")
            ' An InsGrpID of 0 draws one new number with purpose "IGRP" for the operating branch,
            ' and every record in the request shares it. A non-zero value is reused as given.
            If dsBsns.Tables(0).Rows(IntFn)("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(IntFn)("InsGrpID")
            End If
            Dim strFinalHdr As String
            Dim strFinalDet As String
            strFinalHdr = ""
            ' Each pass rebuilds the header, detail and voucher sets from scratch. Only StrXML,
            ' strFinalHdr, DsLdgr and StrOppApprXML carry content from one record to the next.
            For IntFn = 0 To dsBsns.Tables(0).Rows.Count - 1
                ' strOprID is overwritten on each row, so the value later passed to FnCallFrmILP
                ' is the OprID of the last row.
                strOprID = dsBsns.Tables(0).Rows(IntFn)("OprID")
                ' The operation type is written into dsBsns because FnAssignHdrDS reads OprType
                ' from the business row, not from a parameter. The OprType column is created while
                ' IntFn is 0.
                StrLclOPType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(IntFn)("OprID"))

                ' Both initializers replace the shared fields through ByRef. FnAssignHdrDS writes
                ' into row 0 of HeaderLdgr, so without this reset it would overwrite the previous
                ' record's row instead of the one it adds.
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)

                FnAssignToDS(dsBsns, "OprType", StrLclOPType, IntFn)
                ' dsGLHD gets a single empty table with no columns. FnBuildDetlXML adds columns
                ' and rows to it, and FnAssignDetlDS and FnBuildFASRecs read it afterwards, so
                ' this reset must come before all three.
                dsGLHD = New DataSet()
                Dim dtbl1 As DataTable = New DataTable()
                dsGLHD.Tables.Add(dtbl1)
                ' A transaction number is taken only when both FuncGetTxnID and FuncSetTxnID
                ' return "-1" in element 0. Element 2 of the first result goes into the second
                ' call, and element 1 of the second result is the number. Any other result leaves
                ' strTxnID empty.
                strTxnID = ""
                StrLclResult = objBnkSys.FuncGetTxnID(StrUnqID, "CSHTXN", strOprBrID, strBusnDt)
                If StrLclResult(0) = "-1" Then
                    StrLclResult = objBnkSys.FuncSetTxnID(StrUnqID, "CSHTXN", strOprBrID, StrLclResult(2), strBusnDt)
                    If StrLclResult(0) = "-1" Then
                        strTxnID = StrLclResult(1)
                    End If

                End If
                ' FnAssignHdrDS copies strTxnID into TxnID, so the transaction number must be
                ' settled above before the header is built.
                StrLclHdrCrt = FnAssignHdrDS(Apprv, IntFn)

                ' The order matters here. FnBuildDetlXML fills dsGLHD and StrOppApprXML, and only
                ' then can FnAssignDetlDS turn the non-zero rows of dsGLHD into DetailLdgr XML.
                FnBuildDetlXML(IntFn, StrLclOPType)
                StrLclDtlCrt = FnAssignDetlDS()
                ' Voucher rows are built only when Apprv is "Y". DsFas is reset first, so
                ' strVchEntry holds only this record's rows. The part inside its NewDataSet
                ' element is appended to StrXML across all records.
                If Apprv = "Y" Then
                    FnInitDSForFAS(DsFas)
                    strVchEntry = FnBuildFASRecs(IntFn)
                    StrXML &= clsXMLMessage.GetTagValue(strVchEntry, "NewDataSet")
                End If
                ' The header and detail XML are parsed back into sets so the detail table can sit
                ' beside the header table. Copy is needed because a DataTable that already belongs
                ' to dsl cannot be added to another DataSet.
                dhs = objTdll.FnXMLToDS(StrLclHdrCrt, "")
                dsl = objTdll.FnXMLToDS(StrLclDtlCrt, "")
                dtbl = dsl.Tables(0).Copy()
                dhs.Tables.Add(dtbl)
                ' The combined set is serialized with every column as an attribute, giving one XML
                ' block that holds this record's HeaderLdgr row and its DetailLdgr rows.
                StrPrnt = FnXMLInAttrFrmt(dhs)

                Dim row As DataRow
                row = DsLdgr.Tables("DTbl").NewRow
                DsLdgr.Tables("DTbl").Rows.Add(row)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = StrPrnt
                strFinalHdr &= StrPrnt
            Next

            ' The appropriation XML that FnBuildDetlXML merged for all records is what
            ' FnCallFrmILP receives as strAppropXml.
            strAppropXml = StrOppApprXML
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' "CSH" and "NC" are fixed here. FnUpdateInstLdgrEntry passes "MC" in the same
            ' position, and FnApproveInstLdgrEntry passes "A" there and in place of Apprv.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "CSH", strFinalHdr, DsLdgr, Apprv, "NC", strOprID, strAppropXml, StrLclLang, AllowOverride)
            StrLclOprName = StrLclRet(1)

            ' StrLclRet(0) is a string. With Option Strict Off, the comparison with 0 converts it
            ' to a number, so a non-numeric result throws. Failure for "N" returns "-1", the
            ' message and an empty element 2.
            If ((Apprv = "N") And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrLclOprName
                StrLclRetIns(2) = ""
                Return StrLclRetIns
            End If

            ' On failure with Apprv "Y", the voucher XML built for all records is returned in
            ' element 2 along with the message.
            If ((Apprv = "Y") And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrLclOprName
                StrLclRetIns(2) = StrXML
                Return StrLclRetIns
            End If

            If StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrLclOprName
                StrLclRetIns(2) = ""
                Return StrLclRetIns
            End If

            ' Reached only when Apprv is neither "Y" nor "N" and the result is non-zero.
            ' StrLclRetIns is then returned as it stands, because this method does not clear it.
            Return StrLclRetIns
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Update entry point, with the same flow and return contract as the insert method. The
    ''' transaction number is drawn only for records whose header GrdRecStatus is "I", after the
    ''' header and detail XML are built. FnCallFrmILP receives "MC". Each record's FASTxnID is kept
    ''' in strFASTxnID.
    ''' </summary>
    Public Function FnUpdateInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            Dim StrLclResult(2) As String
            Dim dhs As DataSet, dsl As DataSet, dtbl As DataTable
            Dim IntFn As Integer
            Dim StrLclLang As String, StrLclOprName As String, StrLclOPType As String
            dhs = New DataSet()
            dsl = New DataSet()
            dtbl = New DataTable()
            dtbl = New DataTable("Table")
            DsLdgr = New DataSet()

            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))

            Dim StrLclHdrCrt As String
            Dim StrLclDtlCrt As String
            Dim StrXML As String
            Dim StrPrnt As String
            ' The settlement XML and then the business XML are parsed as in the insert method.
            ' Request-wide values again come from row 0.
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            strOprBrID = dsBsns.Tables(0).Rows(0)("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0)("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0)("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0)("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0)("CrtdDt")
            StrLclLang = dsBsns.Tables(0).Rows(0)("Lang")
            strUniqueID = StrUnqID
            StrOppApprXML = ""
            ' JVNo comes from row 0. IntFn is still 0 at the InsGrpID test below, so the insert
            ' group also comes from the first row, with a new "IGRP" number when it is 0.
            strJVNo = dsBsns.Tables(0).Rows(0)("JVNo")
            If dsBsns.Tables(0).Rows(IntFn)("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(IntFn)("InsGrpID")
            End If

            dsResult = New DataSet()
            Dim strFinalHdr As String
            Dim strFinalDet As String
            strFinalHdr = ""
            ' One pass per business row, in the same order as the insert method. The transaction
            ' number is handled after the XML is built, not before.
            For IntFn = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(IntFn)("OprID")
                StrLclOPType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(IntFn)("OprID"))

                FnAssignToDS(dsBsns, "OprType", StrLclOPType, IntFn)
                dsGLHD = New DataSet()
                Dim dtbl1 As DataTable = New DataTable()
                dsGLHD.Tables.Add(dtbl1)

                ' strTxnID starts empty, so the header and detail are built with an empty TxnID. A
                ' number is written in afterwards only for "I" records.
                strTxnID = ""
                strFASTxnID = dsBsns.Tables(0).Rows(IntFn)("FASTxnID")

                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)

                StrLclHdrCrt = FnAssignHdrDS(Apprv, IntFn)
                FnBuildDetlXML(IntFn, StrLclOPType)
                StrLclDtlCrt = FnAssignDetlDS()
                If Apprv = "Y" Then
                    FnInitDSForFAS(DsFas)
                    strVchEntry = FnBuildFASRecs(IntFn)
                    StrXML &= clsXMLMessage.GetTagValue(strVchEntry, "NewDataSet")
                End If
                dhs = objTdll.FnXMLToDS(StrLclHdrCrt, "")
                dsl = objTdll.FnXMLToDS(StrLclDtlCrt, "")

                ' A DBNull GrdRecStatus skips the lookup. For "I", a number is taken with the same
                ' two-step FuncGetTxnID/FuncSetTxnID test as the insert method. The "N" mode of
                ' FnAssignToDS then writes it into TxnID of every row in both parsed tables. If no
                ' number was obtained, strTxnID stays empty and nothing is written.
                If (Not IsDBNull(dhs.Tables(0).Rows(0).Item("GrdRecStatus"))) Then
                    If dhs.Tables(0).Rows(0).Item("GrdRecStatus") = "I" Then
                        StrLclResult = objBnkSys.FuncGetTxnID(StrUnqID, "CSHTXN", strOprBrID, strBusnDt)
                        If StrLclResult(0) = "-1" Then
                            StrLclResult = objBnkSys.FuncSetTxnID(StrUnqID, "CSHTXN", strOprBrID, StrLclResult(2), strBusnDt)
                            If StrLclResult(0) = "-1" Then
                                strTxnID = StrLclResult(1)
                            End If

                        End If
                        Call FnAssignToDS(dhs, "TxnID", strTxnID, IntFn, "N")
                        Call FnAssignToDS(dsl, "TxnID", strTxnID, IntFn, "N")
                    End If
                End If

                ' The detail table is copied next to the header table after the TxnID stamping, so
                ' the combined XML carries the new number.
                dtbl = dsl.Tables(0).Copy()
                dhs.Tables.Add(dtbl)
                StrPrnt = FnXMLInAttrFrmt(dhs)


                Dim row As DataRow
                row = DsLdgr.Tables("DTbl").NewRow
                DsLdgr.Tables("DTbl").Rows.Add(row)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = StrPrnt
                strFinalHdr &= StrPrnt
            Next

            strAppropXml = StrOppApprXML
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' "MC" is the only argument that differs from the insert call. Everything else is
            ' gathered the same way.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "CSH", strFinalHdr, DsLdgr, Apprv, "MC", strOprID, strAppropXml, StrLclLang, AllowOverride)
            StrLclOprName = StrLclRet(1)

            If ((Apprv = "N") And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrLclOprName
                StrLclRetIns(2) = ""
                Return StrLclRetIns
            End If

            If ((Apprv = "Y") And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrLclOprName
                StrLclRetIns(2) = StrXML
                Return StrLclRetIns
            End If

            If StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrLclOprName
                StrLclRetIns(2) = ""
                Return StrLclRetIns
            End If

            Return StrLclRetIns
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Approve entry point. InsGrpID, JVNo and FASTxnID are taken as given from row 0, with no new
    ''' group number. Voucher rows are built for every record whatever Apprv holds, and FnCallFrmILP
    ''' receives "A" for both its approval and mode arguments. Apprv still goes to FnAssignHdrDS,
    ''' where it sets the Approve and SendToEdit flags, and it picks the return branch.
    ''' </summary>
    Public Function FnApproveInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim StrLclResult(2) As String

            Dim IntFn As Integer, intDet As Integer
            Dim StrLclLang As String, StrLclOPType As String

            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            Dim dhs As DataSet, dsl As DataSet, dtbl As DataTable
            Dim StrLclHdrCrt As String
            Dim StrAppHdrCrt As String
            Dim StrLclDtlCrt As String
            Dim StrXML As String
            Dim StrPrnt As String
            Dim row As DataRow
            dtbl = New DataTable()
            dsl = New DataSet()
            dhs = New DataSet()
            DsLdgr = New DataSet()
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))

            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            strOprBrID = dsBsns.Tables(0).Rows(0)("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0)("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0)("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0)("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0)("CrtdDt")
            ' No automatic numbering here: an InsGrpID of 0 passes through as 0 into every header.
            IntInsGrp = dsBsns.Tables(0).Rows(0)("InsGrpID")
            strJVNo = dsBsns.Tables(0).Rows(0)("JVNo")
            strFASTxnID = dsBsns.Tables(0).Rows(0)("FASTxnID")

            StrLclLang = dsBsns.Tables(0).Rows(0)("Lang")
            strUniqueID = StrUnqID
            StrOppApprXML = ""

            dsResult = New DataSet()
            Dim strFinalHdr As String
            Dim strFinalDet As String
            ' The per-record steps follow the insert order: reset the header and detail sets,
            ' reset dsGLHD, store OprType, then build the header, detail and voucher data.
            For IntFn = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(IntFn)("OprID")
                StrLclOPType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(IntFn)("OprID"))
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                ' strTxnID is a single space, so FnAssignHdrDS and FnAssignDetlDS write that space
                ' into TxnID; no new number is drawn here.
                strTxnID = " "
                dsGLHD = New DataSet()
                Dim dtbl1 As DataTable = New DataTable()
                dsGLHD.Tables.Add(dtbl1)
                FnAssignToDS(dsBsns, "OprType", StrLclOPType, IntFn)
                StrLclHdrCrt = FnAssignHdrDS(Apprv, IntFn)
                FnBuildDetlXML(IntFn, StrLclOPType)
                StrLclDtlCrt = FnAssignDetlDS()

                ' Unlike the insert and update methods, the voucher rows are built on every pass,
                ' not only when Apprv is "Y".
                FnInitDSForFAS(DsFas)
                strVchEntry = FnBuildFASRecs(IntFn)
                StrXML &= clsXMLMessage.GetTagValue(strVchEntry, "NewDataSet")

                dhs = objTdll.FnXMLToDS(StrLclHdrCrt, "")
                dsl = objTdll.FnXMLToDS(StrLclDtlCrt, "")

                dtbl = dsl.Tables(0).Copy()
                dhs.Tables.Add(dtbl)

                StrPrnt = FnXMLInAttrFrmt(dhs)

                row = DsLdgr.Tables("DTbl").NewRow
                DsLdgr.Tables("DTbl").Rows.Add(row)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = StrPrnt
                strFinalHdr &= StrPrnt
            Next

            strAppropXml = StrOppApprXML
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' "A" replaces both Apprv and the mode argument in this call. Apprv is still used
            ' below to choose which failure result to return.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "CSH", strFinalHdr, DsLdgr, "A", "A", strOprID, strAppropXml, StrLclLang, AllowOverride)
            Dim StrLclOprName As String = StrLclRet(1)

            If ((Apprv = "N") And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrLclOprName
                StrLclRetIns(2) = ""
                Return StrLclRetIns
            End If

            ' The voucher XML is returned on failure only when Apprv is "Y", even though it was
            ' built for every record.
            If ((Apprv = "Y") And StrLclRet(0) <> 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrLclOprName
                StrLclRetIns(2) = StrXML
                Return StrLclRetIns
            End If

            If StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrLclOprName
                StrLclRetIns(2) = ""
                Return StrLclRetIns
            End If

            Return StrLclRetIns
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds one HeaderLdgr XML block for row introwcnt of dsHdr. BrID, PrdID, AcctID,
    ''' GrdRecStatus, TxnSrc and CshrID come from that row; all other columns come from the
    ''' arguments or constants. strAppTag "Y" marks the header approved with "Auto" as approver and
    ''' strLogDt as the approval date. Any other value leaves it unapproved with SendToEdit "Y".
    ''' MnLdgrInsGrpID and MnLdgrInsGrpSlNo are always 0, and OprType is looked up with
    ''' FnSelOprtnType for strOprID.
    ''' </summary>
    Public Function FnRtnHdrXmlString(ByVal strUnqID As String, ByVal introwcnt As Integer, ByVal dsHdr As DataSet, ByVal IntInsGrpID As String, ByVal strAppTag As String _
                                      , ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strOprBrID As String, ByVal strJVNo As String, ByVal strOprID As String _
                                      , ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strCyID As String) As String
        Try
            Dim StrLclResult(2) As String
            Dim DsHdrHdr As DataSet
            Dim row1 As DataRow
            ' DsHdrHdr starts as Nothing. FnInitHdrDS creates it through ByRef with the HeaderLdgr
            ' columns, so exactly one row is added and filled.
            FnInitHdrDS(DsHdrHdr)
            row1 = DsHdrHdr.Tables(0).NewRow()
            DsHdrHdr.Tables(0).Rows.Add(row1)
            DsHdrHdr.DataSetName = "NewDataSet"
            With DsHdrHdr.Tables(0).Rows(0)
                .Item("BrID") = dsHdr.Tables(0).Rows(introwcnt)("BrID")
                .Item("PrdID") = dsHdr.Tables(0).Rows(introwcnt)("PrdID")
                .Item("AcctID") = dsHdr.Tables(0).Rows(introwcnt)("AcctID")
                .Item("OprBrID") = strOprBrID
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = strFASTxnID
                ' IntInsGrpID is stored in an Int32 column, so it must be a whole-number string.
                .Item("InsGrpID") = IntInsGrpID
                .Item("GrdRecStatus") = dsHdr.Tables(0).Rows(introwcnt)("GrdRecStatus")
                .Item("JVNo") = strJVNo
                .Item("OprID") = strOprID
                .Item("TxnSrc") = dsHdr.Tables(0).Rows(introwcnt)("TxnSrc")
                .Item("OprType") = FnSelOprtnType(strUnqID, strOprID)
                .Item("BusnsDt") = strBusnDt
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("CshrID") = dsHdr.Tables(0).Rows(introwcnt)("CshrID")
                .Item("CyFK") = strCyID
                .Item("MnLdgrInsGrpID") = 0
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = "CSH"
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
            Return objTdll.FnXMLInAttrFrmt(DsHdrHdr)

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds DetailLdgr XML with one row for each business row in strBsnsXML whose HdrUnqID equals
    ''' strHdrUnqID and whose TxnAmount is not zero. Only the first row of strGLHeadXML supplies the
    ''' head columns, so every detail row shares OptnType, OptnTypeID, GLHeadName, GLHeadID and
    ''' GLHeadIdCD. When either XML has no rows, the result is the XML of an empty DetailLdgr table.
    ''' </summary>
    Public Function FnGenInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strHdrUnqID As String) As String
        Try
            Dim IntFn As Integer, intDet As Integer, intGLHD As Integer
            Dim dsBsns As New DataSet()
            Dim DsGLHD As New DataSet()
            Dim DsRet As New DataSet()
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            DsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            Dim intBsnsRowcnt As Integer = dsBsns.Tables(0).Rows.Count
            Dim intGLHDRowCnt As Integer = DsGLHD.Tables(0).Rows.Count
            Dim RowCS As DataRow
            Dim RowDS As DataRow
            FnInitDetlDS(DsRet)
            If intBsnsRowcnt <> 0 And intGLHDRowCnt <> 0 Then
                intDet = 0
                For IntFn = 0 To dsBsns.Tables(0).Rows.Count - 1
                    If dsBsns.Tables(0).Rows(IntFn)("HdrUnqID") = strHdrUnqID Then
                        ' This loop runs exactly once, with intGLHD 0, which is why only the first
                        ' head row is ever read.
                        For intGLHD = 0 To 0
                            ' With Option Strict Off, TxnAmount is converted to a number for this
                            ' test. For example, "0.00" is skipped while "150" produces a row.
                            If dsBsns.Tables(0).Rows(IntFn)("TxnAmount") <> 0 Then
                                RowCS = DsRet.Tables(0).NewRow()
                                DsRet.Tables(0).Rows.Add(RowCS)
                                RowDS = DsRet.Tables(0).Rows(DsRet.Tables(0).Rows.Count - 1)
                                RowDS.Item("OptnType") = DsGLHD.Tables(0).Rows(intGLHD)("OptnType")
                                RowDS.Item("OptnTypeID") = DsGLHD.Tables(0).Rows(intGLHD)("OptnTypeID")
                                RowDS.Item("OptnName") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadName")
                                RowDS.Item("OptnID") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadID")
                                RowDS.Item("TxnType") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadIdCD")
                                ' The business row's Option and AOprtnID columns become the
                                ' detail's SetlmntID and ContraOprtnID, so the business XML must
                                ' carry both columns.
                                RowDS.Item("SetlmntID") = dsBsns.Tables(0).Rows(IntFn)("Option")
                                RowDS.Item("ContraOprtnID") = dsBsns.Tables(0).Rows(IntFn)("AOprtnID")
                                RowDS.Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(IntFn)("HeadName")

                                ' Amount is the business row's TxnAmount as given.
                                RowDS.Item("Amount") = dsBsns.Tables(0).Rows(IntFn)("TxnAmount")
                                RowDS.Item("TxnID") = strTxnID
                                RowDS.Item("FASTxnID") = strFASTxnID
                                RowDS.Item("TxnBrID") = dsBsns.Tables(0).Rows(IntFn)("TxnBranch")
                                RowDS.Item("TxnPrdID") = dsBsns.Tables(0).Rows(IntFn)("TxnProduct")
                                RowDS.Item("TxnACNo") = dsBsns.Tables(0).Rows(IntFn)("TxnACNo")
                                RowDS.Item("TxnJVNo") = strJVNo
                                RowDS.Item("TxnChqNo") = dsBsns.Tables(0).Rows(IntFn)("TxnChqNo")
                                ' A non-null cheque date is formatted with cul. DBNull is copied
                                ' through and then left out of the serialized XML.
                                If Not dsBsns.Tables(0).Rows(IntFn).IsNull("TxnChqDt") Then
                                    RowDS.Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("TxnChqDt"), cul)
                                Else
                                    RowDS.Item("TxnChqDt") = dsBsns.Tables(0).Rows(IntFn)("TxnChqDt")
                                End If
                                RowDS.Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(IntFn)("TxnDraweeBnk")
                                RowDS.Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(IntFn)("TxnDraweeBrn")
                                RowDS.Item("TxnInFavourof") = dsBsns.Tables(0).Rows(IntFn)("TxnInFavour")
                                If Not dsBsns.Tables(0).Rows(IntFn).IsNull("ValueDt") Then
                                    RowDS.Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("ValueDt"), cul)
                                Else
                                    RowDS.Item("ValueDt") = dsBsns.Tables(0).Rows(IntFn)("ValueDt")
                                End If

                                If Not dsBsns.Tables(0).Rows(IntFn).IsNull("AvailDt") Then
                                    RowDS.Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("AvailDt"), cul)
                                Else
                                    RowDS.Item("AvailDt") = dsBsns.Tables(0).Rows(IntFn)("AvailDt")
                                End If
                                ' Narration is stored in the form objEncodr.Encode returns, not as
                                ' the raw text.
                                RowDS.Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(IntFn)("Narration"))
                                RowDS.Item("HdrUnqID") = dsBsns.Tables(0).Rows(IntFn)("HdrUnqID")
                                RowDS.Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(IntFn)("InsGrpSlNo")
                                RowDS.Item("GrdRecStatus") = dsBsns.Tables(0).Rows(IntFn)("GrdRecStatus")
                                RowDS.Item("TokenNo") = dsBsns.Tables(0).Rows(IntFn)("TokenNo")
                                ' Realised, RealisedDt and TxnIDSubSlNo are left empty. Only
                                ' FnAssignDetlDS numbers TxnIDSubSlNo.
                                RowDS.Item("Realised") = ""
                                RowDS.Item("RealisedDt") = ""
                                RowDS.Item("TxnIDSubSlNo") = ""
                                RowDS.Item("MnLdgrInsGrpID") = 0
                                RowDS.Item("MnLdgrInsGrpSlNo") = 0
                                RowDS.Item("Ldgr") = "CSH"

                                RowDS = Nothing
                                intDet = intDet + 1
                            End If
                        Next
                    End If
                Next
            End If
            FnGenInsLdgrDet = objTdll.FnXMLInAttrFrmt(DsRet)
            Return FnGenInsLdgrDet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same as FnGenInsLdgrDet except for Amount. It comes from the SB column when OprID is "20"
    ''' and from CURRENT_AC_OF_MEMBERS when OprID is "46". For any other OprID it stays DBNull and
    ''' is absent from the XML. TxnAmount still decides whether a row is produced at all.
    ''' </summary>
    Public Function FnGenInsLdgrDet_Cshh(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strHdrUnqID As String, ByVal dblamt As String) As String
        Try
            Dim IntFn As Integer, intDet As Integer, intGLHD As Integer
            Dim dsBsns As New DataSet()
            Dim DsGLHD As New DataSet()
            Dim DsRet As New DataSet()
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            DsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            Dim intBsnsRowcnt As Integer = dsBsns.Tables(0).Rows.Count
            Dim intGLHDRowCnt As Integer = DsGLHD.Tables(0).Rows.Count
            Dim trns As Double
            Dim trns2 As Double
            Dim JL As Double
            Dim JL1 As Double
            Dim amt As Double
            Dim RowCS As DataRow
            Dim RowDS As DataRow
            FnInitDetlDS(DsRet)
            If intBsnsRowcnt <> 0 And intGLHDRowCnt <> 0 Then
                intDet = 0
                For IntFn = 0 To dsBsns.Tables(0).Rows.Count - 1
                    If dsBsns.Tables(0).Rows(IntFn)("HdrUnqID") = strHdrUnqID Then
                        For intGLHD = 0 To 0
                            If dsBsns.Tables(0).Rows(IntFn)("TxnAmount") <> 0 Then
                                RowCS = DsRet.Tables(0).NewRow()
                                DsRet.Tables(0).Rows.Add(RowCS)
                                RowDS = DsRet.Tables(0).Rows(DsRet.Tables(0).Rows.Count - 1)
                                RowDS.Item("OptnType") = DsGLHD.Tables(0).Rows(intGLHD)("OptnType")
                                RowDS.Item("OptnTypeID") = DsGLHD.Tables(0).Rows(intGLHD)("OptnTypeID")
                                RowDS.Item("OptnName") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadName")
                                RowDS.Item("OptnID") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadID")
                                RowDS.Item("TxnType") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadIdCD")
                                RowDS.Item("SetlmntID") = dsBsns.Tables(0).Rows(IntFn)("Option")
                                RowDS.Item("ContraOprtnID") = dsBsns.Tables(0).Rows(IntFn)("AOprtnID")
                                RowDS.Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(IntFn)("HeadName")
                                ' OprID is compared as a string, so the business XML must carry
                                ' the SB column for "20" rows and CURRENT_AC_OF_MEMBERS for "46"
                                ' rows, or the column lookup throws.
                                If (dsBsns.Tables(0).Rows(IntFn)("OprID") = "20") Then
                                    amt = dsBsns.Tables(0).Rows(IntFn)("TxnAmount")
                                    trns = amt - 20000
                                    trns2 = (trns * 0.005) / 10
                                    JL = Math.Round(trns2 + 0.00000000005)
                                    JL1 = JL * 10
                                    If (JL1 = 0) Then
                                        JL1 = "10"
                                    End If
                                    RowDS.Item("Amount") = dsBsns.Tables(0).Rows(IntFn)("SB")
                                ElseIf (dsBsns.Tables(0).Rows(IntFn)("OprID") = "46") Then
                                    amt = dsBsns.Tables(0).Rows(IntFn)("TxnAmount")
                                    trns = amt - 20000
                                    trns2 = (trns * 0.005) / 10
                                    JL = Math.Round(trns2 + 0.00000000005)
                                    JL1 = JL * 10
                                    If (JL1 = 0) Then
                                        JL1 = "10"
                                    End If
                                    RowDS.Item("Amount") = dsBsns.Tables(0).Rows(IntFn)("CURRENT_AC_OF_MEMBERS")
                                End If

                                ' The remaining columns are filled exactly as in FnGenInsLdgrDet,
                                ' including the hi-IN date formatting and the encoded narration.
                                RowDS.Item("TxnID") = strTxnID
                                RowDS.Item("FASTxnID") = strFASTxnID
                                RowDS.Item("TxnBrID") = dsBsns.Tables(0).Rows(IntFn)("TxnBranch")
                                RowDS.Item("TxnPrdID") = dsBsns.Tables(0).Rows(IntFn)("TxnProduct")
                                RowDS.Item("TxnACNo") = dsBsns.Tables(0).Rows(IntFn)("TxnACNo")
                                RowDS.Item("TxnJVNo") = strJVNo
                                RowDS.Item("TxnChqNo") = dsBsns.Tables(0).Rows(IntFn)("TxnChqNo")
                                If Not dsBsns.Tables(0).Rows(IntFn).IsNull("TxnChqDt") Then
                                    RowDS.Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("TxnChqDt"), cul)
                                Else
                                    RowDS.Item("TxnChqDt") = dsBsns.Tables(0).Rows(IntFn)("TxnChqDt")
                                End If
                                RowDS.Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(IntFn)("TxnDraweeBnk")
                                RowDS.Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(IntFn)("TxnDraweeBrn")
                                RowDS.Item("TxnInFavourof") = dsBsns.Tables(0).Rows(IntFn)("TxnInFavour")
                                If Not dsBsns.Tables(0).Rows(IntFn).IsNull("ValueDt") Then
                                    RowDS.Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("ValueDt"), cul)
                                Else
                                    RowDS.Item("ValueDt") = dsBsns.Tables(0).Rows(IntFn)("ValueDt")
                                End If

                                If Not dsBsns.Tables(0).Rows(IntFn).IsNull("AvailDt") Then
                                    RowDS.Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("AvailDt"), cul)
                                Else
                                    RowDS.Item("AvailDt") = dsBsns.Tables(0).Rows(IntFn)("AvailDt")
                                End If
                                RowDS.Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(IntFn)("Narration"))
                                RowDS.Item("HdrUnqID") = dsBsns.Tables(0).Rows(IntFn)("HdrUnqID")
                                RowDS.Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(IntFn)("InsGrpSlNo")
                                RowDS.Item("GrdRecStatus") = dsBsns.Tables(0).Rows(IntFn)("GrdRecStatus")
                                RowDS.Item("TokenNo") = dsBsns.Tables(0).Rows(IntFn)("TokenNo")
                                RowDS.Item("Realised") = ""
                                RowDS.Item("RealisedDt") = ""
                                RowDS.Item("TxnIDSubSlNo") = ""
                                RowDS.Item("MnLdgrInsGrpID") = 0
                                RowDS.Item("MnLdgrInsGrpSlNo") = 0
                                RowDS.Item("Ldgr") = "CSH"

                                RowDS = Nothing
                                intDet = intDet + 1
                            End If
                        Next
                    End If
                Next
            End If
            FnGenInsLdgrDet_Cshh = objTdll.FnXMLInAttrFrmt(DsRet)
            Return FnGenInsLdgrDet_Cshh
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds TransactionDetails voucher XML with one row for each business row that matches
    ''' strHdrUnqID and has a non-zero TxnAmount. The first GL head row supplies GLHeadID and the
    ''' side in GLHeadIdCD. The amount on that side comes from SB for OprID "20" or
    ''' CURRENT_AC_OF_MEMBERS for "46", and the other side is set to 0. For any other OprID, the
    ''' chosen side stays DBNull.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet_Csh(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, ByVal strOprBrID As String, ByVal strJVNo As String, ByVal dblamt As String) As String
        Try
            Dim IntFn As Integer, intDet As Integer, intGLHD As Integer
            Dim dsBsns As New DataSet()
            Dim DsGLHD As New DataSet()
            Dim amt As Double
            Dim trns As Double
            Dim trns2 As Double
            Dim JL As Double
            Dim JL1 As Double
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            DsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            Dim intBsnsRowcnt As Integer = dsBsns.Tables(0).Rows.Count
            Dim intGLHDRowCnt As Integer = DsGLHD.Tables(0).Rows.Count
            Dim RowCS As DataRow
            Dim RowDS As DataRow
            ' FnInitDSForFAS replaces the shared DsFas field, so any voucher rows FnBuildFASRecs
            ' had left there are discarded.
            FnInitDSForFAS(DsFas)
            If intBsnsRowcnt <> 0 And intGLHDRowCnt <> 0 Then
                intDet = 0
                For IntFn = 0 To dsBsns.Tables(0).Rows.Count - 1
                    If dsBsns.Tables(0).Rows(IntFn)("HdrUnqID") = strHdrUnqID Then
                        If dsBsns.Tables(0).Rows(IntFn)("TxnAmount") <> 0 Then
                            RowCS = DsFas.Tables(0).NewRow()
                            DsFas.Tables(0).Rows.Add(RowCS)
                            RowDS = DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                            RowDS.Item("OprtngBrID") = strOprBrID
                            RowDS.Item("VchType") = dsBsns.Tables(0).Rows(IntFn)("VchType")
                            RowDS.Item("VchNo") = strJVNo
                            RowDS.Item("PrdID") = dsBsns.Tables(0).Rows(IntFn)("PrdID")
                            ' intGLHD is never assigned in this method, so it stays 0 and every
                            ' row uses the first GL head.
                            RowDS.Item("GLHeadID") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadID")
                            RowDS.Item("AcctID") = dsBsns.Tables(0).Rows(IntFn)("AcctID")
                            RowDS.Item("AcctBrID") = dsBsns.Tables(0).Rows(IntFn)("BrID")
                            If Not dsBsns.Tables(0).Rows(IntFn).IsNull("ValueDt") Then
                                RowDS.Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("ValueDt"), cul)
                            Else
                                RowDS.Item("ValDt") = dsBsns.Tables(0).Rows(IntFn)("ValueDt")
                            End If

                            If Not dsBsns.Tables(0).Rows(IntFn).IsNull("AvailDt") Then
                                RowDS.Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("AvailDt"), cul)
                            Else
                                RowDS.Item("AvalDt") = dsBsns.Tables(0).Rows(IntFn)("AvailDt")
                            End If

                            RowDS.Item("TxnType") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadIdCD")
                            ' For example, GLHeadIdCD "C", OprID "20" and SB "1200" give CrAmt
                            ' "1200" and DrAmt 0. GLHeadIdCD "C" with OprID "30" leaves CrAmt
                            ' DBNull and sets DrAmt to 0.
                            If DsGLHD.Tables(0).Rows(intGLHD)("GLHeadIdCD") = "C" Then
                                If (dsBsns.Tables(0).Rows(IntFn)("OprID") = "20") Then
                                    amt = dsBsns.Tables(0).Rows(IntFn)("SB")
                                    trns = amt - 20000
                                    trns2 = (trns * 0.005) / 10
                                    JL = Math.Round(trns2 + 0.00000000005)
                                    JL1 = JL * 10

                                    If (JL1 = 0) Then
                                        JL1 = "10"
                                    End If
                                    RowDS.Item("CrAmt") = dsBsns.Tables(0).Rows(IntFn)("SB")
                                ElseIf (dsBsns.Tables(0).Rows(IntFn)("OprID") = "46") Then
                                    amt = dsBsns.Tables(0).Rows(IntFn)("CURRENT_AC_OF_MEMBERS")
                                    trns = amt - 20000
                                    trns2 = (trns * 0.005) / 10
                                    JL = Math.Round(trns2 + 0.00000000005)
                                    JL1 = JL * 10

                                    If (JL1 = 0) Then
                                        JL1 = "10"
                                    End If
                                    RowDS.Item("CrAmt") = dsBsns.Tables(0).Rows(IntFn)("CURRENT_AC_OF_MEMBERS")
                                End If
                            Else
                                RowDS.Item("CrAmt") = 0
                            End If
                            If DsGLHD.Tables(0).Rows(intGLHD)("GLHeadIdCD") = "D" Then
                                If (dsBsns.Tables(0).Rows(IntFn)("OprID") = "20") Then
                                    amt = dsBsns.Tables(0).Rows(IntFn)("SB")
                                    trns = amt - 20000
                                    trns2 = (trns * 0.005) / 10
                                    JL = Math.Round(trns2 + 0.00000000005)
                                    JL1 = JL * 10

                                    If (JL1 = 0) Then
                                        JL1 = "10"
                                    End If

                                    RowDS.Item("DrAmt") = dsBsns.Tables(0).Rows(IntFn)("SB")
                                ElseIf (dsBsns.Tables(0).Rows(IntFn)("OprID") = "46") Then
                                    amt = dsBsns.Tables(0).Rows(IntFn)("CURRENT_AC_OF_MEMBERS")
                                    trns = amt - 20000
                                    trns2 = (trns * 0.005) / 10
                                    JL = Math.Round(trns2 + 0.00000000005)
                                    JL1 = JL * 10

                                    If (JL1 = 0) Then
                                        JL1 = "10"
                                    End If

                                    RowDS.Item("DrAmt") = dsBsns.Tables(0).Rows(IntFn)("CURRENT_AC_OF_MEMBERS")
                                End If
                            Else
                                RowDS.Item("DrAmt") = 0
                            End If

                            ' CyID is read from the business row's CyID column here, whereas
                            ' FnBuildFASRecs reads CyFK.
                            RowDS.Item("CyID") = dsBsns.Tables(0).Rows(IntFn)("CyID")
                            RowDS.Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(IntFn)("Narration"))
                            RowDS.Item("InitFrom") = "CSH"
                            RowDS = Nothing
                            intDet = intDet + 1
                        End If
                    End If
                Next
            End If
            FnGenFASInsLdgrDet_Csh = objTdll.FnXMLInAttrFrmt(DsFas)
            Return FnGenFASInsLdgrDet_Csh
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the same TransactionDetails XML as FnGenFASInsLdgrDet_Csh, but the amount is always
    ''' the business row's TxnAmount. It also replaces the shared DsFas field and uses only the
    ''' first GL head row.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, ByVal strOprBrID As String, ByVal strJVNo As String) As String
        Try
            Dim IntFn As Integer, intDet As Integer, intGLHD As Integer
            Dim dsBsns As New DataSet()
            Dim DsGLHD As New DataSet()
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            DsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            Dim intBsnsRowcnt As Integer = dsBsns.Tables(0).Rows.Count
            Dim intGLHDRowCnt As Integer = DsGLHD.Tables(0).Rows.Count
            Dim RowCS As DataRow
            Dim RowDS As DataRow
            FnInitDSForFAS(DsFas)
            If intBsnsRowcnt <> 0 And intGLHDRowCnt <> 0 Then
                intDet = 0
                For IntFn = 0 To dsBsns.Tables(0).Rows.Count - 1
                    If dsBsns.Tables(0).Rows(IntFn)("HdrUnqID") = strHdrUnqID Then
                        If dsBsns.Tables(0).Rows(IntFn)("TxnAmount") <> 0 Then
                            RowCS = DsFas.Tables(0).NewRow()
                            DsFas.Tables(0).Rows.Add(RowCS)
                            RowDS = DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                            RowDS.Item("OprtngBrID") = strOprBrID
                            RowDS.Item("VchType") = dsBsns.Tables(0).Rows(IntFn)("VchType")
                            RowDS.Item("VchNo") = strJVNo
                            RowDS.Item("PrdID") = dsBsns.Tables(0).Rows(IntFn)("PrdID")
                            RowDS.Item("GLHeadID") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadID")
                            RowDS.Item("AcctID") = dsBsns.Tables(0).Rows(IntFn)("AcctID")
                            RowDS.Item("AcctBrID") = dsBsns.Tables(0).Rows(IntFn)("BrID")
                            If Not dsBsns.Tables(0).Rows(IntFn).IsNull("ValueDt") Then
                                RowDS.Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("ValueDt"), cul)
                            Else
                                RowDS.Item("ValDt") = dsBsns.Tables(0).Rows(IntFn)("ValueDt")
                            End If

                            If Not dsBsns.Tables(0).Rows(IntFn).IsNull("AvailDt") Then
                                RowDS.Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntFn)("AvailDt"), cul)
                            Else
                                RowDS.Item("AvalDt") = dsBsns.Tables(0).Rows(IntFn)("AvailDt")
                            End If

                            RowDS.Item("TxnType") = DsGLHD.Tables(0).Rows(intGLHD)("GLHeadIdCD")
                            ' For example, TxnAmount "500" with GLHeadIdCD "D" gives DrAmt "500"
                            ' and CrAmt 0. A code that is neither "C" nor "D" gives 0 on both
                            ' sides, and the row is still added.
                            If DsGLHD.Tables(0).Rows(intGLHD)("GLHeadIdCD") = "C" Then
                                RowDS.Item("CrAmt") = dsBsns.Tables(0).Rows(IntFn)("TxnAmount")
                            Else
                                RowDS.Item("CrAmt") = 0
                            End If
                            If DsGLHD.Tables(0).Rows(intGLHD)("GLHeadIdCD") = "D" Then
                                RowDS.Item("DrAmt") = dsBsns.Tables(0).Rows(IntFn)("TxnAmount")
                            Else
                                RowDS.Item("DrAmt") = 0
                            End If

                            RowDS.Item("CyID") = dsBsns.Tables(0).Rows(IntFn)("CyID")
                            RowDS.Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(IntFn)("Narration"))
                            RowDS.Item("InitFrom") = "CSH"
                            RowDS = Nothing
                            intDet = intDet + 1
                        End If
                    End If
                Next
            End If
            FnGenFASInsLdgrDet = objTdll.FnXMLInAttrFrmt(DsFas)
            Return FnGenFASInsLdgrDet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces the caller's variable through ByRef with a one-table set named "Table". It holds
    ''' the detail columns except TxnType, TxnIDSubSlNo and Ldgr, so it does not match the
    ''' DetailLdgr layout that FnInitDetlDS builds.
    ''' </summary>
    Private Function FnInitResultDS(ByRef dsResult As DataSet)
        Try
            dsResult = New DataSet
            Dim ClmnsResult As DataColumn
            Dim ClmsColl As DataColumnCollection
            dsResult.Tables.Add("Table")
            ClmsColl = dsResult.Tables(0).Columns
            With ClmsColl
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
                .Add("TokenNo", Type.GetType("System.Int32"))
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
    ''' This function is used for forming the XML stream order; for each record in the Settlement SOURCE
    ''' </summary>
    ''' <param name="HdrID">Row index of the business record</param>
    ''' <param name="OprtnType">Operation Type of the screen oprID</param>
    Private Function FnBuildDetlXML(ByVal HdrID As Integer, ByVal OprtnType As String)
        ' For business row HdrID, walks every settlement row with the same HdrUnqID. For each, it
        ' fetches appropriation amounts with ObjApprptn.FnGetODAmt and merges them into
        ' StrOppApprXML, and looks up the settlement's GL heads. It then appends one dsGLHD row
        ' per head, holding the head's columns, then the settlement's columns, and the amount of
        ' the appropriation row with the same OptnTypeID. dsGLHD must already hold one table.
        Try
            Dim row As DataRow
            Dim intGLHDSlNo As Integer = 0
            Dim intCnt As Integer
            Dim intGLCount As Integer = 0
            dsTXNAmt = New DataSet()
            For intCnt = 0 To DsSetlmnt.Tables(0).Rows.Count - 1
                If (dsBsns.Tables(0).Rows(HdrID)("HdrUnqID") = DsSetlmnt.Tables(0).Rows(intCnt)("HdrUnqID")) Then
                    ' The lookup takes account, product and branch from the business row, amount
                    ' and ValueDt from the settlement row, plus OprID, business date and operation
                    ' type. Its parsed rows are matched to heads by OptnTypeID below.
                    dsTXNAmt = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsBsns.Tables(0).Rows(HdrID)("AcctID"), dsBsns.Tables(0).Rows(HdrID)("PrdID"), dsBsns.Tables(0).Rows(HdrID)("BrID"), DsSetlmnt.Tables(0).Rows(intCnt)("TxnAmount"), dsBsns.Tables(0).Rows(HdrID)("OprID"), strBusnDt, DsSetlmnt.Tables(0).Rows(intCnt)("ValueDt"), OprtnType, ""), "")
                    ' The first result is stored whole. Later results are merged inside the first
                    ' root: <Apprptn><A/></Apprptn> plus <Apprptn><B/></Apprptn> loses the new
                    ' opening tag, and the old closing tag is replaced by "<B/></Apprptn>", giving
                    ' <Apprptn><A/><B/></Apprptn>.
                    If StrOppApprXML = "" Then
                        StrOppApprXML = objTdll.FnXMLInAttrFrmt(dsTXNAmt)
                    Else

                        Dim ApprptnXML As String = objTdll.FnXMLInAttrFrmt(dsTXNAmt).Replace("<Apprptn>", "")
                        StrOppApprXML = StrOppApprXML.Replace("</Apprptn>", ApprptnXML)
                    End If
                    DsTest = New DataSet()
                    ' StrSetlmntID is a class field set on each matched settlement. The head
                    ' lookup passes "" as the product.
                    StrSetlmntID = DsSetlmnt.Tables(0).Rows(intCnt)("SetlmntID")
                    StrLclRet = Fn_SAM_sSelGLHeadDetls(strUniqueID, strOprID, StrSetlmntID, "")

                    ' Element 1 of the lookup result holds the head rows as XML, and they are
                    ' parsed into DsTest.
                    DsTest = objTdll.FnXMLToDS(StrLclRet(1), "")

                    Dim intGLHD As Integer = 0
                    Dim htPos As Integer
                    ' htPos covers the positions the new rows take, starting at intGLCount, the
                    ' number of rows already in dsGLHD. For example, with 2 rows present and 3
                    ' heads, htPos runs 2, 3, 4 while intGLHD reads head rows 0, 1, 2.
                    For htPos = intGLCount To DsTest.Tables(0).Rows.Count + intGLCount - 1

                        row = dsGLHD.Tables(0).NewRow()
                        dsGLHD.Tables(0).Rows.Add(row)
                        '**************************GLhead table record of the particular recid*****************************
                        Dim j, k, t As Integer
                        For j = 0 To DsTest.Tables(0).Columns.Count - 1
                            ' FnAssignToDS adds a missing column only for row index 0 and skips
                            ' empty values. Columns therefore come from the first row written, and
                            ' empty strings stay DBNull.
                            Call FnAssignToDS(dsGLHD, DsTest.Tables(0).Columns(j).ToString, DsTest.Tables(0).Rows(intGLHD)(j).ToString, htPos)
                        Next j
                        '************************************settlement idh**************************************************
                        For k = 0 To DsSetlmnt.Tables(0).Columns.Count - 1
                            ' Settlement columns are copied after the head columns, so a column
                            ' present in both ends with the settlement's value.
                            Call FnAssignToDS(dsGLHD, DsSetlmnt.Tables(0).Columns(k).ToString, DsSetlmnt.Tables(0).Rows(intCnt)(k).ToString, htPos)
                        Next k
                        ' The default "0" makes a head with no matching appropriation row get
                        ' skipped by the non-zero tests in FnAssignDetlDS and FnBuildFASRecs, and
                        ' it gives CDbl a number there. When several appropriation rows share an
                        ' OptnTypeID, the last one wins.
                        dsGLHD.Tables(0).Rows(htPos)("TxnAmount") = "0"
                        For t = 0 To dsTXNAmt.Tables(0).Rows.Count - 1
                            If dsTXNAmt.Tables(0).Rows(t)("OptnTypeID") = dsGLHD.Tables(0).Rows(htPos)("OptnTypeID") Then
                                dsGLHD.Tables(0).Rows(htPos)("TxnAmount") = dsTXNAmt.Tables(0).Rows(t)("OptnAmt")
                            End If
                        Next
                        intGLHD += 1
                    Next
                    ' intGLCount moves to the end of dsGLHD, so the next matching settlement
                    ' appends its heads after these rows.
                    intGLCount = dsGLHD.Tables(0).Rows.Count
                    intSlno += 1
                End If
            Next
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Builds a one-row HeaderLdgr approval record and returns objTdll.FnDSToXML of it. ScrID and
    ''' OprID come from the first business row, with ScrID also used as TxnSrc. The remaining values
    ''' come from request fields, with SetlmntID and UIMapID empty. The set is first named "DETAIL"
    ''' and renamed "NewDataSet" before serialization. dsBsns and the request fields must already be
    ''' set by an entry point.
    ''' </summary>
    Private Function FnBuildXMLForApprvl() As String
        Try
            Dim ClmnsApprovalInfo As DataColumn
            Dim ClmnsColHdrLdgr As DataColumnCollection
            Dim strApprovalXmlStrm As String
            Dim arApprvlTags(2) As String
            Dim row As DataRow
            DsApproval = New DataSet()
            With DsApproval
                .DataSetName = "DETAIL"
                .Tables.Add("Table")
                ClmnsColHdrLdgr = .Tables(0).Columns
                .Tables(0).TableName = "HeaderLdgr"
            End With
            With ClmnsColHdrLdgr
                .Add("ScrID", Type.GetType("System.String"))
                .Add("OprtnID", Type.GetType("System.String"))
                .Add("SetlmntID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("UIMapID", Type.GetType("System.String"))
                .Add("InsGrpID", Type.GetType("System.Int32"))
                .Add("BusnDt", Type.GetType("System.String"))
                .Add("TxnSrc", Type.GetType("System.String"))
                .Add("CrtdDt", Type.GetType("System.String"))
                .Add("CrtdBy", Type.GetType("System.String"))
            End With
            row = DsApproval.Tables(0).NewRow()
            DsApproval.Tables(0).Rows.Add(row)
            DsApproval.DataSetName = "NewDataSet"
            With DsApproval.Tables(0).Rows(0)
                .Item("ScrID") = dsBsns.Tables(0).Rows(0).Item("ScrID")
                .Item("OprtnID") = dsBsns.Tables(0).Rows(0).Item("OprID")
                .Item("SetlmntID") = ""
                .Item("BrID") = strOprBrID
                .Item("UIMapID") = ""
                ' InsGrpID is an Int32 column here too, so IntInsGrp must hold a whole number.
                .Item("InsGrpID") = IntInsGrp
                .Item("BusnDt") = strBusnDt
                .Item("TxnSrc") = dsBsns.Tables(0).Rows(0).Item("ScrID")
                .Item("CrtdDt") = StrLogDt
                .Item("CrtdBy") = strUsrID
            End With


            Return objTdll.FnDSToXML(DsApproval)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Appends one TransactionDetails row to DsFas for each dsGLHD row with a non-zero TxnAmount,
    ''' and returns DsFas serialized, also storing that XML in strVchEntry. Branch, voucher number,
    ''' product, account and currency come from business row HdrID. Voucher type, head, dates, side,
    ''' amount and narration come from the dsGLHD row. The caller resets DsFas first, so the XML
    ''' covers only this record.
    ''' </summary>
    Private Function FnBuildFASRecs(ByVal HdrID As Integer)
        Try
            Dim row As DataRow
            Dim dblTotal() As Double
            Dim i As Integer

            For i = 0 To dsGLHD.Tables(0).Rows.Count - 1

                ' CDbl always has a number to convert because FnBuildDetlXML stored "0" or an
                ' appropriation amount in every row.
                If CDbl(dsGLHD.Tables(0).Rows(i)("TxnAmount")) <> 0 Then
                    row = DsFas.Tables("TransactionDetails").NewRow()
                    DsFas.Tables("TransactionDetails").Rows.Add(row)
                    ' TransactionDetails is the only table in DsFas, so Tables(0)'s last row is
                    ' the one just added.
                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                        .Item("OprtngBrID") = dsBsns.Tables(0).Rows(HdrID)("OprBrID")
                        .Item("VchType") = dsGLHD.Tables(0).Rows(i)("VchType")
                        .Item("VchNo") = dsBsns.Tables(0).Rows(HdrID)("JVNo")
                        .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID)("PrdID")
                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(i)("GLHeadID")
                        .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID)("AcctID")
                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(HdrID)("BrID")
                        If Not dsGLHD.Tables(0).Rows(i).IsNull("ValueDt") Then
                            .Item("ValDt") = Convert.ToString(dsGLHD.Tables(0).Rows(i)("ValueDt"), cul)
                        Else
                            .Item("ValDt") = dsGLHD.Tables(0).Rows(i)("ValueDt")
                        End If
                        If Not dsGLHD.Tables(0).Rows(i).IsNull("AvailDt") Then
                            .Item("AvalDt") = Convert.ToString(dsGLHD.Tables(0).Rows(i)("AvailDt"), cul)
                        Else
                            .Item("AvalDt") = dsGLHD.Tables(0).Rows(i)("AvailDt")
                        End If
                        ' "GLHeadIDCD" differs only in case from the "GLHeadIdCD" column.
                        ' DataColumnCollection falls back to a case-insensitive match when no
                        ' exact one exists, so this reads that column.
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(i)("GLHeadIDCD")
                        ' For example, TxnType "D" and TxnAmount "250" give DrAmt "250" and CrAmt
                        ' 0. A type that is neither "C" nor "D" gives 0 on both sides.
                        If .Item("TxnType") = "D" Then
                            .Item("DrAmt") = dsGLHD.Tables(0).Rows(i)("TxnAmount")
                        Else
                            .Item("DrAmt") = 0
                        End If
                        If .Item("TxnType") = "C" Then
                            .Item("CrAmt") = dsGLHD.Tables(0).Rows(i)("TxnAmount")
                        Else
                            .Item("CrAmt") = 0
                        End If
                        ' The voucher's CyID is the business row's CyFK.
                        .Item("CyID") = dsBsns.Tables(0).Rows(HdrID)("CyFK")
                        If dsGLHD.Tables(0).Rows(i).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(i)("Narration"))
                        End If
                        .Item("InitFrom") = "CSH"
                    End With
                    intiFAS += 1
                End If
            Next
            strVchEntry = FnXMLInAttrFrmt(DsFas)
            FnBuildFASRecs = strVchEntry
            Return FnBuildFASRecs
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces the caller's variable with a new set, named NewDataSet by default, holding one
    ''' empty TransactionDetails table of string columns. FnBuildFASRecs and the FnGenFAS methods
    ''' add rows to DsFas, so this must run before them.
    ''' </summary>
    Private Function FnInitDSForFAS(ByRef DsFas As DataSet)
        Try
            Dim ClmnsFas As DataColumn
            Dim ClmsColl As DataColumnCollection
            DsFas = New DataSet()
            DsFas.Tables.Add("TransactionDetails")
            ClmsColl = DsFas.Tables(0).Columns
            With ClmsColl
                'Posting Info fileds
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
    ''' Adds a row to HeaderLdgr in DsHdr, fills it and returns DsHdr in attribute format. TxnID
    ''' comes from strTxnID and InsGrpID from IntInsGrp; the other values come from business row
    ''' HdrID, including the OprType the caller stored there. StrAppTag "N" gives Approve "N",
    ''' SendToEdit "Y", an empty approver and an empty Reject. Any other value gives Approve "Y",
    ''' Reject "N", and the approver and date copied from the business row.
    ''' </summary>
    Private Function FnAssignHdrDS(ByVal StrAppTag As String, Optional ByVal HdrID As Integer = 0)
        Try
            Dim strBffr As String
            Dim row As DataRow
            row = DsHdr.Tables("HeaderLdgr").NewRow()
            DsHdr.Tables("HeaderLdgr").Rows.Add(row)
            ' Row 0 is filled, not necessarily the row just added. It is the same row only because
            ' the caller has just reset DsHdr with FnInitHdrDS, leaving the new row as the only
            ' one.
            With DsHdr.Tables(0).Rows(0)

                .Item("BrID") = dsBsns.Tables(0).Rows(HdrID)("BrID")
                .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID)("PrdID")
                .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID)("AcctID")
                .Item("OprBrID") = dsBsns.Tables(0).Rows(HdrID)("OprBrID")
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = dsBsns.Tables(0).Rows(HdrID)("FASTxnID")
                .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(HdrID)("GrdRecStatus")
                .Item("InsGrpID") = IntInsGrp
                .Item("JVNo") = dsBsns.Tables(0).Rows(HdrID)("JVNo")
                .Item("OprType") = dsBsns.Tables(0).Rows(HdrID)("OprType")
                .Item("OprID") = dsBsns.Tables(0).Rows(HdrID)("OprID")
                .Item("TxnSrc") = dsBsns.Tables(0).Rows(HdrID)("TxnSrc")
                .Item("BusnsDt") = dsBsns.Tables(0).Rows(HdrID)("BusnsDt")
                .Item("CrtdDt") = dsBsns.Tables(0).Rows(HdrID)("CrtdDt")
                .Item("CrtdBy") = dsBsns.Tables(0).Rows(HdrID)("CrtdBy")
                .Item("CshrID") = dsBsns.Tables(0).Rows(HdrID)("CshrID")
                .Item("CyFK") = dsBsns.Tables(0).Rows(HdrID)("CyFK")
                .Item("MnLdgrInsGrpID") = dsBsns.Tables(0).Rows(HdrID)("MnLdgrInsGrpID")
                .Item("MnLdgrInsGrpSlNo") = dsBsns.Tables(0).Rows(HdrID)("MnLdgrInsGrpSlNo")
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = "CSH"
                .Item("RVersion") = ""
                If StrAppTag = "N" Then
                    .Item("LstApprvdBy") = ""
                    .Item("LstApprvdDt") = ""
                    .Item("Approve") = "N"
                    .Item("Reject") = ""
                    .Item("SendToEdit") = "Y"
                Else
                    .Item("LstApprvdBy") = dsBsns.Tables(0).Rows(HdrID)("LstApprvdBy")
                    .Item("LstApprvdDt") = dsBsns.Tables(0).Rows(HdrID)("LstApprvdDt")
                    .Item("Approve") = "Y"
                    .Item("Reject") = "N"
                    .Item("SendToEdit") = "N"
                End If
            End With
            ' Naming the set makes NewDataSet the root element of the header XML.
            DsHdr.DataSetName = "NewDataSet"
            strBffr = FnXMLInAttrFrmt(DsHdr)
            FnAssignHdrDS = strBffr
            Return FnAssignHdrDS

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the caller's variable with a new set whose single table is renamed HeaderLdgr, the
    ''' name FnAssignHdrDS looks up. InsGrpID and both MnLdgr columns are Int32; all others are
    ''' strings.
    ''' </summary>
    Private Function FnInitHdrDS(ByRef DsHdr As DataSet)
        Try
            Dim clmnsHdr As DataColumn
            Dim ColsHdrs As DataColumnCollection
            DsHdr = New DataSet()
            DsHdr.Tables.Add("Table")
            DsHdr.Tables(0).TableName = "HeaderLdgr"
            ColsHdrs = DsHdr.Tables(0).Columns
            With ColsHdrs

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
                .Add("CshrID", Type.GetType("System.String"))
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
    ''' Turns each dsGLHD row with a non-zero TxnAmount into a DetailLdgr row of dsResult, then
    ''' returns dsResult serialized. dsResult must have been reset by FnInitDetlDS for this record,
    ''' or earlier rows would be included. TxnID and TxnJVNo come from strTxnID and strJVNo, and the
    ''' rest comes from the dsGLHD row, which mixes head and settlement columns.
    ''' </summary>
    Private Function FnAssignDetlDS()
        Try
            Dim row As DataRow
            Dim index As Integer
            Dim Sno As Integer = 0
            Dim IntClmn As Integer
            Dim strBffr As String
            For index = 0 To dsGLHD.Tables(0).Rows.Count - 1
                If CDbl(dsGLHD.Tables(0).Rows(index)("TxnAmount")) <> 0 Then
                    row = dsResult.Tables("DetailLdgr").NewRow()
                    dsResult.Tables("DetailLdgr").Rows.Add(row)
                    With dsResult.Tables(0).Rows(dsResult.Tables("DetailLdgr").Rows.Count - 1)
                        ' Every column read here must exist in dsGLHD, that is, be present in the
                        ' head or settlement XML of the first row written. Otherwise the column
                        ' lookup throws.
                        .Item("OptnType") = dsGLHD.Tables(0).Rows(index)("OptnType")
                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(index)("OptnTypeID")
                        .Item("OptnName") = dsGLHD.Tables(0).Rows(index)("GLHeadName")
                        .Item("OptnID") = dsGLHD.Tables(0).Rows(index)("GLHeadID")
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(index)("GLHeadIdCD")
                        ' TxnIDSubSlNo follows the row's position in dsGLHD, so skipped zero rows
                        ' leave gaps. For example, amounts 100, 0 and 50 give sub-numbers 1 and 3.
                        .Item("TxnIDSubSlNo") = index + 1
                        ' SetlmntID comes from the SetlmntOptnID column, which FnBuildDetlXML
                        ' copied in from the head or settlement row.
                        .Item("SetlmntID") = dsGLHD.Tables(0).Rows(index)("SetlmntOptnID")
                        .Item("SetlmntOptnName") = dsGLHD.Tables(0).Rows(index)("SetlmntOptnName")
                        .Item("Amount") = dsGLHD.Tables(0).Rows(index)("TxnAmount")
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = dsGLHD.Tables(0).Rows(index)("FASTxnID")
                        .Item("GrdRecStatus") = dsGLHD.Tables(0).Rows(index)("GrdRecStatus")
                        .Item("TokenNo") = dsGLHD.Tables(0).Rows(index)("TokenNo")

                        .Item("ContraOprtnID") = dsGLHD.Tables(0).Rows(index)("ContraOprtnID")
                        If Not dsGLHD.Tables(0).Rows(index).IsNull("ValueDt") Then
                            .Item("ValueDt") = Convert.ToString(dsGLHD.Tables(0).Rows(index)("ValueDt"), cul)
                        Else
                            .Item("ValueDt") = dsGLHD.Tables(0).Rows(index)("ValueDt")
                        End If
                        If Not dsGLHD.Tables(0).Rows(index).IsNull("AvailDt") Then
                            .Item("AvailDt") = Convert.ToString(dsGLHD.Tables(0).Rows(index)("AvailDt"), cul)
                        Else
                            .Item("AvailDt") = dsGLHD.Tables(0).Rows(index)("AvailDt")
                        End If
                        If dsGLHD.Tables(0).Rows(index).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(index)("Narration"))
                        End If
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(index)("TxnBrID")
                        .Item("TxnJVNo") = strJVNo
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(index)("TxnBrID")
                        .Item("TxnPrdID") = dsGLHD.Tables(0).Rows(index)("TxnPrdID")
                        .Item("TxnACNo") = dsGLHD.Tables(0).Rows(index)("TxnACNo")
                        .Item("TxnChqNo") = dsGLHD.Tables(0).Rows(index)("TxnChqNo")
                        If Not dsGLHD.Tables(0).Rows(index).IsNull("TxnChqDt") Then
                            .Item("TxnChqDt") = Convert.ToString(dsGLHD.Tables(0).Rows(index)("TxnChqDt"), cul)
                        Else
                            .Item("TxnChqDt") = dsGLHD.Tables(0).Rows(index)("TxnChqDt")
                        End If
                        .Item("TxnDraweeBnk") = dsGLHD.Tables(0).Rows(index)("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = dsGLHD.Tables(0).Rows(index)("TxnDraweeBrn")
                        .Item("TxnInFavourof") = dsGLHD.Tables(0).Rows(index)("TxnInFavourof")
                        .Item("Realised") = dsGLHD.Tables(0).Rows(index)("Realised")
                        .Item("RealisedDt") = dsGLHD.Tables(0).Rows(index)("RealisedDt")
                        .Item("HdrUnqID") = dsGLHD.Tables(0).Rows(index)("HdrUnqID")
                        .Item("InsGrpSlNo") = dsGLHD.Tables(0).Rows(index)("InsGrpSlNo")
                        .Item("MnLdgrInsGrpID") = dsGLHD.Tables(0).Rows(index)("MnLdgrInsGrpID")
                        .Item("MnLdgrInsGrpSlNo") = dsGLHD.Tables(0).Rows(index)("MnLdgrInsGrpSlNo")
                        .Item("Ldgr") = "CSH"
                    End With
                    Sno += 1
                End If
            Next index

            ' The table already bears the name DetailLdgr; naming the set makes NewDataSet the
            ' root of the detail XML.
            dsResult.DataSetName = "NewDataSet"
            dsResult.Tables(0).TableName = "DetailLdgr"
            strBffr = FnXMLInAttrFrmt(dsResult)
            FnAssignDetlDS = strBffr
            Return FnAssignDetlDS
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the caller's variable with a new set holding one empty DetailLdgr table, the layout
    ''' FnAssignDetlDS fills. TokenNo, InsGrpSlNo and both MnLdgr columns are Int32, so the values
    ''' copied into them must be whole numbers.
    ''' </summary>
    Private Function FnInitDetlDS(ByRef dsResult As DataSet)
        Try
            Dim ClmnsDetl As DataColumn
            Dim clmsColl As DataColumnCollection
            dsResult = New DataSet()
            dsResult.Tables.Add("DetailLdgr")
            clmsColl = dsResult.Tables(0).Columns
            With clmsColl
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
    ''' Writes ItmVal as a string into column ItmName. With IsThisRw "Y" only row RowID is written;
    ''' any other value writes every row of the first table. An empty ItmVal writes nothing. For
    ''' example, RowID 2 with "Y" sets row 2 only and never creates a column.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, ByVal RowID As Integer, Optional ByVal IsThisRw As String = "Y")
        Try
            Dim j As Integer
            ' A column is created only when RowID is 0. A later row therefore cannot introduce a
            ' column the first row lacked, and writing to such a missing column throws.
            If RowID = 0 Then
                If Not DSet.Tables(0).Columns.Contains(ItmName) Then
                    DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                End If

            End If
            If IsThisRw = "Y" Then
                If ItmVal <> "" Then
                    DSet.Tables(0).Rows(RowID)(ItmName) = ItmVal.ToString
                End If
            Else
                ' In the all-rows mode, RowID only decides whether the column may be created. The
                ' value goes into every row, as used for TxnID in FnUpdateInstLdgrEntry.
                For j = 0 To DSet.Tables(0).Rows.Count - 1
                    If ItmVal <> "" Then
                        DSet.Tables(0).Rows(j)(ItmName) = ItmVal.ToString
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Draws the next number for strPurpose and the branch from objseq. GetNextValue's XML is
    ''' parsed, and only when it has a table with at least one row is SetNextValue called, returning
    ''' the Value column of its first output row. Otherwise the function ends without a Return and
    ''' yields Nothing.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strPurpose As String, ByVal strBrID As String)
        Try
            Dim strXMLUnqNumGrp As String
            Dim dsUnqNumGrp As New DataSet()
            Dim dsOutParams As New DataSet()
            Dim strXMLAutoNumOutParams As String
            With objseq
                Dim isStrNum As String
                strXMLUnqNumGrp = .GetNextValue(strUniqueID, strPurpose, strBrID)
                dsUnqNumGrp = objTdll.FnXMLToDS(strXMLUnqNumGrp, "")
                If dsUnqNumGrp.Tables.Count > 0 Then
                    If dsUnqNumGrp.Tables(0).Rows.Count > 0 Then
                        strXMLAutoNumOutParams = .SetNextValue(strUniqueID, isStrNum, strPurpose, strBrID, "")
                        dsOutParams = objTdll.FnXMLToDS(strXMLAutoNumOutParams, "")
                        Return dsOutParams.Tables(0).Rows(0)("Value")
                    End If
                End If
            End With
        Catch
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Sets ColumnMapping to Attribute on every column of every table, then returns the set's
    ''' GetXml. Tables(0).DataSet is Dset itself, so at least one table must exist. Each row becomes
    ''' one element named after its table, with its values as attributes, e.g. &lt;HeaderLdgr
    ''' BrID="1" /&gt;, and DBNull values are left out. The mapping change stays on the passed set.
    ''' </summary>
    Private Function FnXMLInAttrFrmt(ByVal Dset As DataSet) As String
        Dim DCol As DataColumn
        Dim k As Integer
        Try
            DCol = New DataColumn
            'Setting MapType to Attribute
            For k = 0 To Dset.Tables.Count - 1
                For Each DCol In Dset.Tables(k).Columns
                    DCol.ColumnMapping = MappingType.Attribute
                Next
            Next
            Return Dset.Tables(0).DataSet.GetXml
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The settlement side of an operation's heads: the general-ledger head of the option, on
    ''' the other side of each head (SAM_sSelGLHeadDetls): "-1" and the XML of their rows
    ''' (GLHeadName, OptnTypeID, GLHeadID, GLHeadIdCD).
    ''' </summary>
    Private Function Fn_SAM_sSelGLHeadDetls(ByVal strUniqueID As String, ByVal strOprID As String, ByVal StrSetlmntID As String, ByVal strPrdID As String) As String()
        ' The stored procedure's arguments are positional: OprID, then settlement ID, then product
        ' ID. FnBuildDetlXML passes "" for the product.
        colParam = New Collection
        colParam.Add(strOprID)
        colParam.Add(StrSetlmntID)
        colParam.Add(strPrdID)
        ' Element 0 is always "-1". FnBuildDetlXML reads only element 1, the XML of the DataSet
        ' that FuncSPRtnDS returns.
        Return New String() {"-1", objTxn.FuncSPRtnDS(strUniqueID, "SAM_sSelGLHeadDetls", colParam).GetXml()}
    End Function
End Class
