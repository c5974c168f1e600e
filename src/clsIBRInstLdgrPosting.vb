' Turns inter-branch instrument ledger XML into header, detail and voucher XML and posts it
' through the banking system object. The insert, update and approve methods parse the main and
' settlement XML into fields. For each main row they then resolve the operation type, rebuild the
' header and detail DataSets, gather GL heads and amounts per settlement into dsGLHD, and store
' header plus detail as attribute XML in DsLdgr. State is shared through fields, so for each row
' the init, header, detail-building and detail-assignment steps must run in that order. One
' FnCallFrmILP call then posts all rows, and its status and JV number fill a three-slot result.
Partial Public Class clsIBRInstLdgrPosting
    ''' <summary>
    ''' Converts between XML strings and DataSets (FnXMLToDS, FnXMLInAttrFrmt); every input parse
    ''' and most serialization in the class go through it.
    ''' </summary>
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objBnkSysConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    ''' <summary>
    ''' Supplies transaction IDs (FuncGetTxnID/FuncSetTxnID) and the option list for CSH and BRS
    ''' ledgers, and makes the final FnCallFrmILP posting call that all three entry methods end
    ''' with.
    ''' </summary>
    Private objBnkSys As New DAL_WELNONO.clsWELNONO
    Private objVchEntry As New FAS.clsDAL_VoucherEntry
    ''' <summary>
    ''' Sequence source used only by FnSetAutoNum to read and advance the instrument group number.
    ''' </summary>
    Private objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Private ObjBusnComp As New clsBusnsOprtnComp
    Private objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objEncodr As New WELNONOFRW.FRW.TTDeveloper.Encoder
    Private objBRVld As New BRValidation.ClsBRValidation
    ''' <summary>
    ''' Provides the per-option amount breakdown (FnGetODAmt) that FnBuildDetlXML uses both to fill
    ''' TxnAmount and to build the appropriation XML.
    ''' </summary>
    Private ObjApprptn As New DALAppropriation.clsDALAppropriation
    ''' <summary>
    ''' The hi-IN culture is used when turning date values into strings for detail and voucher rows,
    ''' and when parsing the business date in FnReturnTxnID.
    ''' </summary>
    Dim cul As New System.Globalization.CultureInfo("hi-IN", True)
    Dim colParam As Collection
    Dim colParamName As Collection
    ''' <summary>
    ''' Working DataSets shared between the entry methods and the private builders. dsBsns holds the
    ''' main input rows and DsSetlmnt the settlement rows. dsGLHD holds the GL head rows of the
    ''' current main row. DsHdr, dsResult and DsFas hold the header, detail and voucher output, and
    ''' DsLdgr holds one serialized header-plus-detail XML per main row.
    ''' </summary>
    Private dsBsns, dsGLHD, dsResult, dsobj, DsHdr, dsTXNAmt, DsFas, DsSetlmnt, DsHdrUnqId, DsApproval, DsSetl, DsTest, DsLdgr As DataSet
    Dim StrOprType() As String
    ''' <summary>
    ''' Starts at 1 and is incremented by FnBuildDetlXML for each matched settlement row; it is not
    ''' reset between calls on the same instance.
    ''' </summary>
    Private intSlno As Integer = 1
    Private intBsns, intiFAS, intGLHD As Integer, intcnt As Integer, dblTotal As Double()
    ''' <summary>
    ''' All of these are declared As String, so IntInsGrp holds the instrument group number as text;
    ''' it is written into the Int32 InsGrpID header column and must therefore be numeric text.
    ''' </summary>
    Private IntInsGrp, strJVNo, strOprBrID, strFASTxnID, strBusnDt, strUniqueID As String
    Private p_Result As Integer
    Private intRet As Integer = -1
    ''' <summary>
    ''' Receives the array returned by FnCallFrmILP (element 0 is the status, element 1 is read as
    ''' the JV number) and, inside FnBuildDetlXML, the option-lookup reply.
    ''' </summary>
    Private StrLclRet(2) As String
    ''' <summary>
    ''' Result array returned by all three entry methods; only elements 0 to 2 are filled, and
    ''' because it is a field it keeps its contents between calls.
    ''' </summary>
    Private StrLclRetIns(3) As String
    ''' <summary>
    ''' Transaction ID stamped into the header and every detail row. Insert draws one per row,
    ''' update resets it to empty and draws one only for 'I' headers, and approve sets it to a
    ''' single space.
    ''' </summary>
    Private strTxnID As String
    Private strHdrFldsList() As String
    Private intResult As Integer
    ''' <summary>
    ''' StrOppApprXML accumulates the appropriation XML from every FnGetODAmt call in one entry
    ''' call; each entry method resets it to empty at the start and passes it on as strAppropXml.
    ''' </summary>
    Dim StrSetlmntID, strOprID, strVchEntry, strUsrID, StrLogDt, StrAppTag, ScrCaptnSchema, StrOppApprXML As String
    ''' <summary>
    ''' Screen caption schema XML, copied onto objBnkSys.ScrXmlCaption just before each FnCallFrmILP
    ''' call.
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
    ''' Posts new entries. For each main row it takes or generates an instrument group number, draws
    ''' a transaction ID and builds header and detail XML; when Apprv is 'Y' it also builds voucher
    ''' XML. All rows are then posted in one FnCallFrmILP call with mode 'NC'. Returns the status,
    ''' the JV number, and the concatenated voucher XML when Apprv is 'Y' and the status is not 0.
    ''' </summary>
    Public Function FnInsertInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            ' Shared working sets are reset at the start of each call so no rows carry over from a
            ' previous posting on this instance.
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet                        ''------>Setlmnt DS
            DsTest = New DataSet
            ' The local StrOprType shadows the field of the same name; strSFinal and Loopparams
            ' start as Nothing, which VB's += concatenation treats as an empty string.
            Dim StrOprType(2), strSFinal, Loopparams As String
            Dim dtMulti As New DataTable
            dtMulti = New DataTable("Table")
            StrOppApprXML = ""
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            ' Each DsLdgr row will hold one main row's combined header and detail XML, in loop
            ' order.
            DsLdgr.Tables(0).Columns.Add("DSet", System.Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            ' Branch, business date, user and log date come from the first main row only and apply
            ' to every row posted in this call; an empty main table throws here.
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            strFASTxnID = dsBsns.Tables(0).Rows(0).Item("FASTxnID")
            Dim Lang As String = dsBsns.Tables(0).Rows(0).Item("Lang")
            ' Kept in a field because FnBuildDetlXML and FnSetAutoNum read strUniqueID rather than
            ' taking it as a parameter.
            strUniqueID = StrUnqID
            Dim i As Integer
            Dim strVal As String
            Dim Dr As DataRow

            ' One pass per main (header) row; the builders below read row i of dsBsns and the
            ' shared fields, so the calls must stay in this order.
            For i = 0 To dsBsns.Tables(0).Rows.Count - 1
                ' strOprID is updated per row because FnBuildDetlXML uses the field for the option
                ' lookup; after the loop it holds the last row's operation, which is what
                ' FnCallFrmILP receives.
                strOprID = dsBsns.Tables(0).Rows(i).Item("OprID")
                ' The operation type is written into an OprType column of dsBsns (the column is
                ' added on row 0) so FnAssignHdrDS can copy it into the header; an empty result
                ' leaves that cell DBNull.
                strVal = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(i).Item("OprID"))
                ' Fresh header and detail DataSets for each row, because FnAssignHdrDS always
                ' writes Rows(0) and FnAssignDetlDS appends to whatever dsResult already holds.
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                strJVNo = dsBsns.Tables(0).Rows(i).Item("JVNo")
                ' A group ID of 0 means none is assigned yet, so a new number is drawn from the
                ' 'IGRP' sequence for the operating branch; otherwise the given group is reused.
                ' Example: rows with InsGrpID 0 and 17 get a freshly drawn number and 17.
                If dsBsns.Tables(0).Rows(i).Item("InsGrpID") = 0 Then
                    IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
                Else
                    IntInsGrp = dsBsns.Tables(0).Rows(i).Item("InsGrpID")
                End If
                FnAssignToDS(dsBsns, "OprType", strVal, i, "Y")
                ' dsGLHD must start each row with one empty table, because FnBuildDetlXML appends
                ' from index 0 and adds columns only while filling row 0.
                dsGLHD = New DataSet
                Dim dtGLHDtbl As New DataTable
                dsGLHD.Tables.Add(dtGLHDtbl)
                ' If reading the IBRTXN transaction ID reports '-1', a new one is set using
                ' element 2 of that reply. strTxnID is taken from element 1 only when that second
                ' call also reports '-1'; on any other reply strTxnID keeps its earlier value.
                StrOprType = objBnkSys.FuncGetTxnID(StrUnqID, "IBRTXN", strOprBrID, strBusnDt)
                If StrOprType(0) = "-1" Then
                    StrOprType = objBnkSys.FuncSetTxnID(StrUnqID, "IBRTXN", strOprBrID, StrOprType(2), strBusnDt)
                    If StrOprType(0) = "-1" Then
                        strTxnID = StrOprType(1)
                    End If
                End If
                '----------Tag Builder-----------------------

                Dim StrHdr, StrDetl As String
                ' The header is serialized first with the TxnID and group number just chosen;
                ' detail building then fills dsGLHD, which FnAssignDetlDS turns into detail rows.
                StrHdr = FnAssignHdrDS(Apprv)
                FnBuildDetlXML(i, strVal)
                StrDetl = FnAssignDetlDS()
                ' With immediate approval the voucher rows are built from the same dsGLHD, and the
                ' content GetTagValue returns for the NewDataSet tag is appended to strSFinal for
                ' every main row.
                If Apprv = "Y" Then
                    FnInitDSForFAS(DsFas)
                    Dim StrFAS As String = FnBuildFASRecs(i)
                    strSFinal += objXMLMsg.GetTagValue(StrFAS, "NewDataSet")
                End If
                ' Both XML strings are parsed back so the detail table can join the header
                ' DataSet; Copy is needed because a DataTable already owned by DsInst cannot be
                ' added to a second DataSet.
                Dim dsParams As DataSet = objTdll.FnXMLToDS(StrHdr, "")
                Dim DsInst As DataSet = objTdll.FnXMLToDS(StrDetl, "")
                Dim Dtble As DataTable
                Dtble = DsInst.Tables(0).Copy

                dsParams.Tables.Add(Dtble)
                ' Serialized with every column as an attribute. The combined XML is stored as a
                ' new DsLdgr row and also appended to Loopparams, and both forms are passed to
                ' FnCallFrmILP.
                Dim XMlPrm As String = Me.FnXMLInAttrFrmt(dsParams)
                Dr = DsLdgr.Tables("DTbl").NewRow
                DsLdgr.Tables("DTbl").Rows.Add(Dr)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = XMlPrm
                Loopparams += XMlPrm
            Next

            ' strAppropXml is a ByVal parameter, so only the local copy is replaced by the
            ' appropriation XML gathered during the loop.
            strAppropXml = StrOppApprXML
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' All rows are posted in one call; 'NC' is the mode string used here, against 'MC' in
            ' update and 'A' in approve.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "IBR", Loopparams, DsLdgr, Apprv, "NC", strOprID, strAppropXml, Lang, AllowOverride)
            Dim strJV As String = StrLclRet(1)
            ' StrLclRet(0) is compared with the number 0, so VB converts the string and a
            ' non-numeric status throws. A status of 0 maps to '0' with no voucher XML, any other
            ' status to '-1'. If Apprv is neither 'Y' nor 'N' and the status is not 0, no branch
            ' runs and StrLclRetIns keeps its previous contents.
            If Apprv = "N" And Not (StrLclRet(0) = 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strJV
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not (StrLclRet(0) = 0) Then

                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strJV
                StrLclRetIns(2) = strSFinal
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strJV
                StrLclRetIns(2) = ""
            End If
            Return StrLclRetIns
        Catch ex As Exception
            ' Rethrown with Throw alone, which keeps the original stack trace; the same pattern is
            ' used in every method of the class.
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Re-posts edited entries with mode 'MC'. Unlike insert, it builds each header from row i,
    ''' takes FASTxnID from each row, and draws a new transaction ID only for headers whose
    ''' GrdRecStatus is 'I'. That ID is stamped onto every header and detail row of the entry; other
    ''' rows keep an empty TxnID.
    ''' </summary>
    Public Function FnUpdateInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet                        ''------>Setlmnt DS
            DsTest = New DataSet
            Dim StrOprType(2), strSFinal, Loopparams As String
            Dim dsVch As New DataSet, dsCat As New DataSet
            Dim dtMulti As New DataTable
            StrOppApprXML = ""

            dtMulti = New DataTable("Table")
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", System.Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            strFASTxnID = dsBsns.Tables(0).Rows(0).Item("FASTxnID")
            Dim Lang As String = dsBsns.Tables(0).Rows(0).Item("Lang")
            strUniqueID = StrUnqID
            Dim i As Integer
            Dim strVal As String
            Dim Dr As DataRow

            For i = 0 To dsBsns.Tables(0).Rows.Count - 1
                ' As in insert, the per-row strOprID feeds the option lookup in FnBuildDetlXML.
                strOprID = dsBsns.Tables(0).Rows(i).Item("OprID")
                strVal = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(i).Item("OprID"))
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)

                strJVNo = dsBsns.Tables(0).Rows(i).Item("JVNo")
                If dsBsns.Tables(0).Rows(i).Item("InsGrpID") = 0 Then
                    IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
                Else
                    IntInsGrp = dsBsns.Tables(0).Rows(i).Item("InsGrpID")
                End If
                FnAssignToDS(dsBsns, "OprType", strVal, i, "Y")
                dsGLHD = New DataSet
                Dim dtGLHDtbl As New DataTable
                dsGLHD.Tables.Add(dtGLHDtbl)
                ' Reset for each row so an ID drawn for an earlier 'I' row is not written into the
                ' rows that follow.
                strTxnID = ""
                ' Each row's own FASTxnID is kept in the field, whereas insert keeps the first
                ' row's value.
                strFASTxnID = dsBsns.Tables(0).Rows(i).Item("FASTxnID")
                '----------Tag Builder-----------------------

                Dim StrHdr, StrDetl As String
                StrHdr = FnAssignHdrDS(Apprv, i)
                FnBuildDetlXML(i, strVal)
                StrDetl = FnAssignDetlDS()
                If Apprv = "Y" Then
                    FnInitDSForFAS(DsFas)
                    Dim StrFAS As String = FnBuildFASRecs(i)
                    strSFinal += objXMLMsg.GetTagValue(StrFAS, "NewDataSet")
                End If
                Dim dsParams As DataSet = objTdll.FnXMLToDS(StrHdr, "")
                Dim DsInst As DataSet = objTdll.FnXMLToDS(StrDetl, "")

                ' Only headers with status 'I' get a fresh transaction ID; a DBNull status skips
                ' the check entirely.
                If Not IsDBNull(dsParams.Tables(0).Rows(0).Item("GrdRecStatus")) Then
                    If dsParams.Tables(0).Rows(0).Item("GrdRecStatus") = "I" Then
                        StrOprType = objBnkSys.FuncGetTxnID(StrUnqID, "IBRTXN", strOprBrID, strBusnDt)
                        If StrOprType(0) = "-1" Then
                            StrOprType = objBnkSys.FuncSetTxnID(StrUnqID, "IBRTXN", strOprBrID, StrOprType(2), strBusnDt)
                            If StrOprType(0) = "-1" Then
                                strTxnID = StrOprType(1)
                            End If
                        End If
                        ' Mode 'N' writes the ID into every row of the header and detail tables;
                        ' an empty ID changes nothing, since FnAssignToDS skips empty values.
                        FnAssignToDS(dsParams, "TxnID", strTxnID, i, "N")
                        FnAssignToDS(DsInst, "TxnID", strTxnID, i, "N")
                    End If
                End If
                Dim Dtble As DataTable
                Dtble = DsInst.Tables(0).Copy
                dsParams.Tables.Add(Dtble)
                Dim XMlPrm As String = Me.FnXMLInAttrFrmt(dsParams)
                Dr = DsLdgr.Tables("DTbl").NewRow
                DsLdgr.Tables("DTbl").Rows.Add(Dr)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = XMlPrm
                Loopparams += XMlPrm
            Next
            strAppropXml = StrOppApprXML
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' Result mapping below is the same as in the insert method.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "IBR", Loopparams, DsLdgr, Apprv, "MC", strOprID, strAppropXml, Lang, AllowOverride)
            Dim strJV As String = StrLclRet(1)
            If Apprv = "N" And Not (StrLclRet(0) = 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strJV
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not (StrLclRet(0) = 0) Then

                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strJV
                StrLclRetIns(2) = strSFinal
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strJV
                StrLclRetIns(2) = ""
            End If
            Return StrLclRetIns
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Approves entries. The group and JV numbers are read once from the first main row and used
    ''' for all rows, the transaction ID is a single space, and voucher XML is built for every row.
    ''' Apprv does not reach the posting call and only chooses how a non-zero status is mapped into
    ''' the result.
    ''' </summary>
    Public Function FnApproveInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet                        ''------>Setlmnt DS
            DsTest = New DataSet
            Dim dtMulti As New DataTable
            Dim dsVch As New DataSet, dsCat As New DataSet
            Dim StrOprType(2), strSFinal, Loopparams As String
            StrOppApprXML = ""

            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", System.Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            ' Group and JV number come from the first row only, unlike insert and update, which
            ' read them per row.
            IntInsGrp = dsBsns.Tables(0).Rows(0).Item("InsGrpId")
            strJVNo = dsBsns.Tables(0).Rows(0).Item("JVNo")
            Dim Lang As String = dsBsns.Tables(0).Rows(0).Item("Lang")
            strUniqueID = StrUnqID
            Dim i As Integer
            Dim strVal As String

            Dim Dr As DataRow

            For i = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(i).Item("OprID")
                strVal = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(i).Item("OprID"))
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                ' A single space rather than empty, so FnAssignHdrDS and FnAssignDetlDS write ' '
                ' into TxnID.
                strTxnID = " "
                dsGLHD = New DataSet
                Dim dtGLHDtbl As New DataTable
                dsGLHD.Tables.Add(dtGLHDtbl)
                FnAssignToDS(dsBsns, "OprType", strVal, i, "Y")
                '----------Tag Builder-----------------------
                Dim StrHdr, StrDetl As String
                StrHdr = FnAssignHdrDS(Apprv, i)
                FnBuildDetlXML(i, strVal)
                StrDetl = FnAssignDetlDS()
                ' Voucher records are built here whatever Apprv is, unlike insert and update.
                FnInitDSForFAS(DsFas)
                Dim StrFAS As String = FnBuildFASRecs(i)
                strSFinal += objXMLMsg.GetTagValue(StrFAS, "NewDataSet")
                Dim dsParams As DataSet = objTdll.FnXMLToDS(StrHdr, "")
                Dim DsInst As DataSet = objTdll.FnXMLToDS(StrDetl, "")
                Dim Dtble As DataTable
                Dtble = DsInst.Tables(0).Copy

                dsParams.Tables.Add(Dtble)
                Dim XMlPrm As String = Me.FnXMLInAttrFrmt(dsParams)
                Dr = DsLdgr.Tables("DTbl").NewRow
                DsLdgr.Tables("DTbl").Rows.Add(Dr)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1).Item("DSet") = XMlPrm
                Loopparams += XMlPrm
            Next

            strAppropXml = StrOppApprXML
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' The approval and mode arguments are both 'A' regardless of Apprv.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, "IBR", Loopparams, DsLdgr, "A", "A", strOprID, strAppropXml, Lang, AllowOverride)
            Dim strJV As String = StrLclRet(1)
            If Apprv = "N" And Not (StrLclRet(0) = 0) Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strJV
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not (StrLclRet(0) = 0) Then

                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strJV
                StrLclRetIns(2) = strSFinal
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strJV
                StrLclRetIns(2) = ""
            End If
            Return StrLclRetIns
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds a one-row header XML for one row of a caller-supplied header DataSet. IDs, dates and
    ''' user are taken from arguments rather than fields, so it does not depend on the entry
    ''' methods' state. Example: introwcnt 2 copies BrID, PrdID, AcctID, GrdRecStatus and TxnSrc
    ''' from row 2 of dsHdr.
    ''' </summary>
    Public Function FnRtnHdrXmlString(ByVal strUnqID As String, ByVal introwcnt As Integer, ByVal dsHdr As DataSet, ByVal IntInsGrpID As String, ByVal strAppTag As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strOprBrID As String, ByVal strJVNo As String, ByVal strOprID As String, ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strCyID As String) As String
        Dim Dr As DataRow
        Dim DSet As DataSet
        Try
            Dim StrOprType(2) As String

            FnInitHdrDS(DSet)
            Dr = DSet.Tables(0).NewRow
            DSet.Tables(0).Rows.Add(Dr)
            DSet.DataSetName = "NewDataSet"
            ' The operation type is element 1 of the array returned for strOprID.
            StrOprType = FnSAM_sSelOprtnType(strUnqID, strOprID)
            With DSet.Tables(0).Rows(0)
                .Item("BrID") = dsHdr.Tables(0).Rows(introwcnt).Item("BrID")
                .Item("PrdID") = dsHdr.Tables(0).Rows(introwcnt).Item("PrdID")
                .Item("AcctID") = dsHdr.Tables(0).Rows(introwcnt).Item("AcctID")
                .Item("OprBrID") = strOprBrID
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = strFASTxnID
                ' Assigned to an Int32 column, so IntInsGrpID must be numeric text or the
                ' assignment throws.
                .Item("InsGrpID") = IntInsGrpID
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
                ' This method writes the ledger tag 'IBT', as FnGenInsLdgrDet does, whereas
                ' FnAssignHdrDS and FnAssignDetlDS write 'IBR'.
                .Item("Ldgr") = "IBT"
                .Item("RVersion") = ""
                ' 'Y' marks the header approved, with 'Auto' as approver and the log date as
                ' approval date; any other tag leaves it pending with SendToEdit 'Y'.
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
            Return objTdll.FnXMLInAttrFrmt(DSet)
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Pivots amounts into detail rows. Each GL head row names a column of the main XML. For every
    ''' main row with the given HdrUnqID, each such column holding a non-null, non-zero amount
    ''' yields one detail row. Example: heads Principal (D) and Charges (C), with a main row where
    ''' Principal=1000 and Charges=0, give one row with OptnName Principal, TxnType D and Amount
    ''' 1000.
    ''' </summary>
    Public Function FnGenInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strHdrUnqID As String) As String
        Try
            Dim dsMain As New DataSet, dsGLHd As New DataSet, dsInstLdgr As New DataSet, Dr As DataRow
            dsMain = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHd = objTdll.FnXMLToDS(strGLHeadXML, "")
            Dim intBsns As Integer = dsMain.Tables(0).Rows.Count, intGLHD As Integer = dsGLHd.Tables(0).Rows.Count, intcnt As Integer
            FnInitDetlDS(dsInstLdgr)
            ' If either input has no rows, the serialized detail DataSet is returned with no rows.
            If Not intBsns = 0 And Not intGLHD = 0 Then
                intcnt = 0
                ' intBsns and intGLHD, first used as row counts for the empty check, are reused
                ' here as loop indexes.
                For intBsns = 0 To dsMain.Tables(0).Rows.Count - 1
                    If dsMain.Tables(0).Rows(intBsns).Item("HdrUnqID") = strHdrUnqID Then
                        For intGLHD = 0 To dsGLHd.Tables(0).Rows.Count - 1
                            ' A GL head name that is not a column of the main table makes Item
                            ' throw, and a non-numeric amount makes CDbl throw.
                            If Not IsDBNull(dsMain.Tables(0).Rows(intBsns).Item(dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadName"))) Then
                                If Not CDbl(dsMain.Tables(0).Rows(intBsns).Item(dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadName"))) = 0 Then
                                    Dr = dsInstLdgr.Tables(0).NewRow()
                                    dsInstLdgr.Tables(0).Rows.Add(Dr)
                                    With dsInstLdgr.Tables(0).Rows(dsInstLdgr.Tables(0).Rows.Count - 1)
                                        .Item("OptnType") = dsGLHd.Tables(0).Rows(intGLHD).Item("OptnType")
                                        .Item("OptnTypeID") = dsGLHd.Tables(0).Rows(intGLHD).Item("OptnTypeID")
                                        .Item("OptnName") = dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadName")
                                        .Item("OptnID") = dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadID")
                                        .Item("TxnType") = dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadIdCD")
                                        .Item("SetlmntID") = dsMain.Tables(0).Rows(intBsns).Item("Option")
                                        .Item("ContraOprtnID") = dsMain.Tables(0).Rows(intBsns).Item("AOprtnID")
                                        .Item("SetlmntOptnName") = dsMain.Tables(0).Rows(intBsns).Item("HeadName")
                                        ' Amount is the raw value of the column named by the GL
                                        ' head, not a converted number.
                                        .Item("Amount") = dsMain.Tables(0).Rows(intBsns).Item(dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadName"))
                                        .Item("TxnID") = strTxnID
                                        .Item("FASTxnID") = strFASTxnID
                                        .Item("TxnBrID") = dsMain.Tables(0).Rows(intBsns).Item("TxnBranch")
                                        .Item("TxnPrdID") = dsMain.Tables(0).Rows(intBsns).Item("TxnProduct")
                                        .Item("TxnACNo") = dsMain.Tables(0).Rows(intBsns).Item("TxnACNo")
                                        .Item("TxnJVNo") = strJVNo
                                        .Item("TxnChqNo") = dsMain.Tables(0).Rows(intBsns).Item("TxnChqNo")
                                        ' Non-null dates go through Convert.ToString with the
                                        ' hi-IN culture, which formats date values and returns
                                        ' strings unchanged; a DBNull date is copied as DBNull.
                                        ' The same handling applies to the value and availability
                                        ' dates.
                                        If dsMain.Tables(0).Rows(intBsns).IsNull("TxnChqDt") = False Then
                                            .Item("TxnChqDt") = Convert.ToString(dsMain.Tables(0).Rows(intBsns).Item("TxnChqDt"), cul)
                                        Else
                                            .Item("TxnChqDt") = dsMain.Tables(0).Rows(intBsns).Item("TxnChqDt")
                                        End If
                                        .Item("TxnDraweeBnk") = dsMain.Tables(0).Rows(intBsns).Item("TxnDraweeBnk")
                                        .Item("TxnDraweeBrn") = dsMain.Tables(0).Rows(intBsns).Item("TxnDraweeBrn")
                                        .Item("TxnInFavourof") = dsMain.Tables(0).Rows(intBsns).Item("TxnInFavour")

                                        If dsMain.Tables(0).Rows(intBsns).IsNull("ValueDt") = False Then
                                            .Item("ValueDt") = Convert.ToString(dsMain.Tables(0).Rows(intBsns).Item("ValueDt"), cul)
                                        Else
                                            .Item("ValueDt") = dsMain.Tables(0).Rows(intBsns).Item("ValueDt")
                                        End If

                                        If dsMain.Tables(0).Rows(intBsns).IsNull("AvailDt") = False Then
                                            .Item("AvailDt") = Convert.ToString(dsMain.Tables(0).Rows(intBsns).Item("AvailDt"), cul)
                                        Else
                                            .Item("AvailDt") = dsMain.Tables(0).Rows(intBsns).Item("AvailDt")
                                        End If

                                        '------Xml Enoding the Narration-----------'
                                        .Item("Narration") = objEncodr.Encode(dsMain.Tables(0).Rows(intBsns).Item("Narration"))

                                        .Item("HdrUnqID") = dsMain.Tables(0).Rows(intBsns).Item("HdrUnqID")
                                        .Item("InsGrpSlNo") = dsMain.Tables(0).Rows(intBsns).Item("InsGrpSlNo")
                                        .Item("GrdRecStatus") = dsMain.Tables(0).Rows(intBsns).Item("GrdRecStatus")
                                        ' Realisation fields and TxnIDSubSlNo start empty, and the
                                        ' main-ledger group fields start at 0 for these generated
                                        ' rows.
                                        .Item("Realised") = ""
                                        .Item("RealisedDt") = ""
                                        .Item("TxnIDSubSlNo") = ""
                                        .Item("MnLdgrInsGrpID") = 0
                                        .Item("MnLdgrInsGrpSlNo") = 0
                                        .Item("Ldgr") = "IBT"
                                    End With
                                    intcnt = intcnt + 1
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            Return objTdll.FnXMLInAttrFrmt(dsInstLdgr)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same pivot as FnGenInsLdgrDet, but producing voucher rows. GLHeadIdCD picks the side: 'C'
    ''' fills CrAmt and 'D' fills DrAmt with the other set to 0, and any other code leaves both at
    ''' 0. Example: code 'D' with an amount of 250 gives DrAmt 250 and CrAmt 0.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, ByVal strOprBrID As String, ByVal strJVNo As String) As String
        Dim scnt As Integer
        Try
            Dim dsMain As New DataSet, dsGLHd As New DataSet, dsInstLdgr As New DataSet, Dr As DataRow
            dsMain = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGLHd = objTdll.FnXMLToDS(strGLHeadXML, "")
            Dim intBsns As Integer = dsMain.Tables(0).Rows.Count, intGLHD As Integer = dsGLHd.Tables(0).Rows.Count
            ' This rebuilds the shared DsFas field, so any voucher rows still held there from an
            ' entry method are discarded.
            FnInitDSForFAS(DsFas)
            If Not intBsns = 0 And Not intGLHD = 0 Then
                For intBsns = 0 To dsMain.Tables(0).Rows.Count - 1
                    If dsMain.Tables(0).Rows(intBsns).Item("HdrUnqID") = strHdrUnqID Then
                        For intGLHD = 0 To dsGLHd.Tables(0).Rows.Count - 1
                            If Not IsDBNull(dsMain.Tables(0).Rows(intBsns).Item(dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadName"))) Then
                                If Not CDbl(dsMain.Tables(0).Rows(intBsns).Item(dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadName"))) = 0 Then
                                    Dr = DsFas.Tables(0).NewRow()
                                    DsFas.Tables(0).Rows.Add(Dr)
                                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                                        .Item("OprtngBrID") = strOprBrID
                                        .Item("VchType") = dsMain.Tables(0).Rows(intBsns).Item("VchType")
                                        .Item("VchNo") = strJVNo
                                        .Item("PrdID") = dsMain.Tables(0).Rows(intBsns).Item("PrdID")
                                        .Item("GLHeadID") = dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadID")
                                        .Item("AcctID") = dsMain.Tables(0).Rows(intBsns).Item("AcctID")
                                        .Item("AcctBrID") = dsMain.Tables(0).Rows(intBsns).Item("BrID")

                                        If dsMain.Tables(0).Rows(intBsns).IsNull("ValueDt") = False Then
                                            .Item("ValDt") = Convert.ToString(dsMain.Tables(0).Rows(intBsns).Item("ValueDt"), cul)
                                        Else
                                            .Item("ValDt") = dsMain.Tables(0).Rows(intBsns).Item("ValueDt")
                                        End If

                                        If dsMain.Tables(0).Rows(intBsns).IsNull("AvailDt") = False Then
                                            .Item("AvalDt") = Convert.ToString(dsMain.Tables(0).Rows(intBsns).Item("AvailDt"), cul)
                                        Else
                                            .Item("AvalDt") = dsMain.Tables(0).Rows(intBsns).Item("AvailDt")
                                        End If
                                        .Item("TxnType") = dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadIdCD")
                                        If dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadIdCD") = "C" Then
                                            .Item("CrAmt") = dsMain.Tables(0).Rows(intBsns).Item(dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadName"))
                                        Else
                                            .Item("CrAmt") = 0
                                        End If
                                        If dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadIdCD") = "D" Then
                                            .Item("DrAmt") = dsMain.Tables(0).Rows(intBsns).Item(dsGLHd.Tables(0).Rows(intGLHD).Item("GLHeadName"))
                                        Else
                                            .Item("DrAmt") = 0
                                        End If
                                        ' Currency is read from a CyID column of the main XML
                                        ' here, while FnBuildFASRecs reads CyFK from dsBsns.
                                        .Item("CyID") = dsMain.Tables(0).Rows(intBsns).Item("CyID")
                                        '------Xml Enoding the Narration-----------'
                                        .Item("Narration") = objEncodr.Encode(dsMain.Tables(0).Rows(intBsns).Item("Narration"))
                                        .Item("InitFrom") = "IBR"
                                    End With
                                    scnt = scnt + 1
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            Return objTdll.FnXMLInAttrFrmt(DsFas)
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Fills dsGLHD for main row HdrID. For each settlement row with the same HdrUnqID it fetches
    ''' the amount split, merges the appropriation XML and loads the option rows. It then appends
    ''' one dsGLHD row per option, carrying the option's and the settlement's columns plus the
    ''' matching amount. StrSetlmntID and StrLclRet are overwritten as side effects.
    ''' </summary>
    Private Function FnBuildDetlXML(ByVal HdrID As Integer, ByVal OprtnType As String)
        Dim Dr As DataRow
        Dim intSetlRow, intStrtRow As Integer
        Try
            intStrtRow = 0
            intSetlRow = 0
            dsTXNAmt = New DataSet
'----------------------Selection of settlement option of passed operation
            For intSetlRow = 0 To DsSetlmnt.Tables(0).Rows.Count - 1
                ' Only settlement rows whose HdrUnqID equals that of main row HdrID are processed;
                ' with no match dsGLHD stays empty and the main row gets no detail or voucher
                ' lines.
                If dsBsns.Tables(0).Rows(HdrID).Item("HdrUnqID") = DsSetlmnt.Tables(0).Rows(intSetlRow).Item("HdrUnqID") Then

                    ' Requests the split of this settlement's TxnAmount across option types for
                    ' the account, product, branch and operation; each row of the result pairs an
                    ' OptnTypeID with its OptnAmt.
                    dsTXNAmt = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsBsns.Tables(0).Rows(HdrID).Item("AcctID"), dsBsns.Tables(0).Rows(HdrID).Item("PrdID"), dsBsns.Tables(0).Rows(HdrID).Item("BrID"), DsSetlmnt.Tables(0).Rows(intSetlRow).Item("TxnAmount"), dsBsns.Tables(0).Rows(HdrID).Item("OprID"), strBusnDt, DsSetlmnt.Tables(0).Rows(intSetlRow).Item("ValueDt"), OprtnType, ""), "")
                    ' The first result becomes StrOppApprXML as it is. Each later one has its
                    ' opening <Apprptn> tag removed and takes the place of the accumulated closing
                    ' tag, so all items end up under one root. Example: '<Apprptn>A</Apprptn>'
                    ' then '<Apprptn>B</Apprptn>' gives '<Apprptn>AB</Apprptn>'.
                    If StrOppApprXML = "" Then
                        StrOppApprXML = objTdll.FnXMLInAttrFrmt(dsTXNAmt)
                    Else
                        Dim Apptag As String = objTdll.FnXMLInAttrFrmt(dsTXNAmt).Replace("<Apprptn>", "")
                        StrOppApprXML = StrOppApprXML.Replace("</Apprptn>", Apptag)
                    End If
                    DsTest = New DataSet

                    StrSetlmntID = DsSetlmnt.Tables(0).Rows(intSetlRow).Item("SetlmntID")

                    ' Cash ('CSH') and 'BRS' main ledgers take their options from the banking
                    ' system object, and other ledgers use FnGetGLHeadDetl; in both cases element
                    ' 1 is parsed as the options XML only when the status is '-1'.
                    If dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "CSH" Or dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "BRS" Then
                        StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUniqueID, strOprID, StrSetlmntID)
                    Else
                        StrLclRet = FnGetGLHeadDetl(strUniqueID, strOprID, StrSetlmntID, "")
                    End If

                    If StrLclRet(0) = "-1" Then
                        DsTest = objTdll.FnXMLToDS(StrLclRet(1), "")
                    End If

                    Dim intRow As Integer = 0
                    ' intDTest indexes dsGLHD starting at intStrtRow, while intRow indexes DsTest
                    ' from 0. Example: a first match with 3 options fills rows 0-2 and sets
                    ' intStrtRow to 3; a second match with 2 options fills rows 3-4 from DsTest
                    ' rows 0-1.
                    For intDTest As Integer = intStrtRow To DsTest.Tables(0).Rows.Count + intStrtRow - 1
                        Dr = dsGLHD.Tables(0).NewRow
                        dsGLHD.Tables(0).Rows.Add(Dr)

                        ' Copies every option column, then every settlement column, into the new
                        ' row. FnAssignToDS adds missing columns only while writing row 0, so
                        ' later rows rely on the first batch's columns. A settlement column with
                        ' the same name as an option column overwrites the option's value.
                        For intDTestClmns As Integer = 0 To DsTest.Tables(0).Columns.Count - 1
                            FnAssignToDS(dsGLHD, DsTest.Tables(0).Columns(intDTestClmns).ToString, DsTest.Tables(0).Rows(intRow).Item(intDTestClmns), intDTest, "Y")
                        Next

                        For intDsSetlmntClmns As Integer = 0 To DsSetlmnt.Tables(0).Columns.Count - 1
                            FnAssignToDS(dsGLHD, DsSetlmnt.Tables(0).Columns(intDsSetlmntClmns).ToString, DsSetlmnt.Tables(0).Rows(intSetlRow).Item(intDsSetlmntClmns), intDTest, "Y")
                        Next

                        ' TxnAmount defaults to '0' and takes the OptnAmt of any split row with
                        ' the same OptnTypeID, the last match winning; rows left at 0 are later
                        ' dropped by FnAssignDetlDS and FnBuildFASRecs.
                        dsGLHD.Tables(0).Rows(intDTest).Item("TxnAmount") = "0"
                        For intTxnClmns As Integer = 0 To dsTXNAmt.Tables(0).Rows.Count - 1
                            If dsTXNAmt.Tables(0).Rows(intTxnClmns).Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intDTest).Item("OptnTypeID") Then
                                dsGLHD.Tables(0).Rows(intDTest).Item("TxnAmount") = dsTXNAmt.Tables(0).Rows(intTxnClmns).Item("OptnAmt")
                            End If
                        Next
                        intRow += 1
                    Next

                    ' The next matched settlement appends its option rows after the rows already
                    ' added.
                    intStrtRow = dsGLHD.Tables(0).Rows.Count
                    intSlno += 1
                    Continue For
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns each non-zero dsGLHD row of the current main row into one voucher row in DsFas, which
    ''' FnInitDSForFAS must have just set up. GLHeadIDCD picks the side ('D' to DrAmt, 'C' to CrAmt,
    ''' the other side 0), and the account data and JV number come from dsBsns row HdrID. The XML is
    ''' also kept in strVchEntry.
    ''' </summary>
    Private Function FnBuildFASRecs(ByVal HdrID As Integer)
        Dim Dr As DataRow
        Dim intGLRow As Integer
        Try
            intiFAS = 0
            For intGLRow = 0 To dsGLHD.Tables(0).Rows.Count - 1
                If Not CDbl(dsGLHD.Tables(0).Rows(intGLRow).Item("TxnAmount")) = 0 Then
                    ' The row is added to TransactionDetails and filled through Tables(0), which
                    ' is the same table because DsFas has only one.
                    Dr = DsFas.Tables("TransactionDetails").NewRow
                    DsFas.Tables("TransactionDetails").Rows.Add(Dr)
                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)
                        .Item("OprtngBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                        .Item("VchType") = dsGLHD.Tables(0).Rows(intGLRow).Item("VchType")
                        .Item("VchNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")
                        .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(intGLRow).Item("GLHeadID")
                        .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                        If dsGLHD.Tables(0).Rows(intGLRow).IsNull("ValueDt") = False Then
                            .Item("ValDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intGLRow).Item("ValueDt"), cul)
                        Else
                            .Item("ValDt") = dsGLHD.Tables(0).Rows(intGLRow).Item("ValueDt")
                        End If

                        If dsGLHD.Tables(0).Rows(intGLRow).IsNull("AvailDt") = False Then
                            .Item("AvalDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intGLRow).Item("AvailDt"), cul)
                        Else
                            .Item("AvalDt") = dsGLHD.Tables(0).Rows(intGLRow).Item("AvailDt")
                        End If
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intGLRow).Item("GLHeadIDCD")
                        If dsGLHD.Tables(0).Rows(intGLRow).Item("GLHeadIDCD") = "D" Then
                            .Item("DrAmt") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnAmount")
                        Else
                            .Item("DrAmt") = 0
                        End If

                        If dsGLHD.Tables(0).Rows(intGLRow).Item("GLHeadIDCD") = "C" Then
                            .Item("CrAmt") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnAmount")
                        Else
                            .Item("CrAmt") = 0
                        End If
                        .Item("CyID") = dsBsns.Tables(0).Rows(HdrID).Item("CyFK")
                        ' A DBNull narration becomes an empty string instead of being passed to
                        ' the encoder.
                        If dsGLHD.Tables(0).Rows(intGLRow).IsNull("Narration") = True Then
                            .Item("Narration") = ""
                        Else
                            '------Xml Enoding the Narration-----------'
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(intGLRow).Item("Narration"))
                        End If
                        .Item("InitFrom") = "IBR"
                    End With
                    intiFAS = intiFAS + 1
                End If
            Next
            strVchEntry = objTdll.FnXMLInAttrFrmt(DsFas)
            Return strVchEntry
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the DataSet passed ByRef with one empty TransactionDetails table whose columns are
    ''' all strings, so amounts and dates are held as text; called with the DsFas field, it resets
    ''' the shared voucher set.
    ''' </summary>
    Private Function FnInitDSForFAS(ByRef DsFas As DataSet)
        Dim col As DataColumnCollection
        Try
            DsFas = New DataSet
            DsFas.Tables.Add("TransactionDetails")
            col = DsFas.Tables(0).Columns
            With col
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
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fills the single header row from dsBsns row HdrID (default 0), the current strTxnID and
    ''' IntInsGrp, and returns it as attribute XML. It adds a row but always writes Rows(0), so
    ''' DsHdr must have just been initialised.
    ''' </summary>
    Private Function FnAssignHdrDS(ByVal StrAppTag As String, Optional ByVal HdrID As Integer = 0)
        Dim Dr As DataRow
        Dim StrRet As String
        Try
            Dr = DsHdr.Tables("HeaderLdgr").NewRow()
            DsHdr.Tables("HeaderLdgr").Rows.Add(Dr)
            With DsHdr.Tables(0).Rows(0)
                .Item("BrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                .Item("OprBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = dsBsns.Tables(0).Rows(HdrID).Item("FASTxnID")
                .Item("InsGrpID") = IntInsGrp
                .Item("JVNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")
                .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(HdrID).Item("GrdRecStatus")
                .Item("OprType") = dsBsns.Tables(0).Rows(HdrID).Item("OprType")
                .Item("OprID") = dsBsns.Tables(0).Rows(HdrID).Item("OprID")
                .Item("TxnSrc") = dsBsns.Tables(0).Rows(HdrID).Item("TxnSrc")
                .Item("BusnsDt") = dsBsns.Tables(0).Rows(HdrID).Item("BusnsDt")
                .Item("IBTNo") = dsBsns.Tables(0).Rows(HdrID).Item("IBTNo")
                .Item("OrgEntry") = dsBsns.Tables(0).Rows(HdrID).Item("OrgEntry")
                .Item("ResEntry") = dsBsns.Tables(0).Rows(HdrID).Item("ResEntry")
                .Item("ShowToHO") = dsBsns.Tables(0).Rows(HdrID).Item("ShowToHO")
                .Item("ShowToResBr") = dsBsns.Tables(0).Rows(HdrID).Item("ShowToResBr")

                .Item("CrtdDt") = dsBsns.Tables(0).Rows(HdrID).Item("CrtdDt")
                .Item("CrtdBy") = dsBsns.Tables(0).Rows(HdrID).Item("CrtdBy")
                .Item("CyFK") = dsBsns.Tables(0).Rows(HdrID).Item("CyFK")

                .Item("MnLdgrInsGrpID") = dsBsns.Tables(0).Rows(HdrID).Item("MnLdgrInsGrpID")
                .Item("MnLdgrInsGrpSlNo") = dsBsns.Tables(0).Rows(HdrID).Item("MnLdgrInsGrpSlNo")
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = "IBR"
                .Item("RVersion") = ""
                ' 'N' leaves the header pending, with no approver, SendToEdit 'Y' and Reject
                ' empty; any other tag marks it approved and copies approver and approval date
                ' from the input row.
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
            ' Named NewDataSet so the serialized root element matches the detail and voucher XML
            ' that are parsed back later.
            DsHdr.DataSetName = "NewDataSet"
            StrRet = objTdll.FnXMLInAttrFrmt(DsHdr)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the ByRef DataSet with an empty table renamed to HeaderLdgr, so FnAssignHdrDS can
    ''' find it by name. InsGrpID and the two main-ledger group columns are Int32, so values written
    ''' there must convert to integers.
    ''' </summary>
    Private Function FnInitHdrDS(ByRef DsHdr As DataSet)

        Dim col As DataColumnCollection
        Try
            DsHdr = New DataSet
            DsHdr.Tables.Add("Table")
            DsHdr.Tables(0).TableName = "HeaderLdgr"
            col = DsHdr.Tables(0).Columns
            With col
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
                .Add("TxnID", System.Type.GetType("System.String"))
                .Add("FASTxnID", System.Type.GetType("System.String"))
                .Add("InsGrpID", System.Type.GetType("System.Int32"))
                .Add("JVNo", System.Type.GetType("System.String"))
                .Add("GrdRecStatus", System.Type.GetType("System.String"))
                .Add("OprType", System.Type.GetType("System.String"))
                .Add("OprID", System.Type.GetType("System.String"))
                .Add("TxnSrc", System.Type.GetType("System.String"))
                .Add("BusnsDt", System.Type.GetType("System.String"))
                .Add("IBTNo", System.Type.GetType("System.String"))
                .Add("OrgEntry", System.Type.GetType("System.String"))
                .Add("ResEntry", System.Type.GetType("System.String"))
                .Add("ShowToHO", System.Type.GetType("System.String"))
                .Add("ShowToResBr", System.Type.GetType("System.String"))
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
    ''' Builds one DetailLdgr row per dsGLHD row with a non-zero TxnAmount and returns them as
    ''' attribute XML. dsGLHD must contain every column read here, including the Txn*, InstPost,
    ''' Realised and HdrUnqID columns that FnBuildDetlXML copies from the option and settlement
    ''' rows.
    ''' </summary>
    Private Function FnAssignDetlDS()
        Dim Dr As DataRow
        Dim intGLRow, intRecCnt As Integer
        Dim StrRet As String
        Try
            intRecCnt = 0
            For intGLRow = 0 To dsGLHD.Tables(0).Rows.Count - 1
                If Not CDbl(dsGLHD.Tables(0).Rows(intGLRow).Item("TxnAmount")) = 0 Then
                    Dr = dsResult.Tables("DetailLdgr").NewRow()
                    dsResult.Tables("DetailLdgr").Rows.Add(Dr)
                    With dsResult.Tables(0).Rows(dsResult.Tables("DetailLdgr").Rows.Count - 1)
                        .Item("OptnType") = dsGLHD.Tables(0).Rows(intGLRow).Item("OptnType")
                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intGLRow).Item("OptnTypeID")
                        .Item("OptnName") = dsGLHD.Tables(0).Rows(intGLRow).Item("GLHeadName")
                        .Item("OptnID") = dsGLHD.Tables(0).Rows(intGLRow).Item("GLHeadID")
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(intGLRow).Item("GLHeadIdCD")
                        ' Numbered by position in dsGLHD, not among the kept rows, so skipped zero
                        ' rows leave gaps. Example: row 0 with amount 0 and row 1 with amount 500
                        ' give one detail row with TxnIDSubSlNo 2.
                        .Item("TxnIDSubSlNo") = intGLRow + 1
                        .Item("SetlmntID") = dsGLHD.Tables(0).Rows(intGLRow).Item("SetlmntID")
                        .Item("SetlmntOptnName") = dsGLHD.Tables(0).Rows(intGLRow).Item("SetlmntOptnName")
                        .Item("Amount") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnAmount")
                        ' TxnID comes from the field, while FASTxnID and GrdRecStatus come from
                        ' the GL head row.
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = dsGLHD.Tables(0).Rows(intGLRow).Item("FASTxnID")
                        .Item("GrdRecStatus") = dsGLHD.Tables(0).Rows(intGLRow).Item("GrdRecStatus")
                        .Item("ContraOprtnID") = dsGLHD.Tables(0).Rows(intGLRow).Item("ContraOprtnID")
                        If dsGLHD.Tables(0).Rows(intGLRow).IsNull("ValueDt") = False Then
                            .Item("ValueDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intGLRow).Item("ValueDt"), cul)
                        Else
                            .Item("ValueDt") = dsGLHD.Tables(0).Rows(intGLRow).Item("ValueDt")
                        End If
                        If dsGLHD.Tables(0).Rows(intGLRow).IsNull("AvailDt") = False Then
                            .Item("AvailDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intGLRow).Item("AvailDt"), cul)
                        Else
                            .Item("AvailDt") = dsGLHD.Tables(0).Rows(intGLRow).Item("AvailDt")
                        End If

                        ' A DBNull narration becomes an empty string instead of being passed to
                        ' the encoder.
                        If dsGLHD.Tables(0).Rows(intGLRow).IsNull("Narration") = True Then
                            .Item("Narration") = ""
                        Else
                            '------Xml Enoding the Narration-----------'
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(intGLRow).Item("Narration"))
                        End If

                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnBrID")
                        ' The JV number is the field the entry method sets per row, not a value
                        ' from dsGLHD.
                        .Item("TxnJVNo") = strJVNo
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnBrID")
                        .Item("TxnPrdID") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnPrdID")
                        .Item("TxnACNo") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnACNo")
                        .Item("TxnChqNo") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnChqNo")
                        If dsGLHD.Tables(0).Rows(intGLRow).IsNull("TxnChqDt") = False Then
                            .Item("TxnChqDt") = Convert.ToString(dsGLHD.Tables(0).Rows(intGLRow).Item("TxnChqDt"), cul)
                        Else
                            .Item("TxnChqDt") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnChqDt")
                        End If
                        .Item("TxnDraweeBnk") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnDraweeBrn")
                        .Item("TxnInFavourof") = dsGLHD.Tables(0).Rows(intGLRow).Item("TxnInFavourof")
                        .Item("InstPost") = dsGLHD.Tables(0).Rows(intGLRow).Item("InstPost")
                        .Item("Realised") = dsGLHD.Tables(0).Rows(intGLRow).Item("Realised")
                        .Item("RealisedDt") = dsGLHD.Tables(0).Rows(intGLRow).Item("RealisedDt")
                        .Item("HdrUnqID") = dsGLHD.Tables(0).Rows(intGLRow).Item("HdrUnqID")
                        .Item("InsGrpSlNo") = dsGLHD.Tables(0).Rows(intGLRow).Item("InsGrpSlNo")
                        .Item("MnLdgrInsGrpID") = dsGLHD.Tables(0).Rows(intGLRow).Item("MnLdgrInsGrpID")
                        .Item("MnLdgrInsGrpSlNo") = dsGLHD.Tables(0).Rows(intGLRow).Item("MnLdgrInsGrpSlNo")
                        .Item("Ldgr") = "IBR"
                    End With
                    intRecCnt = intRecCnt + 1
                End If
            Next
            dsResult.DataSetName = "NewDataSet"
            dsResult.Tables(0).TableName = "DetailLdgr"
            StrRet = objTdll.FnXMLInAttrFrmt(dsResult)
            Return StrRet
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the ByRef DataSet with an empty DetailLdgr table; every column is a string except
    ''' the three Int32 group and serial columns.
    ''' </summary>
    Private Function FnInitDetlDS(ByRef dsResult As DataSet)
        Dim col As DataColumnCollection

        Try
            dsResult = New DataSet
            dsResult.Tables.Add("DetailLdgr")
            col = dsResult.Tables(0).Columns
            With col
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
                .Add("ContraOprtnID", System.Type.GetType("System.String"))
                .Add("GrdRecStatus", System.Type.GetType("System.String"))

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
                .Add("InstPost", System.Type.GetType("System.String"))
                .Add("Realised", System.Type.GetType("System.String"))
                .Add("RealisedDt", System.Type.GetType("System.String"))
                .Add("HdrUnqID", System.Type.GetType("System.String"))
                .Add("InsGrpSlNo", System.Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpID", System.Type.GetType("System.Int32"))
                .Add("MnLdgrInsGrpSlNo", System.Type.GetType("System.Int32"))
                .Add("Ldgr", System.Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes a string value into column ItmName. When RowID is 0 the column is first added as
    ''' String if missing; for other rows it must already exist. IsThisRw 'Y' writes only row RowID
    ''' and any other value writes every row. An empty value writes nothing, leaving the earlier
    ''' content or DBNull.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, ByVal RowID As Integer, Optional ByVal IsThisRw As String = "Y")
        Try
            If RowID = 0 Then
                If Not DSet.Tables(0).Columns.Contains(ItmName) Then DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            End If
            If IsThisRw = "Y" Then
                If Not ItmVal = "" Then
                    DSet.Tables(0).Rows(RowID).Item(ItmName) = ItmVal.ToString
                End If
            Else
                For introw As Integer = 0 To DSet.Tables(0).Rows.Count - 1
                    If Not ItmVal = "" Then
                        DSet.Tables(0).Rows(introw).Item(ItmName) = ItmVal.ToString
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' At row 0 it always adds the column, so Add throws if the column already exists; it writes
    ''' even an empty value.
    ''' </summary>
    Private Function FnAssignToDS1(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, ByVal RowID As Integer)
        Try
            If RowID = 0 Then DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            DSet.Tables(0).Rows(RowID).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses the business date with hi-IN rules and stores it back into the string parameter
    ''' through VB's Date-to-String conversion. Returns element 1 of the voucher-entry object's
    ''' transaction ID reply.
    ''' </summary>
    Private Function FnReturnTxnID(ByVal strUniqueID As String, ByVal strPurpose As String, ByVal strOprBrID As String, ByVal strBusnDt As String) As String
        Try
            Dim ResultArray() As String
            strBusnDt = Convert.ToDateTime(strBusnDt, cul)
            ResultArray = objVchEntry.FuncGetTxnID(strUniqueID, strPurpose, strOprBrID, strBusnDt)
            Return ResultArray(1)
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "Dependencies on Utility"
    ''' <summary>
    ''' Draws the next number for a purpose and branch. If the current-value reply has a table with
    ''' at least one row, SetNextValue is called and the Value of the first row of its reply is
    ''' returned. A reply with no tables, or with an empty table, returns Nothing.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strPurpose As String, ByVal strBrID As String)
        Dim ldsAutoNum As DataSet
        Dim ldsAutoNumRet As DataSet
        Dim strAutoGenNum As String
        Try
            ldsAutoNum = New DataSet
            ldsAutoNumRet = New DataSet
            With objseq
                ldsAutoNum = objTdll.FnXMLToDS(.GetNextValue(strUniqueID, strPurpose, strBrID), "")
                If ldsAutoNum.Tables.Count > 0 Then
                    If ldsAutoNum.Tables(0).Rows.Count > 0 Then
                        ldsAutoNumRet = objTdll.FnXMLToDS(.SetNextValue(strUniqueID, strAutoGenNum, strPurpose, "", strBrID), "")
                        Return ldsAutoNumRet.Tables(0).Rows(0).Item("Value")
                    End If
                Else
                    Exit Function
                End If
            End With
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Serializes a DataSet with every column of every table mapped to an attribute, so each row
    ''' becomes one element carrying its values as attributes. The mapping change stays on the
    ''' passed DataSet, and a DataSet with no tables makes Tables(0) throw.
    ''' </summary>
    Private Function FnXMLInAttrFrmt(ByVal Dset As DataSet) As String
        Try

            Dim mDc As New DataColumn, i As Integer
            For i = 0 To Dset.Tables.Count - 1
                For Each mDc In Dset.Tables(i).Columns
                    mDc.ColumnMapping = MappingType.Attribute
                Next
            Next

            ' Tables(0).DataSet is the DataSet itself, so GetXml covers all of its tables, for
            ' example both header and detail in the entry methods.
            Return Dset.Tables(0).DataSet.GetXml
        Catch
            Throw
        End Try
    End Function

End Class
