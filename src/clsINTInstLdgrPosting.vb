' Turns one batch of business rows and settlement rows, each arriving as XML, into "INT" ledger
' header and detail XML, then posts the batch through objBnkSys.FnCallFrmILP in "NC" (insert),
' "MC" (modify) or "A" (approve) mode. When Apprv is "Y", and always in the approve path, it also
' builds voucher rows in DsFas, raises demand charges and calls Fn_SAM_sGetIntCalcPurpose for each
' row. Each of the three posting entry points first deserialises the XML into the fields dsBsns
' and DsSetlmnt. Then, for each row, it resets DsHdr and dsResult, fills dsGLHD through
' FnBuildDetlXML, and turns them into XML with FnAssignHdrDS and FnAssignDetlDS. Those helpers
' read and write class fields (dsGLHD, DsFas, strTxnID, strJVNo, IntInsGrp, StrLclRet,
' StrOppApprXML, dblTotal) rather than parameters, so they must run in that order, and overlapping
' calls on one instance would share that state. FnRtnHdrXmlString, FnGenInsLdgrDet and
' FnGenFASInsLdgrDet build comparable XML mostly from their own parameters.
Imports System.Data
Imports System.Data.SqlClient
Imports System
Imports System.Xml
Imports System.Xml.XPath
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.TTData
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports WELNONO.BRValidation
Imports System.Globalization
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONO.BRFAS
Imports WELNONO.FAS
Imports WELNONO.DALAppropriation

