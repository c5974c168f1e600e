' Turns batched header rows and settlement rows, each passed in as XML, into per-row ledger XML
' tagged CUS and hands the batch to objBnkSys.FnCallFrmILP for insert, update or approval. For
' each header row a posting method resets DsHdr, dsResult and dsGLHD, then calls FnAssignHdrDS,
' FnBuildDetlXML, FnAssignDetlDS and, when vouchers are needed, FnBuildFASRecs, in that order,
' because each step reads fields the one before filled. Class fields such as dsBsns, DsSetlmnt,
' strTxnID, IntInsGrp, dblTotal and StrOppApprXML carry this state, so overlapping calls on one
' instance would share it. The remaining public functions build header, detail or voucher XML
' straight from their own XML input.
Imports System.Data.SqlClient
Imports WELNONOFRW

Imports System.Globalization

Partial Public Class clsCUSInstLdgrPosting

#Region "Variable Declaration"

    ''' <summary>
    ''' objTdll supplies the XML-to-DataSet and DataSet-to-XML conversions that nearly every method
    ''' here relies on.
    ''' </summary>
    Dim objTdll As New FRW.TTDeveloper.StrManip
    Dim objVchEntry As New FAS.clsDAL_VoucherEntry
    ''' <summary>
    ''' objseq serves FnSetAutoNum, which reads and then advances a per-branch number sequence for a
    ''' given purpose.
    ''' </summary>
    Dim objseq As New FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objApprval As New FRW.TTUnAuthorized.TTUnAuthorized
    Dim objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' objEncodr encodes narration text before it is stored in detail and voucher rows.
    ''' </summary>
    Dim objEncodr As New FRW.TTDeveloper.Encoder
    Dim objBRVld As New BRValidation.ClsBRValidation
    ''' <summary>
    ''' ObjApprptn is asked by FnBuildDetlXML for amounts split by option type for each settlement
    ''' row; those amounts become the TxnAmount of the matching GL head rows.
    ''' </summary>
    Dim ObjApprptn As New DALAppropriation.clsDALAppropriation
    ''' <summary>
    ''' ObjCtoLdgr supplies the menu ID that decides whether a charge step runs, and prepares the
    ''' dataset used to send one charge item.
    ''' </summary>
    Dim ObjCtoLdgr As New clsCommonToLdgr
    ''' <summary>
    ''' objDmdChrg records a charge against the account once a charge amount has been found for it.
    ''' </summary>
    Dim objDmdChrg As New clsDmdChrgCalc
    ''' <summary>
    ''' objBnkSys is used for transaction IDs, GL option lookups for some main ledgers, charge
    ''' lookups, the interest-calculation step and the final FnCallFrmILP call that receives the
    ''' whole batch.
    ''' </summary>
    Dim objBnkSys As New DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Dates are turned into text with this hi-IN culture object, created with user overrides on,
    ''' so the written format follows that culture rather than the server's current one.
    ''' </summary>
    Dim cul As New System.Globalization.CultureInfo("hi-IN", True)

    Dim colParam As Collection
    Dim colParamName As Collection
    ''' <summary>
    ''' dsBsns holds the header rows parsed from StrXMLMain; row 0 supplies the batch-wide branch,
    ''' business date, user and language, and each row is then processed on its own.
    ''' </summary>
    Dim dsBsns As DataSet
    ''' <summary>
    ''' dsGLHD is rebuilt with one empty table per header row; FnBuildDetlXML fills it with one row
    ''' per GL option per settlement row, and FnAssignDetlDS and FnBuildFASRecs read it.
    ''' </summary>
    Dim dsGLHD As DataSet
    ''' <summary>
    ''' dsResult is the DetailLdgr dataset of the current header row, reset by FnInitDetlDS and
    ''' filled by FnAssignDetlDS.
    ''' </summary>
    Dim dsResult As DataSet
    Dim dsobj As DataSet
    ''' <summary>
    ''' DsHdr is the single-row HeaderLdgr dataset of the current header row, reset by FnInitHdrDS
    ''' and filled by FnAssignHdrDS.
    ''' </summary>
    Dim DsHdr As DataSet
    Dim DsDet As DataSet
    Dim dsTXNAmt As DataSet
    ''' <summary>
    ''' DsFas holds TransactionDetails voucher rows; FnInitDSForFAS replaces it, including the call
    ''' made from FnGenFASInsLdgrDet.
    ''' </summary>
    Dim DsFas As DataSet
    ''' <summary>
    ''' DsSetlmnt holds the settlement rows parsed from StrXMLSetlmt; FnBuildDetlXML links them to
    ''' header rows by equal HdrUnqID values, so one header row may own several settlement rows or
    ''' none.
    ''' </summary>
    Dim DsSetlmnt As DataSet
    Dim DsHdrUnqId As DataSet
    Dim DsApproval As DataSet
    Dim DsSetl As DataSet
    Dim DsTest As DataSet
    ''' <summary>
    ''' DsLdgr has one string column, DSet; each header row adds one row holding its combined
    ''' HeaderLdgr and DetailLdgr XML, and the whole dataset goes to FnCallFrmILP.
    ''' </summary>
    Dim DsLdgr As DataSet
    Dim DsChrgXMlDS As DataSet
    Dim DSChrgID As DataSet
    Dim drFlds As DataRow
    ''' <summary>
    ''' intSlno starts at 1 and FnBuildDetlXML adds one for each settlement row it matches; the
    ''' count lives as long as the instance.
    ''' </summary>
    Dim intSlno As Integer = 1
    Dim intRet As Integer = -1
    ''' <summary>
    ''' dblTotal is the sum of the non-zero detail amounts of the current header row; FnAssignDetlDS
    ''' resets and sums it, and the interest-calculation step receives it.
    ''' </summary>
    Dim dblTotal As Double
    Dim strActMnuId As String
    Dim StrChrg As String
    Dim StrChrgXML As String
    Dim StrRet(2) As String
    Dim intiFAS As Integer
    Dim intResult As Integer
    Dim p_Result As Integer
    Dim intBsns As Integer
    Dim intGLHD As Integer
    Dim intcnt As Integer
    ''' <summary>
    ''' IntIGrpSlNo is the running serial handed to the interest-calculation step with each header
    ''' row; on the approved path its final value is returned in element 3.
    ''' </summary>
    Dim IntIGrpSlNo As Integer
    Dim strHdrFldsList() As String
    ''' <summary>
    ''' StrLclRet receives the status arrays of the GL lookup, charge, interest and FnCallFrmILP
    ''' calls; in this class a "0" in element 0 stops the flow and element 1 carries the message or
    ''' payload. FnBuildDetlXML also writes it, so its contents change between the steps of one
    ''' posting call.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim StrOprType() As String
    ''' <summary>
    ''' StrLclRetIns is the four-element array the posting methods return: status, message, voucher
    ''' XML and, on the approved path, the serial. Being a field, any element a call leaves unset
    ''' keeps the value from an earlier call on this instance.
    ''' </summary>
    Dim StrLclRetIns(3) As String

    Dim strOprID As String
    Dim strVchEntry As String
    Dim strUsrID As String
    Dim StrLogDt As String
    Dim StrAppTag As String
    Dim strBusnDt As String
    Dim strOprBrID As String
    ''' <summary>
    ''' IntInsGrp is text; it holds the group ID shared by every header row of one posting call and
    ''' is written into the Int32 InsGrpID header column, so it has to be numeric.
    ''' </summary>
    Dim IntInsGrp As String
    Dim strJVNo As String
    Dim strFASTxnID As String
    Dim StrSetlmntID As String
    ''' <summary>
    ''' strTxnID is written into header and detail rows; it keeps its value from the previous header
    ''' row or call unless a path sets it.
    ''' </summary>
    Dim strTxnID As String
    Dim strUniqueID As String
    Dim ScrCaptnSchema As String
    Dim StrOppApprXML As String

    ''' <summary>
    ''' ScrXmlCaption only stores the value; the posting methods copy it to objBnkSys.ScrXmlCaption
    ''' just before each FnCallFrmILP call.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal Value As String)
            ScrCaptnSchema = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Posts new entries: for each header row it obtains a transaction ID, builds header and detail
    ''' XML and, when Apprv is "Y", voucher XML, an optional charge entry and an
    ''' interest-calculation step; FnCallFrmILP then runs once for the batch in "NC" mode. For Apprv
    ''' "Y" or "N", element 0 of the result is "0" when any stage returned "0" and "-1" otherwise,
    ''' and element 1 holds that stage's message.
    ''' </summary>
    Public Function FnInsertInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()

        Try

            Dim StrRetApprove(2) As String
            Dim strXMLInst, StrXmlDet, StrLdgrFAS, StrLdgr, StrJV, StrErrStage, StrUnAuth As String
            Dim StrCrpn, StrDetCrpn, StrXMLChrg, Strsetlmnr, StrNewDet As String

            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet

            Dim StrBsnXML, StrHdrXML, StrDetXML As String
            Dim StrOprType, JVCrdt, JVDbt As String
            Dim sbHOAc, sbHOBrch, sbCP, StrXMLBsns, StrXMLHD, StrXMLDtl As String

            Dim DsChkSetlmnt As New DataSet
            Dim DsBsnsLdgr As New DataSet
            Dim DsTmp As New DataTable
            DsTmp = New DataTable("Table")
            Dim DRNewRw As DataRow

            ' When Apprv is not "Y" and no settlement row matches any header, nothing in the loop
            ' replaces StrLclRet, and this seed is what lets FnRtn go on to FnCallFrmILP.
            StrLclRet(0) = "-1"

            ' A fresh DsLdgr per call, so rows built by an earlier call on this instance are not
            ' sent again.
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", System.Type.GetType("System.String"))

            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt)
            dsBsns = objTdll.FnXMLToDS(StrXMLMain)
            ' Branch, business date, operation, user and log date are taken from row 0 only; the
            ' same columns of later rows are not read for these fields. An empty table or a
            ' missing column raises an exception here.
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            Dim StrLg As String
            StrLg = dsBsns.Tables(0).Rows(0).Item("Lang")
            ' strUniqueID is the field that FnBuildDetlXML and FnSetAutoNum pass to their lookups,
            ' so it must be set before either runs.
            strUniqueID = StrUnqID
            ' Clearing StrOppApprXML starts a fresh merge; otherwise appropriation XML from the
            ' previous call would be merged into this one.
            StrOppApprXML = ""


            'make the strJVNo the same as that passed by HO
            strJVNo = dsBsns.Tables(0).Rows(0).Item("JVNo")

            ' IntHdr is still 0 when the test below runs, so only the first row's InsGrpID decides
            ' whether one new group ID is drawn for every row or the given one is reused.
            Dim IntHdr As Integer

            'If InsGrpID = 0, then gen new Insgrp id all rows
            If dsBsns.Tables(0).Rows(IntHdr).Item("InsGrpID") = 0 Then
                ' FnSetAutoNum returns Nothing when the sequence lookup yields no row, which
                ' leaves IntInsGrp empty.
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(IntHdr).Item("InsGrpID")
            End If

            Dim StrDetXMLAll As String = ""


            ' A jump to FnRtn from inside this loop leaves the remaining header rows out of DsLdgr
            ' and out of the batch.
            For IntHdr = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(IntHdr).Item("OprID")
                ' OprType is stored back into dsBsns because FnAssignHdrDS reads it from there;
                ' FnAssignToDS creates that column only on the pass where IntHdr is 0, and later
                ' passes rely on it existing.
                StrOprType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(IntHdr).Item("OprID"))
                ' DsHdr and dsResult are rebuilt each pass so each header row's XML carries only
                ' its own header and detail rows.
                Call FnInitHdrDS(DsHdr)
                Call FnInitDetlDS(dsResult)
                Call FnAssignToDS(dsBsns, "OprType", StrOprType, IntHdr, "Y")
                ' dsGLHD gets a single table with no columns; FnBuildDetlXML creates the columns
                ' while filling its first row.
                dsGLHD = New DataSet
                Dim DtTmp As New DataTable
                dsGLHD.Tables.Add(DtTmp)
                ' strTxnID changes only when FuncGetTxnID and then FuncSetTxnID both report "-1";
                ' otherwise it keeps the previous row's or call's value. It must be settled before
                ' FnAssignHdrDS and FnAssignDetlDS, which copy it.
                StrRetApprove = objBnkSys.FuncGetTxnID(StrUnqID, "CUSTXN", strOprBrID, strBusnDt)
                If StrRetApprove(0) = "-1" Then
                    StrRetApprove = objBnkSys.FuncSetTxnID(StrUnqID, "CUSTXN", strOprBrID, StrRetApprove(2), strBusnDt)
                    If StrRetApprove(0) = "-1" Then strTxnID = StrRetApprove(1)
                End If
                StrXMLBsns = FnAssignHdrDS(Apprv, IntHdr)
                ' FnBuildDetlXML fills dsGLHD and extends StrOppApprXML; FnAssignDetlDS then keeps
                ' only the non-zero rows and recomputes dblTotal for this header row.
                Call FnBuildDetlXML(IntHdr, StrOprType)

                StrDetXML = FnAssignDetlDS()
                If Apprv = "Y" Then
                    Call FnInitDSForFAS(DsFas)
                    ' Each pass appends this row's voucher XML, taken through GetTagValue with the
                    ' tag NewDataSet, so StrLdgrFAS grows across rows; starting from Nothing, the
                    ' first append gives just the first piece.
                    StrLdgrFAS += FRW.TTXMLMessage.clsXMLMessage.GetTagValue(FnBuildFASRecs(IntHdr), "NewDataSet")
                End If
                DsBsnsLdgr = objTdll.FnXMLToDS(StrXMLBsns)
                DsChkSetlmnt = objTdll.FnXMLToDS(StrDetXML)

                ' The detail table is copied because a DataTable that already belongs to one
                ' DataSet cannot be added to another; the copy lets the header dataset carry both
                ' tables into one XML string.
                DsTmp = DsChkSetlmnt.Tables(0).Copy()
                DsBsnsLdgr.Tables.Add(DsTmp)
                ' The resulting XML holds this row's HeaderLdgr element and its DetailLdgr
                ' elements, all in attribute form.
                StrNewDet = FnXMLInAttrFrmt(DsBsnsLdgr)
                '---- Building XML for inserting --------------

                DRNewRw = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(DRNewRw)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = StrNewDet
                ' The same XML goes into DsLdgr as a row and into the concatenated string;
                ' FnCallFrmILP receives both forms.
                StrDetXMLAll = StrDetXMLAll + StrNewDet

                'If commission involved then call Common to ledger
                If Apprv = "Y" Then
                    ' The charge and interest steps read row 0 of DetailLdgr, so each header row
                    ' needs at least one non-zero detail line here; that row's ContraOprtnID and
                    ' SetlmntID choose the menu ID.
                    StrActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, DsChkSetlmnt.Tables("DetailLdgr").Rows(0).Item("ContraOprtnID"), DsChkSetlmnt.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))

                    ' An empty menu ID skips only the charge step; the interest step below still
                    ' runs for this row.
                    If StrActMnuId <> "" Then
                        ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                        StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, StrActMnuId, strOprID, DsChkSetlmnt.Tables("DetailLdgr").Rows(0).Item("SetlmntID"), DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("BrID"), DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("PrdID"), DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("AcctID"), strBusnDt)

                        ' Only the first row of the charge result is used, so any further charge
                        ' rows are not recorded.
                        DSChrgID = objTdll.FnXMLToDS(StrChrg)

                        If DSChrgID.Tables.Count > 0 Then
                            If DSChrgID.Tables(0).Rows.Count > 0 Then

                                ' The values are written to row 0, which is the newly added row as
                                ' long as ITEMDET starts empty after FnInitDmdChrgXML.
                                drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow()
                                DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)

                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("BrID") = DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdID") = DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("AcctID") = DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("CyID") = DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("CyFK")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("TxnAmount") = DSChrgID.Tables(0).Rows(0).Item("Amt")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdChrgID") = DSChrgID.Tables(0).Rows(0).Item("PrdChrgID")
                                ' The XML is taken before the rows are cleared, so it keeps the
                                ' charge row while the dataset is emptied for the next pass.
                                StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                                DsChrgXMlDS.Tables(0).Rows.Clear()

                                StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, DsBsnsLdgr.Tables("HeaderLdgr").Rows() _
                                    (0).Item("BrID"), DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("PrdID"), DsBsnsLdgr.Tables() _
                                        ("HeaderLdgr").Rows(0).Item("AcctID"), StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0, DSChrgID.Tables(0).Rows(0).Item("PrdChrgID"), "")

                                ' A "0" status copies into StrRet, records the message and jumps
                                ' to FnRtn; since StrLclRet(0) stays "0", FnCallFrmILP is skipped
                                ' and the call returns "0".
                                If StrLclRet(0) = "0" Then
                                    StrRet(0) = StrLclRet(0)
                                    StrErrStage = StrLclRet(1)
                                    GoTo FnRtn
                                End If
                            End If
                        End If
                    End If

                    ' The serial starts from the first row's LstIGrpSlNo on the first pass and
                    ' then advances by one per header row. With LstIGrpSlNo 7, the passes hand
                    ' 8, 9 and so on. Only the value left after the last pass reaches element 3
                    ' of the result.
                    If IntHdr = 0 Then IntIGrpSlNo = dsBsns.Tables(0).Rows(0).Item("LstIGrpSlNo") + 1
                    ' The interest step receives this row's dblTotal from FnAssignDetlDS, the
                    ' first detail row's ValueDt, the shared group ID and the current serial.
                    StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, StrOprType, DsBsnsLdgr.Tables() _
                        (0).Rows(0).Item("BrID"), DsBsnsLdgr.Tables(0).Rows(0).Item("PrdID"), DsBsnsLdgr.Tables() _
                                (0).Rows(0).Item("AcctID"), strBusnDt, DsChkSetlmnt.Tables("DetailLdgr").Rows() _
                                    (0).Item("ValueDt"), strUsrID, dblTotal, strLg, IntInsGrp, IntIGrpSlNo)

                    ' Same stop rule as the charge step: the remaining rows are skipped and
                    ' FnCallFrmILP does not run.
                    If StrLclRet(0) = "0" Then
                        StrErrStage = StrLclRet(1)
                        GoTo FnRtn
                    End If
                    IntIGrpSlNo = IntIGrpSlNo + 1
                End If

            Next

