' Builds ledger postings tagged "LON" from two XML inputs: a main XML with one row per ledger
' header and a settlement XML with the amount lines. The batch is then handed to
' objBnkSys.FnCallFrmILP in mode "NC", "MC" or "A". Each public entry point parses both inputs
' into class fields and loops over the header rows. For each header it resets DsHdr, dsResult and
' dsGLHD, fills dsGLHD through FnBuildDetlXML, serializes it with FnAssignHdrDS and
' FnAssignDetlDS, and merges header and detail into one attribute-format document kept as a row of
' DsLdgr. On approval it also builds debit/credit rows in DsFas, calls the charge functions and
' calls Fn_SAM_sGetIntCalcPurpose for each header. The builders share class-level state (dsBsns,
' DsSetlmnt, strTxnID, IntInsGrp, dblTotal, StrLclRet), so the order of calls inside the loop
' matters and one instance should run one entry point at a time.
Imports System.Xml
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Globalization

Partial Public Class clsLONInstLdgrPosting
    'Declaration of variables
#Region "Variables"
    ''' <summary>
    ''' objTdll supplies the FnXMLToDS, FnDSToXML and FnXMLInAttrFrmt conversions between XML
    ''' strings and DataSets that nearly every method here depends on.
    ''' </summary>
    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objBnkSysConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    ''' <summary>
    ''' objBnkSys handles transaction-ID lookup and creation, option lookup for CSH/BRS headers,
    ''' charge and interest calls, and the final FnCallFrmILP posting, which receives ScrCaptnSchema
    ''' through its own ScrXmlCaption property.
    ''' </summary>
    Private objBnkSys As New WELNONO.DAL_WELNONO.clsWELNONO
    Private objVchEntry As New WELNONO.FAS.clsDAL_VoucherEntry
    Private objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Private ObjBusnComp As New clsBusnsOprtnComp
    Private objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objBRVld As New WELNONO.BRValidation.ClsBRValidation
    Private objEncodr As New WELNONOFRW.FRW.TTDeveloper.Encoder
    ''' <summary>
    ''' ObjApprptn.FnGetODAmt returns the per-option amount split (OptnTypeID, OptnAmt) that
    ''' FnBuildDetlXML uses to fill TxnAmount on each GL head row.
    ''' </summary>
    Private ObjApprptn As New WELNONO.DALAppropriation.clsDALAppropriation
    ''' <summary>
    ''' ObjCtoLdgr gives the menu ID that decides whether charges apply, and it also prepares the
    ''' ITEMDET dataset that feeds the demand-charge insert in objDmdChrg.
    ''' </summary>
    Private ObjCtoLdgr As New clsCommonToLdgr
    Private objDmdChrg As New clsDmdChrgCalc
    ''' <summary>
    ''' The hi-IN culture is used for every date-to-string conversion in the detail and FAS rows and
    ''' for parsing BusnsDt in FnReturnTxnID, so all date strings produced here follow that
    ''' culture's format.
    ''' </summary>
    Private cul As New System.Globalization.CultureInfo("hi-IN", True)
    Private colParam As Collection
    Private colParamName As Collection
    ''' <summary>
    ''' dsBsns holds the parsed main XML with one row per ledger header. Each entry point adds an
    ''' OprType column to it and writes each row's operation type before the header is built.
    ''' </summary>
    Private dsBsns As DataSet
    ''' <summary>
    ''' dsGLHD is the working table for one header. It starts as an empty table with no columns, and
    ''' FnBuildDetlXML creates its columns on the first row through FnAssignToDS.
    ''' </summary>
    Private dsGLHD As DataSet
    ''' <summary>
    ''' dsResult is the DetailLdgr dataset. FnInitDetlDS recreates it before each header and
    ''' FnAssignDetlDS appends one row per non-zero GL head line.
    ''' </summary>
    Private dsResult As DataSet
    Private dsobj As DataSet
    ''' <summary>
    ''' DsHdr is the HeaderLdgr dataset. It is recreated per header by FnInitHdrDS, because
    ''' FnAssignHdrDS always writes its values into row 0.
    ''' </summary>
    Private DsHdr As DataSet
    ''' <summary>
    ''' dsTXNAmt holds the option amounts for the settlement row currently being processed, taken
    ''' either from the caller's appropriation XML or from FnGetODAmt.
    ''' </summary>
    Private dsTXNAmt As DataSet
    ''' <summary>
    ''' DsFas holds the TransactionDetails rows. FnInitDSForFAS replaces it through a ByRef
    ''' argument, and FnBuildFASRecs and FnGenFASInsLdgrDet fill it.
    ''' </summary>
    Private DsFas As DataSet
    ''' <summary>
    ''' DsSetlmnt holds the parsed settlement XML. FnBuildDetlXML matches its rows to a header by
    ''' HdrUnqID and copies every one of its columns into dsGLHD.
    ''' </summary>
    Private DsSetlmnt As DataSet
    Private DsHdrUnqId As DataSet
    Private DsApproval As DataSet
    Private DsSetl As DataSet
    Private DsTest As DataSet
    ''' <summary>
    ''' DsLdgr holds one row per processed header, with that header's merged ledger XML in the
    ''' single string column DSet. The whole table is passed to FnCallFrmILP with the concatenated
    ''' StrDtls.
    ''' </summary>
    Private DsLdgr As DataSet
    Private DsChrgXMlDS As DataSet
    Private DSChrgID As DataSet
    Private drFlds As DataRow
    Private strActMnuId As String
    Private StrChrg As String
    Private StrChrgXML As String
    Private StrRet(2) As String
    Private StrOprType() As String
    Private intSlno As Integer = 1
    Private intBsns As Integer
    ''' <summary>
    ''' IntIGrpSlNo is the running serial passed to Fn_SAM_sGetIntCalcPurpose. It is also returned
    ''' in element 3 of the result in one of the approve branches.
    ''' </summary>
    Private IntIGrpSlNo As Integer
    Private intiFAS As Integer = 0
    Private intGLHD As Integer
    Private intcnt As Integer
    ''' <summary>
    ''' dblTotal is the sum of the non-zero detail amounts of the current header. FnAssignDetlDS
    ''' sets it, and the interest call made right after for that header reads it.
    ''' </summary>
    Private dblTotal As Double
    ''' <summary>
    ''' IntInsGrp holds the group ID as a String. FnAssignHdrDS writes it into the Int32 column
    ''' InsGrpID, so the value must convert to an integer.
    ''' </summary>
    Private IntInsGrp As String
    Private strJVNo As String
    Private strOprBrID As String
    Private strFASTxnID As String
    Private strBusnDt As String
    Private strUniqueID As String
    Private p_Result As Integer
    Private intRet As Integer = -1
    ''' <summary>
    ''' StrLclRet receives the status array of each external call. Its element 0 decides loop exits
    ''' and whether FnCallFrmILP is called; a "0" stops further processing.
    ''' </summary>
    Private StrLclRet(2) As String
    ''' <summary>
    ''' StrLclRetIns is the four-slot array returned to callers. The function returns this field
    ''' itself, so any slot not written by the current call still holds what an earlier call left in
    ''' it.
    ''' </summary>
    Private StrLclRetIns(3) As String
    ''' <summary>
    ''' strTxnID is the transaction ID written into the header and every detail row. Insert sets it
    ''' through the get/set ID calls, update clears it per header, and approve sets it to a single
    ''' space.
    ''' </summary>
    Private strTxnID As String
    Private strHdrFldsList() As String
    Private intResult As Integer
    Private StrSetlmntID As String
    Private strOprID As String
    Private strVchEntry As String
    Private strUsrID As String
    Private StrLogDt As String
    Private StrAppTag As String
    Private ScrCaptnSchema As String
    ''' <summary>
    ''' StrOppApprXML collects the appropriation XML of all processed settlement rows. It is reset
    ''' by each entry point and passed to FnCallFrmILP after the loop.
    ''' </summary>
    Private StrOppApprXML As String
    ''' <summary>
    ''' strApprpXml is the caller's appropriation XML. FnBuildDetlXML uses it instead of calling
    ''' FnGetODAmt for headers marked FrmIDH "Y" on the CSH main ledger.
    ''' </summary>
    Private strApprpXml As String

#End Region
    ''' <summary>
    ''' The caption schema set here is copied to objBnkSys.ScrXmlCaption immediately before each
    ''' FnCallFrmILP call, so callers need to set it before calling an entry point.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property
    ''' <summary>
    ''' Posts new entries. For each header it gets or creates a group ID and a transaction ID and
    ''' builds the ledger XML. When Apprv is "Y" it also builds FAS rows, calls the charge functions
    ''' and calls Fn_SAM_sGetIntCalcPurpose, stopping at the first "0" status. Otherwise it calls
    ''' FnCallFrmILP with mode "NC". It returns status, settlement text, concatenated FAS XML and
    ''' the interest serial.
    ''' </summary>
    Function FnInsertInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try

            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            StrOppApprXML = ""
            Dim StrTxnRet(2) As String
            Dim dtDetlLdgr As New DataTable("Table")
            Dim DtLdgr As DataTable
            Dim StrDtls As String
            Dim strHdrXML As String
            Dim strGLHDXML As String
            Dim strGenLdgr As String
            Dim StrSetlmnt As String
            Dim StrCidFas As String
            Dim intCnt1 As Integer
            Dim DsHdr1 As DataSet
            Dim DsDtls1 As DataSet
            Dim strLang As String
            ' Element 0 starts at "-1" so that, when Apprv is not "Y" and the loop makes no
            ' status-returning call, the check after the loop still lets FnCallFrmILP run.
            StrLclRet(0) = "-1"
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            ' DsLdgr gets one string column, DSet. Each header adds a row holding its complete
            ' merged XML document.
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt)
            dsBsns = objTdll.FnXMLToDS(StrXMLMain)
            strApprpXml = strAppropXml
            ' Branch, business date, user, creation date, FAS transaction ID and language are read
            ' from row 0 only and apply to every header. An empty main XML makes these reads throw
            ' before anything is posted.
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            strFASTxnID = dsBsns.Tables(0).Rows(0).Item("FASTxnID")
            strLang = dsBsns.Tables(0).Rows(0).Item("Lang")
            strUniqueID = StrUnqID
            For intCnt1 = 0 To dsBsns.Tables(0).Rows.Count - 1

                ' strOprID is replaced per header because FnBuildDetlXML and the charge lookup
                ' read the class field rather than a parameter.
                strOprID = dsBsns.Tables(0).Rows(intCnt1).Item("OprID")
                Dim strOprtnName As String = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(intCnt1).Item("OprID"))
                ' The header and detail datasets must be recreated for each header. FnAssignHdrDS
                ' fills row 0 and FnAssignDetlDS appends rows, so reusing them would carry the
                ' previous header's lines forward.
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                strJVNo = dsBsns.Tables(0).Rows(intCnt1).Item("JVNo")

                ' A zero InsGrpID means the row has no group yet, so a new one is drawn from the
                ' "IGRP" sequence for this branch. A non-zero value is reused as given.
                If dsBsns.Tables(0).Rows(intCnt1).Item("InsGrpID") = 0 Then
                    IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
                Else
                    IntInsGrp = dsBsns.Tables(0).Rows(intCnt1).Item("InsGrpID")
                End If
                ' OprType must be written into dsBsns before FnAssignHdrDS reads it. On the first
                ' header (row 0) this call also adds the OprType column to the table.
                Call FnAssignToDS(dsBsns, "OprType", strOprtnName, intCnt1, "Y")
                ' dsGLHD gets a fresh table with no columns. FnBuildDetlXML creates its columns
                ' from the option and settlement data when it adds the first row.
                dsGLHD = New DataSet
                DtLdgr = New DataTable
                dsGLHD.Tables.Add(DtLdgr)
                ' The ID is created only when FuncGetTxnID reports "-1": FuncSetTxnID is then
                ' called with element 2, and its element 1 becomes strTxnID only if it also
                ' reports "-1". In every other case strTxnID keeps the value from the previous
                ' header or call.
                StrTxnRet = objBnkSys.FuncGetTxnID(StrUnqID, "LONTXN", strOprBrID, strBusnDt)
                If StrTxnRet(0) = "-1" Then
                    StrTxnRet = objBnkSys.FuncSetTxnID(StrUnqID, "LONTXN", strOprBrID, StrTxnRet(2), strBusnDt)
                    If StrTxnRet(0) = "-1" Then
                        strTxnID = StrTxnRet(1)
                    End If
                End If
                ' The header XML is built after the transaction ID is settled because
                ' FnAssignHdrDS copies strTxnID into the TxnID column.
                strHdrXML = FnAssignHdrDS(Apprv, intCnt1)
                ' FnBuildDetlXML fills dsGLHD with every option line of this header's settlement
                ' rows. FnAssignDetlDS then keeps only the non-zero amounts and sets dblTotal.
                Call FnBuildDetlXML(intCnt1, strOprtnName)
                strGLHDXML = FnAssignDetlDS()


                If Apprv = "Y" Then
                    Call FnInitDSForFAS(DsFas)
                    ' GetTagValue keeps only the content inside the NewDataSet root, so the
                    ' TransactionDetails rows of every header add up into one fragment without a
                    ' wrapper.
                    StrCidFas += objXMLMsg.GetTagValue(FnBuildFASRecs(intCnt1), "NewDataSet")
                End If
                DsHdr1 = objTdll.FnXMLToDS(strHdrXML)
                DsDtls1 = objTdll.FnXMLToDS(strGLHDXML)
                ' The detail table is copied because a DataTable can belong to only one DataSet.
                ' Adding DsDtls1's own table to DsHdr1 would throw.
                dtDetlLdgr = DsDtls1.Tables(0).Copy
                DsHdr1.Tables.Add(dtDetlLdgr)
                ' The merged dataset holds the HeaderLdgr and DetailLdgr tables, and it is
                ' serialized with every column as an attribute.
                strGenLdgr = FnXMLInAttrFrmt(DsHdr1)

                Dim InsRow As DataRow
                InsRow = DsLdgr.Tables("DTbl").NewRow

                DsLdgr.Tables("DTbl").Rows.Add(InsRow)

                ' The XML is written into the row that was just appended, which is always the last
                ' row, so rows in DsLdgr follow header order.
                DsLdgr.Tables("DTbl").Rows((DsLdgr.Tables("DTbl").Rows.Count) - 1).Item("DSet") = strGenLdgr
                ' StrDtls is a plain concatenation of complete XML documents, one per header, and
                ' is passed to FnCallFrmILP alongside DsLdgr.
                StrDtls += strGenLdgr
                'Function call to fetch the Charges 
                If Apprv = "Y" Then 'Called only in case of approve part

                    ' The menu ID lookup uses the first detail line's ContraOprtnID and SetlmntID,
                    ' so the header needs at least one non-zero detail line or the Rows(0) read
                    ' throws.
                    strActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, DsDtls1.Tables("DetailLdgr").Rows(0).Item("ContraOprtnID"), DsDtls1.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))
                    If strActMnuId <> "" Then ' indicate whether charge attached to this system control
                        ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                        ' Charges are requested for the header's branch, product and account using
                        ' the same first detail line's settlement ID.
                        StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strActMnuId, strOprID, DsDtls1.Tables("DetailLdgr").Rows(0).Item("SetlmntID"), DsHdr1.Tables("HeaderLdgr").Rows(0).Item("BrID"), DsHdr1.Tables("HeaderLdgr").Rows(0).Item("PrdID"), DsHdr1.Tables("HeaderLdgr").Rows(0).Item("AcctID"), strBusnDt)
                        DSChrgID = objTdll.FnXMLToDS(StrChrg)

                        If (DSChrgID.Tables.Count > 0) Then
                            If (DSChrgID.Tables(0).Rows.Count > 0) Then

                                ' Only the first charge row returned is used. One ITEMDET row is
                                ' filled with account, currency, amount and PrdChrgID and
                                ' serialized into StrChrgXML.
                                drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow
                                DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("BrID") = DsHdr1.Tables("HeaderLdgr").Rows(0).Item("BrID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdID") = DsHdr1.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("AcctID") = DsHdr1.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("CyID") = DsHdr1.Tables("HeaderLdgr").Rows(0).Item("CyFK")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("TxnAmount") = DSChrgID.Tables(0).Rows(0).Item("Amt")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdChrgID") = DSChrgID.Tables(0).Rows(0).Item("PrdChrgID")
                                StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                                ' ITEMDET is cleared right after serializing. Row 0 is overwritten
                                ' on every header, so the cleared table is ready for the next
                                ' charge.
                                DsChrgXMlDS.Tables(0).Rows.Clear()
                                ' The demand charge is inserted with zeros for the four numeric
                                ' arguments and an empty final argument. Its status replaces
                                ' StrLclRet.
                                StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, DsHdr1.Tables("HeaderLdgr").Rows(0).Item("BrID") _
                                                                                        , DsHdr1.Tables("HeaderLdgr").Rows(0).Item("PrdID") _
                                                                                        , DsHdr1.Tables("HeaderLdgr").Rows(0).Item("AcctID") _
                                                                                        , StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0 _
                                                                                        , DSChrgID.Tables(0).Rows(0).Item("PrdChrgID"), "")

                                ' A "0" status ends the whole loop. The check after the loop then
                                ' skips FnCallFrmILP and the result reports "0" with this call's
                                ' element 1.
                                If (StrLclRet(0) = "0") Then
                                    StrRet(0) = StrLclRet(0)
                                    StrSetlmnt = StrLclRet(1)
                                    Exit For
                                End If
                            End If
                        End If

                    End If
                    ' The serial starts from the first row's LstIGrpSlNo on the first header and
                    ' then advances by one per header. Example: with LstIGrpSlNo 4, the interest
                    ' calls get 5, 6 and so on.
                    If intCnt1 = 0 Then IntIGrpSlNo = dsBsns.Tables(0).Rows(0).Item("LstIGrpSlNo") + 1
                    ' The interest call receives this header's operation type, account, the first
                    ' detail line's value date, and dblTotal as set by FnAssignDetlDS for this
                    ' header.
                    StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, strOprtnName, DsHdr1.Tables(0).Rows(0).Item("BrID"), DsHdr1.Tables(0).Rows(0).Item("PrdID"), DsHdr1.Tables(0).Rows(0).Item("AcctID"), strBusnDt, DsDtls1.Tables("DetailLdgr").Rows(0).Item("ValueDt"), strUsrID, dblTotal, strLang, IntInsGrp, IntIGrpSlNo)
                    ' As with the charge call, a "0" here ends processing of all remaining headers
                    ' and prevents the FnCallFrmILP posting.
                    If (StrLclRet(0) = "0") Then
                        StrSetlmnt = StrLclRet(1)
                        Exit For
                    End If
                    IntIGrpSlNo = IntIGrpSlNo + 1

                End If
            Next intCnt1
            ' strAppropXml is passed ByVal, so this assignment changes only the value handed to
            ' FnCallFrmILP below, not the caller's variable.
            strAppropXml = StrOppApprXML
            ' FnCallFrmILP runs only when no call in the loop returned "0"; its element 1 becomes
            ' the settlement text returned to the caller.
            If StrLclRet(0) <> "0" Then
                objBnkSys.ScrXmlCaption = ScrCaptnSchema
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "LON", StrDtls, DsLdgr, Apprv, "NC", strOprID, strAppropXml, strLang, AllowOverride)
                StrSetlmnt = StrLclRet(1)
            End If
            ' These comparisons mix a string with the number 0, so element 0 is converted to a
            ' number: "-1" takes a non-zero branch and "0" the last one. An Apprv other than "Y"
            ' or "N" with a non-zero status matches no branch.
            If Apprv = "N" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrSetlmnt
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrSetlmnt
                StrLclRetIns(2) = StrCidFas
                ' Only this branch returns the interest serial. It has already been advanced past
                ' the last header, for example 6 after two headers that started at 4.
                StrLclRetIns(3) = IntIGrpSlNo
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrSetlmnt
                StrLclRetIns(2) = ""
            End If

            FnInsertInstLdgrEntry = StrLclRetIns

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Re-posts edited entries with the same header and detail building as insert, but draws new
    ''' group IDs from "LNGRP" and makes no charge or interest calls. FnCallFrmILP always runs in
    ''' mode "MC".
    ''' </summary>
    Function FnUpdateInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try

            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            StrOppApprXML = ""
            Dim StrTxnRet(2) As String
            Dim DsHdr1 As New DataSet
            Dim DsDtls1 As New DataSet
            Dim dtDetlLdgr As New DataTable("Table")
            Dim InsDRw As DataRow
            Dim DtLdgr As DataTable
            Dim StrDtls As String
            Dim strHdrXML As String
            Dim strGLHDXML As String
            Dim strGenLdgr As String
            Dim StrSetlmnt As String
            Dim StrCidFas As String
            Dim intCnt1 As Integer
            Dim strLang As String
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt)
            dsBsns = objTdll.FnXMLToDS(StrXMLMain)
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            strFASTxnID = dsBsns.Tables(0).Rows(0).Item("FASTxnID")
            strLang = dsBsns.Tables(0).Rows(0).Item("Lang")
            strUniqueID = StrUnqID
            For intCnt1 = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(intCnt1).Item("OprID")

                Dim strOprtnName As String = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(intCnt1).Item("OprID"))
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                strJVNo = dsBsns.Tables(0).Rows(intCnt1).Item("JVNo")

                If dsBsns.Tables(0).Rows(intCnt1).Item("InsGrpID") = 0 Then
                    ' Ungrouped rows draw their group ID from the "LNGRP" sequence here, not from
                    ' "IGRP" as in insert.
                    IntInsGrp = FnSetAutoNum("LNGRP", strOprBrID)

                Else
                    IntInsGrp = dsBsns.Tables(0).Rows(intCnt1).Item("InsGrpID")
                End If

                Call FnAssignToDS(dsBsns, "OprType", strOprtnName, intCnt1, "Y")
                dsGLHD = New DataSet
                DtLdgr = New DataTable
                dsGLHD.Tables.Add(DtLdgr)
                ' strTxnID is cleared per header so that existing rows are built with an empty
                ' TxnID. Only rows marked "I" receive a new ID below.
                strTxnID = ""
                ' Unlike insert, each header uses the FASTxnID from its own row instead of the
                ' value taken from row 0.
                strFASTxnID = dsBsns.Tables(0).Rows(intCnt1).Item("FASTxnID")

                strHdrXML = FnAssignHdrDS(Apprv, intCnt1)
                Call FnBuildDetlXML(intCnt1, strOprtnName)
                strGLHDXML = FnAssignDetlDS()

                If Apprv = "Y" Then
                    Call FnInitDSForFAS(DsFas)
                    StrCidFas += objXMLMsg.GetTagValue(FnBuildFASRecs(intCnt1), "NewDataSet")
                End If
                DsHdr1 = objTdll.FnXMLToDS(strHdrXML)
                DsDtls1 = objTdll.FnXMLToDS(strGLHDXML)
                ' The transaction ID is fetched only when the header's GrdRecStatus is "I". A null
                ' status skips this and leaves TxnID empty.
                If Not IsDBNull(DsHdr1.Tables(0).Rows.Item(0).Item("GrdRecStatus")) Then

                    If DsHdr1.Tables(0).Rows.Item(0).Item("GrdRecStatus") = "I" Then
                        StrTxnRet = objBnkSys.FuncGetTxnID(StrUnqID, "LONTXN", strOprBrID, strBusnDt)
                        If StrTxnRet(0) = "-1" Then
                            StrTxnRet = objBnkSys.FuncSetTxnID(StrUnqID, "LONTXN", strOprBrID, StrTxnRet(2), strBusnDt)
                            If StrTxnRet(0) = "-1" Then
                                strTxnID = StrTxnRet(1)
                            End If
                        End If

                        ' With IsThisRw "N", FnAssignToDS writes the ID into every row of the
                        ' table, so the header and all its detail lines get the same TxnID. The
                        ' header XML was built before the ID existed, so it is patched here.
                        Call FnAssignToDS(DsHdr1, "TxnID", strTxnID, intCnt1, "N")
                        Call FnAssignToDS(DsDtls1, "TxnID", strTxnID, intCnt1, "N")
                    End If
                End If

                dtDetlLdgr = DsDtls1.Tables(0).Copy
                DsHdr1.Tables.Add(dtDetlLdgr)
                strGenLdgr = FnXMLInAttrFrmt(DsHdr1)

                InsDRw = DsLdgr.Tables("DTbl").NewRow

                DsLdgr.Tables("DTbl").Rows.Add(InsDRw)

                DsLdgr.Tables("DTbl").Rows((DsLdgr.Tables("DTbl").Rows.Count) - 1).Item("DSet") = strGenLdgr
                StrDtls += strGenLdgr

            Next intCnt1

            ' Call function to insert into Scroll table

            strAppropXml = StrOppApprXML
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' There is no status check before this call, so the modification posting runs even if
            ' earlier headers produced unusual results.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "LON", StrDtls, DsLdgr, Apprv, "MC", strOprID, strAppropXml, strLang, AllowOverride)
            StrSetlmnt = StrLclRet(1)
            ' The result mapping matches insert, but element 3 is never written here.
            If Apprv = "N" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrSetlmnt
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrSetlmnt
                StrLclRetIns(2) = StrCidFas
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrSetlmnt
                StrLclRetIns(2) = ""
            End If

            FnUpdateInstLdgrEntry = StrLclRetIns

        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Approves pending entries. A single group ID is taken from the first row, FAS rows are always
    ''' built, charge and interest calls run for each header, and any interest XML returned is
    ''' spliced in front of the accumulated ledger XML. The batch is then sent to FnCallFrmILP in
    ''' mode "A".
    ''' </summary>
    Function FnApproveInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            StrOppApprXML = ""
            Dim dtDetlLdgr As New DataTable
            Dim DsHdr1 As New DataSet
            Dim DsDtls1 As New DataSet
            Dim InsDRw As DataRow
            Dim DtLdgr As DataTable
            Dim StrDtls As String
            Dim strHdrXML As String
            Dim strGLHDXML As String
            Dim strGenLdgr As String
            Dim StrSetlmnt As String
            Dim StrCidFas As String
            Dim intCnt1 As Integer
            Dim strLang As String
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt)
            dsBsns = objTdll.FnXMLToDS(StrXMLMain)
            strApprpXml = strAppropXml
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            ' Every header in the approval batch shares the group ID of row 0. No sequence number
            ' is drawn here.
            IntInsGrp = dsBsns.Tables(0).Rows(0).Item("InsGrpId")
            strJVNo = dsBsns.Tables(0).Rows(0).Item("JVNo")
            strLang = dsBsns.Tables(0).Rows(0).Item("Lang")
            strUniqueID = StrUnqID
            ' DsFas is initialised once before the loop and again for every header at the start of
            ' FAS building, so each header's FAS XML holds only its own rows.
            Call FnInitDSForFAS(DsFas)
            For intCnt1 = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(intCnt1).Item("OprID")

                Dim strOprtnName As String = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(intCnt1).Item("OprID"))
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                ' Approval builds headers and details with a single-space transaction ID rather
                ' than looking one up.
                strTxnID = " "
                dsGLHD = New DataSet
                DtLdgr = New DataTable
                dsGLHD.Tables.Add(DtLdgr)
                Call FnAssignToDS(dsBsns, "OprType", strOprtnName, intCnt1, "Y")
                strHdrXML = FnAssignHdrDS(Apprv, intCnt1)
                Call FnBuildDetlXML(intCnt1, strOprtnName)
                strGLHDXML = FnAssignDetlDS()
                Call FnInitDSForFAS(DsFas)
                ' FAS rows are built for every header whatever Apprv holds. Their inner XML is
                ' concatenated into StrCidFas for the result.
                StrCidFas += objXMLMsg.GetTagValue(FnBuildFASRecs(intCnt1), "NewDataSet")
                DsHdr1 = objTdll.FnXMLToDS(strHdrXML)
                DsDtls1 = objTdll.FnXMLToDS(strGLHDXML)
                dtDetlLdgr = DsDtls1.Tables(0).Copy
                DsHdr1.Tables.Add(dtDetlLdgr)
                strGenLdgr = FnXMLInAttrFrmt(DsHdr1)
                InsDRw = DsLdgr.Tables("DTbl").NewRow

                DsLdgr.Tables("DTbl").Rows.Add(InsDRw)

                DsLdgr.Tables("DTbl").Rows((DsLdgr.Tables("DTbl").Rows.Count) - 1).Item("DSet") = strGenLdgr
                StrDtls += strGenLdgr

                '******** Here Charges Call *********
                'Function call to fetch the Charges
                strActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, DsDtls1.Tables("DetailLdgr").Rows(0).Item("ContraOprtnID"), DsDtls1.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))
                ' A non-empty menu ID means charges apply to this operation. The steps that follow
                ' match those in insert, including ending the loop on a "0" status.
                If strActMnuId <> "" Then ' indicate whether charge attached to this system control
                    ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                    StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strActMnuId, strOprID, DsDtls1.Tables("DetailLdgr").Rows(0).Item("SetlmntID"), DsHdr1.Tables("HeaderLdgr").Rows(0).Item("BrID"), DsHdr1.Tables("HeaderLdgr").Rows(0).Item("PrdID"), DsHdr1.Tables("HeaderLdgr").Rows(0).Item("AcctID"), strBusnDt)
                    DSChrgID = objTdll.FnXMLToDS(StrChrg)

                    If (DSChrgID.Tables.Count > 0) Then
                        If (DSChrgID.Tables(0).Rows.Count > 0) Then

                            drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow
                            DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("BrID") = DsHdr1.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdID") = DsHdr1.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("AcctID") = DsHdr1.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("CyID") = DsHdr1.Tables("HeaderLdgr").Rows(0).Item("CyFK")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("TxnAmount") = DSChrgID.Tables(0).Rows(0).Item("Amt")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdChrgID") = DSChrgID.Tables(0).Rows(0).Item("PrdChrgID")
                            StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                            DsChrgXMlDS.Tables(0).Rows.Clear()

                            StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, DsHdr1.Tables("HeaderLdgr").Rows(0).Item("BrID") _
                                                                , DsHdr1.Tables("HeaderLdgr").Rows(0).Item("PrdID") _
                                                                , DsHdr1.Tables("HeaderLdgr").Rows(0).Item("AcctID") _
                                                                , StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0 _
                                                                , DSChrgID.Tables(0).Rows(0).Item("PrdChrgID"), "")

                            If (StrLclRet(0) = "0") Then
                                StrRet(0) = StrLclRet(0)
                                StrSetlmnt = StrLclRet(1)
                                Exit For
                            End If
                        End If
                    End If
                End If

                ' The serial for the interest call starts at row 0's LstIGrpSlNo plus one and
                ' increases by one per header.
                If intCnt1 = 0 Then IntIGrpSlNo = dsBsns.Tables(0).Rows(0).Item("LstIGrpSlNo") + 1
                ' A "0" status from this call ends the loop before the splice below and skips
                ' FnCallFrmILP.
                StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, strOprtnName, DsHdr1.Tables(0).Rows(0).Item("BrID"), DsHdr1.Tables(0).Rows(0).Item("PrdID"), DsHdr1.Tables(0).Rows(0).Item("AcctID"), strBusnDt, DsDtls1.Tables("DetailLdgr").Rows(0).Item("ValueDt"), strUsrID, dblTotal, strLang, IntInsGrp, IntIGrpSlNo)
                If (StrLclRet(0) = "0") Then
                    StrSetlmnt = StrLclRet(1)
                    Exit For
                End If
                ' When the interest call returns XML in element 1, that XML is merged into the
                ' ledger output and DsLdgr's last row is replaced with the combined document.
                If (StrLclRet(1) <> "") Then
                    Dim DsDiffGl As DataSet
                    DsDiffGl = New DataSet
                    ' The interest XML loses its closing root tag and StrDtls loses all of its
                    ' root tags, so both sets of rows end up under one NewDataSet root. For
                    ' example, "<NewDataSet><X/></NewDataSet>" plus
                    ' "<NewDataSet><H/></NewDataSet>" becomes "<NewDataSet><X/><H/></NewDataSet>".
                    StrLclRet(1) = Replace(StrLclRet(1), "</NewDataSet>", "")
                    StrDtls = Replace(StrDtls, "<NewDataSet>", "")
                    StrDtls = Replace(StrDtls, "</NewDataSet>", "")

                    strGenLdgr = StrLclRet(1)
                    strGenLdgr += StrDtls
                    strGenLdgr += "</NewDataSet>"
                    ' StrDtls now holds one combined document. The next header's XML is appended
                    ' after it, and the Replace calls on a later splice strip every NewDataSet tag
                    ' again.
                    StrDtls = strGenLdgr
                    DsLdgr.Tables("DTbl").Rows((DsLdgr.Tables("DTbl").Rows.Count) - 1).Item("DSet") = strGenLdgr
                End If
                IntIGrpSlNo += 1
            Next intCnt1

            'Call function to insert into Scroll table

            strAppropXml = StrOppApprXML
            'The String field expects Y, N or A; A implies Approve
            If (StrLclRet(0) <> "0") Then
                objBnkSys.ScrXmlCaption = ScrCaptnSchema
                ' Approval posts with "A" in both mode arguments instead of Apprv, and passes the
                ' appropriation XML collected during the loop.
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "LON", StrDtls, DsLdgr, "A", "A", strOprID, strAppropXml, strLang, AllowOverride)
                StrSetlmnt = StrLclRet(1)
            End If

            ' Same mapping as insert: element 2 carries the FAS XML and element 3 carries the
            ' interest serial only in the Apprv "Y", non-zero branch.
            If Apprv = "N" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrSetlmnt
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrSetlmnt
                StrLclRetIns(2) = StrCidFas
                StrLclRetIns(3) = IntIGrpSlNo
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrSetlmnt
                StrLclRetIns(2) = ""
            End If

            FnApproveInstLdgrEntry = StrLclRetIns

        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Builds DetailLdgr XML directly from a business XML and a GL head list, without using the
    ''' class's working datasets. Each business row whose HdrUnqID matches gets one detail line per
    ''' GL head whose named column holds a non-null, non-zero amount.
    ''' </summary>
    Public Function FnGenInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strHdrUnqID As String) As String
        Try
            Dim DsBnsns As New DataSet
            Dim DsGLHead As New DataSet
            Dim dsTxnLdgr As New DataSet
            Dim drRws As DataRow
            Dim intRwCnt As Integer
            Dim intDtlRwCnt As Integer

            DsBnsns = objTdll.FnXMLToDS(strBsnsXML)
            DsGLHead = objTdll.FnXMLToDS(strGLHeadXML)
            Dim intBsnRwCnt As Integer = DsBnsns.Tables(0).Rows.Count
            Dim intGLRwCnt As Integer
            Dim intGLCnt As Integer
            intGLRwCnt = DsGLHead.Tables(0).Rows.Count
            Call FnInitDetlDS(dsTxnLdgr)
            ' When either input has no rows the loops are skipped and the XML of the empty
            ' DetailLdgr table is returned.
            If intBsnRwCnt <> 0 And intGLRwCnt <> 0 Then
                intDtlRwCnt = 0
                For intRwCnt = 0 To intBsnRwCnt - 1
                    If DsBnsns.Tables(0).Rows(intRwCnt).Item("HdrUnqID") = strHdrUnqID Then
                        For intGLCnt = 0 To intGLRwCnt - 1
                            ' Each GL head row's GLHeadName is used as a column name in the
                            ' business row. For example, with heads naming columns X and Y and a
                            ' row holding X = 200 and Y = 0, one line with Amount 200 is produced.
                            If Not IsDBNull(DsBnsns.Tables(0).Rows(intRwCnt).Item(DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadName"))) AndAlso DsBnsns.Tables(0).Rows(intRwCnt).Item(DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadName")) <> 0 Then
                                drRws = dsTxnLdgr.Tables(0).NewRow
                                dsTxnLdgr.Tables(0).Rows.Add(drRws)
                                With dsTxnLdgr.Tables(0).Rows(dsTxnLdgr.Tables(0).Rows.Count - 1)
                                    .Item("OptnType") = DsGLHead.Tables(0).Rows(intGLCnt).Item("OptnType")
                                    .Item("OptnTypeID") = DsGLHead.Tables(0).Rows(intGLCnt).Item("OptnTypeID")
                                    .Item("OptnName") = DsGLHead.Tables(0).Rows(intGLCnt).Item("OptnType")
                                    .Item("OptnID") = DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadID")
                                    .Item("TxnType") = DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadIdCD")
                                    .Item("SetlmntID") = DsBnsns.Tables(0).Rows(intRwCnt).Item("Option")
                                    ' ReferenceNo is filled from LSASRefNo only when AOprtnID
                                    ' equals this specific value. Otherwise the column is left
                                    ' null.
                                    If DsBnsns.Tables(0).Rows(intRwCnt).Item("AOprtnID") = "77105" Then
                                        .Item("ReferenceNo") = DsBnsns.Tables(0).Rows(intRwCnt).Item("LSASRefNo")
                                    End If
                                    .Item("ContraOprtnID") = DsBnsns.Tables(0).Rows(intRwCnt).Item("AOprtnID")
                                    .Item("SetlmntOptnName") = DsBnsns.Tables(0).Rows(intRwCnt).Item("HeadName")
                                    .Item("Amount") = DsBnsns.Tables(0).Rows(intRwCnt).Item(DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadName"))
                                    .Item("TxnID") = strTxnID
                                    .Item("FASTxnID") = strFASTxnID
                                    .Item("TxnBrID") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnBranch")
                                    .Item("TxnPrdID") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnProduct")
                                    .Item("TxnACNo") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnACNo")
                                    .Item("TxnJVNo") = strJVNo
                                    .Item("TxnChqSlNo") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnChqSlNo")
                                    .Item("TxnChqNo") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnChqNo")
                                    If Not DsBnsns.Tables(0).Rows(intRwCnt).IsNull("TxnChqDt") Then
                                        ' Non-null dates are converted to strings with the hi-IN
                                        ' culture. Null dates are copied through as DBNull, and
                                        ' the serialized XML leaves the attribute out.
                                        .Item("TxnChqDt") = Convert.ToString(DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnChqDt"), cul)
                                    Else
                                        .Item("TxnChqDt") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnChqDt")
                                    End If
                                    .Item("TxnDraweeBnk") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnDraweeBnk")
                                    .Item("TxnDraweeBrn") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnDraweeBrn")
                                    .Item("TxnInFavourof") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TxnInFavour")
                                    If Not DsBnsns.Tables(0).Rows(intRwCnt).IsNull("ValueDt") Then
                                        .Item("ValueDt") = Convert.ToString(DsBnsns.Tables(0).Rows(intRwCnt).Item("ValueDt"), cul)
                                    Else
                                        .Item("ValueDt") = DsBnsns.Tables(0).Rows(intRwCnt).Item("ValueDt")
                                    End If
                                    If Not DsBnsns.Tables(0).Rows(intRwCnt).IsNull("AvailDt") Then
                                        .Item("AvailDt") = Convert.ToString(DsBnsns.Tables(0).Rows(intRwCnt).Item("AvailDt"), cul)
                                    Else
                                        .Item("AvailDt") = DsBnsns.Tables(0).Rows(intRwCnt).Item("AvailDt")
                                    End If
                                    ' Narration passes through objEncodr.Encode before it is
                                    ' stored. This call reads the column without a null check,
                                    ' unlike FnAssignDetlDS.
                                    .Item("Narration") = objEncodr.Encode(DsBnsns.Tables(0).Rows(intRwCnt).Item("Narration"))
                                    .Item("HdrUnqID") = DsBnsns.Tables(0).Rows(intRwCnt).Item("HdrUnqID")
                                    .Item("InsGrpSlNo") = DsBnsns.Tables(0).Rows(intRwCnt).Item("InsGrpSlNo")
                                    .Item("GrdRecStatus") = DsBnsns.Tables(0).Rows(intRwCnt).Item("GrdRecStatus")
                                    .Item("TokenNo") = DsBnsns.Tables(0).Rows(intRwCnt).Item("TokenNo")
                                    .Item("Realised") = ""
                                    .Item("RealisedDt") = ""
                                    .Item("TxnIDSubSlNo") = ""
                                    ' These lines are fixed: no main-ledger group, an empty
                                    ' realisation status and sub-serial, and the ledger tag "LON".
                                    .Item("MnLdgrInsGrpID") = 0
                                    .Item("MnLdgrInsGrpSlNo") = 0
                                    .Item("Ldgr") = "LON"
                                End With
                                intDtlRwCnt = intDtlRwCnt + 1
                            End If
                        Next intGLCnt
                    End If
                Next intRwCnt
            End If
            ' The library's attribute-format serializer is used here, not the class's private
            ' FnXMLInAttrFrmt.
            FnGenInsLdgrDet = objTdll.FnXMLInAttrFrmt(dsTxnLdgr)
            FnGenInsLdgrDet = FnGenInsLdgrDet
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds a single HeaderLdgr XML string from row introwcnt of dsHdr and the supplied IDs and
    ''' dates. The operation type comes from FnSAM_sSelOprtnType, and the approval columns are
    ''' filled according to strAppTag.
    ''' </summary>
    Function FnRtnHdrXmlString(ByVal strUnqID As String, ByVal introwcnt As Integer, ByVal dsHdr As DataSet, ByVal IntInsGrpID As String, ByVal strAppTag As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strOprBrID As String, ByVal strJVNo As String, ByVal strOprID As String, ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strCyID As String) As String
        Try
            Dim DSHeader As DataSet
            Dim drRws As DataRow
            Dim StrOprTnType(2) As String
            ' DSHeader is declared without New. FnInitHdrDS takes it ByRef and assigns the new
            ' dataset, so the variable is valid afterwards.
            FnInitHdrDS(DSHeader)
            drRws = DSHeader.Tables(0).NewRow
            DSHeader.Tables(0).Rows.Add(drRws)
            DSHeader.DataSetName = "NewDataSet"
            ' Element 1 of the returned array is used as OprType.
            StrOprTnType = FnSAM_sSelOprtnType(strUnqID, strOprID)
            With DSHeader.Tables(0).Rows(0)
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
                .Item("OprType") = StrOprTnType(1)
                .Item("BusnsDt") = strBusnDt
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("CyFK") = strCyID
                .Item("MnLdgrInsGrpID") = 0
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = "LON"
                .Item("RVersion") = ""
                ' Here only "Y" counts as approved, and the approver is recorded as "Auto" with
                ' the log date. Any other tag gives Reject "N", whereas FnAssignHdrDS checks for
                ' "N" and sets Reject to an empty string.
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
            FnRtnHdrXmlString = objTdll.FnXMLInAttrFrmt(DSHeader)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds FAS TransactionDetails XML from a business XML and a GL head list. The GL head filter
    ''' is the same as in FnGenInsLdgrDet, and each amount is split into debit or credit by
    ''' GLHeadIdCD.
    ''' </summary>
    Function FnGenFASInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, ByVal strOprBrID As String, ByVal strJVNo As String) As String
        Try
            Dim DsBnsns As New DataSet
            Dim DsGLHead As New DataSet
            Dim dsTxnLdgr As New DataSet
            Dim drRws As DataRow
            Dim intRwCnt As Integer
            Dim intDtlRwCnt As Integer
            DsBnsns = objTdll.FnXMLToDS(strBsnsXML)
            DsGLHead = objTdll.FnXMLToDS(strGLHeadXML)
            Dim intBsnRwCnt As Integer = DsBnsns.Tables(0).Rows.Count
            Dim intGLRwCnt As Integer
            Dim intGLCnt As Integer
            intGLRwCnt = DsGLHead.Tables(0).Rows.Count
            ' This replaces the class-level DsFas, so any FAS rows an entry point has collected
            ' are discarded if this runs on the same instance.
            Call FnInitDSForFAS(DsFas)
            If intBsnRwCnt <> 0 And intGLRwCnt <> 0 Then
                For intRwCnt = 0 To intBsnRwCnt - 1
                    If DsBnsns.Tables(0).Rows(intRwCnt).Item("HdrUnqID") = strHdrUnqID Then
                        For intGLCnt = 0 To intGLRwCnt - 1
                            ' Only GL heads whose named column in the business row is non-null and
                            ' non-zero produce a FAS row.
                            If Not IsDBNull(DsBnsns.Tables(0).Rows(intRwCnt).Item(DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadName"))) AndAlso DsBnsns.Tables(0).Rows(intRwCnt).Item(DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadName")) <> 0 Then
                                drRws = DsFas.Tables(0).NewRow
                                DsFas.Tables(0).Rows.Add(drRws)
                                With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                                    .Item("OprtngBrID") = strOprBrID
                                    .Item("VchType") = DsBnsns.Tables(0).Rows(intRwCnt).Item("VchType") 'text
                                    .Item("VchNo") = strJVNo
                                    .Item("PrdID") = DsBnsns.Tables(0).Rows(intRwCnt).Item("PrdID")
                                    .Item("GLHeadID") = DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadID")
                                    .Item("AcctID") = DsBnsns.Tables(0).Rows(intRwCnt).Item("AcctID") 'cash account no 
                                    .Item("AcctBrID") = DsBnsns.Tables(0).Rows(intRwCnt).Item("BrID")

                                    If Not DsBnsns.Tables(0).Rows(intRwCnt).IsNull("ValueDt") Then
                                        .Item("ValDt") = Convert.ToString(DsBnsns.Tables(0).Rows(intRwCnt).Item("ValueDt"), cul)
                                    Else
                                        .Item("ValDt") = DsBnsns.Tables(0).Rows(intRwCnt).Item("ValueDt")
                                    End If

                                    If Not DsBnsns.Tables(0).Rows(intRwCnt).IsNull("AvailDt") Then
                                        .Item("AvalDt") = Convert.ToString(DsBnsns.Tables(0).Rows(intRwCnt).Item("AvailDt"), cul)
                                    Else
                                        .Item("AvalDt") = DsBnsns.Tables(0).Rows(intRwCnt).Item("AvailDt")
                                    End If
                                    .Item("TxnType") = DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadIdCD")
                                    ' A "C" code puts the amount in CrAmt and a "D" code puts it
                                    ' in DrAmt; the other side is 0. For example, 500 with "C"
                                    ' gives CrAmt 500 and DrAmt 0, and any other code gives 0 on
                                    ' both sides.
                                    If DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadIdCD") = "C" Then
                                        .Item("CrAmt") = DsBnsns.Tables(0).Rows(intRwCnt).Item(DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadName"))
                                    Else
                                        .Item("CrAmt") = 0
                                    End If
                                    If DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadIdCD") = "D" Then
                                        .Item("DrAmt") = DsBnsns.Tables(0).Rows(intRwCnt).Item(DsGLHead.Tables(0).Rows(intGLCnt).Item("GLHeadName"))
                                    Else
                                        .Item("DrAmt") = 0
                                    End If

                                    .Item("CyID") = DsBnsns.Tables(0).Rows(intRwCnt).Item("CyID")
                                    .Item("Narration") = objEncodr.Encode(DsBnsns.Tables(0).Rows(intRwCnt).Item("Narration"))
                                    .Item("InitFrom") = "LON"
                                End With
                                intDtlRwCnt += 1
                            End If
                        Next intGLCnt
                    End If
                Next intRwCnt
            End If
            FnGenFASInsLdgrDet = objTdll.FnXMLInAttrFrmt(DsFas)
            FnGenFASInsLdgrDet = FnGenFASInsLdgrDet
        Catch
            Throw
        End Try
    End Function

#Region "Private Functions"
    ''' <summary>
    ''' Loads an XML string, finds the node selected by the XPath in strParentNode, adds an
    ''' attribute to it and returns the modified document text. The parent must exist, or appending
    ''' to Nothing throws.
    ''' </summary>
    Private Function FnAddAttributeNode(ByVal strXMLTable As String, ByVal strParentNode As String, ByVal strNode As String, ByVal strValue As String)
        Try
            Dim ObjDom As System.Xml.XmlDocument
            Dim ObjNode As System.Xml.XmlElement
            ObjDom = New System.Xml.XmlDocument
            ' Clearing XmlResolver stops the document from fetching any external resources the XML
            ' refers to while it loads.
            ObjDom.XmlResolver = Nothing
            ObjDom.LoadXml(strXMLTable)
            ObjNode = DirectCast(ObjDom.SelectSingleNode(strParentNode), System.Xml.XmlElement)
            Call FuncAddDomAttribute(ObjDom, ObjNode, strNode, strValue)
            Return ObjDom.InnerXml
        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Creates an attribute named strName on the given parent. The value is set only when strValue
    ''' is non-empty, so an empty value leaves an empty attribute. Nothing meaningful is returned.
    ''' </summary>
    Private Function FuncAddDomAttribute(ByVal ObjDom As XmlDocument, ByVal objParentNode As XmlNode, ByVal strName As String, Optional ByVal strValue As String = "")
        Try
            Dim objNodeAtt As XmlAttribute
            objNodeAtt = ObjDom.CreateAttribute(strName)
            If strValue <> "" Then objNodeAtt.InnerXml = strValue
            objParentNode.Attributes.Append(objNodeAtt)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Creates a child element named strName under the given parent. A non-empty strValue is
    ''' assigned as InnerXml, so it may contain markup that becomes child nodes.
    ''' </summary>
    Private Function FuncAddDomElement(ByVal ObjDom As XmlDocument, ByVal objParentNode As XmlNode, ByVal strName As String, Optional ByVal strValue As String = "")
        Try
            Dim objNodeAtt As XmlElement
            objNodeAtt = ObjDom.CreateElement(strName)
            If strValue <> "" Then objNodeAtt.InnerXml = strValue
            objParentNode.AppendChild(objNodeAtt)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Works like FnAddAttributeNode but appends a child element. It needs the same existing parent
    ''' node.
    ''' </summary>
    Private Function FnAddElementNode(ByVal strXMLTable As String, ByVal strParentNode As String, ByVal strNode As String, ByVal strValue As String)
        Try
            Dim ObjDom As New XmlDocument
            Dim ObjNode As XmlElement
            ObjDom.XmlResolver = Nothing
            ObjDom.LoadXml(strXMLTable)
            ObjNode = DirectCast(ObjDom.SelectSingleNode(strParentNode), System.Xml.XmlElement)
            Call FuncAddDomElement(ObjDom, ObjNode, strNode, strValue)
            Return ObjDom.InnerXml
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills dsGLHD with one row per option line of every settlement row that belongs to header
    ''' HdrID. It merges option data, settlement columns and the per-option amount, and adds each
    ''' settlement row's appropriation XML to StrOppApprXML.
    ''' </summary>
    Private Function FnBuildDetlXML(ByVal HdrID As Integer, ByVal OprtnType As String)
        Try
            Dim drRwGLDtls As DataRow
            Dim intBsnRwCount As Integer
            Dim intTXNRwCount As Integer
            Dim GLHDbyBsns As Integer
            Dim intGLCnt As Integer
            Dim intTxnCnt As Integer
            Dim intRwCount As Integer
            Dim introw As Integer
            intTXNRwCount = 0
            intBsnRwCount = 0
            dsTXNAmt = New DataSet
            ' Settlement rows are matched to the header by HdrUnqID. A header with no matching
            ' settlement rows leaves dsGLHD without rows or columns.
            For intBsnRwCount = 0 To DsSetlmnt.Tables(0).Rows.Count - 1
                If dsBsns.Tables(0).Rows(HdrID).Item("HdrUnqID") = DsSetlmnt.Tables(0).Rows(intBsnRwCount).Item("HdrUnqID") Then
                    ' A header marked FrmIDH "Y" on the CSH main ledger uses the caller's
                    ' appropriation XML unchanged and replaces StrOppApprXML with it. Other
                    ' headers ask FnGetODAmt for the split of this settlement row's amount.
                    If (dsBsns.Tables(0).Rows(HdrID).Item("FrmIDH") = "Y" And dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "CSH") Then
                        StrOppApprXML = strApprpXml
                        dsTXNAmt = objTdll.FnXMLToDS(strApprpXml)
                    Else
                        dsTXNAmt = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsBsns.Tables(0).Rows(HdrID).Item("AcctID"), dsBsns.Tables(0).Rows(HdrID).Item("PrdID"), dsBsns.Tables(0).Rows(HdrID).Item("BrID"), DsSetlmnt.Tables(0).Rows(intBsnRwCount).Item("TxnAmount"), dsBsns.Tables(0).Rows(HdrID).Item("OprID"), strBusnDt, DsSetlmnt.Tables(0).Rows(intBsnRwCount).Item("ValueDt"), OprtnType, "LON"))
                        ' The first result becomes StrOppApprXML. Later results are spliced inside
                        ' the same root element, which relies on that root being named Apprptn.
                        If StrOppApprXML = "" Then
                            StrOppApprXML = objTdll.FnXMLInAttrFrmt(dsTXNAmt)
                        Else
                            Dim StrOppApprXML1 As String
                            ' The new document loses its opening tag and replaces the old closing
                            ' tag. For example, "<Apprptn><R1/></Apprptn>" plus
                            ' "<Apprptn><R2/></Apprptn>" gives "<Apprptn><R1/><R2/></Apprptn>".
                            StrOppApprXML1 = objTdll.FnXMLInAttrFrmt(dsTXNAmt).Replace("<Apprptn>", "")
                            StrOppApprXML = StrOppApprXML.Replace("</Apprptn>", StrOppApprXML1)
                        End If
                    End If

                    DsTest = New DataSet
                    StrSetlmntID = DsSetlmnt.Tables(0).Rows(intBsnRwCount).Item("SetlmntID")
                    ' Option lines for CSH and BRS headers come from Fn_SAM_sSelOprsOptions. All
                    ' other main ledgers use FnGetGLHeadDetl.
                    If dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "CSH" Or dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "BRS" Then
                        StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUniqueID, strOprID, StrSetlmntID)
                    Else
                        StrLclRet = FnGetGLHeadDetl(strUniqueID, strOprID, StrSetlmntID, "")
                    End If
                    ' DsTest is filled only on a "-1" status. On any other status it stays an
                    ' empty DataSet with no tables.
                    If StrLclRet(0) = "-1" Then DsTest = objTdll.FnXMLToDS(StrLclRet(1))
                    intRwCount = 0
                    ' introw continues from the rows already added for this header. For example,
                    ' if the first settlement row yields 3 option lines (rows 0 to 2), the second
                    ' one's 2 lines become rows 3 and 4, while intRwCount walks DsTest from 0.
                    For introw = intTXNRwCount To DsTest.Tables(0).Rows.Count + intTXNRwCount - 1
                        drRwGLDtls = dsGLHD.Tables(0).NewRow

                        dsGLHD.Tables(0).Rows.Add(drRwGLDtls)
                        For intTxnCnt = 0 To DsTest.Tables(0).Columns.Count - 1  'Loop for setlmnt
                            ' Columns are created only while introw is 0, so the first settlement
                            ' row fixes the column set. Later settlement rows must not bring new
                            ' column names.
                            Call FnAssignToDS(dsGLHD, DsTest.Tables(0).Columns(intTxnCnt).ToString, DsTest.Tables(0).Rows(intRwCount).Item(intTxnCnt), introw)
                        Next
                        ' Loop for GLHead Populate
                        For intGLCnt = 0 To DsSetlmnt.Tables(0).Columns.Count - 1   'Loop for insgrp
                            ' Settlement columns are copied after the option columns, so a column
                            ' present in both ends up with the settlement row's value.
                            Call FnAssignToDS(dsGLHD, DsSetlmnt.Tables(0).Columns(intGLCnt).ToString, DsSetlmnt.Tables(0).Rows(intBsnRwCount).Item(intGLCnt), introw)
                        Next

                        ' TxnAmount is reset to "0" and then taken from the matching OptnTypeID in
                        ' dsTXNAmt; if several match, the last one wins. Rows left at 0 are
                        ' dropped later by FnAssignDetlDS and FnBuildFASRecs.
                        dsGLHD.Tables(0).Rows(introw).Item("TxnAmount") = "0"
                        For GLHDbyBsns = 0 To dsTXNAmt.Tables(0).Rows.Count - 1
                            If dsTXNAmt.Tables(0).Rows(GLHDbyBsns).Item("OptnTypeID") = dsGLHD.Tables(0).Rows(introw).Item("OptnTypeID") Then
                                dsGLHD.Tables(0).Rows(introw).Item("TxnAmount") = dsTXNAmt.Tables(0).Rows(GLHDbyBsns).Item("OptnAmt")
                            End If
                        Next
                        intRwCount += 1
                    Next 'for introw
                    ' The next settlement row's lines are numbered from the current row count, so
                    ' row indexes stay unique across the header.
                    intTXNRwCount = dsGLHD.Tables(0).Rows.Count
                    intSlno += 1
                End If
            Next
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds one TransactionDetails row to DsFas for each non-zero dsGLHD line of header HdrID, and
    ''' returns DsFas as attribute-format XML. DsFas must be freshly initialised first, or earlier
    ''' rows are returned again.
    ''' </summary>
    Private Function FnBuildFASRecs(ByVal HdrID As Integer)
        Try
            Dim drRows As DataRow
            Dim intGLCnt As Integer
            For intGLCnt = 0 To dsGLHD.Tables(0).Rows.Count - 1

                ' Comparing the value with 0 converts a string amount such as "0" to a number, so
                ' lines without an amount are skipped.
                If dsGLHD.Tables(0).Rows(intGLCnt).Item("TxnAmount") <> 0 Then
                    drRows = DsFas.Tables("TransactionDetails").NewRow
                    DsFas.Tables("TransactionDetails").Rows.Add(drRows)
                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                        .Item("OprtngBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                        .Item("VchType") = dsGLHD.Tables(0).Rows(intGLCnt).Item("VchType")
                        .Item("VchNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")
                        .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intGLCnt).Item("GLHeadID")
                        .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                        If Not dsGLHD.Tables(0).Rows(intGLCnt).IsNull("ValueDt") Then
                            .Item("ValDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intGLCnt).Item("ValueDt"), cul)
                        Else
                            .Item("ValDt") = dsGLHD.Tables(0).Rows(intGLCnt).Item("ValueDt")
                        End If
                        If Not dsGLHD.Tables(0).Rows(intGLCnt).IsNull("AvailDt") Then
                            .Item("AvalDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intGLCnt).Item("AvailDt"), cul)
                        Else
                            .Item("AvalDt") = dsGLHD.Tables(0).Rows(intGLCnt).Item("AvailDt")
                        End If
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intGLCnt).Item("GLHeadIDCD")

                        ' The debit and credit columns are filled only for codes "D" and "C". Any
                        ' other code gives 0 on both sides.
                        If dsGLHD.Tables(0).Rows(intGLCnt).Item("GLHeadIDCD") = "D" Then
                            .Item("DrAmt") = dsGLHD.Tables(0).Rows(intGLCnt).Item("TxnAmount")
                        Else
                            .Item("DrAmt") = 0
                        End If
                        If dsGLHD.Tables(0).Rows(intGLCnt).Item("GLHeadIDCD") = "C" Then
                            .Item("CrAmt") = dsGLHD.Tables(0).Rows(intGLCnt).Item("TxnAmount")
                        Else
                            .Item("CrAmt") = 0
                        End If

                        .Item("CyID") = dsBsns.Tables(0).Rows(HdrID).Item("CyFK")
                        ' A null narration becomes an empty string. Otherwise it is encoded before
                        ' being stored.
                        If dsGLHD.Tables(0).Rows(intGLCnt).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(intGLCnt).Item("Narration"))
                        End If

                        .Item("InitFrom") = "LON"
                    End With
                End If
            Next

            strVchEntry = objTdll.FnXMLInAttrFrmt(DsFas)
            FnBuildFASRecs = strVchEntry
            FnBuildFASRecs = FnBuildFASRecs
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Recreates DsFas with a single TransactionDetails table whose columns are all strings. The
    ''' default DataSet name NewDataSet becomes the XML root that callers strip off with
    ''' GetTagValue.
    ''' </summary>
    Private Function FnInitDSForFAS(ByRef DsFas As DataSet)
        Try
            Dim ObjColumns As DataColumnCollection
            DsFas = New DataSet
            DsFas.Tables.Add("TransactionDetails")
            ObjColumns = DsFas.Tables(0).Columns
            With ObjColumns
                .Add("OprtngBrID", Type.GetType("System.String")) ' Want to know which system this txn is posted from. can be used lateron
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
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Fills row 0 of DsHdr from dsBsns row HdrID plus strTxnID and IntInsGrp, and returns the
    ''' header as attribute-format XML. DsHdr must be freshly created by FnInitHdrDS, and dsBsns
    ''' must already have its OprType column.
    ''' </summary>
    Private Function FnAssignHdrDS(ByVal StrAppTag As String, Optional ByVal HdrID As Integer = 0)
        Try
            Dim drRows As DataRow
            drRows = DsHdr.Tables("HeaderLdgr").NewRow
            DsHdr.Tables("HeaderLdgr").Rows.Add(drRows)
            ' The row is added first and then row 0 is written, so a DsHdr that already held rows
            ' would get an extra empty row and lose its earlier header values.
            With DsHdr.Tables(0).Rows(0)
                .Item("BrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                .Item("OprBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = dsBsns.Tables(0).Rows(HdrID).Item("FASTxnID")
                .Item("InsGrpID") = IntInsGrp
                .Item("JVNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")

                ' A null GrdRecStatus becomes an empty string. Update relies on this column to
                ' decide whether a transaction ID is fetched.
                If Not dsBsns.Tables(0).Rows(HdrID).IsNull("GrdRecStatus") Then
                    .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(HdrID).Item("GrdRecStatus")
                Else
                    .Item("GrdRecStatus") = ""
                End If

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
                .Item("Ldgr") = "LON"
                .Item("RVersion") = ""
                ' "N" marks the entry as pending and sends it to edit. Any other tag copies the
                ' approver and date from the input row and marks it approved.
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
            FnAssignHdrDS = objTdll.FnXMLInAttrFrmt(DsHdr)
            FnAssignHdrDS = FnAssignHdrDS
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Recreates DsHdr with one HeaderLdgr table. InsGrpID and the two MnLdgr columns are Int32, so
    ''' values written there must convert to integers.
    ''' </summary>
    Private Function FnInitHdrDS(ByRef DsHdr As DataSet)
        Try
            Dim ObjColumns As DataColumnCollection
            DsHdr = New DataSet
            DsHdr.Tables.Add("Table")
            DsHdr.Tables(0).TableName = "HeaderLdgr"
            ObjColumns = DsHdr.Tables(0).Columns
            With ObjColumns
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String")) ' Want to know which system this txn is posted from. can be used latter on
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("InsGrpID", Type.GetType("System.Int32"))
                .Add("JVNo", Type.GetType("System.String")) ' BatchNumber OR VoucherEntry No
                .Add("GrdRecStatus", Type.GetType("System.String"))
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
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies each dsGLHD line with a non-zero TxnAmount into DetailLdgr, adds their amounts into
    ''' dblTotal, and returns the detail XML. dsResult must be freshly initialised first.
    ''' </summary>
    Private Function FnAssignDetlDS()
        Try
            Dim drRows As DataRow
            Dim introw As Integer
            Dim intcnt As Integer
            intcnt = 0
            ' dblTotal is reset on each call, so it always reflects only the header just built.
            dblTotal = 0
            For introw = 0 To dsGLHD.Tables(0).Rows.Count - 1
                If dsGLHD.Tables(0).Rows(introw).Item("TxnAmount") <> 0 Then
                    drRows = dsResult.Tables("DetailLdgr").NewRow
                    dsResult.Tables("DetailLdgr").Rows.Add(drRows)
                    With dsResult.Tables(0).Rows(dsResult.Tables("DetailLdgr").Rows.Count - 1)
                        .Item("OptnType") = dsGLHD.Tables(0).Rows(introw).Item("OptnType")
                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(introw).Item("OptnTypeID")
                        .Item("OptnName") = dsGLHD.Tables(0).Rows(introw).Item("GLHeadName")
                        .Item("OptnID") = dsGLHD.Tables(0).Rows(introw).Item("GLHeadID")
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(introw).Item("GLHeadIdCD")
                        ' TxnIDSubSlNo is the line's position in dsGLHD plus one, so skipped zero
                        ' lines leave gaps. For example, amounts 100, 0, 50 give sub-serials 1 and
                        ' 3 and dblTotal 150.
                        .Item("TxnIDSubSlNo") = introw + 1
                        .Item("SetlmntID") = dsGLHD.Tables(0).Rows(introw).Item("SetlmntID")
                        .Item("SetlmntOptnName") = dsGLHD.Tables(0).Rows(introw).Item("SetlmntOptnName")
                        .Item("Amount") = dsGLHD.Tables(0).Rows(introw).Item("TxnAmount")
                        dblTotal = dblTotal + dsGLHD.Tables(0).Rows(introw).Item("TxnAmount")
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = dsGLHD.Tables(0).Rows(introw).Item("FASTxnID")

                        If Not dsGLHD.Tables(0).Rows(introw).IsNull("GrdRecStatus") Then
                            .Item("GrdRecStatus") = dsGLHD.Tables(0).Rows(introw).Item("GrdRecStatus")
                        Else
                            .Item("GrdRecStatus") = ""
                        End If

                        .Item("TokenNo") = dsGLHD.Tables(0).Rows(introw).Item("TokenNo")
                        .Item("ContraOprtnID") = dsGLHD.Tables(0).Rows(introw).Item("ContraOprtnID")

                        ' Date columns are converted with the hi-IN culture when present. Nulls
                        ' are copied as they are.
                        If Not dsGLHD.Tables(0).Rows(introw).IsNull("ValueDt") Then
                            .Item("ValueDt") = Convert.ToString(dsGLHD.Tables(0).Rows(introw).Item("ValueDt"), cul)
                        Else
                            .Item("ValueDt") = dsGLHD.Tables(0).Rows(introw).Item("ValueDt")
                        End If

                        If Not dsGLHD.Tables(0).Rows(introw).IsNull("AvailDt") Then
                            .Item("AvailDt") = Convert.ToString(dsGLHD.Tables(0).Rows(introw).Item("AvailDt"), cul)
                        Else
                            .Item("AvailDt") = dsGLHD.Tables(0).Rows(introw).Item("AvailDt")
                        End If

                        If dsGLHD.Tables(0).Rows(introw).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(introw).Item("Narration"))
                        End If

                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(introw).Item("TxnBrID")

                        .Item("TxnJVNo") = strJVNo
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(introw).Item("TxnBrID")
                        .Item("TxnPrdID") = dsGLHD.Tables(0).Rows(introw).Item("TxnPrdID")
                        .Item("TxnACNo") = dsGLHD.Tables(0).Rows(introw).Item("TxnACNo")
                        .Item("TxnChqSlNo") = dsGLHD.Tables(0).Rows(introw).Item("TxnChqSlNo")
                        .Item("TxnChqNo") = dsGLHD.Tables(0).Rows(introw).Item("TxnChqNo")

                        If Not dsGLHD.Tables(0).Rows(introw).IsNull("TxnChqDt") Then
                            .Item("TxnChqDt") = Convert.ToString(dsGLHD.Tables(0).Rows(introw).Item("TxnChqDt"), cul)
                        Else
                            .Item("TxnChqDt") = dsGLHD.Tables(0).Rows(introw).Item("TxnChqDt")
                        End If

                        .Item("TxnDraweeBnk") = dsGLHD.Tables(0).Rows(introw).Item("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = dsGLHD.Tables(0).Rows(introw).Item("TxnDraweeBrn")
                        .Item("TxnInFavourof") = dsGLHD.Tables(0).Rows(introw).Item("TxnInFavourof")

                        .Item("Realised") = dsGLHD.Tables(0).Rows(introw).Item("Realised")
                        .Item("RealisedDt") = dsGLHD.Tables(0).Rows(introw).Item("RealisedDt")

                        .Item("HdrUnqID") = dsGLHD.Tables(0).Rows(introw).Item("HdrUnqID")
                        .Item("InsGrpSlNo") = dsGLHD.Tables(0).Rows(introw).Item("InsGrpSlNo")
                        .Item("MnLdgrInsGrpID") = dsGLHD.Tables(0).Rows(introw).Item("MnLdgrInsGrpID")
                        .Item("MnLdgrInsGrpSlNo") = dsGLHD.Tables(0).Rows(introw).Item("MnLdgrInsGrpSlNo")
                        .Item("Ldgr") = "LON"

                    End With
                    intcnt += 1

                End If
            Next introw
            ' The dataset and table names are set before serializing so the XML has a NewDataSet
            ' root with DetailLdgr elements, which the merge with the header and the later Tables
            ' lookups by name depend on.
            dsResult.DataSetName = "NewDataSet"
            dsResult.Tables(0).TableName = "DetailLdgr"
            Dim strXML As String
            strXML = objTdll.FnXMLInAttrFrmt(dsResult)
            FnAssignDetlDS = strXML
            FnAssignDetlDS = FnAssignDetlDS
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Recreates dsResult with one DetailLdgr table. TokenNo and the three group serial columns are
    ''' Int32, and all other columns are strings.
    ''' </summary>
    Private Function FnInitDetlDS(ByRef dsResult As DataSet)
        Try
            Dim ObjColumns As DataColumnCollection
            dsResult = New DataSet
            dsResult.Tables.Add("DetailLdgr")
            ObjColumns = dsResult.Tables(0).Columns()
            With ObjColumns
                .Add("OptnType", Type.GetType("System.String"))
                .Add("OptnTypeID", Type.GetType("System.String"))
                .Add("OptnName", Type.GetType("System.String"))
                .Add("OptnID", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
                .Add("TxnIDSubSlNo", Type.GetType("System.String")) ' Sl no of the setlmnt benefit.
                .Add("SetlmntID", Type.GetType("System.String")) '* SetlmntID
                .Add("SetlmntOptnName", Type.GetType("System.String")) '* Setlmnt name
                .Add("ReferenceNo", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String")) ' Want to know which system this txn is posted from. can be used latter on
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("ContraOprtnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                .Add("TokenNo", Type.GetType("System.Int32"))
                .Add("TxnBrID", Type.GetType("System.String"))
                .Add("TxnPrdID", Type.GetType("System.String"))
                .Add("TxnACNo", Type.GetType("System.String"))
                .Add("TxnJVNo", Type.GetType("System.String"))
                .Add("TxnChqSlNo", Type.GetType("System.String"))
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
                .Add("HdrUnqID", Type.GetType("System.String")) ' HrID is included to differentiate the multiple transactions with same IGrp
                .Add("InsGrpSlNo", Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpID", Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", Type.GetType("System.Int32"))
                .Add("Ldgr", Type.GetType("System.String"))

            End With
        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Writes ItmVal into column ItmName, either in row RowID alone ("Y") or in every row (any
    ''' other value). The column is created as a String only when RowID is 0, so calls for later
    ''' rows need the column to exist already.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, ByVal RowID As Integer, Optional ByVal IsThisRw As String = "Y")
        Try
            ' Because creation happens only for row 0, the first call for each column must come
            ' from the first row, which the loops here ensure by starting at 0.
            If RowID = 0 Then
                If Not DSet.Tables(0).Columns.Contains(ItmName) Then
                    DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                End If
            End If

            ' ItmVal is a String parameter, so every value is converted to text before it is
            ' stored.
            If IsThisRw = "Y" Then
                DSet.Tables(0).Rows(RowID).Item(ItmName) = ItmVal.ToString
            Else
                Dim introw As Integer
                For introw = 0 To DSet.Tables(0).Rows.Count - 1
                    DSet.Tables(0).Rows(introw).Item(ItmName) = ItmVal.ToString
                Next introw
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Gets a transaction ID from objVchEntry for the given purpose and branch, and returns element
    ''' 1 of its result whatever the status in element 0.
    ''' </summary>
    Private Function FnReturnTxnID(ByVal strUniqueID As String, ByVal strPurpose As String, ByVal strOprBrID As String, ByVal strBusnDt As String) As String
        Try
            Dim StrLclRet() As String
            Dim strValueDt As String
            ' The business date is parsed with hi-IN day/month order, then converted back to a
            ' string implicitly in the current culture before it is passed on.
            strValueDt = Convert.ToDateTime(strBusnDt, cul)
            StrLclRet = objVchEntry.FuncGetTxnID(strUniqueID, strPurpose, strOprBrID, strValueDt)
            FnReturnTxnID = StrLclRet(1)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Reads the next value of the named sequence for a branch, passes it to SetNextValue, and
    ''' returns the value that call reports when it says it changed. When the sequence XML has no
    ''' table or no rows the function ends without a return value and yields Nothing.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strPurpose As String, ByVal strBrID As String)
        Try
            Dim ObjTTSeq As WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
            Dim dsTTSeq As DataSet
            Dim DsVal As DataSet
            Dim LastValue As String

            dsTTSeq = New DataSet
            DsVal = New DataSet
            ObjTTSeq = objseq
            ' Both sequence calls return XML, which is parsed into DataSets to read the Value and
            ' Changed fields.
            dsTTSeq = objTdll.FnXMLToDS(ObjTTSeq.GetNextValue(strUniqueID, strPurpose, strBrID))
            If dsTTSeq.Tables.Count > 0 Then
                If dsTTSeq.Tables(0).Rows.Count > 0 Then
                    LastValue = dsTTSeq.Tables(0).Rows(0).Item("Value")
                    DsVal = objTdll.FnXMLToDS(ObjTTSeq.SetNextValue(strUniqueID, LastValue, strPurpose, strBrID, ""))
                    ' A Changed value other than "0" means SetNextValue reported a different
                    ' value, and that value is returned instead of the one first read.
                    If DsVal.Tables(0).Rows(0).Item("Changed") <> "0" Then
                        LastValue = DsVal.Tables(0).Rows(0).Item("Value")
                    End If
                    Return LastValue
                End If
            End If

            ObjTTSeq = Nothing

        Catch
            Throw
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Switches every column of every table to attribute mapping and returns the dataset's XML.
    ''' Each row therefore becomes one element with its values as attributes, and the caller's
    ''' dataset keeps this mapping afterwards.
    ''' </summary>
    Private Function FnXMLInAttrFrmt(ByVal Dset As DataSet) As String
        Try
            Dim IngTbl As Integer
            Dim ObjColumn As New DataColumn
            For IngTbl = 0 To Dset.Tables.Count - 1
                For Each ObjColumn In Dset.Tables(IngTbl).Columns
                    ObjColumn.ColumnMapping = MappingType.Attribute
                Next
            Next IngTbl
            ' Tables(0).DataSet is the dataset passed in, so the returned XML covers all its
            ' tables. A dataset with no tables throws here.
            Return Dset.Tables(0).DataSet.GetXml
        Catch
            Throw
        End Try
    End Function
#End Region
End Class