Partial Public Class clsINTInstLdgrPosting
    'Variables declaration
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objVchEntry As New WELNONO.FAS.clsDAL_VoucherEntry

    'Variables for DAL
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    ''' <summary>
    ''' Data-access helpers are created once per instance and reused by every method call on that
    ''' instance.
    ''' </summary>
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objApprval As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objEncodr As New WELNONOFRW.FRW.TTDeveloper.Encoder
    Dim objBRVld As New BRValidation.ClsBRValidation
    Dim ObjApprptn As New DALAppropriation.clsDALAppropriation
    ''' <summary>
    ''' ObjCtoLdgr supplies the transfer menu ID that decides whether demand charges are raised, and
    ''' it prepares the charge dataset.
    ''' </summary>
    Dim ObjCtoLdgr As New clsCommonToLdgr
    ''' <summary>
    ''' objDmdChrg posts the demand charge; a reply of "0" in element 0 ends the posting loop early.
    ''' </summary>
    Dim objDmdChrg As New clsDmdChrgCalc

    ''' <summary>
    ''' objBnkSys handles the transaction ID sequence, the charge lookup, the GL-head options for
    ''' CSH/BRS rows, the calculation-purpose call and the final FnCallFrmILP posting.
    ''' </summary>
    Dim objBnkSys As New DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Every value, available and cheque date is turned into text through this culture, so the date
    ''' layout in all generated XML follows hi-IN formatting.
    ''' </summary>
    Private cul As New System.Globalization.CultureInfo("hi-IN", True)
    Dim colParam As Collection
    Dim colParamName As Collection

    'Variables for Business rules
    Dim dsBsns, dsGLHD, dsResult, dsobj, DsHdr, DsDet, dsTXNAmt, DsFas, DsSetlmnt As DataSet
    ''' <summary>
    ''' Datasets are fields, so each posting call replaces them at its start and the private helpers
    ''' read them without parameters.
    ''' </summary>
    Dim DsHdrUnqId As DataSet
    Dim DsApproval As DataSet
    Dim DsSetl As DataSet
    Dim DsTest As DataSet
    Dim DsLdgr As DataSet
    ''' <summary>
    ''' DsChrgXMlDS is handed to ObjCtoLdgr.FnInitDmdChrgXML before each charge. Its ITEMDET table
    ''' then receives exactly one row, which is serialised and cleared.
    ''' </summary>
    Dim DsChrgXMlDS, DSChrgID As DataSet
    Dim drFlds As DataRow
    ''' <summary>
    ''' Raised by one for each matching settlement row in FnBuildDetlXML; it starts at 1 and is not
    ''' reset by the entry points.
    ''' </summary>
    Dim intSlno As Integer = 1
    Dim intRet As Integer = -1
    ''' <summary>
    ''' Sum of the non-zero detail amounts of the current row, recomputed from 0 in FnAssignDetlDS
    ''' and passed to Fn_SAM_sGetIntCalcPurpose.
    ''' </summary>
    Dim dblTotal As Double
    Dim strActMnuId As String
    ''' <summary>
    ''' StrRet(2) declares indexes 0 to 2; only element 0 is written, from a successful
    ''' demand-charge reply.
    ''' </summary>
    Dim StrChrg, StrChrgXML, StrRet(2) As String
    Dim intiFAS, intResult, p_Result As Integer
    ''' <summary>
    ''' IntIGrpSlNo is the serial within the instrument group sent with each calculation-purpose
    ''' call and returned as element 3 of the result.
    ''' </summary>
    Dim intBsns, intGLHD, intcnt, IntIGrpSlNo As Integer
    Dim strHdrFldsList() As String
    ''' <summary>
    ''' StrLclRet is shared: FnBuildDetlXML stores its GL-head lookup reply here, and the posting
    ''' methods later store charge, calculation and posting replies. StrLclRetIns has indexes 0 to
    ''' 3, and as a field it keeps values from an earlier call wherever the current call does not
    ''' overwrite them.
    ''' </summary>
    Dim StrLclRet(2), StrLclRetIns(3) As String
    Dim StrOprType() As String
    ''' <summary>
    ''' IntInsGrp holds the group number as a String; it goes into Int32 columns, where ADO.NET
    ''' converts it on assignment.
    ''' </summary>
    Dim strOprID, strVchEntry, strUsrID, StrLogDt, StrAppTag, strBusnDt, strOprBrID, IntInsGrp, strJVNo, strFASTxnID As String
    Dim StrSetlmntID, strTxnID, strUniqueID As String
    ''' <summary>
    ''' Backing store for ScrXmlCaption, copied onto objBnkSys just before each FnCallFrmILP call.
    ''' </summary>
    Dim ScrCaptnSchema As String
    ''' <summary>
    ''' Collects the appropriation XML of all settlement rows of the batch; reset to "" by each
    ''' entry point and merged in FnBuildDetlXML.
    ''' </summary>
    Dim StrOppApprXML As String

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Caption schema the caller sets before posting; it is only forwarded to
    ''' objBnkSys.ScrXmlCaption.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property
#Region "INSERT"
    ''' <summary>
    ''' Inserts the batch. It returns a four-slot array: element 0 is "0" when a charge, calculation
    ''' or posting reply was "0", otherwise "-1"; element 1 holds the returned transaction ID;
    ''' element 2 holds the collected voucher XML when Apprv is "Y"; and element 3 holds the next
    ''' group serial, set only on the "Y" path.
    ''' </summary>
    Public Function FnInsertInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        ' The Catch below only rethrows, so any failure reaches the caller with its original
        ' exception, and nothing done by earlier calls is undone here.
        Try
            'Main
            Dim StrTxnRet(2) As String
            ' Fields are replaced, not cleared, so no rows from a previous call on this instance
            ' can leak into this batch.
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            ' dsLocal and DsDetlXML are overwritten for each row by parsing that row's header and
            ' detail XML.
            Dim dsLocal As New DataSet
            Dim DsDetlXML As New DataSet
            Dim dtLocal As New DataTable
            dtLocal = New DataTable("Table")
            Dim drLocal As DataRow
            ' Seeds element 0 so that the check after the loop posts the batch when nothing in the
            ' loop wrote StrLclRet.
            StrLclRet(0) = "-1"
            Dim strFASxml As String
            Dim intcnt As Integer
            Dim strLdgrType, strRetTxnID, strHdr, strOprtnType, strDtlXML As String

            ' DsLdgr gets one string column; each source row adds one row holding its combined
            ' header and detail XML, passed to FnCallFrmILP along with the same text concatenated
            ' in strLdgrXML.
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))

            'Deserialise the Setlmnt xml into DS
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")

            'Deserialise the Bsns xml into DS
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")

            ' Branch, business date, operation, user and log date are taken from row 0 alone and
            ' used for the whole batch; an empty business table throws here.
            strOprBrID = dsBsns.Tables(0).Rows(0)("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0)("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0)("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0)("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0)("CrtdDt")

            ' Language of row 0, passed on to the calculation-purpose and posting calls.
            Dim StrLang As String = dsBsns.Tables(0).Rows(0)("Lang")

            ' strUniqueID is the field FnBuildDetlXML and FnSetAutoNum pass as the unique ID, so
            ' it must be set before either runs.
            strUniqueID = StrUnqID
            StrOppApprXML = ""

            ' intcnt is still 0 here because the loop has not started, so the JV number of row 0
            ' applies to every detail row through FnAssignDetlDS.
            strJVNo = dsBsns.Tables(0).Rows(intcnt)("JVNo")

            ' An InsGrpID of 0 draws a fresh group number from the "IGRP" sequence of the
            ' operating branch; any other value is reused. Either way one group covers all rows.
            If dsBsns.Tables(0).Rows(intcnt)("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(intcnt)("InsGrpID")
            End If

            Dim strLdgrXML As String = ""
            Dim dtGLHD As DataTable

            ' One pass per business row. Each pass builds that row's header and detail, and on the
            ' "Y" path may end the whole batch early.
            For intcnt = 0 To dsBsns.Tables(0).Rows.Count - 1

                'Operation type
                strOprID = dsBsns.Tables(0).Rows(intcnt)("OprID")
                ' The operation type is recomputed from each row's own OprID, while strOprID is
                ' also refreshed so FnBuildDetlXML looks up GL heads for this row's operation.
                strOprtnType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(intcnt)("OprID"))


                'Initializing header ds
                FnInitHdrDS(DsHdr)

                'Initializing detail ds
                FnInitDetlDS(dsResult)

                ' Stores the type in dsBsns so FnAssignHdrDS can copy it; at row 0 this also adds
                ' the OprType column, which later rows need.
                FnAssignToDS(dsBsns, "OprType", strOprtnType, intcnt)

                ' dsGLHD starts each row with one empty table; FnBuildDetlXML creates its columns
                ' while filling row 0, so later rows can only set columns that row 0 created.
                dsGLHD = New DataSet
                dtGLHD = New DataTable
                dsGLHD.Tables.Add(dtGLHD)

                ' strTxnID is set only when both calls return "-1". Otherwise it stays empty
                ' for this row. It must be set before FnAssignHdrDS
                ' and FnAssignDetlDS, which both read the field.
                strTxnID = String.Empty
                ' On a "-1" reply, element 2 of the get call is handed to FuncSetTxnID, and
                ' element 1 of the set reply becomes the transaction ID.
                StrTxnRet = objBnkSys.FuncGetTxnID(StrUnqID, "INTTXN", strOprBrID, strBusnDt)
                If StrTxnRet(0) = "-1" Then

                    'Next value
                    StrTxnRet = objBnkSys.FuncSetTxnID(StrUnqID, "INTTXN", strOprBrID, StrTxnRet(2), strBusnDt)
                    If StrTxnRet(0) = "-1" Then

                        strTxnID = StrTxnRet(1)

                    End If
                End If

                'Assign data to header ds
                strHdr = FnAssignHdrDS(Apprv, intcnt)

                'Build Detl Xml
                FnBuildDetlXML(intcnt, strOprtnType)


                'Assign data to Detl ds
                strDtlXML = FnAssignDetlDS()
                ' Voucher rows are built only on the "Y" path, from the dsGLHD rows FnBuildDetlXML
                ' just filled.
                If Apprv = "Y" Then
                    ' Resets DsFas so each row's voucher XML holds only that row's entries.
                    FnInitDSForFAS(DsFas)
                    ' The part returned for the NewDataSet tag is appended, so strFASxml grows
                    ' into one string holding every row's voucher rows.
                    strFASxml &= clsXMLMessage.GetTagValue(FnBuildFASRecs(intcnt), "NewDataSet")

                End If

                ' Header and detail XML are parsed back, and the detail table is added beside the
                ' header so one attribute-format block carries both HeaderLdgr and DetailLdgr.
                dsLocal = objTdll.FnXMLToDS(strHdr, "")
                DsDetlXML = objTdll.FnXMLToDS(strDtlXML, "")
                ' Copy is needed because a DataTable can belong to only one DataSet; adding
                ' DsDetlXML's own table would throw.
                dtLocal = DsDetlXML.Tables(0).Copy()
                dsLocal.Tables.Add(dtLocal)
                strLdgrType = FnXMLInAttrFrmt(dsLocal)

                ' DsLdgr row N and the Nth block in strLdgrXML describe the same source row.
                drLocal = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(drLocal)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = strLdgrType
                strLdgrXML = strLdgrXML & strLdgrType

                ' Charges and the calculation-purpose call run only when Apprv is "Y"; on the "N"
                ' path the loop just builds XML.
                If Apprv = "Y" Then


                    ' Uses the first detail row's ContraOprtnID and SetlmntID; an empty menu ID
                    ' means no demand charge for this row.
                    strActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, DsDetlXML.Tables("DetailLdgr").Rows(0)("ContraOprtnID"), DsDetlXML.Tables("DetailLdgr").Rows(0)("SetlmntID"))

                    If strActMnuId <> "" Then

                        ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)

                        ' Charges are looked up for the account in the parsed header and for the
                        ' same settlement as the menu lookup.
                        StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strActMnuId, strOprID, DsDetlXML.Tables("DetailLdgr").Rows(0)("SetlmntID"), dsLocal.Tables("HeaderLdgr").Rows(0)("BrID"), dsLocal.Tables("HeaderLdgr").Rows(0)("PrdID"), dsLocal.Tables("HeaderLdgr").Rows(0)("AcctID"), strBusnDt)
                        DSChrgID = objTdll.FnXMLToDS(StrChrg, "")
                        ' Only the first charge row returned is used, and only when the reply
                        ' parses into at least one table with one row.
                        If DSChrgID.Tables.Count > 0 Then
                            If DSChrgID.Tables(0).Rows.Count > 0 Then

                                ' One ITEMDET row carries the account, currency, charge amount and
                                ' charge ID into the XML passed to the charge insert.
                                drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow()
                                DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("BrID") = dsLocal.Tables("HeaderLdgr").Rows(0)("BrID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdID") = dsLocal.Tables("HeaderLdgr").Rows(0)("PrdID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("AcctID") = dsLocal.Tables("HeaderLdgr").Rows(0)("AcctID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("CyID") = dsLocal.Tables("HeaderLdgr").Rows(0)("CyFK")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("TxnAmount") = DSChrgID.Tables(0).Rows(0)("Amt")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdChrgID") = DSChrgID.Tables(0).Rows(0)("PrdChrgID")

                                StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                                ' Rows are cleared after StrChrgXML is taken, so a later row's
                                ' charge starts from an empty table.
                                DsChrgXMlDS.Tables(0).Rows.Clear()

                                ' The four zero arguments and the empty last argument are passed
                                ' as fixed values on every charge insert.
                                StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, dsLocal.Tables("HeaderLdgr").Rows(0)("BrID"), dsLocal.Tables("HeaderLdgr").Rows(0)("PrdID"), dsLocal.Tables("HeaderLdgr").Rows(0)("AcctID"), StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0, DSChrgID.Tables(0).Rows(0)("PrdChrgID"), "")

                                ' A "0" reply ends the loop at once. Later rows are neither
                                ' processed nor posted, because StrLclRet(0) stays "0" and the
                                ' FnCallFrmILP call is skipped. Example: with three rows and a "0"
                                ' reply on row 1, row 2 is never built, and the result carries "0"
                                ' and the returned ID.
                                If StrLclRet(0) = "0" Then

                                    StrRet(0) = StrLclRet(0)
                                    strRetTxnID = StrLclRet(1)

                                    Exit For

                                End If
                            End If
                        End If
                    End If

                    ' This is taken from row 0 on the first pass only. The increment in the Else
                    ' branch gives each later row the next number, and the value after the final
                    ' row is returned in element 3. Example: LstIGrpSlNo 4 with two rows passes
                    ' 5 and 6, and non-"0" replies leave 7.
                    If intcnt = 0 Then
                        IntIGrpSlNo = dsBsns.Tables(0).Rows(0).Item("LstIGrpSlNo") + 1
                    End If

                    ' Sends this row's dblTotal, the group number and the current serial, along
                    ' with the first detail row's value date; its reply replaces any non-"0"
                    ' charge reply.
                    StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, strOprtnType, dsLocal.Tables(0).Rows(0).Item("BrID"), dsLocal.Tables(0).Rows(0).Item("PrdID"), dsLocal.Tables(0).Rows(0).Item("AcctID"), strBusnDt, DsDetlXML.Tables("DetailLdgr").Rows(0).Item("ValueDt"), strUsrID, dblTotal, StrLang, IntInsGrp, IntIGrpSlNo)

                    ' "0" ends the batch as with the charge reply, and its element 1 becomes the
                    ' returned transaction ID; any other reply moves the serial to the next
                    ' number.
                    If StrLclRet(0) = "0" Then

                        strRetTxnID = StrLclRet(1)

                        Exit For

                    Else

                        IntIGrpSlNo = IntIGrpSlNo + 1

                    End If
                End If

            Next intcnt

            ' The strAppropXml argument is ByVal and is replaced here, so the XML merged by
            ' FnBuildDetlXML is what reaches FnCallFrmILP, not the caller's value.
            strAppropXml = StrOppApprXML

            ' Posts unless the loop ended on a "0" reply. For Apprv "N" the tested value is
            ' whatever FnBuildDetlXML's last GL-head lookup left in StrLclRet, or the "-1" seed
            ' when no settlement row matched.
            If StrLclRet(0) <> "0" Then

                objBnkSys.ScrXmlCaption = ScrCaptnSchema

                ' The whole batch goes in one call, as concatenated XML plus the per-row DsLdgr
                ' rows, in "NC" mode.
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "INT", strLdgrXML, DsLdgr, Apprv, "NC", strOprID, strAppropXml, StrLang, AllowOverride)
                ' Element 1 of the posting reply becomes the returned transaction ID.
                strRetTxnID = StrLclRet(1)
            End If


            ' StrLclRet(0) is compared with the number 0, so VB converts the string: "-1" gives -1
            ' and picks one of the first two branches, while "0" picks the last. If Apprv is
            ' neither "Y" nor "N" and the reply is not zero, no branch runs and StrLclRetIns keeps
            ' the previous call's values.
            If Apprv = "N" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strRetTxnID
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strRetTxnID
                StrLclRetIns(2) = strFASxml
                ' The serial after the last processed row, as traced above; it is written only on
                ' this path.
                StrLclRetIns(3) = IntIGrpSlNo

            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strRetTxnID
                StrLclRetIns(2) = ""
            End If


            ' The field array itself is returned, so a later call on this instance rewrites the
            ' same array the caller holds.
            Return StrLclRetIns

        Catch
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Modifies the batch. It follows the insert flow without charges or calculation-purpose calls,
    ''' always posts through FnCallFrmILP in "MC" mode, and allocates new transaction IDs only for
    ''' rows whose header status is "I". The result has the same layout as insert, except element 3
    ''' is never written.
    ''' </summary>
    Public Function FnUpdateInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            'Main
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            Dim dtGLHD As DataTable
            Dim StrTxnRet(2) As String
            Dim dsLocal As New DataSet
            Dim DsDetlXML As New DataSet
            Dim dtLocal As New DataTable
            dtLocal = New DataTable("Table")
            Dim drLocal As DataRow
            Dim strFASxml As String
            Dim intcnt As Integer
            Dim strLdgrXML, strLdgrType, strRetTxnID, strHdr, strOprtnType, strDtlXML As String

            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))

            'Deserialise the Setlmnt xml into DS
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")

            'Deserialise the Bsns xml into DS
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")

            strOprBrID = dsBsns.Tables(0).Rows(0)("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0)("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0)("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0)("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0)("CrtdDt")

            Dim StrLang As String = dsBsns.Tables(0).Rows(0)("Lang")

            strUniqueID = StrUnqID
            StrOppApprXML = ""

            ' intcnt has not been assigned yet, so this reads row 0, exactly as insert does.
            If dsBsns.Tables(0).Rows(intcnt)("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(intcnt)("InsGrpID")
            End If


            For intcnt = 0 To dsBsns.Tables(0).Rows.Count - 1

                'Operation type
                strOprID = dsBsns.Tables(0).Rows(intcnt)("OprID")
                ' Each row's own OprID drives its operation type and, through strOprID, the
                ' GL-head lookup in FnBuildDetlXML.
                strOprtnType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(intcnt)("OprID"))

                'Assign optype to the ds
                FnAssignToDS(dsBsns, "OprType", strOprtnType, intcnt)

                dsGLHD = New DataSet
                dtGLHD = New DataTable
                dsGLHD.Tables.Add(dtGLHD)

                ' The ID stays empty while FnAssignHdrDS and FnAssignDetlDS run, so the header and
                ' detail get TxnID "" until the "I" branch below overwrites it.
                strTxnID = String.Empty
                ' Unlike insert, the FAS transaction ID and JV number come from each row, so every
                ' row's detail carries its own TxnJVNo.
                strFASTxnID = dsBsns.Tables(0).Rows(intcnt)("FASTxnID")
                strJVNo = dsBsns.Tables(0).Rows(intcnt)("JVNo")

                'Initializing header ds
                FnInitHdrDS(DsHdr)

                'Initializing detail ds
                FnInitDetlDS(dsResult)

                'Assign data to header ds
                strHdr = FnAssignHdrDS(Apprv, intcnt)

                'Build Detl Xml
                FnBuildDetlXML(intcnt, strOprtnType)

                'Assign data to Detl ds
                strDtlXML = FnAssignDetlDS()


                ' Voucher rows are added only when Apprv is "Y" and are returned in element 2;
                ' they are not passed to FnCallFrmILP.
                If Apprv = "Y" Then
                    FnInitDSForFAS(DsFas)
                    strFASxml &= clsXMLMessage.GetTagValue(FnBuildFASRecs(intcnt), "NewDataSet")
                End If

                dsLocal = objTdll.FnXMLToDS(strHdr, "")
                DsDetlXML = objTdll.FnXMLToDS(strDtlXML, "")

                ' GrdRecStatus was copied from the business row by FnAssignHdrDS, which uses ""
                ' for null, so the null test here applies only to the parsed XML.
                If Not IsDBNull(dsLocal.Tables(0).Rows(0).Item("GrdRecStatus")) Then
                    ' Only rows marked "I" get a new ID from the "INTTXN" sequence; other rows
                    ' keep the empty TxnID.
                    If dsLocal.Tables(0).Rows(0).Item("GrdRecStatus") = "I" Then
                        StrTxnRet = objBnkSys.FuncGetTxnID(StrUnqID, "INTTXN", strOprBrID, strBusnDt)
                        If StrTxnRet(0) = "-1" Then
                            'Next value
                            StrTxnRet = objBnkSys.FuncSetTxnID(StrUnqID, "INTTXN", strOprBrID, StrTxnRet(2), strBusnDt)
                            If StrTxnRet(0) = "-1" Then
                                strTxnID = StrTxnRet(1)
                            End If
                        End If

                        ' Passing RowID 1 skips the column-adding branch of FnAssignToDS, and "N"
                        ' writes the ID into every row of table 0: the one header row here and
                        ' every detail row on the next line.
                        FnAssignToDS(dsLocal, "TxnID", strTxnID, 1, "N")
                        FnAssignToDS(DsDetlXML, "TxnID", strTxnID, 1, "N")
                    End If
                End If

                ' Same copy-and-join as insert: one attribute-format block per row in both DsLdgr
                ' and strLdgrXML.
                dtLocal = DsDetlXML.Tables(0).Copy()
                dsLocal.Tables.Add(dtLocal)
                strLdgrType = FnXMLInAttrFrmt(dsLocal)
                drLocal = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(drLocal)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = strLdgrType
                strLdgrXML = strLdgrXML & strLdgrType

            Next intcnt


            ' Replaces the ByVal argument with the merged appropriation XML before posting.
            strAppropXml = StrOppApprXML

            objBnkSys.ScrXmlCaption = ScrCaptnSchema

            ' Posting always happens on this path, in "MC" mode.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "INT", strLdgrXML, DsLdgr, Apprv, "MC", strOprID, strAppropXml, StrLang, AllowOverride)
            strRetTxnID = StrLclRet(1)

            ' Same numeric test on element 0 as insert; element 3 is left as a previous call on
            ' this instance set it.
            If Apprv = "N" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strRetTxnID
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strRetTxnID
                StrLclRetIns(2) = strFASxml
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strRetTxnID
                StrLclRetIns(2) = ""
            End If

            Return StrLclRetIns

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Approves the batch. Group, JV and FAS IDs come from row 0, voucher rows are built for every
    ''' row, and demand charges and calculation-purpose calls run for every row whatever Apprv is.
    ''' Unless one of them replies "0", the batch is posted in "A" mode.
    ''' </summary>
    Public Function FnApproveInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            'Main
            Dim dsLocal As New DataSet
            Dim DsDetlXML As New DataSet
            Dim dtLocal As New DataTable
            Dim drLocal As DataRow
            Dim strFASxml As String

            Dim intcnt As Integer
            Dim strLdgrXML, strLdgrType, strRetTxnID, strHdr, strOprtnType, strDtlXML As String

            ' Fields are replaced here as in insert, so no rows carry over from an earlier call.
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            Dim dtGLHD As DataTable
            Dim StrTxnRet(2) As String

            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", Type.GetType("System.String"))

            'Deserialise the Setlmnt xml into DS
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")

            'Deserialise the Bsns xml into DS
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")

            ' Header-level values for the whole batch come from row 0 only; an empty business
            ' table throws here.
            strOprBrID = dsBsns.Tables(0).Rows(0)("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0)("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0)("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0)("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0)("CrtdDt")
            ' The group ID is taken as given; unlike insert and modify, a 0 is not replaced from
            ' the sequence.
            IntInsGrp = dsBsns.Tables(0).Rows(0)("InsGrpID")
            strJVNo = dsBsns.Tables(0).Rows(0)("JVNo")
            strFASTxnID = dsBsns.Tables(0).Rows(0)("FASTxnID")

            Dim StrLang As String = dsBsns.Tables(0).Rows(0)("Lang")

            strUniqueID = StrUnqID
            StrOppApprXML = ""

            ' One pass per business row; any "0" reply below ends the batch early.
            For intcnt = 0 To dsBsns.Tables(0).Rows.Count - 1

                'Operation type
                strOprID = dsBsns.Tables(0).Rows(intcnt)("OprID")
                strOprtnType = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(intcnt)("OprID"))


                'Initializing header ds
                FnInitHdrDS(DsHdr)

                'Initializing detail ds
                FnInitDetlDS(dsResult)
                ' A single space is used as the transaction ID, so every header and detail row of
                ' this path carries " " as TxnID.
                strTxnID = " "

                dsGLHD = New DataSet
                dtGLHD = New DataTable
                dsGLHD.Tables.Add(dtGLHD)

                ' Added after the reset of DsHdr but before FnAssignHdrDS reads OprType from
                ' dsBsns.
                FnAssignToDS(dsBsns, "OprType", strOprtnType, intcnt)

                'Assign data to header ds
                strHdr = FnAssignHdrDS(Apprv, intcnt)

                'Build Detl Xml
                FnBuildDetlXML(intcnt, strOprtnType)

                'Assign data to Detl ds
                strDtlXML = FnAssignDetlDS()

                'Build FAS
                FnInitDSForFAS(DsFas)
                ' Voucher rows are collected for every row here, but they are returned only when
                ' Apprv is "Y".
                strFASxml &= clsXMLMessage.GetTagValue(FnBuildFASRecs(intcnt), "NewDataSet")

                ' Builds the combined block the same way as insert, before the charge lookup reads
                ' HeaderLdgr and DetailLdgr from it.
                dsLocal = objTdll.FnXMLToDS(strHdr, "")
                DsDetlXML = objTdll.FnXMLToDS(strDtlXML, "")
                dtLocal = DsDetlXML.Tables(0).Copy()
                dsLocal.Tables.Add(dtLocal)
                strLdgrType = FnXMLInAttrFrmt(dsLocal)
                drLocal = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(drLocal)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = strLdgrType
                strLdgrXML = strLdgrXML & strLdgrType

                'Finding tfrmnuid and passing it to Demand charges
                strActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, DsDetlXML.Tables("DetailLdgr").Rows(0)("ContraOprtnID"), DsDetlXML.Tables("DetailLdgr").Rows(0)("SetlmntID"))

                ' An empty menu ID skips charges for this row, and processing goes straight to the
                ' calculation-purpose call.
                If strActMnuId <> "" Then

                    ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)

                    ' Charges are looked up for the header account and the first detail row's
                    ' settlement.
                    StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strActMnuId, strOprID, DsDetlXML.Tables("DetailLdgr").Rows(0)("SetlmntID"), dsLocal.Tables("HeaderLdgr").Rows(0)("BrID"), dsLocal.Tables("HeaderLdgr").Rows(0)("PrdID"), dsLocal.Tables("HeaderLdgr").Rows(0)("AcctID"), strBusnDt)

                    DSChrgID = objTdll.FnXMLToDS(StrChrg, "")


                    If DSChrgID.Tables.Count > 0 Then

                        If DSChrgID.Tables(0).Rows.Count > 0 Then


                            drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow()
                            DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("BrID") = dsLocal.Tables("HeaderLdgr").Rows(0)("BrID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdID") = dsLocal.Tables("HeaderLdgr").Rows(0)("PrdID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("AcctID") = dsLocal.Tables("HeaderLdgr").Rows(0)("AcctID")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("CyID") = dsLocal.Tables("HeaderLdgr").Rows(0)("CyFK")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("TxnAmount") = DSChrgID.Tables(0).Rows(0)("Amt")
                            DsChrgXMlDS.Tables("ITEMDET").Rows(0)("PrdChrgID") = DSChrgID.Tables(0).Rows(0)("PrdChrgID")

                            StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                            DsChrgXMlDS.Tables(0).Rows.Clear()


                            ' Same charge insert as the insert path, with the same fixed zero and
                            ' empty arguments.
                            StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, dsLocal.Tables("HeaderLdgr").Rows(0)("BrID"), dsLocal.Tables("HeaderLdgr").Rows(0)("PrdID"), dsLocal.Tables("HeaderLdgr").Rows(0)("AcctID"), StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0, DSChrgID.Tables(0).Rows(0)("PrdChrgID"), "")

                            ' "0" ends the loop, and FnCallFrmILP below is skipped because
                            ' StrLclRet(0) stays "0".
                            If StrLclRet(0) = "0" Then

                                StrRet(0) = StrLclRet(0)
                                strRetTxnID = StrLclRet(1)

                                Exit For

                            End If


                        End If

                    End If

                End If


                ' Serial numbering starts at LstIGrpSlNo + 1 from row 0. Example: LstIGrpSlNo 2
                ' and two rows with non-"0" replies send 3 and 4, and 5 is left for element 3.
                If intcnt = 0 Then
                    IntIGrpSlNo = dsBsns.Tables(0).Rows(0).Item("LstIGrpSlNo") + 1
                End If

                ' Its reply replaces the charge reply, so only this call decides whether the loop
                ' continues.
                StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, strOprtnType, dsLocal.Tables(0).Rows(0).Item("BrID"), dsLocal.Tables(0).Rows(0).Item("PrdID"), dsLocal.Tables(0).Rows(0).Item("AcctID"), strBusnDt, DsDetlXML.Tables("DetailLdgr").Rows(0).Item("ValueDt"), strUsrID, dblTotal, StrLang, IntInsGrp, IntIGrpSlNo)

                If StrLclRet(0) = "0" Then

                    strRetTxnID = StrLclRet(1)

                    Exit For

                Else

                    ' A non-"0" reply moves the serial on, so the next row gets the next number.
                    IntIGrpSlNo = IntIGrpSlNo + 1

                End If


            Next intcnt

            ' Replaces the ByVal argument with the merged appropriation XML of all rows built so
            ' far.
            strAppropXml = StrOppApprXML

            If StrLclRet(0) <> "0" Then

                objBnkSys.ScrXmlCaption = ScrCaptnSchema

                ' Mode arguments are fixed at "A"; Apprv still decides the header approval flags
                ' through FnAssignHdrDS and the result layout below.
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "INT", strLdgrXML, DsLdgr, "A", "A", strOprID, strAppropXml, StrLang, AllowOverride)
                strRetTxnID = StrLclRet(1)

            End If

            ' With Apprv "N" the voucher XML built above is not returned, and element 3 is set
            ' only for "Y".
            If Apprv = "N" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strRetTxnID
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strRetTxnID
                StrLclRetIns(2) = strFASxml
                StrLclRetIns(3) = IntIGrpSlNo
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strRetTxnID
                StrLclRetIns(2) = ""
            End If


            Return StrLclRetIns

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the XML for one header row from row introwcnt of dsHdr. GrdRecStatus also
    ''' comes from that row. OprType is element 1 of FnSAM_sSelOprtnType.
    ''' </summary>
    Public Function FnRtnHdrXmlString(ByVal strUnqID As String, ByVal introwcnt As Integer, ByVal dsHdr As DataSet, ByVal IntInsGrpID As String, ByVal strAppTag As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strOprBrID As String, ByVal strJVNo As String, ByVal strOprID As String, ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strCyID As String, ByVal strLedgr As String) As String
        ' Builds a one-row HeaderLdgr dataset from the parameters, using only BrID, PrdID, AcctID,
        ' GrdRecStatus, TxnSrc and, for "SUN", the reversal fields of the chosen dsHdr row.
        Try
            Dim dsLocal As DataSet
            Dim drHdrLocal As DataRow
            Dim StrRet(2) As String

            ' The new row added next is the only row in the table, so it is row 0 in the With
            ' block below.
            FnInitHdrDS(dsLocal, strLedgr)
            drHdrLocal = dsLocal.Tables(0).NewRow()
            dsLocal.Tables(0).Rows.Add(drHdrLocal)
            ' The root name is fixed as NewDataSet, matching the header XML built by
            ' FnAssignHdrDS.
            dsLocal.DataSetName = "NewDataSet"

            StrRet = FnSAM_sSelOprtnType(strUnqID, strOprID)

            With dsLocal.Tables(0).Rows(0)
                .Item("BrID") = dsHdr.Tables(0).Rows(introwcnt).Item("BrID")
                .Item("PrdID") = dsHdr.Tables(0).Rows(introwcnt).Item("PrdID")
                .Item("AcctID") = dsHdr.Tables(0).Rows(introwcnt).Item("AcctID")
                .Item("OprBrID") = strOprBrID
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = strFASTxnID
                ' IntInsGrpID arrives as a String and goes into an Int32 column, where ADO.NET
                ' converts it; non-numeric text throws here.
                .Item("InsGrpID") = IntInsGrpID
                .Item("GrdRecStatus") = dsHdr.Tables(0).Rows(introwcnt).Item("GrdRecStatus")
                .Item("JVNo") = strJVNo

                .Item("OprID") = strOprID
                .Item("TxnSrc") = dsHdr.Tables(0).Rows(introwcnt).Item("TxnSrc")
                .Item("OprType") = StrRet(1)

                .Item("BusnsDt") = strBusnDt
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("CyFK") = strCyID

                ' Main-ledger group fields are zeroed here, whereas FnAssignHdrDS copies them from
                ' the business row.
                .Item("MnLdgrInsGrpID") = 0
                .Item("MnLdgrInsGrpSlNo") = 0

                .Item("FrmIDH") = "N"
                'Ledgr
                .Item("Ldgr") = "INT"
                .Item("RVersion") = ""
                ' Only "SUN" copies the reversal branch, date and ID from dsHdr; every other
                ' ledger value gets blank reversal fields and ID 0.
                If strLedgr = "SUN" Then

                    .Item("SunRevBrId") = dsHdr.Tables(0).Rows(introwcnt).Item("SunRevBrId")
                    .Item("SunRevBusnsDt") = dsHdr.Tables(0).Rows(introwcnt).Item("SunRevBusnsDt")
                    ' SunRevTxnId is an Int32 column, so a blank or all-space value is stored as 0
                    ' rather than as text.
                    .Item("SunRevTxnId") = IIf(Trim(dsHdr.Tables(0).Rows(introwcnt).Item("SunRevTxnId")) = "", 0, dsHdr.Tables(0).Rows(introwcnt).Item("SunRevTxnId"))
                    .Item("SunReversed") = "N"

                Else

                    .Item("SunRevBrId") = ""
                    .Item("SunRevBusnsDt") = ""
                    .Item("SunRevTxnId") = 0
                    .Item("SunReversed") = "N"

                End If

                ' "Y" marks the header as approved by "Auto" on the log date; any other tag leaves
                ' it unapproved and open for editing with Reject "N".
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
            ' Serialised through objTdll's formatter, not this class's FnXMLInAttrFrmt.
            Return objTdll.FnXMLInAttrFrmt(dsLocal)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds detail-ledger XML for one header from business rows and a GL-head list. Each GL
    ''' head's GLHeadName names a column of the business row, and each non-null, non-zero value
    ''' there becomes one detail row. Example: heads named A and B with a matching row A=100, B=0
    ''' produce one row with Amount 100.
    ''' </summary>
    Public Function FnGenInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strHdrUnqID As String) As String
        Dim dsBsns, dsGLHD, dsLdgr As New DataSet
        Dim drLdgr As DataRow
        Dim intDsHdrCnt, intDsGLHDCnt, intDsLdgrCnt, intrwcnt, introwcnt As Integer
        Try
            ' Both XML strings are parsed into datasets declared in this method, so the fields of
            ' the same names are not touched.
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intDsHdrCnt = dsBsns.Tables(0).Rows.Count
            intDsGLHDCnt = dsGLHD.Tables(0).Rows.Count


            ' The detail schema exists even when nothing matches, so an empty result is still a
            ' valid detail-ledger XML.
            FnInitDetlDS(dsLdgr)

            ' Both tables must have rows; otherwise the empty detail dataset is serialised.
            If Not intDsHdrCnt = 0 And Not intDsGLHDCnt = 0 Then

                introwcnt = 0

                For intrwcnt = 0 To intDsHdrCnt - 1
                    ' Only business rows whose HdrUnqID equals strHdrUnqID contribute; several
                    ' matching rows each add their own detail rows.
                    If dsBsns.Tables(0).Rows(intrwcnt).Item("HdrUnqID") = strHdrUnqID Then
                        For intDsLdgrCnt = 0 To intDsGLHDCnt - 1
                            ' A business row that lacks a column named by GLHeadName throws here.
                            If Not IsDBNull(dsBsns.Tables(0).Rows(intrwcnt).Item(dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadName"))) Then
                                ' The value is compared with the number 0, so text such as "0.00"
                                ' also counts as zero and adds no row.
                                If dsBsns.Tables(0).Rows(intrwcnt).Item(dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadName")) <> 0 Then


                                    drLdgr = dsLdgr.Tables(0).NewRow
                                    dsLdgr.Tables(0).Rows.Add(drLdgr)

                                    With dsLdgr.Tables(0).Rows(dsLdgr.Tables(0).Rows.Count - 1)

                                        .Item("OptnType") = dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("OptnType")
                                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("OptnTypeID")
                                        .Item("OptnName") = dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadName")
                                        .Item("OptnID") = dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadID")
                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadIdCD")
                                        .Item("SetlmntID") = dsBsns.Tables(0).Rows(intrwcnt).Item("Option")
                                        .Item("ContraOprtnID") = dsBsns.Tables(0).Rows(intrwcnt).Item("AOprtnID")
                                        .Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(intrwcnt).Item("HeadName")
                                        ' The amount is the business row's value in the column
                                        ' named by the GL head, so each row is a per-head split of
                                        ' one business record.
                                        .Item("Amount") = dsBsns.Tables(0).Rows(intrwcnt).Item(dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadName"))
                                        .Item("TxnID") = strTxnID
                                        .Item("FASTxnID") = strFASTxnID
                                        .Item("TxnBrID") = dsBsns.Tables(0).Rows(intrwcnt).Item("TxnBranch")
                                        .Item("TxnPrdID") = dsBsns.Tables(0).Rows(intrwcnt).Item("TxnProduct")
                                        .Item("TxnACNo") = dsBsns.Tables(0).Rows(intrwcnt).Item("TxnACNo")
                                        .Item("TxnJVNo") = strJVNo
                                        .Item("TxnChqNo") = dsBsns.Tables(0).Rows(intrwcnt).Item("TxnChqNo")
                                        If Not dsBsns.Tables(0).Rows(intrwcnt).IsNull("TxnChqDt") Then
                                            ' Non-null dates are converted to text with the hi-IN
                                            ' culture; null dates are copied as DBNull.
                                            .Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(intrwcnt).Item("TxnChqDt"), cul)
                                        Else
                                            .Item("TxnChqDt") = dsBsns.Tables(0).Rows(intrwcnt).Item("TxnChqDt")
                                        End If
                                        .Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(intrwcnt).Item("TxnDraweeBnk")
                                        .Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(intrwcnt).Item("TxnDraweeBrn")
                                        .Item("TxnInFavourof") = dsBsns.Tables(0).Rows(intrwcnt).Item("TxnInFavour")
                                        If Not dsBsns.Tables(0).Rows(intrwcnt).IsNull("ValueDt") Then
                                            .Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(intrwcnt).Item("ValueDt"), cul)
                                        Else
                                            .Item("ValueDt") = dsBsns.Tables(0).Rows(intrwcnt).Item("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intrwcnt).IsNull("AvailDt") Then
                                            .Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(intrwcnt).Item("AvailDt"), cul)
                                        Else
                                            .Item("AvailDt") = dsBsns.Tables(0).Rows(intrwcnt).Item("AvailDt")
                                        End If
                                        ' Narration is passed through objEncodr.Encode before it
                                        ' is stored.
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intrwcnt).Item("Narration"))
                                        .Item("HdrUnqID") = dsBsns.Tables(0).Rows(intrwcnt).Item("HdrUnqID")
                                        .Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(intrwcnt).Item("InsGrpSlNo")
                                        .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(intrwcnt).Item("GrdRecStatus")
                                        .Item("TokenNo") = dsBsns.Tables(0).Rows(intrwcnt).Item("TokenNo")

                                        ' These fields are left blank here, unlike FnAssignDetlDS,
                                        ' which copies Realised values and numbers TxnIDSubSlNo.
                                        .Item("Realised") = ""
                                        .Item("RealisedDt") = ""
                                        .Item("TxnIDSubSlNo") = ""

                                        ' Main-ledger group fields are fixed at 0 for every
                                        ' generated detail row.
                                        .Item("MnLdgrInsGrpID") = 0
                                        .Item("MnLdgrInsGrpSlNo") = 0
                                        .Item("Ldgr") = "INT"

                                    End With
                                    introwcnt = introwcnt + 1
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            ' The attribute-format XML is produced by objTdll's formatter.
            FnGenInsLdgrDet = objTdll.FnXMLInAttrFrmt(dsLdgr)

            Return FnGenInsLdgrDet

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds voucher rows for one header using the same matching as FnGenInsLdgrDet. Each
    ''' non-null, non-zero column named by a GL head gives one TransactionDetails row, with its
    ''' amount placed in CrAmt or DrAmt according to GLHeadIdCD.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, ByVal strOprBrID As String, ByVal strJVNo As String) As String
        Dim dsBsns, dsGLHD, dsLdgr As New DataSet
        Dim drLdgr As DataRow
        Dim intDsHdrCnt, intDsGLHDCnt, intDsLdgrCnt, intrwcnt, introwcnt As Integer
        Try
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHD = objTdll.FnXMLToDS(strGLHeadXML, "")
            intDsHdrCnt = dsBsns.Tables(0).Rows.Count
            intDsGLHDCnt = dsGLHD.Tables(0).Rows.Count

            ' This reinitialises the shared DsFas field, so calling this during a posting would
            ' discard any voucher rows being built there.
            FnInitDSForFAS(DsFas)

            ' With no business or GL-head rows, an empty TransactionDetails table is serialised.
            If Not intDsHdrCnt = 0 And Not intDsGLHDCnt = 0 Then

                For intrwcnt = 0 To intDsHdrCnt - 1
                    ' Only business rows whose HdrUnqID equals strHdrUnqID contribute.
                    If dsBsns.Tables(0).Rows(intrwcnt).Item("HdrUnqID") = strHdrUnqID Then
                        For intDsLdgrCnt = 0 To intDsGLHDCnt - 1
                            ' Null head values are skipped before the numeric comparison with 0.
                            If Not IsDBNull(dsBsns.Tables(0).Rows(intrwcnt).Item(dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadName"))) Then
                                If dsBsns.Tables(0).Rows(intrwcnt).Item(dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadName")) <> 0 Then


                                    drLdgr = DsFas.Tables(0).NewRow
                                    DsFas.Tables(0).Rows.Add(drLdgr)

                                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)

                                        ' Operating branch and voucher number come from the
                                        ' parameters; the rest comes from the business row and the
                                        ' GL-head row.
                                        .Item("OprtngBrID") = strOprBrID
                                        .Item("VchType") = dsBsns.Tables(0).Rows(intrwcnt).Item("VchType")
                                        .Item("VchNo") = strJVNo
                                        .Item("PrdID") = dsBsns.Tables(0).Rows(intrwcnt).Item("PrdID")
                                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadID")
                                        .Item("AcctID") = dsBsns.Tables(0).Rows(intrwcnt).Item("AcctID")
                                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(intrwcnt).Item("BrID")
                                        If Not dsBsns.Tables(0).Rows(intrwcnt).IsNull("ValueDt") Then
                                            .Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(intrwcnt).Item("ValueDt"), cul)
                                        Else
                                            .Item("ValDt") = dsBsns.Tables(0).Rows(intrwcnt).Item("ValueDt")
                                        End If
                                        If Not dsBsns.Tables(0).Rows(intrwcnt).IsNull("AvailDt") Then
                                            .Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(intrwcnt).Item("AvailDt"), cul)
                                        Else
                                            .Item("AvalDt") = dsBsns.Tables(0).Rows(intrwcnt).Item("AvailDt")
                                        End If

                                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadIdCD")
                                        ' Exactly one of CrAmt and DrAmt gets the amount: "C"
                                        ' fills credit and "D" fills debit. Any other code leaves
                                        ' both at 0.
                                        If dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadIdCD") = "C" Then
                                            .Item("CrAmt") = dsBsns.Tables(0).Rows(intrwcnt).Item(dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadName"))
                                        Else
                                            .Item("CrAmt") = 0
                                        End If
                                        If dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadIdCD") = "D" Then
                                            .Item("DrAmt") = dsBsns.Tables(0).Rows(intrwcnt).Item(dsGLHD.Tables(0).Rows(intDsLdgrCnt).Item("GLHeadName"))
                                        Else
                                            .Item("DrAmt") = 0
                                        End If

                                        .Item("CyID") = dsBsns.Tables(0).Rows(intrwcnt).Item("CyID")
                                        .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(intrwcnt).Item("Narration"))
                                        ' Every voucher row is tagged with "INT" as its source.
                                        .Item("InitFrom") = "INT"

                                    End With
                                    introwcnt = introwcnt + 1
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            ' Serialised through objTdll's formatter, like FnGenInsLdgrDet.
            FnGenFASInsLdgrDet = objTdll.FnXMLInAttrFrmt(DsFas)

            Return FnGenFASInsLdgrDet
        Catch
            Throw

        End Try

    End Function