FnRtn:
            ' strAppropXml is ByVal, so replacing it changes only the value forwarded to
            ' FnCallFrmILP, not the caller's string.
            strAppropXml = StrOppApprXML

            ' FnRtn is reached both after the loop and by a jump; FnCallFrmILP runs only if no
            ' stage left "0" in element 0.
            If StrLclRet(0) <> "0" Then
                objBnkSys.ScrXmlCaption = ScrCaptnSchema
                ' The batch is posted once, in "NC" mode, with the concatenated XML and DsLdgr;
                ' its status decides the outcome below.
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "CUS", StrDetXMLAll, DsLdgr, Apprv, "NC", strOprID, strAppropXml, strLg, AllowOverride)

                StrErrStage = StrLclRet(1)
            End If

            ' Element 0 is compared with the number 0, so its text is converted to a number and
            ' "-1" counts as non-zero. For Apprv "Y" the return also carries the collected voucher
            ' XML and the serial left after the last pass: two rows starting from LstIGrpSlNo 7
            ' send 8 and 9 and return 10. Any other Apprv value with a non-zero status sets no
            ' element.
            If Apprv = "N" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrErrStage
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrErrStage
                StrLclRetIns(2) = StrLdgrFAS
                StrLclRetIns(3) = IntIGrpSlNo

            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrErrStage
                StrLclRetIns(2) = ""
            End If

            Return StrLclRetIns

        Catch
            Throw
        End Try

    End Function

    'This function is for updation of instant ledger posting
    Public Function FnUpdateInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()

        ' Rebuilds the ledger XML of edited entries and sends the batch to FnCallFrmILP in "MC"
        ' mode. Unlike the insert path it runs no charge or interest step and always calls
        ' FnCallFrmILP; a new transaction ID is drawn only for rows whose GrdRecStatus is "I", and
        ' FASTxnID and JVNo come from each row.
        Try
            Dim StrXMLInst, StrXmlDet, StrLdgrFAS, StrLdgr, StrJV, StrErrStage, StrUnAuth As String
            Dim StrCrpn, StrDetCrpn, Strsetlmnr, StrNewDet As String

            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet

            Dim StrBsnXML, StrHdrXML, StrDetXML As String
            Dim StrOprType As String
            Dim sbHOAc, sbHOBrch, sbCP, StrXMLBsns, StrXMLHD, StrXMLDtl As String
            Dim DsChkSetlmnt As New DataSet
            Dim DsBsnsLdgr As New DataSet
            Dim DsTmp As New DataTable
            DsTmp = New DataTable("Table")
            Dim DRNewRw As DataRow
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", System.Type.GetType("System.String"))

            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt)
            dsBsns = objTdll.FnXMLToDS(StrXMLMain)
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            Dim StrLg As String
            StrLg = dsBsns.Tables(0).Rows(0).Item("Lang")
            Dim StrRet(2) As String
            strUniqueID = StrUnqID
            StrOppApprXML = ""

            Dim i As Integer

            ' i is still 0 here, so, as in the insert path, only the first row's InsGrpID decides
            ' whether one new group ID is drawn for all rows.
            If dsBsns.Tables(0).Rows(i).Item("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(i).Item("InsGrpID")
            End If

            For i = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(i).Item("OprID")
                StrOprType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(i).Item("OprID"))

                Call FnAssignToDS(dsBsns, "OprType", StrOprType, i, "Y")

                dsGLHD = New DataSet
                Dim DtTmp As New DataTable

                dsGLHD.Tables.Add(DtTmp)
                ' Clearing strTxnID means FnAssignHdrDS writes an empty TxnID unless the
                ' GrdRecStatus step below fills it in afterwards.
                strTxnID = ""
                strFASTxnID = dsBsns.Tables(0).Rows(i).Item("FASTxnID")
                ' strJVNo is read per row because FnAssignDetlDS copies it into TxnJVNo.
                strJVNo = dsBsns.Tables(0).Rows(i).Item("JVNo")
                Call FnInitHdrDS(DsHdr)
                Call FnInitDetlDS(dsResult)
                StrXMLBsns = FnAssignHdrDS(Apprv, i)

                Call FnBuildDetlXML(i, StrOprType)
                StrDetXML = FnAssignDetlDS()

                If Apprv = "Y" Then
                    Call FnInitDSForFAS(DsFas)
                    StrLdgrFAS += FRW.TTXMLMessage.clsXMLMessage.GetTagValue(FnBuildFASRecs(i), "NewDataSet")
                End If
                DsBsnsLdgr = objTdll.FnXMLToDS(StrXMLBsns)
                DsChkSetlmnt = objTdll.FnXMLToDS(StrDetXML)

                ' FnAssignHdrDS stores "" for a null GrdRecStatus, and only "I" draws a new ID.
                ' The ID is written after the XML was built, straight into the parsed datasets:
                ' RowID 1 with "N" sets TxnID on every row of each first table and skips column
                ' creation, which both schemas already satisfy. If either lookup does not report
                ' "-1", the empty value is written.
                If DsBsnsLdgr.Tables(0).Rows(0).Item("GrdRecStatus") Is DBNull.Value = False Then
                    If DsBsnsLdgr.Tables(0).Rows(0).Item("GrdRecStatus") = "I" Then
                        StrRet = objBnkSys.FuncGetTxnID(StrUnqID, "CUSTXN", strOprBrID, strBusnDt)
                        If StrRet(0) = "-1" Then
                            StrRet = objBnkSys.FuncSetTxnID(StrUnqID, "CUSTXN", strOprBrID, StrRet(2), strBusnDt)
                            If StrRet(0) = "-1" Then strTxnID = StrRet(1)
                        End If
                        Call FnAssignToDS(DsBsnsLdgr, "TxnID", strTxnID, 1, "N")
                        Call FnAssignToDS(DsChkSetlmnt, "TxnID", strTxnID, 1, "N")
                    End If
                End If

                DsTmp = DsChkSetlmnt.Tables(0).Copy()
                DsBsnsLdgr.Tables.Add(DsTmp)
                StrNewDet = FnXMLInAttrFrmt(DsBsnsLdgr)
                '---- Building XML for inserting --------------

                DRNewRw = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(DRNewRw)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = StrNewDet
                ' StrXMLInst starts as Nothing; the first concatenation treats it as empty.
                StrXMLInst = StrXMLInst + StrNewDet

            Next
            strAppropXml = StrOppApprXML
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "CUS", StrXMLInst, DsLdgr, Apprv, "MC", strOprID, strAppropXml, strLg, AllowOverride)

            StrErrStage = StrLclRet(1)


            ' Element 3 is never set on this path, so it keeps whatever an earlier call on this
            ' instance left. Both jumps lead straight to the label that follows.
            If Apprv = "N" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrErrStage
                StrLclRetIns(2) = ""
                GoTo FnRtn
            ElseIf Apprv = "Y" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrErrStage
                StrLclRetIns(2) = StrLdgrFAS
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrErrStage
                StrLclRetIns(2) = ""
                GoTo FnRtn
            End If


FnRtn:
            Return StrLclRetIns

        Catch
            Throw
        End Try

    End Function

    Public Function FnApproveInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()

        ' Approves entries: the group ID comes from row 0 as given, with no new number drawn even
        ' when it is 0, voucher rows are built for every row whatever Apprv is, the charge and
        ' interest steps always run, and FnCallFrmILP is called with "A" in both mode arguments.
        ' Apprv then only chooses how the result array is filled.
        Try
            Dim StrXMLInst, StrXmlDet, StrLdgrFAS, StrLdgr, StrJV, StrErrStage, StrUnAuth As String
            Dim StrCrpn, StrDetCrpn, Strsetlmnr, StrNewDet As String

            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet

            Dim StrBsnXML, StrHdrXML, StrDetXML As String
            Dim StrOprType As String
            Dim sbHOAc, sbHOBrch, sbCP, StrXMLBsns, StrXMLHD, StrXMLDtl As String
            Dim DsTmp As New DataTable
            Dim DsChkSetlmnt As New DataSet
            Dim StrRetApprove(2) As String
            Dim DsBsnsLdgr As New DataSet
            Dim DRNewRw As DataRow
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", System.Type.GetType("System.String"))

            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt)
            dsBsns = objTdll.FnXMLToDS(StrXMLMain)
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            IntInsGrp = dsBsns.Tables(0).Rows(0).Item("InsGrpID")
            strJVNo = dsBsns.Tables(0).Rows(0).Item("JVNo")
            strFASTxnID = dsBsns.Tables(0).Rows(0).Item("FASTxnID")
            Dim StrLg As String
            StrLg = dsBsns.Tables(0).Rows(0).Item("Lang")
            strUniqueID = StrUnqID
            StrOppApprXML = ""

            Dim i As Integer
            For i = 0 To dsBsns.Tables(0).Rows.Count - 1

                strOprID = dsBsns.Tables(0).Rows(i).Item("OprID")
                StrOprType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(i).Item("OprID"))
                Call FnInitHdrDS(DsHdr)
                Call FnInitDetlDS(dsResult)
                ' strTxnID is set to a single space for every row, so header and detail rows carry
                ' a one-space TxnID.
                strTxnID = " "
                dsGLHD = New DataSet
                Dim DtTmp As New DataTable
                dsGLHD.Tables.Add(DtTmp)

                Call FnAssignToDS(dsBsns, "OprType", StrOprType, i, "Y")
                StrXMLBsns = FnAssignHdrDS(Apprv, i)
                Call FnBuildDetlXML(i, StrOprType)
                StrDetXML = FnAssignDetlDS()
                ' FnInitDSForFAS runs per row so each piece of voucher XML holds only that row's
                ' lines, while StrLdgrFAS gathers them all.
                Call FnInitDSForFAS(DsFas)
                StrLdgrFAS += FRW.TTXMLMessage.clsXMLMessage.GetTagValue(FnBuildFASRecs(i), "NewDataSet")
                DsBsnsLdgr = objTdll.FnXMLToDS(StrXMLBsns)
                DsChkSetlmnt = objTdll.FnXMLToDS(StrDetXML)

                DsTmp = DsChkSetlmnt.Tables(0).Copy()
                DsBsnsLdgr.Tables.Add(DsTmp)
                StrNewDet = FnXMLInAttrFrmt(DsBsnsLdgr)
                '---- Building XML for inserting --------------

                DRNewRw = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(DRNewRw)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = StrNewDet
                StrXMLInst = StrXMLInst + StrNewDet

                ' As in the insert path, row 0 of DetailLdgr is read, so each header row needs at
                ' least one non-zero detail line.
                StrActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, DsChkSetlmnt.Tables("DetailLdgr").Rows(0).Item("ContraOprtnID"), DsChkSetlmnt.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))

                If StrActMnuId <> "" Then
                    ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                    StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, StrActMnuId, strOprID, DsChkSetlmnt.Tables("DetailLdgr").Rows(0).Item("SetlmntID"), DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("BrID"), DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("PrdID"), DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("AcctID"), strBusnDt)

                    DSChrgID = objTdll.FnXMLToDS(StrChrg)

                    If DSChrgID.Tables.Count > 0 Then
                        If DSChrgID.Tables(0).Rows.Count > 0 Then

                            drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow()
                            DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)

                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("BrID") = DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("BrID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdID") = DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("AcctID") = DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("CyID") = DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("CyFK")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("TxnAmount") = DSChrgID.Tables(0).Rows(0).Item("Amt")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdChrgID") = DSChrgID.Tables(0).Rows(0).Item("PrdChrgID")
                            StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                            DsChrgXMlDS.Tables(0).Rows.Clear()

                            StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, DsBsnsLdgr.Tables("HeaderLdgr").Rows() _
                                (0).Item("BrID"), DsBsnsLdgr.Tables("HeaderLdgr").Rows(0).Item("PrdID"), DsBsnsLdgr.Tables() _
                                    ("HeaderLdgr").Rows(0).Item("AcctID"), StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0, DSChrgID.Tables(0).Rows(0).Item("PrdChrgID"), "")

                            If StrLclRet(0) = "0" Then
                                StrRet(0) = StrLclRet(0)
                                StrErrStage = StrLclRet(1)
                                GoTo FnRtn
                            End If
                        End If
                    End If
                End If


                ' The serial starts from the first row's LstIGrpSlNo on the first pass and then
                ' advances by one per header row, for example 8, 9 when LstIGrpSlNo is 7.
                If i = 0 Then IntIGrpSlNo = dsBsns.Tables(0).Rows(0).Item("LstIGrpSlNo") + 1

                StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, StrOprType, DsBsnsLdgr.Tables(0).Rows() _
                    (0).Item("BrID"), DsBsnsLdgr.Tables(0).Rows(0).Item("PrdID"), DsBsnsLdgr.Tables() _
                            (0).Rows(0).Item("AcctID"), strBusnDt, DsChkSetlmnt.Tables("DetailLdgr").Rows() _
                                (0).Item("ValueDt"), strUsrID, dblTotal, strLg, IntInsGrp, IntIGrpSlNo)

                If StrLclRet(0) = "0" Then
                    StrErrStage = StrLclRet(1)
                    GoTo FnRtn
                End If
                IntIGrpSlNo = IntIGrpSlNo + 1

            Next