#End Region


    ''' <summary>
    ''' Creates a dataset whose single table, "Table", has the detail columns except TxnType,
    ''' TxnIDSubSlNo and Ldgr.
    ''' </summary>
    Private Function FnInitResultDS(ByRef dsResult As DataSet)
        Try
            Dim dcLoclResultClmns As DataColumnCollection
            ' ByRef, so the caller's variable receives the new dataset.
            dsResult = New DataSet
            dsResult.Tables.Add("Table")
            dcLoclResultClmns = dsResult.Tables(0).Columns
            With dcLoclResultClmns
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
    ''' Fills dsGLHD for business row HdrID. Each settlement row with the same HdrUnqID adds one
    ''' dsGLHD row per GL head of that settlement, combining the GL-head fields, the settlement
    ''' fields and the appropriated amount for that head's option type. The results go to dsGLHD,
    ''' StrOppApprXML and StrLclRet, not to the return value.
    ''' </summary>
    Private Function FnBuildDetlXML(ByVal HdrID As Integer, ByVal OprtnType As String)
        Try
            Dim drGLDetly As DataRow
            Dim intrw, intcnt, intGLDet, intApprDtlCnt, intCnt1, introwcnt As Integer
            intrw = 0
            intcnt = 0
            ' dsTXNAmt is replaced for each matching settlement, so the amount matching below sees
            ' only the current settlement's appropriation.
            dsTXNAmt = New DataSet
            For intcnt = 0 To DsSetlmnt.Tables(0).Rows.Count - 1
                ' Settlements are linked to the business row only through HdrUnqID.
                If dsBsns.Tables(0).Rows(HdrID).Item("HdrUnqID") = DsSetlmnt.Tables(0).Rows(intcnt).Item("HdrUnqID") Then

                    ' FnGetODAmt is asked to split this settlement's TxnAmount for the account,
                    ' operation, value date and operation type; its reply parses into
                    ' per-option-type rows with OptnTypeID and OptnAmt.
                    dsTXNAmt = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsBsns.Tables(0).Rows(HdrID).Item("AcctID"), dsBsns.Tables(0).Rows(HdrID).Item("PrdID"), dsBsns.Tables(0).Rows(HdrID).Item("BrID"), DsSetlmnt.Tables(0).Rows(intcnt).Item("TxnAmount"), dsBsns.Tables(0).Rows(HdrID).Item("OprID"), strBusnDt, DsSetlmnt.Tables(0).Rows(intcnt).Item("ValueDt"), OprtnType, ""), "")
                    ' The first block is kept whole. Each later block loses its opening <Apprptn>
                    ' and replaces the running closing </Apprptn>, so all rows end up under one
                    ' root. Example: <Apprptn><a/></Apprptn> followed by <Apprptn><b/></Apprptn>
                    ' becomes <Apprptn><a/><b/></Apprptn>.
                    If StrOppApprXML = "" Then
                        StrOppApprXML = objTdll.FnXMLInAttrFrmt(dsTXNAmt)
                    Else
                        Dim strApprappr As String = objTdll.FnXMLInAttrFrmt(dsTXNAmt).Replace("<Apprptn>", "")
                        StrOppApprXML = StrOppApprXML.Replace("</Apprptn>", strApprappr)
                    End If

                    ' DsTest is reset so the GL heads of an earlier settlement are never reused.
                    DsTest = New DataSet

                    StrSetlmntID = DsSetlmnt.Tables(0).Rows(intcnt).Item("SetlmntID")

                    ' For main ledger CSH or BRS the options come from objBnkSys; otherwise
                    ' FnGetGLHeadDetl supplies them. Both use strOprID, which the posting loop set
                    ' for the current row.
                    If dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "CSH" Or dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "BRS" Then
                        StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUniqueID, strOprID, StrSetlmntID)
                    Else
                        StrLclRet = FnGetGLHeadDetl(strUniqueID, strOprID, StrSetlmntID, "")
                    End If
                    ' "-1" is the success reply here, and element 1 holds the GL-head XML.
                    If StrLclRet(0) = "-1" Then
                        DsTest = objTdll.FnXMLToDS(StrLclRet(1), "")
                    End If
                    intGLDet = 0
                    ' introwcnt continues from the rows already in dsGLHD, while intGLDet walks
                    ' DsTest from 0. Example: a first settlement with 3 heads fills rows 0 to 2,
                    ' and a second with 2 heads fills rows 3 and 4.
                    For introwcnt = intrw To DsTest.Tables(0).Rows.Count + intrw - 1
                        drGLDetly = dsGLHD.Tables(0).NewRow()
                        dsGLHD.Tables(0).Rows.Add(drGLDetly)
                        For intCnt1 = 0 To DsTest.Tables(0).Columns.Count - 1
                            ' GL-head columns are written first, then settlement columns; a column
                            ' present in both ends with the settlement's value.
                            FnAssignValToDS(dsGLHD, DsTest.Tables(0).Columns(intCnt1).ToString(), DsTest.Tables(0).Rows(intGLDet).Item(intCnt1), introwcnt)
                        Next
                        For intCnt1 = 0 To DsSetlmnt.Tables(0).Columns.Count - 1
                            FnAssignValToDS(dsGLHD, DsSetlmnt.Tables(0).Columns(intCnt1).ToString(), DsSetlmnt.Tables(0).Rows(intcnt).Item(intCnt1), introwcnt)
                        Next
                        ' TxnAmount starts at "0" and takes the OptnAmt of the last appropriation
                        ' row with the same OptnTypeID. A head with no match stays 0 and is then
                        ' skipped by FnAssignDetlDS and FnBuildFASRecs.
                        dsGLHD.Tables(0).Rows(introwcnt).Item("TxnAmount") = "0"
                        For intApprDtlCnt = 0 To dsTXNAmt.Tables(0).Rows.Count - 1
                            If dsTXNAmt.Tables(0).Rows(intApprDtlCnt).Item("OptnTypeID") = dsGLHD.Tables(0).Rows(introwcnt).Item("OptnTypeID") Then
                                dsGLHD.Tables(0).Rows(introwcnt).Item("TxnAmount") = dsTXNAmt.Tables(0).Rows(intApprDtlCnt).Item("OptnAmt")
                            End If
                        Next
                        intGLDet = intGLDet + 1
                    Next
                    ' Records where the next settlement's rows start.
                    intrw = dsGLHD.Tables(0).Rows.Count
                    intSlno = intSlno + 1
                End If
            Next
            ' The function returns Nothing; callers use only its side effects on the fields.
            Return Nothing

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns every dsGLHD row with a non-zero TxnAmount into a voucher row in DsFas, taking branch,
    ''' JV number, product, account and currency from business row HdrID. It must run after
    ''' FnBuildDetlXML and FnInitDSForFAS for the same row.
    ''' </summary>
    Private Function FnBuildFASRecs(ByVal HdrID As Integer)
        Try
            Dim DRFas As DataRow
            Dim intRw As Integer
            For intRw = 0 To dsGLHD.Tables(0).Rows.Count - 1

                ' The string TxnAmount is compared with the number 0, so "0" rows, including heads
                ' with no appropriation, add no voucher row.
                If dsGLHD.Tables(0).Rows(intRw).Item("TxnAmount") <> 0 Then

                    ' The row is added by name to TransactionDetails but filled through Tables(0);
                    ' FnInitDSForFAS creates that table as the only one, so both refer to it.
                    DRFas = DsFas.Tables("TransactionDetails").NewRow()
                    DsFas.Tables("TransactionDetails").Rows.Add(DRFas)
                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)

                        .Item("OprtngBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                        .Item("VchType") = dsGLHD.Tables(0).Rows(intRw).Item("VchType")
                        .Item("VchNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")
                        .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intRw).Item("GLHeadID")
                        .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                        If Not dsGLHD.Tables(0).Rows(intRw).IsNull("ValueDt") Then
                            .Item("ValDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intRw).Item("ValueDt"), cul)
                        Else
                            .Item("ValDt") = dsGLHD.Tables(0).Rows(intRw).Item("ValueDt")
                        End If

                        If Not dsGLHD.Tables(0).Rows(intRw).IsNull("AvailDt") Then
                            .Item("AvalDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intRw).Item("AvailDt"), cul)
                        Else
                            .Item("AvalDt") = dsGLHD.Tables(0).Rows(intRw).Item("AvailDt")
                        End If

                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intRw).Item("GLHeadIDCD")

                        ' The amount goes to DrAmt for "D" and to CrAmt for "C"; the other side is
                        ' 0.
                        If dsGLHD.Tables(0).Rows(intRw).Item("GLHeadIDCD") = "D" Then
                            .Item("DrAmt") = dsGLHD.Tables(0).Rows(intRw).Item("TxnAmount")
                        Else
                            .Item("DrAmt") = 0
                        End If
                        If dsGLHD.Tables(0).Rows(intRw).Item("GLHeadIDCD") = "C" Then
                            .Item("CrAmt") = dsGLHD.Tables(0).Rows(intRw).Item("TxnAmount")
                        Else
                            .Item("CrAmt") = 0
                        End If

                        ' Currency comes from the business row's CyFK, not from the GL-head row.
                        .Item("CyID") = dsBsns.Tables(0).Rows(HdrID).Item("CyFK")

                        ' A null narration becomes "", and other narrations are encoded through
                        ' objEncodr.
                        If dsGLHD.Tables(0).Rows(intRw).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(intRw).Item("Narration"))
                        End If
                        .Item("InitFrom") = "INT"

                    End With
                End If
            Next
            ' The attribute-format XML is kept in strVchEntry as well as returned.
            strVchEntry = FnXMLInAttrFrmt(DsFas)

            Return strVchEntry
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Its ByRef parameter shares the DsFas name, and callers pass the field, so the field receives
    ''' a new single-table dataset.
    ''' </summary>
    Private Function FnInitDSForFAS(ByRef DsFas As DataSet)
        Try
            Dim DcFas As DataColumnCollection
            DsFas = New DataSet
            DsFas.Tables.Add("TransactionDetails")
            DcFas = DsFas.Tables(0).Columns

            With DcFas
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
                ' Amounts are String columns, so numeric amounts are stored as text in the voucher
                ' XML.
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
    ''' Fills DsHdr from business row HdrID and returns it as attribute-format XML. FnInitHdrDS must
    ''' have just reset DsHdr, because the values are written to row 0.
    ''' </summary>
    Private Function FnAssignHdrDS(ByVal StrAppTag As String, Optional ByVal HdrID As Integer = 0)
        Try
            Dim drHdrDS As DataRow
            ' After FnInitHdrDS the table is empty, so the row added here is row 0.
            drHdrDS = DsHdr.Tables("HeaderLdgr").NewRow()
            DsHdr.Tables("HeaderLdgr").Rows.Add(drHdrDS)
            Dim StrHdrXML As String
            With DsHdr.Tables(0).Rows(0)
                .Item("BrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                .Item("OprBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                ' Uses the field value at call time, which insert sets just before this call,
                ' modify leaves empty and approve sets to " ".
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = dsBsns.Tables(0).Rows(HdrID).Item("FASTxnID")
                ' A null status is stored as "", which the modify path then reads when deciding
                ' whether to allocate a new ID.
                If Not dsBsns.Tables(0).Rows(HdrID).IsNull("GrdRecStatus") Then
                    .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(HdrID).Item("GrdRecStatus")
                Else
                    .Item("GrdRecStatus") = ""
                End If
                ' The group number comes from the field set by the entry point, not from the
                ' business row, so all headers of a batch share it.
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
                'Ldgr
                .Item("Ldgr") = "INT"
                .Item("RVersion") = ""
                .Item("SunRevBrId") = ""
                .Item("SunRevBusnsDt") = ""
                .Item("SunRevTxnId") = 0
                .Item("SunReversed") = "N"
                ' Only "N" is treated as unapproved; any other tag copies LstApprvdBy and
                ' LstApprvdDt from the business row and sets Approve "Y".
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
            ' The root name NewDataSet keeps the header XML shape expected when it is parsed back
            ' into dsLocal.
            DsHdr.DataSetName = "NewDataSet"
            StrHdrXML = FnXMLInAttrFrmt(DsHdr)
            Return StrHdrXML
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' ByRef, so the caller's variable gets a new dataset with an empty HeaderLdgr table; the
    ''' column set is the same for every call.
    ''' </summary>
    Private Function FnInitHdrDS(ByRef DsHdr As DataSet, Optional ByVal strLedgr As String = "")
        Try
            Dim dcHdrColmns As DataColumnCollection
            DsHdr = New DataSet
            DsHdr.Tables.Add("Table")
            ' Callers look the table up by the name HeaderLdgr, both here and after the XML round
            ' trip in the charge code.
            DsHdr.Tables(0).TableName = "HeaderLdgr"
            dcHdrColmns = DsHdr.Tables(0).Columns
            With dcHdrColmns
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                ' InsGrpID, the main-ledger group fields and SunRevTxnId are Int32; every other
                ' header column is a string.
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

                'Ledgr
                .Add("Ldgr", Type.GetType("System.String"))

                .Add("RVersion", Type.GetType("System.String"))

                .Add("SunRevBrId", Type.GetType("System.String"))
                .Add("SunRevBusnsDt", Type.GetType("System.String"))
                .Add("SunRevTxnId", Type.GetType("System.Int32"))
                .Add("SunReversed", Type.GetType("System.String"))

            End With
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds one DetailLdgr row to dsResult for each dsGLHD row with a non-zero TxnAmount, sums
    ''' those amounts into dblTotal, and returns the attribute-format XML. FnInitDetlDS and
    ''' FnBuildDetlXML must have run first for the same row.
    ''' </summary>
    Private Function FnAssignDetlDS()
        Try
            Dim drDtlDS As DataRow
            Dim intrw, intcnt As Integer
            intrw = 0
            ' dblTotal is reset here, so it always holds only the current row's total when
            ' Fn_SAM_sGetIntCalcPurpose reads it.
            dblTotal = 0
            Dim strDtlXML As String
            For intcnt = 0 To dsGLHD.Tables(0).Rows.Count - 1
                ' Zero-amount heads are dropped, including those FnBuildDetlXML left at "0" for
                ' lack of an appropriation.
                If dsGLHD.Tables(0).Rows(intcnt).Item("TxnAmount") <> 0 Then

                    drDtlDS = dsResult.Tables("DetailLdgr").NewRow()
                    dsResult.Tables("DetailLdgr").Rows.Add(drDtlDS)
                    With dsResult.Tables(0).Rows(dsResult.Tables("DetailLdgr").Rows.Count - 1)

                        .Item("OptnType") = dsGLHD.Tables(0).Rows(intcnt).Item("OptnType")
                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intcnt).Item("OptnTypeID")
                        .Item("OptnName") = dsGLHD.Tables(0).Rows(intcnt).Item("GLHeadName")

                        .Item("OptnID") = dsGLHD.Tables(0).Rows(intcnt).Item("GLHeadID")
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intcnt).Item("GLHeadIdCD")
                        ' The sub-serial follows the dsGLHD position, not the output count.
                        ' Example: amounts 100, 0 and 50.5 give two rows numbered 1 and 3.
                        .Item("TxnIDSubSlNo") = intcnt + 1
                        .Item("SetlmntID") = dsGLHD.Tables(0).Rows(intcnt).Item("SetlmntID")
                        .Item("SetlmntOptnName") = dsGLHD.Tables(0).Rows(intcnt).Item("SetlmntOptnName")
                        .Item("Amount") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnAmount")
                        ' Late-bound addition converts the text amount. With the example amounts
                        ' 100, 0 and 50.5, dblTotal ends at 150.5.
                        dblTotal = dblTotal + dsGLHD.Tables(0).Rows(intcnt).Item("TxnAmount")
                        ' The transaction ID is the current strTxnID field value, so it must be
                        ' set before this call.
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = dsGLHD.Tables(0).Rows(intcnt).Item("FASTxnID")
                        If Not dsGLHD.Tables(0).Rows(intcnt).IsNull("GrdRecStatus") Then
                            .Item("GrdRecStatus") = dsGLHD.Tables(0).Rows(intcnt).Item("GrdRecStatus")
                        Else
                            .Item("GrdRecStatus") = ""
                        End If
                        .Item("TokenNo") = dsGLHD.Tables(0).Rows(intcnt).Item("TokenNo")
                        .Item("ContraOprtnID") = dsGLHD.Tables(0).Rows(intcnt).Item("ContraOprtnID")
                        If Not dsGLHD.Tables(0).Rows(intcnt).IsNull("ValueDt") Then
                            .Item("ValueDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intcnt).Item("ValueDt"), cul)
                        Else
                            .Item("ValueDt") = dsGLHD.Tables(0).Rows(intcnt).Item("ValueDt")
                        End If
                        If Not dsGLHD.Tables(0).Rows(intcnt).IsNull("AvailDt") Then
                            .Item("AvailDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intcnt).Item("AvailDt"), cul)
                        Else
                            .Item("AvailDt") = dsGLHD.Tables(0).Rows(intcnt).Item("AvailDt")
                        End If
                        If dsGLHD.Tables(0).Rows(intcnt).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(intcnt).Item("Narration"))
                        End If
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnBrID")
                        ' strJVNo is the field the entry point set: row 0's value for insert and
                        ' approve, and the current row's value for modify.
                        .Item("TxnJVNo") = strJVNo
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnBrID")
                        .Item("TxnPrdID") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnPrdID")
                        .Item("TxnACNo") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnACNo")
                        .Item("TxnChqNo") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnChqNo")
                        If Not dsGLHD.Tables(0).Rows(intcnt).IsNull("TxnChqDt") Then
                            .Item("TxnChqDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intcnt).Item("TxnChqDt"), cul)
                        Else
                            .Item("TxnChqDt") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnChqDt")
                        End If
                        .Item("TxnDraweeBnk") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnDraweeBrn")
                        .Item("TxnInFavourof") = dsGLHD.Tables(0).Rows(intcnt).Item("TxnInFavourof")
                        .Item("Realised") = dsGLHD.Tables(0).Rows(intcnt).Item("Realised")
                        .Item("RealisedDt") = dsGLHD.Tables(0).Rows(intcnt).Item("RealisedDt")
                        .Item("HdrUnqID") = dsGLHD.Tables(0).Rows(intcnt).Item("HdrUnqID")
                        .Item("InsGrpSlNo") = dsGLHD.Tables(0).Rows(intcnt).Item("InsGrpSlNo")
                        .Item("MnLdgrInsGrpID") = dsGLHD.Tables(0).Rows(intcnt).Item("MnLdgrInsGrpID")
                        .Item("MnLdgrInsGrpSlNo") = dsGLHD.Tables(0).Rows(intcnt).Item("MnLdgrInsGrpSlNo")
                        .Item("Ldgr") = "INT"

                    End With
                    intrw = intrw + 1
                End If
            Next
            ' Root NewDataSet and table DetailLdgr are the names the posting methods read after
            ' parsing this XML back.
            dsResult.DataSetName = "NewDataSet"
            dsResult.Tables(0).TableName = "DetailLdgr"
            strDtlXML = FnXMLInAttrFrmt(dsResult)
            Return strDtlXML
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' ByRef, so the caller's variable gets a new dataset with an empty DetailLdgr table holding
    ''' every detail column, including Ldgr.
    ''' </summary>
    Private Function FnInitDetlDS(ByRef dsResult As DataSet)
        Try
            Dim dcLoclResultClmns As DataColumnCollection
            dsResult = New DataSet
            dsResult.Tables.Add("DetailLdgr")
            dcLoclResultClmns = dsResult.Tables(0).Columns
            With dcLoclResultClmns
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
                ' TokenNo, InsGrpSlNo and the main-ledger group fields are Int32; all other detail
                ' columns are strings.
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
                'Add field for ledgar
                .Add("Ldgr", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function

    'To assign the data for the dataset
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, ByVal RowID As Integer, Optional ByVal IsThisRw As String = "Y")
        ' A missing column is added only when RowID is 0, so a later row can only set columns that
        ' exist already. Callers that pass another RowID, as modify does with 1, rely on the
        ' column being present.
        Try
            Dim intCnt As Integer
            If RowID = 0 Then
                If Not DSet.Tables(0).Columns.Contains(ItmName) Then
                    DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                End If
            End If

            ' "Y" writes the one row RowID. Any other flag writes every row of table 0 and ignores
            ' RowID except for the column check above.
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

    'Assigns one value to the dataset row, keeping null values as DBNull
    Private Sub FnAssignValToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As Object, ByVal RowID As Integer)
        ' DBNull is written as is; passing it through FnAssignToDS would turn it into text.
        If IsDBNull(ItmVal) Then
            If RowID = 0 AndAlso Not DSet.Tables(0).Columns.Contains(ItmName) Then
                DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            End If
            DSet.Tables(0).Rows(RowID).Item(ItmName) = DBNull.Value
        Else
            ' Non-null values pass through the String parameter of FnAssignToDS, so, for example,
            ' a decimal 100 is stored as "100".
            FnAssignToDS(DSet, ItmName, ItmVal, RowID)
        End If
    End Sub

    ''' <summary>
    ''' Draws the next value of the strPurpose sequence for a branch. When the dataset reply has no
    ''' table or no row, the function reaches its end without a Return and yields Nothing.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strPurpose As String, ByVal strBrID As String)
        Dim DsValue, DsAS As DataSet
        Dim strValue As String

        Try
            DsValue = New DataSet
            DsAS = New DataSet
            With objseq
                ' GetNextValue replies with XML whose first row carries the candidate Value.
                DsValue = objTdll.FnXMLToDS(.GetNextValue(strUniqueID, strPurpose, strBrID), "")

                If DsValue.Tables.Count > 0 Then

                    If DsValue.Tables(0).Rows.Count > 0 Then
                        strValue = DsValue.Tables(0).Rows(0).Item("Value")
                        ' The candidate is sent to SetNextValue. A Changed flag other than "0"
                        ' means the sequence assigned a different Value, which is used instead.
                        DsAS = objTdll.FnXMLToDS(.SetNextValue(strUniqueID, strValue, strPurpose, strBrID, ""), "")
                        If DsAS.Tables(0).Rows(0).Item("Changed") <> "0" Then
                            strValue = DsAS.Tables(0).Rows(0).Item("Value")
                        End If
                        Return strValue
                    End If
                End If
            End With

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Maps every column of every table to an XML attribute, so GetXml writes each row as one
    ''' element with its fields as attributes; columns holding DBNull are left out of the XML. The
    ''' mapping is changed on the passed dataset itself.
    ''' </summary>
    Private Function FnXMLInAttrFrmt(ByVal Dset As DataSet) As String
        Dim DclDst As DataColumn
        Try

            DclDst = New DataColumn
            Dim intTblCnt As Integer
            For intTblCnt = 0 To Dset.Tables.Count - 1

                For Each DclDst In Dset.Tables(intTblCnt).Columns
                    DclDst.ColumnMapping = MappingType.Attribute
                Next


            Next

            ' Tables(0).DataSet is the same Dset, so the whole dataset is serialised; a dataset
            ' with no tables throws here.
            FnXMLInAttrFrmt = Dset.Tables(0).DataSet.GetXml()

        Catch
            Throw
        End Try
    End Function
End Class