' StrLclRet is not seeded in this method; with an empty header table the loop never runs and it
' still holds whatever an earlier call left.
FnRtn:
            strAppropXml = StrOppApprXML

            If StrLclRet(0) <> "0" Then
                objBnkSys.ScrXmlCaption = ScrCaptnSchema
                ' Both mode arguments are "A" regardless of Apprv, which only shapes the result
                ' below.
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "CUS", StrXMLInst, DsLdgr, "A", "A", strOprID, strAppropXml, strLg, AllowOverride)

                StrErrStage = StrLclRet(1)
            End If


            ' Same result rules as the insert path: "0" from any stage gives "0", and element 3
            ' gets the serial after the last pass only when Apprv is "Y".
            If Apprv = "N" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrErrStage
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And StrLclRet(0) <> 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = StrErrStage
                StrLclRetIns(2) = StrLdgrFAS
                StrLclRetIns(3) = IntIGrpSlNo

            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = StrErrStage
                StrLclRetIns(2) = ""
            End If

            Return StrLclRetIns

        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Builds one HeaderLdgr XML row from row introwcnt of dsHdr plus the IDs passed in, with
    ''' OprType taken from element 1 of FnSAM_sSelOprtnType. It works on its own dataset and touches
    ''' none of the posting fields. strAppTag "Y" marks the row approved by "Auto" on strLogDt; any
    ''' other value leaves it sent to edit with Reject "N".
    ''' </summary>
    Public Function FnRtnHdrXmlString(ByVal strUnqID As String, ByVal introwcnt As Integer, ByVal dsHdr As DataSet, ByVal IntInsGrpID As String, ByVal strAppTag As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strOprBrID As String, ByVal strJVNo As String, ByVal strOprID As String, ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strCyID As String) As String
        Dim StrXMLHD As String
        Dim drNewRw As DataRow
        Dim dsHDProc As DataSet
        Try
            Dim StrRetApprove(2) As String

            Call FnInitHdrDS(dsHDProc)
            drNewRw = dsHDProc.Tables(0).NewRow()
            dsHDProc.Tables(0).Rows.Add(drNewRw)
            dsHDProc.DataSetName = "NewDataSet"
            StrRetApprove = FnSAM_sSelOprtnType(strUnqID, strOprID)
            'Set Header Table  Value
            With dsHDProc
                .Tables(0).Rows(0).Item("BrID") = dsHdr.Tables(0).Rows(introwcnt).Item("BrID")
                .Tables(0).Rows(0).Item("PrdID") = dsHdr.Tables(0).Rows(introwcnt).Item("PrdID")
                .Tables(0).Rows(0).Item("AcctID") = dsHdr.Tables(0).Rows(introwcnt).Item("AcctID")
                .Tables(0).Rows(0).Item("NoOfShr") = dsHdr.Tables(0).Rows(introwcnt).Item("NoOfShr")
                .Tables(0).Rows(0).Item("ShrAmt") = dsHdr.Tables(0).Rows(introwcnt).Item("ShrAmt")
                .Tables(0).Rows(0).Item("CertNo") = dsHdr.Tables(0).Rows(introwcnt).Item("CertNo")
                .Tables(0).Rows(0).Item("DistFrom") = dsHdr.Tables(0).Rows(introwcnt).Item("DistFrom")
                .Tables(0).Rows(0).Item("DistTo") = dsHdr.Tables(0).Rows(introwcnt).Item("DistTo")
                .Tables(0).Rows(0).Item("OprBrID") = strOprBrID
                .Tables(0).Rows(0).Item("TxnID") = strTxnID
                .Tables(0).Rows(0).Item("FASTxnID") = strFASTxnID
                .Tables(0).Rows(0).Item("InsGrpID") = IntInsGrpID
                ' GrdRecStatus is read from row introwcnt.
                .Tables(0).Rows(0).Item("GrdRecStatus") = dsHdr.Tables(0).Rows(introwcnt).Item("GrdRecStatus")
                .Tables(0).Rows(0).Item("JVNo") = strJVNo
                .Tables(0).Rows(0).Item("OprID") = strOprID
                .Tables(0).Rows(0).Item("TxnSrc") = dsHdr.Tables(0).Rows(introwcnt).Item("TxnSrc")
                .Tables(0).Rows(0).Item("OprType") = StrRetApprove(1)
                .Tables(0).Rows(0).Item("BusnsDt") = strBusnDt
                .Tables(0).Rows(0).Item("CrtdDt") = strLogDt
                .Tables(0).Rows(0).Item("CrtdBy") = strUserID
                .Tables(0).Rows(0).Item("CyFK") = strCyID
                ' The two MnLdgr columns are fixed to 0 here, while FnAssignHdrDS copies them from
                ' the input row.
                .Tables(0).Rows(0).Item("MnLdgrInsGrpID") = 0
                .Tables(0).Rows(0).Item("MnLdgrInsGrpSlNo") = 0
                .Tables(0).Rows(0).Item("FrmIDH") = "N"
                .Tables(0).Rows(0).Item("Ldgr") = "CUS"
                .Tables(0).Rows(0).Item("RVersion") = ""

                If strAppTag = "Y" Then
                    .Tables(0).Rows(0).Item("LstApprvdBy") = "Auto"
                    .Tables(0).Rows(0).Item("LstApprvdDt") = strLogDt
                    .Tables(0).Rows(0).Item("Approve") = "Y"
                    .Tables(0).Rows(0).Item("Reject") = "N"
                    .Tables(0).Rows(0).Item("SendToEdit") = "N"
                Else

                    .Tables(0).Rows(0).Item("LstApprvdBy") = ""
                    .Tables(0).Rows(0).Item("LstApprvdDt") = ""
                    .Tables(0).Rows(0).Item("Approve") = "N"
                    .Tables(0).Rows(0).Item("Reject") = "N"
                    .Tables(0).Rows(0).Item("SendToEdit") = "Y"
                End If
            End With
            Return objTdll.FnXMLInAttrFrmt(dsHDProc)
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Expands business rows into DetailLdgr rows using locals only, so the posting fields stay
    ''' untouched. For each row whose HdrUnqID equals strHdrUnqID, every GL head row names a column
    ''' of that business row through GLHeadName, and each such column holding a non-null, non-zero
    ''' amount yields one detail row. With two heads naming columns whose values are 500 and 0, one
    ''' row with Amount 500 results. If either input has no rows, XML of an empty DetailLdgr table
    ''' is returned.
    ''' </summary>
    Public Function FnGenInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strHdrUnqID As String) As String
        Try
            Dim dsBsns As New DataSet
            Dim dsGlHead As New DataSet
            Dim dsDetl As New DataSet
            Dim intBsns, intHdgGL, intGrdTotCnt, IntRwGL, intRwCntDet, intTskID As Integer
            Dim drRwDet As DataRow

            dsBsns = objTdll.FnXMLToDS(strBsnsXML)
            dsGlHead = objTdll.FnXMLToDS(strGLHeadXML)

            intBsns = dsBsns.Tables(0).Rows.Count
            intHdgGL = dsGlHead.Tables(0).Rows.Count
            Call FnInitDetlDS(dsDetl)

            If intBsns <> 0 And intHdgGL <> 0 Then
                intGrdTotCnt = 0

                For IntRwGL = 0 To intBsns - 1
                    'first find the header ID
                    If dsBsns.Tables(0).Rows(IntRwGL).Item("HdrUnqID") = strHdrUnqID Then
                        For intRwCntDet = 0 To intHdgGL - 1
                            ' A GLHeadName that is not a column of the business row raises an
                            ' exception; the null test comes first so the comparison below never
                            ' meets DBNull.
                            If IsDBNull(dsBsns.Tables(0).Rows(IntRwGL).Item(dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadName"))) = False Then
                                ' The amount is compared with 0 numerically, so text such as
                                ' "0.00" also counts as zero and is skipped.
                                If dsBsns.Tables(0).Rows(IntRwGL).Item(dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadName")) <> 0 Then
                                    drRwDet = dsDetl.Tables(0).NewRow()
                                    dsDetl.Tables(0).Rows.Add(drRwDet)
                                    With drRwDet
                                        .Item("OptnType") = dsGlHead.Tables(0).Rows(intRwCntDet).Item("OptnType")
                                        .Item("OptnTypeID") = dsGlHead.Tables(0).Rows(intRwCntDet).Item("OptnTypeID")
                                        ' OptnName receives the OptnType value, and the head's
                                        ' GLHeadIdCD becomes TxnType.
                                        .Item("OptnName") = dsGlHead.Tables(0).Rows(intRwCntDet).Item("OptnType")
                                        .Item("OptnID") = dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadID")
                                        .Item("TxnType") = dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadIdCD")
                                        ' The settlement fields come from the business columns
                                        ' Option, AOprtnID and HeadName.
                                        .Item("SetlmntID") = dsBsns.Tables(0).Rows(IntRwGL).Item("Option")
                                        .Item("ContraOprtnID") = dsBsns.Tables(0).Rows(IntRwGL).Item("AOprtnID")
                                        .Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(IntRwGL).Item("HeadName")
                                        .Item("Amount") = dsBsns.Tables(0).Rows(IntRwGL).Item(dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadName"))

                                        .Item("TxnID") = strTxnID
                                        .Item("FASTxnID") = strFASTxnID

                                        .Item("TxnBrID") = dsBsns.Tables(0).Rows(IntRwGL).Item("TxnBranch")
                                        .Item("TxnPrdID") = dsBsns.Tables(0).Rows(IntRwGL).Item("TxnProduct")
                                        .Item("TxnACNo") = dsBsns.Tables(0).Rows(IntRwGL).Item("TxnACNo")
                                        .Item("TxnJVNo") = strJVNo
                                        .Item("TxnChqNo") = dsBsns.Tables(0).Rows(IntRwGL).Item("TxnChqNo")
                                        ' Non-null dates are converted to text with the hi-IN
                                        ' culture; DBNull is copied as is, leaving the column
                                        ' null.
                                        If dsBsns.Tables(0).Rows(IntRwGL).IsNull("TxnChqDt") = False Then
                                            .Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntRwGL).Item("TxnChqDt"), cul)
                                        Else
                                            .Item("TxnChqDt") = dsBsns.Tables(0).Rows(IntRwGL).Item("TxnChqDt")
                                        End If


                                        .Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(IntRwGL).Item("TxnDraweeBnk")
                                        .Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(IntRwGL).Item("TxnDraweeBrn")
                                        .Item("TxnInFavourof") = dsBsns.Tables(0).Rows(IntRwGL).Item("TxnInFavour")
                                        If dsBsns.Tables(0).Rows(IntRwGL).IsNull("ValueDt") = False Then
                                            .Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntRwGL).Item("ValueDt"), cul)
                                        Else
                                            .Item("ValueDt") = dsBsns.Tables(0).Rows(IntRwGL).Item("ValueDt")
                                        End If
                                        If dsBsns.Tables(0).Rows(IntRwGL).IsNull("AvailDt") = False Then
                                            .Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntRwGL).Item("AvailDt"), cul)
                                        Else
                                            .Item("AvailDt") = dsBsns.Tables(0).Rows(IntRwGL).Item("AvailDt")
                                        End If
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(IntRwGL).Item("Narration"))

                                        .Item("HdrUnqID") = dsBsns.Tables(0).Rows(IntRwGL).Item("HdrUnqID")
                                        .Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(IntRwGL).Item("InsGrpSlNo")
                                        .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(IntRwGL).Item("GrdRecStatus")
                                        .Item("TokenNo") = dsBsns.Tables(0).Rows(IntRwGL).Item("TokenNo")
                                        .Item("Realised") = ""
                                        .Item("RealisedDt") = ""
                                        .Item("TxnIDSubSlNo") = ""
                                        .Item("MnLdgrInsGrpID") = 0
                                        .Item("MnLdgrInsGrpSlNo") = 0
                                        .Item("Ldgr") = "CUS"
                                        ' These columns are copied only when the business table
                                        ' has them; the detail schema always has them, so missing
                                        ' inputs leave them null.
                                        If dsBsns.Tables(0).Columns.Contains("ShrSusTxnID") Then .Item("ShrSusTxnID") = dsBsns.Tables(0).Rows(IntRwGL).Item("ShrSusTxnID")
                                        If dsBsns.Tables(0).Columns.Contains("SusTxnAmt") Then .Item("SusTxnAmt") = dsBsns.Tables(0).Rows(IntRwGL).Item("SusTxnAmt")
                                        ' BusnsDate is parsed with CDate, which follows the
                                        ' current culture, and rewritten as two-digit day,
                                        ' two-digit month and four-digit year separated by
                                        ' slashes. A null value raises an exception on the String
                                        ' assignment.
                                        If dsBsns.Tables(0).Columns.Contains("BusnsDate") Then
                                            Dim StrBusnsDate As String = dsBsns.Tables(0).Rows(IntRwGL).Item("BusnsDate")
                                            Dim Dt As DateTime = CDate(StrBusnsDate)
                                            StrBusnsDate = Dt.ToString("dd/MM/yyyy")
                                            .Item("BusnsDate") = StrBusnsDate
                                        End If

                                    End With
                                    intGrdTotCnt = intGrdTotCnt + 1
                                End If
                            End If
                        Next
                    End If


                Next IntRwGL
            End If
            Return (objTdll.FnXMLInAttrFrmt(dsDetl))

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Builds TransactionDetails voucher rows for the business rows matching strHdrUnqID, one for
    ''' each GL head whose named column holds a non-null, non-zero amount, and returns them as
    ''' attribute XML. It replaces the class field DsFas, which the posting methods also fill.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, ByVal strOprBrID As String, ByVal strJVNo As String) As String
        Try
            Dim dsBsns As New DataSet
            Dim dsGlHead As New DataSet
            Dim dsDetl As New DataSet
            Dim intBsns, intHdgGL, intGrdTotCnt, IntRwGL, intRwCntDet, intTskID As Integer
            Dim drRwDet As DataRow

            dsBsns = objTdll.FnXMLToDS(strBsnsXML)
            dsGlHead = objTdll.FnXMLToDS(strGLHeadXML)

            intBsns = dsBsns.Tables(0).Rows.Count
            intHdgGL = dsGlHead.Tables(0).Rows.Count
            Call FnInitDSForFAS(DsFas)

            If intBsns <> 0 And intHdgGL <> 0 Then

                For IntRwGL = 0 To intBsns - 1
                    'first find the header ID
                    If dsBsns.Tables(0).Rows(IntRwGL).Item("HdrUnqID") = strHdrUnqID Then
                        For intRwCntDet = 0 To intHdgGL - 1
                            If IsDBNull(dsBsns.Tables(0).Rows(IntRwGL).Item(dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadName"))) = False Then
                                If dsBsns.Tables(0).Rows(IntRwGL).Item(dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadName")) <> 0 Then
                                    drRwDet = DsFas.Tables(0).NewRow()
                                    DsFas.Tables(0).Rows.Add(drRwDet)
                                    With drRwDet

                                        .Item("OprtngBrID") = strOprBrID
                                        .Item("VchType") = dsBsns.Tables(0).Rows(IntRwGL).Item("VchType")
                                        .Item("VchNo") = strJVNo
                                        .Item("PrdID") = dsBsns.Tables(0).Rows(IntRwGL).Item("PrdID")
                                        .Item("GLHeadID") = dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadID")
                                        .Item("AcctID") = dsBsns.Tables(0).Rows(IntRwGL).Item("AcctID")
                                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(IntRwGL).Item("BrID")
                                        If dsBsns.Tables(0).Rows(IntRwGL).IsNull("ValueDt") = False Then
                                            .Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntRwGL).Item("ValueDt"), cul)
                                        Else
                                            .Item("ValDt") = dsBsns.Tables(0).Rows(IntRwGL).Item("ValueDt")
                                        End If
                                        If dsBsns.Tables(0).Rows(IntRwGL).IsNull("AvailDt") = False Then
                                            .Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(IntRwGL).Item("AvailDt"), cul)
                                        Else
                                            .Item("AvalDt") = dsBsns.Tables(0).Rows(IntRwGL).Item("AvailDt")
                                        End If
                                        .Item("TxnType") = dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadIdCD")
                                        ' A head coded "C" with 250 gives CrAmt 250 and DrAmt 0,
                                        ' "D" the reverse, and any other code gives a row with
                                        ' both amounts 0.
                                        If dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadIdCD") = "C" Then
                                            .Item("CrAmt") = dsBsns.Tables(0).Rows(IntRwGL).Item(dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadName"))
                                        Else
                                            .Item("CrAmt") = 0
                                        End If
                                        If dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadIdCD") = "D" Then
                                            .Item("DrAmt") = dsBsns.Tables(0).Rows(IntRwGL).Item(dsGlHead.Tables(0).Rows(intRwCntDet).Item("GLHeadName"))
                                        Else
                                            .Item("DrAmt") = 0
                                        End If

                                        ' Unlike FnBuildFASRecs, the currency comes from the
                                        ' business row's CyID and the dates from its ValueDt and
                                        ' AvailDt.
                                        .Item("CyID") = dsBsns.Tables(0).Rows(IntRwGL).Item("CyID")
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(IntRwGL).Item("Narration"))
                                        .Item("InitFrom") = "CUS"


                                    End With
                                    intGrdTotCnt = intGrdTotCnt + 1
                                End If
                            End If
                        Next
                    End If


                Next IntRwGL
            End If

            Return (objTdll.FnXMLInAttrFrmt(DsFas))

        Catch
            Throw
        End Try

    End Function


#Region "Private Functions"


    ''' <summary>
    ''' Replaces the ByRef dataset with one table named Table whose columns match DetailLdgr except
    ''' that TxnType, TxnIDSubSlNo, Ldgr, the two share suspense columns and BusnsDate are absent.
    ''' TokenNo, InsGrpSlNo and the two MnLdgr columns are Int32, the rest text. Declared without a
    ''' return type, the function returns Nothing; its result is the replaced argument.
    ''' </summary>
    Private Function FnInitResultDS(ByRef dsResult As DataSet)
        Try
            Dim DtTmp As New DataTable
            Dim Colmns As DataColumnCollection
            Dim ColmTmp As Type

            dsResult = New DataSet
            dsResult.Tables.Add("Table")
            Colmns = dsResult.Tables(0).Columns
            With Colmns
                .Add("OptnType", System.Type.GetType("System.String"))
                .Add("OptnTypeID", System.Type.GetType("System.String"))
                .Add("OptnName", System.Type.GetType("System.String"))
                .Add("OptnID", System.Type.GetType("System.String"))
                .Add("SetlmntID", System.Type.GetType("System.String"))
                .Add("SetlmntOptnName", System.Type.GetType("System.String"))
                .Add("Amount", System.Type.GetType("System.String"))
                .Add("TxnID", System.Type.GetType("System.String"))
                .Add("FASTxnID", System.Type.GetType("System.String"))
                .Add("GrdRecStatus", System.Type.GetType("System.String"))
                .Add("TokenNo", System.Type.GetType("System.Int32"))
                .Add("ContraOprtnID", System.Type.GetType("System.String"))
                .Add("TxnBrID", System.Type.GetType("System.String"))
                .Add("TxnPrdID", System.Type.GetType("System.String"))
                .Add("TxnACNo", System.Type.GetType("System.String"))
                .Add("TxnJVNo", System.Type.GetType("System.String"))
                .Add("TxnChqNo", System.Type.GetType("System.String"))
                .Add("TxnChqDt", System.Type.GetType("System.String"))
                .Add("TxnDraweeBnk", System.Type.GetType("System.String"))
                .Add("TxnDraweeBrn", System.Type.GetType("System.String"))
                .Add("TxnInFavourof", System.Type.GetType("System.String"))
                .Add("ValueDt", System.Type.GetType("System.String"))
                .Add("AvailDt", System.Type.GetType("System.String"))
                .Add("Narration", System.Type.GetType("System.String"))
                .Add("Realised", System.Type.GetType("System.String"))
                .Add("RealisedDt", System.Type.GetType("System.String"))
                .Add("HdrUnqID", System.Type.GetType("System.String"))
                .Add("InsGrpSlNo", System.Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpID", System.Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.Int32"))
            End With

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Fills dsGLHD for header row HdrID: each settlement row with the same HdrUnqID contributes
    ''' one row per GL option returned for its settlement ID, carrying the option's columns, all
    ''' settlement columns and a TxnAmount taken from the appropriation amounts by OptnTypeID. It
    ''' also merges each appropriation result into StrOppApprXML. dsGLHD must already hold one
    ''' table.
    ''' </summary>
    Private Function FnBuildDetlXML(ByVal HdrID As Integer, ByVal OprtnType As String)
        Try
            Dim DrNewRw As DataRow
            Dim IntSetl As Integer = 0
            Dim RwCnt As Integer = 0
            dsTXNAmt = New DataSet
            Dim IntCnt, IntNew, IntAmt As Integer

            For RwCnt = 0 To DsSetlmnt.Tables(0).Rows.Count - 1
                If dsBsns.Tables(0).Rows(HdrID).Item("HdrUnqID") = DsSetlmnt.Tables(0).Rows(RwCnt).Item("HdrUnqID") Then
                    ' FnGetODAmt receives the header row's account, product, branch and operation
                    ' with the settlement's amount and value date; its XML becomes dsTXNAmt, which
                    ' sets each GL row's amount below.
                    dsTXNAmt = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsBsns.Tables(0).Rows(HdrID).Item("AcctID"), dsBsns.Tables(0).Rows(HdrID).Item("PrdID"), dsBsns.Tables(0).Rows(HdrID).Item("BrID"), DsSetlmnt.Tables(0).Rows(RwCnt).Item("TxnAmount"), dsBsns.Tables(0).Rows(HdrID).Item("OprID"), strBusnDt, DsSetlmnt.Tables(0).Rows(RwCnt).Item("ValueDt")))

                    ' StrOppApprXML is cleared at the start of each public posting call, and it
                    ' keeps collecting across that call's header rows.
                    If StrOppApprXML = "" Then
                        StrOppApprXML = objTdll.FnXMLInAttrFrmt(dsTXNAmt)
                    Else
                        ' The merge drops the opening Apprptn tag of the new XML and puts what
                        ' remains in place of the closing tag of the collected XML, so
                        ' "<Apprptn><a/></Apprptn>" and "<Apprptn><b/></Apprptn>" become
                        ' "<Apprptn><a/><b/></Apprptn>". This works only while the root is written
                        ' exactly as "<Apprptn>".
                        Dim strXML As String
                        strXML = objTdll.FnXMLInAttrFrmt(dsTXNAmt)
                        strXML = strXML.Replace("<Apprptn>", "")
                        StrOppApprXML = StrOppApprXML.Replace("</Apprptn>", strXML)
                    End If

                    DsTest = New DataSet
                    StrSetlmntID = DsSetlmnt.Tables(0).Rows(RwCnt).Item("SetlmntID")
                    ' Main ledgers CSH and BRS take their options from objBnkSys; every other
                    ' value goes through FnGetGLHeadDetl. Both answers put a status in element 0
                    ' and XML in element 1.
                    If dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "CSH" Or dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "BRS" Then
                        StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUniqueID, strOprID, StrSetlmntID)
                    Else
                        StrLclRet = FnGetGLHeadDetl(strUniqueID, strOprID, StrSetlmntID, "")
                    End If

                    ' DsTest is reset for each settlement row; any status other than "-1" leaves
                    ' it with no tables, so the loop below raises an exception rather than adding
                    ' rows.
                    If (StrLclRet(0) = "-1") Then

                        DsTest = objTdll.FnXMLToDS(StrLclRet(1))
                    End If
                    IntNew = 0

                    ' IntSetl is where this settlement row's GL rows start: three options for the
                    ' first row fill rows 0 to 2, IntSetl becomes 3, and two options for the next
                    ' fill rows 3 and 4. IntNew restarts at 0 to index DsTest.
                    For IntCnt = IntSetl To (DsTest.Tables(0).Rows.Count + IntSetl - 1)
                        DrNewRw = dsGLHD.Tables(0).NewRow()
                        dsGLHD.Tables(0).Rows.Add(DrNewRw)
                        Dim IntCol As Integer
                        For IntCol = 0 To DsTest.Tables(0).Columns.Count - 1
                            ' Columns are created only while filling row 0, so dsGLHD's columns
                            ' come from the first row's option and settlement columns, and a
                            ' column first seen later raises an exception. Settlement values are
                            ' written after option values, so a shared column ends with the
                            ' settlement value. A DBNull cell raises an exception because values
                            ' pass through a String parameter.
                            Call FnAssignToDS(dsGLHD, DsTest.Tables(0).Columns(IntCol).ToString(), DsTest.Tables(0).Rows(IntNew).Item(IntCol), IntCnt, "Y")
                        Next IntCol

                        'For the below part i am getting the txn amount

                        For IntCol = 0 To DsSetlmnt.Tables(0).Columns.Count - 1
                            Call FnAssignToDS(dsGLHD, DsSetlmnt.Tables(0).Columns(IntCol).ToString(), DsSetlmnt.Tables(0).Rows(RwCnt).Item(IntCol), IntCnt, "Y")
                        Next IntCol
                        ' The settlement TxnAmount copied above is replaced by "0", so a GL row
                        ' with no matching option type stays zero and is later dropped by
                        ' FnAssignDetlDS and FnBuildFASRecs.
                        dsGLHD.Tables(0).Rows(IntCnt).Item("TxnAmount") = "0"

                        ' If several dsTXNAmt rows share the option type, the last one sets the
                        ' amount.
                        For IntAmt = 0 To dsTXNAmt.Tables(0).Rows.Count - 1
                            If dsTXNAmt.Tables(0).Rows(IntAmt).Item("OptnTypeID") = dsGLHD.Tables(0).Rows(IntCnt).Item("OptnTypeID") Then
                                dsGLHD.Tables(0).Rows(IntCnt).Item("TxnAmount") = dsTXNAmt.Tables(0).Rows(IntAmt).Item("OptnAmt")
                            End If
                        Next IntAmt
                        IntNew = IntNew + 1
                    Next IntCnt

                    'Below code is used to increment the rows so that it will show the code with other records
                    IntSetl = dsGLHD.Tables(0).Rows.Count
                    intSlno = intSlno + 1
                End If
            Next RwCnt
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Turns each dsGLHD row with a non-zero TxnAmount into a voucher row in DsFas, taking branch,
    ''' JVNo, product, account and currency from header row HdrID, and returns the whole of DsFas as
    ''' attribute XML, also kept in strVchEntry. DsFas must be fresh from FnInitDSForFAS, or rows
    ''' added by earlier calls are returned again.
    ''' </summary>
    Private Function FnBuildFASRecs(ByVal HdrID As Integer)
        Try
            Dim DrNewRw As DataRow
            Dim IntCnt As Integer

            For IntCnt = 0 To dsGLHD.Tables(0).Rows.Count - 1
                If (dsGLHD.Tables(0).Rows(IntCnt).Item("TxnAmount") <> 0) Then
                    DrNewRw = DsFas.Tables("TransactionDetails").NewRow()
                    DsFas.Tables("TransactionDetails").Rows.Add(DrNewRw)
                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                        .Item("OprtngBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                        .Item("VchType") = dsGLHD.Tables(0).Rows(IntCnt).Item("VchType")
                        .Item("VchNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")
                        .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(IntCnt).Item("GLHeadID")
                        .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                        If dsGLHD.Tables(0).Rows(IntCnt).IsNull("ValueDt") = False Then
                            .Item("ValDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntCnt).Item("ValueDt"), cul)
                        Else
                            .Item("ValDt") = dsGLHD.Tables(0).Rows(IntCnt).Item("ValueDt")
                        End If
                        If dsGLHD.Tables(0).Rows(IntCnt).IsNull("AvailDt") = False Then
                            .Item("AvalDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntCnt).Item("AvailDt"), cul)
                        Else
                            .Item("AvalDt") = dsGLHD.Tables(0).Rows(IntCnt).Item("AvailDt")
                        End If

                        ' GLHeadIDCD differs only in case from the GLHeadIdCD name used elsewhere;
                        ' DataRow lookup by column name falls back to case-insensitive matching,
                        ' so both reach the same column. A "D" row with TxnAmount 100 gives DrAmt
                        ' 100 and CrAmt 0.
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(IntCnt).Item("GLHeadIDCD")
                        If dsGLHD.Tables(0).Rows(IntCnt).Item("GLHeadIDCD") = "D" Then
                            .Item("DrAmt") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnAmount")
                        Else
                            .Item("DrAmt") = 0
                        End If

                        If dsGLHD.Tables(0).Rows(IntCnt).Item("GLHeadIDCD") = "C" Then
                            .Item("CrAmt") = dsGLHD.Tables(0).Rows(IntCnt).Item("TxnAmount")
                        Else
                            .Item("CrAmt") = 0
                        End If
                        .Item("CyID") = dsBsns.Tables(0).Rows(HdrID).Item("CyFK")
                        If dsGLHD.Tables(0).Rows(IntCnt).IsNull("Narration") = True Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(IntCnt).Item("Narration"))
                        End If
                        .Item("InitFrom") = "CUS"
                    End With
                End If
            Next
            strVchEntry = FnXMLInAttrFrmt(DsFas)

            Return strVchEntry
        Catch
            Throw
        End Try
    End Function


    'Function to initialize the FAS Transaction retains only one record of Header 
    Private Function FnInitDSForFAS(ByRef DsFas As DataSet)
        ' Replaces the ByRef dataset with a new one holding an empty TransactionDetails table;
        ' every column, amounts included, is text, so numbers are stored in string form.
        Try

            Dim DtTmp As New DataTable
            Dim Colmns As DataColumnCollection
            Dim ColmTmp As Type

            DsFas = New DataSet
            DsFas.Tables.Add("TransactionDetails")
            Colmns = DsFas.Tables(0).Columns
            With Colmns
                .Add("OprtngBrID", System.Type.GetType("System.String"))
                .Add("VchType", System.Type.GetType("System.String"))
                .Add("VchNo", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
                .Add("GLHeadID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("AcctBrID", System.Type.GetType("System.String"))
                .Add("ValDt", System.Type.GetType("System.String"))
                .Add("AvalDt", System.Type.GetType("System.String"))
                .Add("TxnType", System.Type.GetType("System.String"))
                .Add("DrAmt", System.Type.GetType("System.String"))
                .Add("CrAmt", System.Type.GetType("System.String"))
                .Add("CyID", System.Type.GetType("System.String"))
                .Add("Narration", System.Type.GetType("System.String"))
                .Add("InitFrom", System.Type.GetType("System.String"))
            End With

        Catch
            Throw
        End Try

    End Function



    ''' <summary>
    ''' Adds a row to HeaderLdgr and fills row 0 from dsBsns row HdrID plus the fields strTxnID and
    ''' IntInsGrp, then returns DsHdr as attribute XML. DsHdr must come fresh from FnInitHdrDS; a
    ''' second call without it overwrites row 0 and adds an empty second row. StrAppTag "N" marks
    ''' the header unapproved and sent to edit; any other value marks it approved with approver and
    ''' date from the input row.
    ''' </summary>
    Private Function FnAssignHdrDS(ByVal StrAppTag As String, Optional ByVal HdrID As Integer = 0)
        Try
            Dim DtTmp As New DataTable
            Dim DRNewRw As DataRow
            Dim StrNewXML As String

            DRNewRw = DsHdr.Tables("HeaderLdgr").NewRow()
            DsHdr.Tables("HeaderLdgr").Rows.Add(DRNewRw)
            With DsHdr.Tables(0).Rows(0)
                .Item("BrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                .Item("OprBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = dsBsns.Tables(0).Rows(HdrID).Item("FASTxnID")
                ' A null GrdRecStatus is stored as "", which the update path's "I" test then
                ' treats as not new.
                If dsBsns.Tables(0).Rows(HdrID).IsNull("GrdRecStatus") = False Then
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
                .Item("Ldgr") = "CUS"
                .Item("RVersion") = ""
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

            StrNewXML = FnXMLInAttrFrmt(DsHdr)

            Return StrNewXML
        Catch
            Throw
        End Try

    End Function


    'Function to initialize the Header dataset
    Private Function FnInitHdrDS(ByRef DsHdr As DataSet)
        ' Replaces the ByRef dataset with an empty header table; InsGrpID and the two MnLdgr
        ' columns are Int32, so a non-numeric value written there raises an exception, while every
        ' other column takes text.
        Try

            Dim DtTmp As New DataTable
            Dim Colmns As DataColumnCollection
            Dim ColmTmp As Type

            DsHdr = New DataSet
            DsHdr.Tables.Add("Table")
            ' The table is renamed so lookups by HeaderLdgr, here and after the XML is parsed
            ' back, find it, and the XML elements carry that name.
            DsHdr.Tables(0).TableName = "HeaderLdgr"
            Colmns = DsHdr.Tables(0).Columns
            With Colmns
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("NoOfShr", System.Type.GetType("System.String"))
                .Add("ShrAmt", System.Type.GetType("System.String"))
                .Add("CertNo", System.Type.GetType("System.String"))
                .Add("DistFrom", System.Type.GetType("System.String"))
                .Add("DistTo", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
                .Add("TxnID", System.Type.GetType("System.String"))
                .Add("FASTxnID", System.Type.GetType("System.String"))
                .Add("GrdRecStatus", System.Type.GetType("System.String"))
                .Add("InsGrpID", System.Type.GetType("System.Int32"))
                .Add("JVNo", System.Type.GetType("System.String"))
                .Add("OprType", System.Type.GetType("System.String"))
                .Add("OprID", System.Type.GetType("System.String"))
                .Add("TxnSrc", System.Type.GetType("System.String"))
                .Add("BusnsDt", System.Type.GetType("System.String"))
                .Add("CrtdDt", System.Type.GetType("System.String"))
                .Add("CrtdBy", System.Type.GetType("System.String"))
                .Add("CyFK", System.Type.GetType("System.String"))
                .Add("LstApprvdBy", System.Type.GetType("System.String"))
                .Add("LstApprvdDt", System.Type.GetType("System.String"))
                .Add("Approve", System.Type.GetType("System.String"))
                .Add("Reject", System.Type.GetType("System.String"))
                .Add("SendToEdit", System.Type.GetType("System.String"))
                .Add("MnLdgrInsGrpID", System.Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.Int32"))
                .Add("FrmIDH", System.Type.GetType("System.String"))
                .Add("Ldgr", System.Type.GetType("System.String"))
                .Add("RVersion", System.Type.GetType("System.String"))

            End With

        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Copies each dsGLHD row with a non-zero TxnAmount into DetailLdgr, sums those amounts into
    ''' dblTotal and returns dsResult as attribute XML. TxnIDSubSlNo follows the dsGLHD index, not
    ''' the count of copied rows: amounts 100, 0 and 50 at indexes 0, 1 and 2 give sub serials 1 and
    ''' 3 and a dblTotal of 150. If every amount is zero, DetailLdgr stays empty.
    ''' </summary>
    Private Function FnAssignDetlDS()
        Try
            Dim IntHead As Integer
            Dim StrNewXML As String
            Dim DRNewRow As DataRow
            Dim IntIns As Integer = 0
            dblTotal = 0


            For IntHead = 0 To dsGLHD.Tables(0).Rows.Count - 1
                If dsGLHD.Tables(0).Rows(IntHead).Item("TxnAmount") <> 0 Then
                    DRNewRow = dsResult.Tables("DetailLdgr").NewRow()
                    dsResult.Tables("DetailLdgr").Rows.Add(DRNewRow)
                    ' Table 0 is DetailLdgr, the only table, so its last row is the one just
                    ' added.
                    With dsResult.Tables(0).Rows(dsResult.Tables("DetailLdgr").Rows.Count - 1)
                        .Item("OptnType") = dsGLHD.Tables(0).Rows(IntHead).Item("OptnType")
                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(IntHead).Item("OptnTypeID")
                        .Item("OptnName") = dsGLHD.Tables(0).Rows(IntHead).Item("GLHeadName")
                        .Item("OptnID") = dsGLHD.Tables(0).Rows(IntHead).Item("GLHeadID")
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(IntHead).Item("GLHeadIdCD")

                        .Item("TxnIDSubSlNo") = IntHead + 1
                        .Item("SetlmntID") = dsGLHD.Tables(0).Rows(IntHead).Item("SetlmntID")
                        .Item("SetlmntOptnName") = dsGLHD.Tables(0).Rows(IntHead).Item("SetlmntOptnName")
                        .Item("Amount") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnAmount")
                        ' The amount is text added to a Double through late binding, so it must be
                        ' numeric text.
                        dblTotal = dblTotal + dsGLHD.Tables(0).Rows(IntHead).Item("TxnAmount")
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = dsGLHD.Tables(0).Rows(IntHead).Item("FASTxnID")
                        If dsGLHD.Tables(0).Rows(IntHead).IsNull("GrdRecStatus") = False Then
                            .Item("GrdRecStatus") = dsGLHD.Tables(0).Rows(IntHead).Item("GrdRecStatus")
                        Else
                            .Item("GrdRecStatus") = ""
                        End If
                        .Item("TokenNo") = dsGLHD.Tables(0).Rows(IntHead).Item("TokenNo")
                        .Item("ContraOprtnID") = dsGLHD.Tables(0).Rows(IntHead).Item("ContraOprtnID")
                        If dsGLHD.Tables(0).Rows(IntHead).IsNull("ValueDt") = False Then
                            .Item("ValueDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntHead).Item("ValueDt"), cul)
                        Else
                            .Item("ValueDt") = dsGLHD.Tables(0).Rows(IntHead).Item("ValueDt")
                        End If
                        If dsGLHD.Tables(0).Rows(IntHead).IsNull("AvailDt") = False Then
                            .Item("AvailDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntHead).Item("AvailDt"), cul)
                        Else
                            .Item("AvailDt") = dsGLHD.Tables(0).Rows(IntHead).Item("AvailDt")
                        End If
                        If dsGLHD.Tables(0).Rows(IntHead).IsNull("Narration") = True Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(IntHead).Item("Narration"))
                        End If
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnBrID")
                        ' TxnJVNo comes from the strJVNo field, which each posting path sets from
                        ' input.
                        .Item("TxnJVNo") = strJVNo
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnBrID")
                        .Item("TxnPrdID") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnPrdID")
                        .Item("TxnACNo") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnACNo")
                        .Item("TxnChqNo") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnChqNo")
                        If dsGLHD.Tables(0).Rows(IntHead).IsNull("TxnChqDt") = False Then
                            .Item("TxnChqDt") = Convert.ToString(dsGLHD.Tables(0).Rows(IntHead).Item("TxnChqDt"), cul)
                        Else
                            .Item("TxnChqDt") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnChqDt")
                        End If
                        .Item("TxnDraweeBnk") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnDraweeBrn")
                        .Item("TxnInFavourof") = dsGLHD.Tables(0).Rows(IntHead).Item("TxnInFavourof")
                        .Item("Realised") = dsGLHD.Tables(0).Rows(IntHead).Item("Realised")
                        .Item("RealisedDt") = dsGLHD.Tables(0).Rows(IntHead).Item("RealisedDt")
                        .Item("HdrUnqID") = dsGLHD.Tables(0).Rows(IntHead).Item("HdrUnqID")
                        .Item("InsGrpSlNo") = dsGLHD.Tables(0).Rows(IntHead).Item("InsGrpSlNo")
                        .Item("MnLdgrInsGrpID") = dsGLHD.Tables(0).Rows(IntHead).Item("MnLdgrInsGrpID")
                        .Item("MnLdgrInsGrpSlNo") = dsGLHD.Tables(0).Rows(IntHead).Item("MnLdgrInsGrpSlNo")
                        .Item("Ldgr") = "CUS"
                    End With

                    IntIns = IntIns + 1
                End If
            Next
            dsResult.DataSetName = "NewDataSet"
            dsResult.Tables(0).TableName = "DetailLdgr"
            StrNewXML = FnXMLInAttrFrmt(dsResult)
            Return StrNewXML
        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Replaces the ByRef dataset with an empty DetailLdgr table; TokenNo, InsGrpSlNo and the two
    ''' MnLdgr columns are Int32, so the values written there must be numeric, while Amount and
    ''' every other column take text.
    ''' </summary>
    Private Function FnInitDetlDS(ByRef dsResult As DataSet)
        Try
            Dim DtTmp As New DataTable
            Dim Colmns As DataColumnCollection
            Dim ColmTmp As Type

            dsResult = New DataSet
            dsResult.Tables.Add("DetailLdgr")
            Colmns = dsResult.Tables(0).Columns
            With Colmns
                .Add("OptnType", System.Type.GetType("System.String"))
                .Add("OptnTypeID", System.Type.GetType("System.String"))
                .Add("OptnName", System.Type.GetType("System.String"))
                .Add("OptnID", System.Type.GetType("System.String"))
                .Add("TxnType", System.Type.GetType("System.String"))
                .Add("TxnIDSubSlNo", System.Type.GetType("System.String"))
                .Add("SetlmntID", System.Type.GetType("System.String"))
                .Add("SetlmntOptnName", System.Type.GetType("System.String"))
                .Add("Amount", System.Type.GetType("System.String"))
                .Add("TxnID", System.Type.GetType("System.String"))
                .Add("FASTxnID", System.Type.GetType("System.String"))
                .Add("GrdRecStatus", System.Type.GetType("System.String"))
                .Add("TokenNo", System.Type.GetType("System.Int32"))
                .Add("ContraOprtnID", System.Type.GetType("System.String"))
                .Add("TxnBrID", System.Type.GetType("System.String"))
                .Add("TxnPrdID", System.Type.GetType("System.String"))
                .Add("TxnACNo", System.Type.GetType("System.String"))
                .Add("TxnJVNo", System.Type.GetType("System.String"))
                .Add("TxnChqNo", System.Type.GetType("System.String"))
                .Add("TxnChqDt", System.Type.GetType("System.String"))
                .Add("TxnDraweeBnk", System.Type.GetType("System.String"))
                .Add("TxnDraweeBrn", System.Type.GetType("System.String"))
                .Add("TxnInFavourof", System.Type.GetType("System.String"))
                .Add("ValueDt", System.Type.GetType("System.String"))
                .Add("AvailDt", System.Type.GetType("System.String"))
                .Add("Narration", System.Type.GetType("System.String"))
                .Add("Realised", System.Type.GetType("System.String"))
                .Add("RealisedDt", System.Type.GetType("System.String"))
                .Add("HdrUnqID", System.Type.GetType("System.String"))
                .Add("InsGrpSlNo", System.Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpID", System.Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.Int32"))
                .Add("Ldgr", System.Type.GetType("System.String"))
                .Add("ShrSusTxnID", System.Type.GetType("System.String"))
                .Add("SusTxnAmt", System.Type.GetType("System.String"))
                .Add("BusnsDate", System.Type.GetType("System.String"))

            End With

        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Writes ItmVal's text into column ItmName of table 0, in row RowID when IsThisRw is "Y" and
    ''' in every row otherwise. A missing column is added as text only when RowID is 0; with any
    ''' other RowID it must already exist. In the every-row mode RowID only decides whether the
    ''' column may be created. A DBNull argument raises an exception when converted to the String
    ''' parameter.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, ByVal RowID As Integer, Optional ByVal IsThisRw As String = "Y")
        Try
            Dim IntRow As Integer
            If RowID = 0 Then
                If DSet.Tables(0).Columns.Contains(ItmName) = False Then
                    DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
                End If
            End If
            If IsThisRw = "Y" Then
                DSet.Tables(0).Rows(RowID).Item(ItmName) = ItmVal.ToString()
            Else
                For IntRow = 0 To DSet.Tables(0).Rows.Count - 1
                    DSet.Tables(0).Rows(IntRow).Item(ItmName) = ItmVal.ToString()
                Next

            End If
        Catch
            Throw
        End Try
    End Function

    'Sets auto number given the purpose.
    Private Function FnSetAutoNum(ByVal strPurpose As String, ByVal strBrID As String)
        ' Reads the current value for the purpose and branch through GetNextValue, then calls
        ' SetNextValue with it; when the reply's Changed is not "0", the reply's Value is
        ' returned, otherwise the value first read is. A read of 41 answered with Changed "1" and
        ' Value 42 returns 42. With no row from GetNextValue the function returns Nothing.
        Try
            Dim dsTmp, dsChng As DataSet
            Dim strMaxValue As String

            dsTmp = New DataSet
            dsChng = New DataSet

            With objseq
                ' First obtain the present sequence no for the given purpose.
                dsTmp = objTdll.FnXMLToDS(.GetNextValue(strUniqueID, strPurpose, strBrID))

                If dsTmp.Tables.Count > 0 Then
                    If dsTmp.Tables(0).Rows.Count > 0 Then
                        strMaxValue = dsTmp.Tables(0).Rows(0)("Value")

                        ' Update next value if not updated by another user.
                        dsChng = objTdll.FnXMLToDS(.SetNextValue(strUniqueID, strMaxValue, strPurpose, strBrID, ""))
                        If dsChng.Tables(0).Rows(0)("Changed") <> "0" Then
                            strMaxValue = dsChng.Tables(0).Rows(0)("Value")
                        End If
                        Return strMaxValue
                    End If
                End If
            End With
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets every column of every table to attribute mapping and returns the dataset's XML, so each
    ''' row becomes one element whose values are attributes, such as a HeaderLdgr element with a
    ''' BrID attribute. The mapping change stays on the passed dataset. Tables(0).DataSet is Dset
    ''' itself, so the dataset needs at least one table.
    ''' </summary>
    Private Function FnXMLInAttrFrmt(ByVal Dset As DataSet) As String
        Try
            Dim colmnVal As New DataColumn
            Dim IntRow As Integer
            For IntRow = 0 To Dset.Tables.Count - 1
                For Each colmnVal In Dset.Tables(IntRow).Columns
                    colmnVal.ColumnMapping = MappingType.Attribute
                Next
            Next
            Return (Dset.Tables(0).DataSet.GetXml)
        Catch
            Throw
        End Try
    End Function

#End Region


End Class
