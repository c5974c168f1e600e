' Builds ledger posting documents from a main business XML, with one row per header, and a
' settlement XML, then hands them to the objBnkSys gateway for insert ("NC"), modify ("MC") or
' approve ("A"). Each public entry point parses both XMLs into the shared fields dsBsns and
' DsSetlmnt. It then loops over the header rows: per row it rebuilds DsHdr and dsResult, copies
' the settlement rows into dsGLHD and sets intHdrID and strTxnID. Only after that do
' FnAssignHdrDS, FnAssignDetlDS and FnBuildFASRecs run, reading those fields by row index. Each
' header's HeaderLdgr plus DetailLdgr XML is appended both to one posting string and to a row of
' DsLdgr. In the insert and approve paths, demand-charge and interest-purpose calls may merge
' extra XML into the posting or stop the loop early. Because nearly all working state lives in
' instance fields, calls on one instance overwrite each other's data.
Imports System
Imports System.Xml
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports WELNONOFRW.FRW
Imports TTDataAccess.FRW
Imports System.Globalization

Partial Public Class clsIDHInstLdgrPosting
    ''' <summary>
    ''' Helper and data-access objects are created once per instance and reused by every call, so
    ''' each call reaches the same connection, sequence and encoder objects.
    ''' </summary>
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objVchEntry As New WELNONO.FAS.clsDAL_VoucherEntry
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objApprval As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objEncodr As New WELNONOFRW.FRW.TTDeveloper.Encoder
    Dim objBRVld As New WELNONO.BRValidation.ClsBRValidation
    Dim ObjApprptn As New WELNONO.DALAppropriation.clsDALAppropriation
    Dim ObjCtoLdgr As New clsCommonToLdgr
    Dim objDmdChrg As New clsDmdChrgCalc
    Dim objBnkSys As New WELNONO.DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Every date copied into header, detail and FAS rows is turned into text with Convert.ToString
    ''' under this culture, so the date strings follow its format, and user overrides are honoured
    ''' because of the True flag.
    ''' </summary>
    Dim cul As CultureInfo = New CultureInfo("hi-IN", True)
    ''' <summary>
    ''' colParam is rebuilt in FnSAM_sMnInstLdgrDet_SEL before each stored-procedure call. The
    ''' stored procedure reads its parameters by position.
    ''' </summary>
    Dim colParam As Collection
    Dim colParamName As Collection
    ''' <summary>
    ''' dsBsns holds the parsed main XML, one row per header, and helpers index it by the loop
    ''' counter. dsGLHD is a fresh copy of the settlement rows for the header being built, and
    ''' FnAssignDetlDS and FnBuildFASRecs filter it by HdrUnqID.
    ''' </summary>
    Dim dsBsns, dsGLHD, dsResult, dsobj As DataSet
    ''' <summary>
    ''' DsHdr receives a new HeaderLdgr schema from FnInitHdrDS for each header, and FnAssignHdrDS
    ''' always writes its row 0.
    ''' </summary>
    Dim DsHdr As DataSet
    Dim DsDet As DataSet
    Dim dsTXNAmt As DataSet
    ''' <summary>
    ''' DsFas is replaced through ByRef by FnInitDSForFAS and filled by FnBuildFASRecs or
    ''' FnGenFASInsLdgrDet. It must be re-initialised before each fill or rows pile up.
    ''' </summary>
    Dim DsFas As DataSet
    Dim DsSetlmnt As DataSet
    Dim DsHdrUnqId As DataSet
    Dim DsApproval As DataSet
    Dim DsSetl As DataSet
    Dim DsTest As DataSet
    Dim drFlds As DataRow
    ''' <summary>
    ''' DsLdgr has one table, DTbl, with a single string column DSet. Each header adds one row
    ''' holding that header's posting XML, and the whole table goes to the gateway together with the
    ''' joined posting string.
    ''' </summary>
    Dim DsLdgr As DataSet
    Dim DsChrgXMlDS As DataSet          '' DMD CHRG XML DS
    Dim DSChrgID As DataSet             ' WILL HOLD DEMAND CHARGE PRDCHRGID FOR PASSING TO DAL 
    ''' <summary>
    ''' Only FnBuildDetlXML advances this counter. FnAssignDetlDS declares a local of the same name,
    ''' which hides the field there.
    ''' </summary>
    Dim intSlno As Integer = 1
    Dim intRet As Integer = -1
    ''' <summary>
    ''' FnAssignDetlDS resets this to 0 and sums the detail amounts of the current header into it.
    ''' The insert and approve loops then pass it to the interest-purpose call for that same header.
    ''' </summary>
    Dim dblTotal As Double
    Dim strActMnuId As String               '' ACTUAL MENU ID OF TRANSFER OPRTN
    Dim StrChrg As String                   '' CHRG STRING
    Dim StrChrgXML As String                '' CHRGS STRING XML
    ''' <summary>
    ''' Only index 0 is written, copied from a demand-charge result of "0" just before the loop
    ''' ends.
    ''' </summary>
    Dim StrRet(2) As String
    Dim intiFAS As Integer
    Dim intResult, p_Result, intBsns, intGLHD, intcnt As Integer
    ''' <summary>
    ''' HdrUnqID of the header row now being processed. dsGLHD rows are matched against it, so it
    ''' must be set before FnAssignDetlDS or FnBuildFASRecs runs.
    ''' </summary>
    Dim intHdrID As Integer
    Dim IntIGrpSlNo As Integer
    Dim strHdrFldsList() As String
    ''' <summary>
    ''' StrLclRet carries the result code at index 0 and the message or XML at index 1 from each
    ''' external call in turn. StrLclRetIns is the four-slot array the public methods return.
    ''' </summary>
    Dim StrLclRet(2), StrOprType(), StrLclRetIns(3) As String
    Dim strOprID, strVchEntry, strUsrID, StrLogDt As String
    Dim StrAppTag, strOLdgr As String
    Dim strBusnDt, strOprBrID As String
    ''' <summary>
    ''' Declared as String, yet it holds the instalment group ID, taken either from the main XML or
    ''' from the "IGRP" sequence. FnAssignHdrDS writes it into both InsGrpID and MnLdgrInsGrpID.
    ''' </summary>
    Dim strBaln, IntInsGrp As String
    Dim strJVNo As String
    Dim strFASTxnID, StrSetlmntID As String
    Dim strMnLdgr As String
    Dim ScrCaptnSchema As String
    ''' <summary>
    ''' Set per header before FnAssignHdrDS and FnAssignDetlDS, which copy it into every TxnID they
    ''' write. It stays empty when no ID was obtained.
    ''' </summary>
    Dim strTxnID As String
    ''' <summary>
    ''' Copy of the caller's unique ID, so that private helpers can pass it on to data-access calls
    ''' without taking it as a parameter.
    ''' </summary>
    Dim strUniqueID As String
    ''' <summary>
    ''' Appropriation XML gathered across FnBuildDetlXML calls into one document. It starts as
    ''' Nothing, and VB's string comparison treats Nothing as equal to "".
    ''' </summary>
    Dim StrOppApprXML As String
#Region " Property Definations "

    '/**This property holds the Xml caption schema passed on to the posting gateway.
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Insert path. It parses both XMLs and takes the branch, date, user, language, ledger and JV
    ''' number from row 0. It then builds one HeaderLdgr and DetailLdgr document per header row and
    ''' calls the gateway in "NC" mode, unless a demand-charge or interest-purpose step returned
    ''' "0". The result is {"0", message, ""} when the final code is 0. Otherwise index 0 is "-1"
    ''' and index 1 holds the message, and when Apprv is "Y" index 2 holds the FAS XML and index 3
    ''' the next group serial.
    ''' </summary>
    Public Function FnInsertInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strbsnsDtls, strSetlmnt, strXMLDs As String
            Dim f As Integer
            Dim drRows As DataRow
            Dim dsTotXML, DsGLHdXML As DataSet
            Dim dtGlHdTbl As DataTable
            Dim strBldHdrXml, strBldGLHdXml As String
            Dim strPosting As String
            Dim strOprTyp, strVchMsg, strInsGrpID As String
            Dim strReplceData As String
            Dim StrRetOpr(2) As String
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            dsTotXML = New DataSet
            DsGLHdXML = New DataSet
            dtGlHdTbl = New DataTable
            strInsGrpID = ""
            dtGlHdTbl = New DataTable("Table")
            ' Reset because StrLclRet is a field. Without it, a "0" left by an earlier call would
            ' skip the gateway call after the loop.
            StrLclRet(0) = "-1"

            ' DsLdgr is rebuilt so that it only carries rows for this call's headers.
            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", System.Type.GetType("System.String"))
            ' Both XMLs are parsed into fields, so the helpers called in the loop can read them
            ' without parameters.
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            ' These call-level values come from row 0 only. Later rows' OprBrID, BusnsDt, CrtdBy,
            ' Lang and Ldgr are not read, so every header in one call is posted with the first
            ' row's values.
            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            Dim strFromInstTxn As String = dsBsns.Tables(0).Rows(0).Item("FrmIDH")
            Dim strLang As String = dsBsns.Tables(0).Rows(0).Item("Lang")
            strMnLdgr = dsBsns.Tables(0).Rows(0).Item("MnLdgr")
            strOLdgr = dsBsns.Tables(0).Rows(0).Item("Ldgr")
            strUniqueID = StrUnqID
            ' strJVNo is read later by FnAssignDetlDS and written into every detail row's TxnJVNo,
            ' for all headers.
            strJVNo = dsBsns.Tables(0).Rows(0).Item("JVNo")    '' JVNO COLLECT

            ' f still holds its default 0 here, so the group ID comes from the first row. A value
            ' of 0 means a new group number is drawn from the "IGRP" sequence for the operating
            ' branch. Any other value is reused, and every header in the call shares that group.
            If dsBsns.Tables(0).Rows(f).Item("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(f).Item("InsGrpID")
            End If
            strPosting = ""

            ''COnvert The Selected Values to Xml String
            ''XML String Conversion Is Done According to Requirement.

            For f = 0 To dsBsns.Tables(0).Rows.Count - 1
                ' strOprID is refreshed per row, so the demand-charge lookups further down use the
                ' current header's operation.
                strOprID = dsBsns.Tables(0).Rows(f).Item("OprID")
                ' The operation type is written into this row's OprType column of dsBsns.
                ' FnAssignHdrDS later reads it from there, so this write must come first.
                strOprTyp = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(f).Item("OprID"))
                ' intHdrID picks out which settlement rows in dsGLHD belong to this header.
                intHdrID = dsBsns.Tables(0).Rows(f).Item("HdrUnqID")
                ' Fresh schemas per header are required because FnAssignHdrDS always fills row 0
                ' and FnAssignDetlDS appends rows. Reusing them would carry the previous header's
                ' detail lines along.
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                FnAssignToDS(dsBsns, "OprType", strOprTyp, f)                                   ''Asiign Opr Type
                dsGLHD = New DataSet
                ' Each header starts from a clean copy of all settlement rows. The filters on
                ' HdrUnqID and non-zero Amount then keep only this header's lines.
                dsGLHD = DsSetlmnt.Copy()

                strTxnID = ""
                ' The ID key is the ledger code followed by "TXN", for example "CSHTXN" for ledger
                ' "CSH". Only when both the get call and the set call return "-1" does strTxnID
                ' take StrRetOpr(1). Any other outcome leaves it empty for this header.
                StrRetOpr = objBnkSys.FuncGetTxnID(StrUnqID, strOLdgr & "TXN", strOprBrID, strBusnDt)
                If StrRetOpr(0) = "-1" Then
                    StrRetOpr = objBnkSys.FuncSetTxnID(StrUnqID, strOLdgr & "TXN", strOprBrID, StrRetOpr(2), strBusnDt)
                    If StrRetOpr(0) = "-1" Then
                        strTxnID = StrRetOpr(1)                                                    ''Transaction ID purpose Value Is Set
                    End If
                End If

                ''Assign XML Values To HDR Dataset
                strBldHdrXml = FnAssignHdrDS(Apprv, f)
                ' Builds this header's detail lines from dsGLHD and recomputes dblTotal. A
                ' non-empty branch ID lets BRS ledgers give each inserted line its own BRDID
                ' number.
                strBldGLHdXml = FnAssignDetlDS(dsBsns.Tables(0).Rows(f).Item("BrID"), 1 + f)    ''Detl Data Set Conversion 
                ' FAS voucher lines are built only for approved postings that either came from an
                ' IDH transaction (FrmIDH "Y") or belong to a ledger other than IDH. For example,
                ' FrmIDH "N" with ledger "IDH" skips them. The inner XML of each header's
                ' NewDataSet is appended to strInsGrpID.
                If (strFromInstTxn = "Y" And Apprv = "Y") Or (Not strOLdgr = "IDH" And Apprv = "Y") Then
                    FnInitDSForFAS(DsFas)
                    strInsGrpID = strInsGrpID & objXMLMsg.GetTagValue(FnBuildFASRecs(f), "NewDataSet")
                End If

                ' The header and detail XML are parsed again so that both tables can be joined in
                ' one DataSet and serialised together.
                dsTotXML = objTdll.FnXMLToDS(strBldHdrXml, "")                                   ''Header Data Conversion
                DsGLHdXML = objTdll.FnXMLToDS(strBldGLHdXml, "")                                 ''Detl Data Conversion
                ' The detail table is copied because a DataTable can belong to only one DataSet at
                ' a time, and adding the original would throw.
                dtGlHdTbl = DsGLHdXML.Tables(0).Copy()
                dsTotXML.Tables.Add(dtGlHdTbl)
                ' Produces one NewDataSet document holding a HeaderLdgr element and this header's
                ' DetailLdgr elements, all as attributes.
                strReplceData = FnXMLInAttrFrmt(dsTotXML)
                ' Adds a new DTbl row and sets its DSet to this header's document. The merge step
                ' below may later overwrite this same row.
                drRows = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(drRows)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = strReplceData
                ' The posting string is a plain concatenation of each header's full NewDataSet
                ' document until the merge step rewrites it.
                strPosting = strPosting + strReplceData

                ' Demand charges and interest purpose are handled only for approved postings
                ' outside the IDH ledger.
                If Apprv = "Y" And Not strOLdgr = "IDH" Then

                    ' The transfer menu is looked up from the first detail line's ContraOprtnID
                    ' and SetlmntID, so the header needs at least one non-zero detail line here.
                    ' An empty menu ID skips the charge step.
                    strActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, DsGLHdXML.Tables("DetailLdgr").Rows(0).Item("ContraOprtnID"), DsGLHdXML.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))
                    If Not strActMnuId = "" Then
                        ' Resets the demand-charge dataset whose ITEMDET table is filled below.
                        ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                        StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strActMnuId, strOprID, DsGLHdXML.Tables("DetailLdgr").Rows(0).Item("SetlmntID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("BrID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("PrdID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("AcctID"), strBusnDt)

                        ' Only the first charge row returned is used. When no tables or no rows
                        ' come back, no charge is inserted for this header.
                        DSChrgID = objTdll.FnXMLToDS(StrChrg, "")
                        If DSChrgID.Tables.Count > 0 Then

                            If DSChrgID.Tables(0).Rows.Count > 0 Then
                                drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow
                                DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)
                                ' The ITEMDET row takes branch, product, account and currency from
                                ' the header, and amount and charge ID from the charge lookup.
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("BrID") = dsTotXML.Tables("HeaderLdgr").Rows(0).Item("BrID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdID") = dsTotXML.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("AcctID") = dsTotXML.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("CyID") = dsTotXML.Tables("HeaderLdgr").Rows(0).Item("CyFK")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("TxnAmount") = DSChrgID.Tables(0).Rows(0).Item("Amt")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdChrgID") = DSChrgID.Tables(0).Rows(0).Item("PrdChrgID")

                                ' The rows are cleared right after serialising, so the next header
                                ' starts with an empty ITEMDET and writes into row 0 again.
                                StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                                DsChrgXMlDS.Tables(0).Rows.Clear()
                                ' The demand charge is inserted for the header's account. The four
                                ' zero arguments and the empty last argument are passed as fixed
                                ' values.
                                StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, dsTotXML.Tables("HeaderLdgr").Rows(0).Item("BrID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("PrdID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("AcctID"), StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0, DSChrgID.Tables(0).Rows(0).Item("PrdChrgID"), "")
                                ' A result of "0" ends the loop at once. Because the gateway only
                                ' runs when StrLclRet(0) is not "0", this also skips posting, and
                                ' the method returns "0" with this message.
                                If StrLclRet(0) = "0" Then
                                    StrRet(0) = StrLclRet(0)
                                    strVchMsg = StrLclRet(1)
                                    Exit For
                                End If

                            End If

                        End If

                    End If
                    ' This is taken from the first row on the first pass only, and the increment
                    ' at the end of the loop gives each header its own serial for the
                    ' interest-purpose call. With a LstIGrpSlNo of 4 and two headers, the calls
                    ' get 5 and 6 and the method returns 7.
                    If f = 0 Then IntIGrpSlNo = dsBsns.Tables(0).Rows(0).Item("LstIGrpSlNo") + 1
                    ' The interest-purpose call uses this header's branch, product and account and
                    ' the first detail line's value date. It also receives dblTotal as summed by
                    ' FnAssignDetlDS for this header, the shared group and the current serial. A
                    ' "0" result ends the loop in the same way as a failed demand charge.
                    StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, strOprTyp, dsTotXML.Tables(0).Rows(0).Item("BrID"), dsTotXML.Tables(0).Rows(0).Item("PrdID"), dsTotXML.Tables(0).Rows(0).Item("AcctID"), strBusnDt, DsGLHdXML.Tables("DetailLdgr").Rows(0).Item("ValueDt"), strUsrID, dblTotal, strLang, IntInsGrp, IntIGrpSlNo)
                    If StrLclRet(0) = "0" Then
                        strVchMsg = StrLclRet(1)
                        Exit For
                    End If
                    If StrLclRet(0) = "0" Then
                        strVchMsg = StrLclRet(1)
                        Exit For
                    End If

                    ' A non-empty second value is XML that is placed ahead of everything posted so
                    ' far. For example, a returned "<NewDataSet><A/></NewDataSet>" with a posting
                    ' of "<NewDataSet><H/></NewDataSet>" becomes
                    ' "<NewDataSet><A/><H/></NewDataSet>". The last DTbl row then holds this whole
                    ' merged string, not only the current header.
                    If Not StrLclRet(1) = "" Then
                        Dim CoBsnsDs As DataSet
                        CoBsnsDs = New DataSet
                        StrLclRet(1) = Replace(StrLclRet(1), "</NewDataSet>", "")
                        strPosting = Replace(strPosting, "<NewDataSet>", "")
                        strPosting = Replace(strPosting, "</NewDataSet>", "")
                        Dim strVchMsg1 As String = StrLclRet(1)
                        strVchMsg1 = strVchMsg1 + strPosting
                        strVchMsg1 = strVchMsg1 + "</NewDataSet>"
                        strPosting = strVchMsg1
                        DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = strVchMsg1

                        Dim StrCoBsns As String
                        Dim AllBsnsDs As New DataSet
                        ' The merged posting is reparsed and its header and detail tables are
                        ' dropped, leaving only the tables the interest call added.
                        ' DataTableCollection.Remove throws if either table is missing.
                        AllBsnsDs = objTdll.FnXMLToDS(strPosting, "")
                        AllBsnsDs.Tables.Remove("HeaderLdgr")
                        AllBsnsDs.Tables.Remove("DetailLdgr")
                        If AllBsnsDs.Tables.Count > 0 Then
                            If AllBsnsDs.Tables.Contains("TransactionDetails") Then

                                ' These columns are dropped before the TransactionDetails XML
                                ' joins strInsGrpID. Columns.Remove throws if any of them is
                                ' absent from the returned XML.
                                AllBsnsDs.Tables("TransactionDetails").Columns.Remove("TxnID")
                                AllBsnsDs.Tables("TransactionDetails").Columns.Remove("TxnIdSubSlNo")
                                AllBsnsDs.Tables("TransactionDetails").Columns.Remove("BusnsDt")
                                AllBsnsDs.Tables("TransactionDetails").Columns.Remove("CrtdBy")
                                AllBsnsDs.Tables("TransactionDetails").Columns.Remove("CrtdDt")
                                AllBsnsDs.Tables("TransactionDetails").Columns.Remove("BrID")

                                AllBsnsDs.Tables("TransactionDetails").Columns.Remove("FASTxnID")
                                AllBsnsDs.Tables("TransactionDetails").Columns.Remove("BusnDt")
                                ' The NewDataSet wrapper is stripped, so strInsGrpID stays a flat
                                ' run of elements with no root, in the same way as the FAS
                                ' fragments added earlier.
                                StrCoBsns = AllBsnsDs.GetXml()
                                StrCoBsns = Replace(StrCoBsns, "<NewDataSet>", "")
                                StrCoBsns = Replace(StrCoBsns, "</NewDataSet>", "")

                                strInsGrpID = strInsGrpID + StrCoBsns
                            End If
                        End If

                    End If

                    ' Advanced once per approved non-IDH header. After the loop it holds the next
                    ' unused serial, which index 3 of the result reports.
                    IntIGrpSlNo = IntIGrpSlNo + 1
                End If

            Next

            ''Call ILP GateWay Routive
            ''Based on Return Value  Authorization/Approval Takes It Course.
            If Not StrLclRet(0) = "0" Then
                objBnkSys.ScrXmlCaption = ScrCaptnSchema
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, strOLdgr, strPosting, DsLdgr, Apprv, "NC", strOprID, strAppropXml, strLang, AllowOverride)
                strVchMsg = StrLclRet(1)
            End If

            ' StrLclRet(0) is compared with the number 0 through late binding, so "0" and "-1" are
            ' converted first. A non-zero code gives "-1" with the message. When Apprv is "Y", the
            ' FAS and interest XML and the next serial are added. A code of 0 gives "0".
            If Apprv = "N" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strVchMsg
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strVchMsg
                StrLclRetIns(2) = strInsGrpID
                StrLclRetIns(3) = IntIGrpSlNo
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strVchMsg
                StrLclRetIns(2) = ""
            End If
            ' The returned array is the StrLclRetIns field itself, so a later call on the same
            ' instance rewrites the array the caller is holding.
            Return StrLclRetIns

        Catch
            ' Rethrows unchanged, keeping the original stack trace.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Modify path. It differs from insert in three ways: no transaction ID is fetched up front, no
    ''' demand-charge or interest step runs, and the gateway is always called in "MC" mode. A header
    ''' row whose status is "I" gets a new transaction ID, which is stamped on its header and every
    ''' detail row. The result array follows the same rules as insert, except that index 3 is not
    ''' set here.
    ''' </summary>
    Public Function FnUpdateInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strbsnsDtls, strSetlmnt, strXMLDs As String
            Dim f As Integer
            Dim drRows As DataRow
            Dim dsTotXML, DsGLHdXML As DataSet
            Dim dtGlHdTbl As DataTable
            Dim strBldHdrXml, strBldGLHdXml As String
            Dim strPosting As String
            Dim strOprTyp, strVchMsg, strInsGrpID As String
            Dim strReplceData As String
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            Dim StrRetGtID(2) As String
            dsTotXML = New DataSet
            DsGLHdXML = New DataSet
            dtGlHdTbl = New DataTable
            strInsGrpID = ""
            dtGlHdTbl = New DataTable("Table")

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
            Dim strFromInstTxn As String = dsBsns.Tables(0).Rows(0).Item("FrmIDH")
            Dim strLang As String = dsBsns.Tables(0).Rows(0).Item("Lang")
            strMnLdgr = dsBsns.Tables(0).Rows(0).Item("MnLdgr")
            strOLdgr = dsBsns.Tables(0).Rows(0).Item("Ldgr")
            strUniqueID = StrUnqID

            ' As in the insert path, f is 0 here, so the group comes from row 0 or, when that is
            ' 0, from the "IGRP" sequence.
            If dsBsns.Tables(0).Rows(f).Item("InsGrpID") = 0 Then
                IntInsGrp = FnSetAutoNum("IGRP", strOprBrID)
            Else
                IntInsGrp = dsBsns.Tables(0).Rows(f).Item("InsGrpID")
            End If
            strPosting = ""
            ''COnvert The Selected Values to Xml String
            ''XML String Conversion Is Done According to Requirement.

            For f = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(f).Item("OprID")
                strOprTyp = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(f).Item("OprID"))
                intHdrID = dsBsns.Tables(0).Rows(f).Item("HdrUnqID")


                FnAssignToDS(dsBsns, "OprType", strOprTyp, f)                                   ''Asiign Opr Type

                strTxnID = ""
                dsGLHD = New DataSet
                dsGLHD = DsSetlmnt.Copy()
                ' Holds this row's FASTxnID. FnAssignHdrDS reads FASTxnID from dsBsns directly.
                strFASTxnID = dsBsns.Tables(0).Rows(f).Item("FASTxnID")
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)

                ''Assign XML Values To HDR Dataset
                strBldHdrXml = FnAssignHdrDS(Apprv, f)

                strBldGLHdXml = FnAssignDetlDS(dsBsns.Tables(0).Rows(f).Item("BrID"), 1 + f)    ''Detl Data Set Conversion 

                ' And binds tighter than Or in VB, so this reads as (FrmIDH "Y" and approved) or
                ' (not IDH and approved), the same as the insert test.
                If (strFromInstTxn = "Y") And Apprv = "Y" Or Not (strOLdgr = "IDH") And (Apprv = "Y") Then
                    FnInitDSForFAS(DsFas)
                    strInsGrpID = strInsGrpID & objXMLMsg.GetTagValue(FnBuildFASRecs(f), "NewDataSet")
                End If

                dsTotXML = objTdll.FnXMLToDS(strBldHdrXml, "")                                   ''Header Data Conversion
                DsGLHdXML = objTdll.FnXMLToDS(strBldGLHdXml, "")                                 ''Detl Data Conversion

                ' The status is read from the header row. FnAssignHdrDS writes "" for a null
                ' status, so only a header whose status is exactly "I" gets a new transaction ID.
                ' All other headers keep an empty TxnID.
                If Not IsDBNull(dsTotXML.Tables(0).Rows(0).Item("GrdRecStatus")) Then
                    If dsTotXML.Tables(0).Rows(0).Item("GrdRecStatus") = "I" Then
                        ' The ID is obtained with the same get-then-set pair as in the insert
                        ' path, and it stays empty unless both calls return "-1".
                        StrRetGtID = objBnkSys.FuncGetTxnID(StrUnqID, strOLdgr & "TXN", strOprBrID, strBusnDt)
                        If StrRetGtID(0) = "-1" Then
                            StrRetGtID = objBnkSys.FuncSetTxnID(StrUnqID, strOLdgr & "TXN", strOprBrID, StrRetGtID(2), strBusnDt)
                            If StrRetGtID(0) = "-1" Then
                                strTxnID = StrRetGtID(1)
                            End If
                        End If
                        ' The "N" mode writes the ID into every row of the table. A column is only
                        ' added when f is 0, so for later headers TxnID must already exist in the
                        ' parsed XML, and both builders always write it.
                        FnAssignToDS(dsTotXML, "TxnID", strTxnID, f, "N")
                        FnAssignToDS(DsGLHdXML, "TxnID", strTxnID, f, "N")
                    End If
                End If

                dtGlHdTbl = DsGLHdXML.Tables(0).Copy()
                dsTotXML.Tables.Add(dtGlHdTbl)
                strReplceData = FnXMLInAttrFrmt(dsTotXML)

                drRows = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(drRows)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = strReplceData
                strPosting = strPosting + strReplceData

            Next


            ''Call ILP GateWay Routive
            ''Based on Return Value  Authorization/Approval Takes It Course.
            objBnkSys.ScrXmlCaption = ScrCaptnSchema
            ' Every header's document is posted in one gateway call in "MC" mode.
            StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, strOLdgr, strPosting, DsLdgr, Apprv, "MC", strOprID, strAppropXml, strLang, AllowOverride)

            strVchMsg = StrLclRet(1)
            ' The same mapping as the insert result, with index 3 left as it was.
            If Apprv = "N" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strVchMsg
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strVchMsg
                StrLclRetIns(2) = strInsGrpID
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strVchMsg
                StrLclRetIns(2) = ""
            End If

            Return StrLclRetIns

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Approve path. The group ID, JV number and FAS transaction ID come straight from row 0, with
    ''' no sequence draw. FAS lines are built for each header when FrmIDH is "Y" or the ledger is
    ''' not IDH, whatever Apprv is. Non-IDH headers go through demand charges and interest purpose
    ''' as in insert. The gateway is called with "A" in both mode slots, while Apprv only shapes the
    ''' returned array.
    ''' </summary>
    Public Function FnApproveInstLdgrEntry(ByVal StrUnqID As String, ByVal StrXMLMain As String, ByVal StrXMLSetlmt As String, ByVal Apprv As String, ByVal strAppropXml As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim strXMLDs As String
            Dim f As Integer
            Dim drRows As DataRow
            Dim dsTotXML, DsGLHdXML As DataSet
            Dim dtGlHdTbl As DataTable
            Dim strBldHdrXml, strBldGLHdXml As String
            Dim strPosting As String
            Dim strOprTyp, strVchMsg, strInsGrpID As String
            Dim strReplceData As String
            Dim CoBsnsDs As DataSet
            dsBsns = New DataSet
            dsGLHD = New DataSet
            DsSetlmnt = New DataSet
            DsSetl = New DataSet
            DsTest = New DataSet
            dtGlHdTbl = New DataTable
            DsGLHdXML = New DataSet
            Dim StrRetOpr(2) As String
            dsTotXML = New DataSet
            ' Reset so that a "0" left by a previous call does not block the gateway call at the
            ' end.
            StrLclRet(0) = "-1"

            DsLdgr = New DataSet
            DsLdgr.Tables.Add("DTbl")
            DsLdgr.Tables(0).Columns.Add("DSet", System.Type.GetType("System.String"))
            DsSetlmnt = objTdll.FnXMLToDS(StrXMLSetlmt, "")
            dsBsns = objTdll.FnXMLToDS(StrXMLMain, "")
            strInsGrpID = ""

            strOprBrID = dsBsns.Tables(0).Rows(0).Item("OprBrID")
            strBusnDt = dsBsns.Tables(0).Rows(0).Item("BusnsDt")
            strOprID = dsBsns.Tables(0).Rows(0).Item("OprID")
            strUsrID = dsBsns.Tables(0).Rows(0).Item("CrtdBy")
            StrLogDt = dsBsns.Tables(0).Rows(0).Item("CrtdDt")
            ' No zero check is done here: the group ID must already exist in the XML being
            ' approved.
            IntInsGrp = dsBsns.Tables(0).Rows(0).Item("InsGrpID")
            strJVNo = dsBsns.Tables(0).Rows(0).Item("JVNo")
            strFASTxnID = dsBsns.Tables(0).Rows(0).Item("FASTxnID")
            Dim strLang As String = dsBsns.Tables(0).Rows(0).Item("Lang")
            Dim strFromInstTxn As String = dsBsns.Tables(0).Rows(0).Item("FrmIDH")
            strMnLdgr = dsBsns.Tables(0).Rows(0).Item("MnLdgr")
            strOLdgr = dsBsns.Tables(0).Rows(0).Item("Ldgr")

            strUniqueID = StrUnqID
            For f = 0 To dsBsns.Tables(0).Rows.Count - 1
                strOprID = dsBsns.Tables(0).Rows(f).Item("OprID")
                strOprTyp = FnSelOprtnType(StrUnqID, dsBsns.Tables(0).Rows(f).Item("OprID"))
                intHdrID = dsBsns.Tables(0).Rows(f).Item("HdrUnqID")
                FnInitHdrDS(DsHdr)
                FnInitDetlDS(dsResult)
                strTxnID = ""
                dsGLHD = New DataSet
                dsGLHD = DsSetlmnt.Copy()
                FnAssignToDS(dsBsns, "OprType", strOprTyp, f)                                   ''Asiign Opr Type
                ''Assign XML Values To HDR Dataset

                strBldHdrXml = FnAssignHdrDS(Apprv, f)
                strBldGLHdXml = FnAssignDetlDS(dsBsns.Tables(0).Rows(f).Item("BrID"), 1 + f)    ''Detl Data Set Conversion 

                ' Unlike insert and modify, Apprv plays no part in this test.
                If (strFromInstTxn = "Y" Or Not strOLdgr = "IDH") Then
                    FnInitDSForFAS(DsFas)
                    strInsGrpID = strInsGrpID & objXMLMsg.GetTagValue(FnBuildFASRecs(f), "NewDataSet")
                End If

                dsTotXML = objTdll.FnXMLToDS(strBldHdrXml, "")                                   ''Header Data Conversion
                DsGLHdXML = objTdll.FnXMLToDS(strBldGLHdXml, "")                                 ''Detl Data Conversion
                dtGlHdTbl = DsGLHdXML.Tables(0).Copy()
                dsTotXML.Tables.Add(dtGlHdTbl)
                strReplceData = FnXMLInAttrFrmt(dsTotXML)

                drRows = DsLdgr.Tables("DTbl").NewRow()
                DsLdgr.Tables("DTbl").Rows.Add(drRows)
                DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = strReplceData
                strPosting = strPosting + strReplceData

                ' Charges and interest apply to every header outside the IDH ledger, since
                ' approval is implied on this path.
                If Not strOLdgr = "IDH" Then

                    ' Needs at least one non-zero detail line for this header, because the first
                    ' DetailLdgr row supplies the contra operation and settlement IDs.
                    strActMnuId = ObjCtoLdgr.Fn_SAM_sGetTfrMnuID(StrUnqID, strOprID, DsGLHdXML.Tables("DetailLdgr").Rows(0).Item("ContraOprtnID"), DsGLHdXML.Tables("DetailLdgr").Rows(0).Item("SetlmntID"))
                    If Not strActMnuId = "" Then
                        ObjCtoLdgr.FnInitDmdChrgXML(DsChrgXMlDS)
                        StrChrg = objBnkSys.Fn_SAM_sGetChrgs(StrUnqID, strActMnuId, strOprID, DsGLHdXML.Tables("DetailLdgr").Rows(0).Item("SetlmntID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("BrID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("PrdID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("AcctID"), strBusnDt)

                        DSChrgID = objTdll.FnXMLToDS(StrChrg, "")
                        If DSChrgID.Tables.Count > 0 Then

                            If DSChrgID.Tables(0).Rows.Count > 0 Then
                                drFlds = DsChrgXMlDS.Tables("ITEMDET").NewRow
                                DsChrgXMlDS.Tables("ITEMDET").Rows.Add(drFlds)
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("BrID") = dsTotXML.Tables("HeaderLdgr").Rows(0).Item("BrID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdID") = dsTotXML.Tables("HeaderLdgr").Rows(0).Item("PrdID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("AcctID") = dsTotXML.Tables("HeaderLdgr").Rows(0).Item("AcctID")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("CyID") = dsTotXML.Tables("HeaderLdgr").Rows(0).Item("CyFK")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("TxnAmount") = DSChrgID.Tables(0).Rows(0).Item("Amt")
                                DsChrgXMlDS.Tables("ITEMDET").Rows(0).Item("PrdChrgID") = DSChrgID.Tables(0).Rows(0).Item("PrdChrgID")

                                StrChrgXML = objTdll.FnDSToXML(DsChrgXMlDS)
                                ' Cleared after serialising so that the next header refills row 0.
                                DsChrgXMlDS.Tables(0).Rows.Clear()
                                StrLclRet = objDmdChrg.Fn_SAM_sOnTxnDmdChrg_INS(StrUnqID, dsTotXML.Tables("HeaderLdgr").Rows(0).Item("BrID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("PrdID"), dsTotXML.Tables("HeaderLdgr").Rows(0).Item("AcctID"), StrChrgXML, strBusnDt, strUsrID, 0, 0, 0, 0, DSChrgID.Tables(0).Rows(0).Item("PrdChrgID"), "")
                                ' A "0" result stops the loop and, through the check after it,
                                ' skips the gateway call.
                                If StrLclRet(0) = "0" Then
                                    StrRet(0) = StrLclRet(0)
                                    strVchMsg = StrLclRet(1)
                                    Exit For
                                End If

                            End If

                        End If

                    End If
                    ' As in the insert path, taken on the first pass only, so each header gets its
                    ' own serial.
                    If f = 0 Then IntIGrpSlNo = dsBsns.Tables(0).Rows(0).Item("LstIGrpSlNo") + 1
                    ' The inputs are the same as in the insert path: header account, first line's
                    ' value date, this header's dblTotal, the group and the serial.
                    StrLclRet = objBnkSys.Fn_SAM_sGetIntCalcPurpose(StrUnqID, strOprTyp, dsTotXML.Tables(0).Rows(0).Item("BrID"), dsTotXML.Tables(0).Rows(0).Item("PrdID"), dsTotXML.Tables(0).Rows(0).Item("AcctID"), strBusnDt, DsGLHdXML.Tables("DetailLdgr").Rows(0).Item("ValueDt"), strUsrID, dblTotal, strLang, IntInsGrp, IntIGrpSlNo)
                    If StrLclRet(0) = "0" Then
                        strVchMsg = StrLclRet(1)
                        Exit For
                    End If

                    ' Merges the returned XML ahead of the posting, as in insert, but here no
                    ' TransactionDetails XML is gathered into strInsGrpID.
                    If Not StrLclRet(1) = "" Then
                        CoBsnsDs = New DataSet
                        StrLclRet(1) = Replace(StrLclRet(1), "</NewDataSet>", "")
                        strPosting = Replace(strPosting, "<NewDataSet>", "")
                        strPosting = Replace(strPosting, "</NewDataSet>", "")
                        Dim strVchMsg1 As String = StrLclRet(1)
                        strVchMsg1 = strVchMsg1 + strPosting
                        strVchMsg1 = strVchMsg1 + "</NewDataSet>"
                        strPosting = strVchMsg1
                        DsLdgr.Tables("DTbl").Rows(DsLdgr.Tables("DTbl").Rows.Count - 1)("DSet") = strVchMsg1
                    End If

                    IntIGrpSlNo = IntIGrpSlNo + 1
                End If

            Next

            ' The gateway runs only if no charge or interest step returned "0".
            If Not StrLclRet(0) = "0" Then
                objBnkSys.ScrXmlCaption = ScrCaptnSchema
                StrLclRet = objBnkSys.FnCallFrmILP(StrUnqID, strOLdgr, strPosting, DsLdgr, "A", "A", strOprID, strAppropXml, strLang, AllowOverride)
                strVchMsg = StrLclRet(1)
            End If
            ' The mapping matches the insert path. A non-zero code with Apprv "Y" reports the FAS
            ' XML and the next serial.
            If Apprv = "N" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strVchMsg
                StrLclRetIns(2) = ""
            ElseIf Apprv = "Y" And Not StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "-1"
                StrLclRetIns(1) = strVchMsg
                StrLclRetIns(2) = strInsGrpID
                StrLclRetIns(3) = IntIGrpSlNo
            ElseIf StrLclRet(0) = 0 Then
                StrLclRetIns(0) = "0"
                StrLclRetIns(1) = strVchMsg
                StrLclRetIns(2) = ""
            End If

            Return StrLclRetIns

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds a single IDH HeaderLdgr element from row introwcnt of dsHdr and the values passed in.
    ''' Ldgr is fixed to "IDH", FrmIDH to "N" and both main-ledger group fields to 0. It works on a
    ''' local DataSet, so none of the class's shared header state is touched.
    ''' </summary>
    Public Function FnRtnHdrXmlString(ByVal strUnqID As String, ByVal introwcnt As Integer, ByVal dsHdr As DataSet, ByVal IntInsGrpID As String, ByVal strAppTag As String, _
                                ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strOprBrID As String, ByVal strJVNo As String, ByVal strOprID As String, ByVal strBusnDt As String, ByVal strLogDt As String, ByVal strUserID As String, ByVal strCyID As String) As String
        Try

            Dim DsNewHdr As DataSet
            Dim drRow As DataRow
            Dim strSqlVal As String
            Dim StrRetOprType(2) As String
            ' The ByRef call fills the local DsNewHdr. The field DsHdr is untouched because the
            ' callee's parameter hides it.
            FnInitHdrDS(DsNewHdr)
            drRow = DsNewHdr.Tables(0).NewRow()
            DsNewHdr.Tables(0).Rows.Add(drRow)
            ' The DataSet name becomes the XML root element, so the result is wrapped in
            ' NewDataSet.
            DsNewHdr.DataSetName = "NewDataSet"
            ' Index 1 of the returned array becomes the header's OprType.
            StrRetOprType = FnSAM_sSelOprtnType(strUnqID, strOprID)
            With DsNewHdr.Tables(0).Rows(0)
                .Item("BrID") = dsHdr.Tables(0).Rows(introwcnt).Item("BrID")
                .Item("PrdID") = dsHdr.Tables(0).Rows(introwcnt).Item("PrdID")
                .Item("AcctID") = dsHdr.Tables(0).Rows(introwcnt).Item("AcctID")
                .Item("OprBrID") = strOprBrID
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = strFASTxnID
                ' InsGrpID is an Int32 column, so the string passed in must convert to a number or
                ' the assignment throws.
                .Item("InsGrpID") = IntInsGrpID
                ' This is taken from row introwcnt, so each header carries its own row's status.
                .Item("GrdRecStatus") = dsHdr.Tables(0).Rows(introwcnt).Item("GrdRecStatus")
                .Item("JVNo") = strJVNo
                .Item("OprID") = strOprID
                .Item("TxnSrc") = dsHdr.Tables(0).Rows(introwcnt).Item("TxnSrc")
                .Item("OprType") = StrRetOprType(1)
                .Item("BusnsDt") = strBusnDt
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
                .Item("CyFK") = strCyID
                .Item("MnLdgrInsGrpID") = 0
                .Item("MnLdgrInsGrpSlNo") = 0
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = "IDH"
                .Item("RVersion") = ""
                ' "Y" marks the header as approved by "Auto" at the log date. Any other value
                ' leaves it unapproved and flagged for editing.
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

            ' Uses the objTdll attribute formatter, not this class's private FnXMLInAttrFrmt.
            strSqlVal = objTdll.FnXMLInAttrFrmt(DsNewHdr)

            Return strSqlVal
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Turns a wide business row into IDH detail lines. Every GL head row names a column of the
    ''' business row through GLHeadName, and each non-zero value there becomes one line. For
    ''' example, with heads "Principal" and "Interest" and values 500 and 0, only one line is
    ''' produced: OptnName "Principal", Amount 500. Only business rows whose HdrUnqID equals
    ''' strHdrUnqID are used. If either XML has no rows, the result is the empty detail schema.
    ''' </summary>
    Public Function FnGenInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strJVNo As String, ByVal strTxnID As String, ByVal strFASTxnID As String, ByVal strHdrUnqID As String) As String

        Dim dsBsns As New DataSet
        Dim dsGlHd As New DataSet
        Dim DsTmpLedgr As New DataSet
        Dim RowBsns, RowGLHd As Integer
        Dim RowTmp, ColTmp, RowBsnsCnt, RowGlHdCnt As Integer
        Dim drTmpHdr As DataRow
        Try
            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGlHd = objTdll.FnXMLToDS(strGLHeadXML, "")
            RowBsnsCnt = dsBsns.Tables(0).Rows.Count
            RowGlHdCnt = dsGlHd.Tables(0).Rows.Count

            ' The detail schema contains a BRDID column only when the strOLdgr field was "BRS"
            ' when this runs, and this method never sets that field.
            FnInitDetlDS(DsTmpLedgr)

            If RowBsnsCnt <> 0 And RowGlHdCnt <> 0 Then

                RowTmp = 0
                For RowBsns = 0 To RowBsnsCnt - 1
                    If dsBsns.Tables(0).Rows(RowBsns).Item("HdrUnqID") = strHdrUnqID Then
                        For RowGLHd = 0 To RowGlHdCnt - 1
                            ' The business row is read by the column named in GLHeadName, so each
                            ' GL head name must exist as a column in the business XML or the read
                            ' throws.
                            If Not dsBsns.Tables(0).Rows(RowBsns).Item(dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadName")) = 0 Then
                                drTmpHdr = DsTmpLedgr.Tables(0).NewRow
                                DsTmpLedgr.Tables(0).Rows.Add(drTmpHdr)
                                ' RowTmp equals the index of the row just added, because rows are
                                ' only added here and RowTmp starts at 0.
                                With DsTmpLedgr.Tables(0).Rows(RowTmp)


                                    .Item("OptnType") = dsGlHd.Tables(0).Rows(RowGLHd).Item("OptnType")
                                    .Item("OptnTypeID") = dsGlHd.Tables(0).Rows(RowGLHd).Item("OptnTypeID")
                                    .Item("OptnName") = dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadName")
                                    .Item("OptnID") = dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadID")
                                    .Item("TxnType") = dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadIdCD")

                                    .Item("SetlmntID") = dsBsns.Tables(0).Rows(RowBsns).Item("Option")
                                    .Item("ContraOprtnID") = dsBsns.Tables(0).Rows(RowBsns).Item("AOprtnID")
                                    .Item("SetlmntOptnName") = dsBsns.Tables(0).Rows(RowBsns).Item("HeadName")
                                    .Item("Amount") = dsBsns.Tables(0).Rows(RowBsns).Item(dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadName"))

                                    .Item("TxnID") = strTxnID
                                    .Item("FASTxnID") = strFASTxnID
                                    .Item("TxnBrID") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnBranch")

                                    .Item("TxnPrdID") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnProduct")
                                    .Item("TxnACNo") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnACNo")

                                    .Item("TxnJVNo") = strJVNo
                                    .Item("TxnChqNo") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnChqNo")

                                    If Not dsBsns.Tables(0).Rows(RowBsns).IsNull("TxnChqDt") Then
                                        ' Non-null dates are formatted with the hi-IN culture, and
                                        ' nulls are copied through unchanged.
                                        .Item("TxnChqDt") = Convert.ToString(dsBsns.Tables(0).Rows(RowBsns).Item("TxnChqDt"), cul)
                                    Else
                                        .Item("TxnChqDt") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnChqDt")
                                    End If
                                    .Item("TxnDraweeBnk") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnDraweeBnk")
                                    .Item("TxnDraweeBrn") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnDraweeBrn")
                                    .Item("TxnInFavourof") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnInFavour")
                                    If Not dsBsns.Tables(0).Rows(RowBsns).IsNull("ValueDt") Then
                                        .Item("ValueDt") = Convert.ToString(dsBsns.Tables(0).Rows(RowBsns).Item("ValueDt"), cul)
                                    Else
                                        .Item("ValueDt") = dsBsns.Tables(0).Rows(RowBsns).Item("ValueDt")
                                    End If
                                    If Not dsBsns.Tables(0).Rows(RowBsns).IsNull("AvailDt") Then
                                        .Item("AvailDt") = Convert.ToString(dsBsns.Tables(0).Rows(RowBsns).Item("AvailDt"), cul)
                                    Else
                                        .Item("AvailDt") = dsBsns.Tables(0).Rows(RowBsns).Item("AvailDt")
                                    End If
                                    ' Narration is run through the encoder before it goes into the
                                    ' XML.
                                    .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(RowBsns).Item("Narration"))
                                    .Item("InstPost") = dsBsns.Tables(0).Rows(RowBsns).Item("InstPost")
                                    .Item("HdrUnqID") = dsBsns.Tables(0).Rows(RowBsns).Item("HdrUnqID")
                                    .Item("InsGrpSlNo") = dsBsns.Tables(0).Rows(RowBsns).Item("InsGrpSlNo")
                                    .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(RowBsns).Item("GrdRecStatus")
                                    .Item("TokenNo") = dsBsns.Tables(0).Rows(RowBsns).Item("TokenNo")
                                    ' Realisation fields and the sub-serial are blank and
                                    ' main-ledger group fields are 0, because these lines are
                                    ' generated rather than posted.
                                    .Item("Realised") = ""
                                    .Item("RealisedDt") = ""
                                    .Item("TxnIDSubSlNo") = ""
                                    .Item("MnLdgrInsGrpID") = 0
                                    .Item("MnLdgrInsGrpSlNo") = 0

                                    .Item("Ldgr") = "IDH"

                                End With
                                RowTmp += 1
                            End If
                        Next
                    End If
                Next
            End If
            ' The second assignment to the function name only sets the same value again.
            FnGenInsLdgrDet = objTdll.FnXMLInAttrFrmt(DsTmpLedgr)
            FnGenInsLdgrDet = FnGenInsLdgrDet

        Catch
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Builds FAS voucher lines from the same wide business row and GL head list as
    ''' FnGenInsLdgrDet, one line per non-zero head amount for the matching HdrUnqID. It overwrites
    ''' the shared DsFas field. The head's GLHeadIdCD decides the column: "C" puts the amount in
    ''' CrAmt with DrAmt 0, and "D" the reverse. Any other code leaves both at 0.
    ''' </summary>
    Public Function FnGenFASInsLdgrDet(ByVal strBsnsXML As String, ByVal strGLHeadXML As String, ByVal strHdrUnqID As String, ByVal strOprBrID As String) As String
        Dim dsBsns As New DataSet
        Dim dsGlHd As New DataSet
        Dim DsTmpFastbl As New DataSet
        Dim RowBsns, RowGLHd As Integer
        Dim RowTmp, ColTmp, RowBsnsCnt, RowGlHdCnt As Integer
        Dim drTmpHdr As DataRow
        Dim strGenLdgrDet As String
        Try

            dsBsns = objTdll.FnXMLToDS(strBsnsXML, "")
            dsGlHd = objTdll.FnXMLToDS(strGLHeadXML, "")
            RowBsnsCnt = dsBsns.Tables(0).Rows.Count
            RowGlHdCnt = dsGlHd.Tables(0).Rows.Count

            FnInitDSForFAS(DsFas)

            If RowBsnsCnt <> 0 And RowGlHdCnt <> 0 Then

                For RowBsns = 0 To RowBsnsCnt - 1
                    If dsBsns.Tables(0).Rows(RowBsns).Item("HdrUnqID") = strHdrUnqID Then
                        For RowGLHd = 0 To RowGlHdCnt - 1
                            If Not dsBsns.Tables(0).Rows(RowBsns).Item(dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadName")) = 0 Then

                                drTmpHdr = DsFas.Tables(0).NewRow
                                DsFas.Tables(0).Rows.Add(drTmpHdr)

                                With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)

                                    .Item("OprtngBrID") = strOprBrID
                                    .Item("VchType") = dsBsns.Tables(0).Rows(RowBsns).Item("VchType")
                                    ' The voucher number comes from the business row's TxnJVNo,
                                    ' and the account from TxnACNo and TxnBranch.
                                    .Item("VchNo") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnJVNo")
                                    .Item("PrdID") = dsBsns.Tables(0).Rows(RowBsns).Item("PrdID")
                                    .Item("GLHeadID") = dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadID")
                                    .Item("AcctID") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnACNo")
                                    .Item("AcctBrID") = dsBsns.Tables(0).Rows(RowBsns).Item("TxnBranch")


                                    If Not dsBsns.Tables(0).Rows(RowBsns).IsNull("ValueDt") Then
                                        .Item("ValDt") = Convert.ToString(dsBsns.Tables(0).Rows(RowBsns).Item("ValueDt"), cul)
                                    Else
                                        .Item("ValDt") = dsBsns.Tables(0).Rows(RowBsns).Item("ValueDt")
                                    End If
                                    If Not dsBsns.Tables(0).Rows(RowBsns).IsNull("AvailDt") Then
                                        .Item("AvalDt") = Convert.ToString(dsBsns.Tables(0).Rows(RowBsns).Item("AvailDt"), cul)
                                    Else
                                        .Item("AvalDt") = dsBsns.Tables(0).Rows(RowBsns).Item("AvailDt")
                                    End If

                                    .Item("TxnType") = dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadIdCD")

                                    If dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadIdCD") = "C" Then
                                        .Item("CrAmt") = dsBsns.Tables(0).Rows(RowBsns).Item(dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadName"))
                                    Else
                                        .Item("CrAmt") = 0
                                    End If
                                    If dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadIdCD") = "D" Then
                                        .Item("DrAmt") = dsBsns.Tables(0).Rows(RowBsns).Item(dsGlHd.Tables(0).Rows(RowGLHd).Item("GLHeadName"))
                                    Else
                                        .Item("DrAmt") = 0
                                    End If
                                    .Item("CyID") = dsBsns.Tables(0).Rows(RowBsns).Item("CyID")
                                    .Item("Narration") = objEncodr.Encode(dsBsns.Tables(0).Rows(RowBsns).Item("Narration"))
                                    .Item("InitFrom") = ""
                                End With
                                ' Counts the lines added. The result is taken from DsFas itself.
                                RowTmp += 1

                            End If
                        Next
                    End If
                Next RowBsns

            End If
            ' Attribute-formatted XML of all TransactionDetails rows, under the default NewDataSet
            ' root.
            strGenLdgrDet = objTdll.FnXMLInAttrFrmt(DsFas)

            FnGenFASInsLdgrDet = strGenLdgrDet
        Catch
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Replaces the caller's DataSet through ByRef with a one-table schema named "Table". TokenNo
    ''' and the group serial columns are Int32, and every other column is a string.
    ''' </summary>
    Private Function FnInitResultDS(ByRef dsResult As DataSet)
        Try
            dsResult = New DataSet
            dsResult.Tables.Add("Table")
            With dsResult.Tables(0).Columns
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
    ''' For each settlement row of header row HdrID, it fetches an amount breakdown and appends it
    ''' to StrOppApprXML. It then loads the GL-head options for that settlement and appends one
    ''' dsGLHD row per option, combining option columns with the settlement row's columns. For BCSH
    ''' and TCSH the first breakdown amount is used. Otherwise the amount whose OptnTypeID matches
    ''' is used, and "0" is kept when none matches.
    ''' </summary>
    Private Function FnBuildDetlXML(ByVal HdrID As Integer, ByVal OprtnType As String)
        Dim introw, intrtsetl As Integer
        Dim drRows As DataRow
        Dim intTest As Integer
        Dim intcol, rtcnt, talCnt As Integer
        Dim SmCnt As Integer
        Try
            Dim intstart As Integer = 0
            introw = 0
            dsTXNAmt = New DataSet

            For intrtsetl = 0 To DsSetlmnt.Tables(0).Rows.Count - 1

                If dsBsns.Tables(0).Rows(HdrID).Item("HdrUnqID") = DsSetlmnt.Tables(0).Rows(intrtsetl).Item("HdrUnqID") Then

                    ' For TTFR and BTFR settlements the breakdown is computed on the header's own
                    ' account. For all other settlements it uses the account, product and branch
                    ' given on the settlement row.
                    If DsSetlmnt.Tables(0).Rows(intrtsetl).Item("SetlmntID") = "TTFR" Or DsSetlmnt.Tables(0).Rows(intrtsetl).Item("SetlmntID") = "BTFR" Then

                        dsTXNAmt = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, dsBsns.Tables(0).Rows(HdrID).Item("AcctID"), dsBsns.Tables(0).Rows(HdrID).Item("PrdID"), dsBsns.Tables(0).Rows(HdrID).Item("BrID"), DsSetlmnt.Tables(0).Rows(intrtsetl).Item("TxnAmount"), dsBsns.Tables(0).Rows(HdrID).Item("OprID"), strBusnDt, DsSetlmnt.Tables(0).Rows(intrtsetl).Item("ValueDt"), OprtnType, ""), "")

                    Else

                        dsTXNAmt = objTdll.FnXMLToDS(ObjApprptn.FnGetODAmt(strUniqueID, DsSetlmnt.Tables(0).Rows(intrtsetl).Item("TxnACNo"), DsSetlmnt.Tables(0).Rows(intrtsetl).Item("TxnPrdID"), DsSetlmnt.Tables(0).Rows(intrtsetl).Item("TxnBrID"), DsSetlmnt.Tables(0).Rows(intrtsetl).Item("TxnAmount"), dsBsns.Tables(0).Rows(HdrID).Item("OprID"), strBusnDt, DsSetlmnt.Tables(0).Rows(intrtsetl).Item("ValueDt"), OprtnType, ""), "")

                    End If

                    ' The first breakdown is taken as it stands. Later ones are spliced in by
                    ' dropping their opening Apprptn tag and putting them where the accumulated
                    ' closing tag was. For example, "<Apprptn><X/></Apprptn>" followed by
                    ' "<Apprptn><Y/></Apprptn>" becomes "<Apprptn><X/><Y/></Apprptn>". This relies
                    ' on the formatted root being Apprptn.
                    If StrOppApprXML = "" Then
                        StrOppApprXML = objTdll.FnXMLInAttrFrmt(dsTXNAmt)
                    Else
                        Dim StrOppApprXML_tmp As String
                        StrOppApprXML_tmp = (objTdll.FnXMLInAttrFrmt(dsTXNAmt)).Replace("<Apprptn>", "")
                        StrOppApprXML = StrOppApprXML.Replace("</Apprptn>", StrOppApprXML_tmp)
                    End If

                    DsTest = New DataSet
                    StrSetlmntID = DsSetlmnt.Tables(0).Rows(intrtsetl).Item("SetlmntID")
                    ' Main ledgers CSH and BRS look up operation options through objBnkSys, and
                    ' all others through FnGetGLHeadDetl.
                    If dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "CSH" Or dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") = "BRS" Then
                        StrLclRet = objBnkSys.Fn_SAM_sSelOprsOptions(strUniqueID, strOprID, StrSetlmntID)
                    Else
                        StrLclRet = FnGetGLHeadDetl(strUniqueID, strOprID, StrSetlmntID, "")
                    End If
                    ' Only a "-1" result is parsed. Otherwise DsTest stays an empty DataSet with
                    ' no tables, and the read of DsTest.Tables(0) below throws.
                    If StrLclRet(0) = "-1" Then
                        DsTest = objTdll.FnXMLToDS(StrLclRet(1), "")
                    End If
                    talCnt = 0
                    For intTest = intstart To DsTest.Tables(0).Rows.Count + intstart - 1
                        drRows = dsGLHD.Tables(0).NewRow()
                        dsGLHD.Tables(0).Rows.Add(drRows)

                        For intcol = 0 To DsTest.Tables(0).Columns.Count - 1
                            ' Option columns are copied first and settlement columns second, so
                            ' where both have a column of the same name the settlement value wins.
                            ' FnAssignToDS adds missing columns only when intTest is 0, and a
                            ' DBNull value cannot convert to its String parameter.
                            FnAssignToDS(dsGLHD, DsTest.Tables(0).Columns(intcol).ToString, DsTest.Tables(0).Rows(talCnt).Item(intcol), intTest)
                        Next

                        For rtcnt = 0 To DsSetlmnt.Tables(0).Columns.Count - 1
                            FnAssignToDS(dsGLHD, DsSetlmnt.Tables(0).Columns(rtcnt).ToString, DsSetlmnt.Tables(0).Rows(intrtsetl).Item(rtcnt), intTest)
                        Next

                        ' The amount defaults to "0", so an option with no matching breakdown line
                        ' carries zero.
                        dsGLHD.Tables(0).Rows(intTest).Item("TxnAmount") = "0"
                        If DsSetlmnt.Tables(0).Rows(intrtsetl).Item("SetlmntID") = "BCSH" Or DsSetlmnt.Tables(0).Rows(intrtsetl).Item("SetlmntID") = "TCSH" Then
                            dsGLHD.Tables(0).Rows(intTest).Item("TxnAmount") = dsTXNAmt.Tables(0).Rows(0).Item("OptnAmt")
                        Else
                            ' With several breakdown lines of the same OptnTypeID, the last one
                            ' overwrites the earlier ones.
                            For SmCnt = 0 To dsTXNAmt.Tables(0).Rows.Count - 1
                                If dsTXNAmt.Tables(0).Rows(SmCnt).Item("OptnTypeID") = dsGLHD.Tables(0).Rows(intTest).Item("OptnTypeID") Then
                                    dsGLHD.Tables(0).Rows(intTest).Item("TxnAmount") = dsTXNAmt.Tables(0).Rows(SmCnt).Item("OptnAmt")
                                End If

                            Next
                        End If
                        talCnt = talCnt + 1
                    Next

                    ' The next settlement's options start after every row now in dsGLHD.
                    intstart = dsGLHD.Tables(0).Rows.Count

                    intSlno = intSlno + 1
                End If


            Next

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds FAS voucher lines for header row HdrID from this header's non-zero dsGLHD rows into
    ''' the shared DsFas, which the caller must have just reset with FnInitDSForFAS. For the IDH
    ''' ledger, product and account come from the matching main-ledger posting, and debit and credit
    ''' are swapped to mirror it. Other ledgers use the header's own product, account and TxnType.
    ''' The XML is kept in strVchEntry and returned.
    ''' </summary>
    Private Function FnBuildFASRecs(ByVal HdrID As Integer)
        Dim drRows As DataRow
        Dim RowGlHd As Integer
        Dim inprosSlNo, vchInitSlNo As Integer
        Try
            Dim StrIntRet(2) As String
            intiFAS = 0
            For RowGlHd = 0 To dsGLHD.Tables(0).Rows.Count - 1
                ' The line's Amount is compared with 0 through late binding, so string amounts
                ' such as "0" or "0.00" also count as zero and are skipped.
                If Not (dsGLHD.Tables(0).Rows(RowGlHd).Item("Amount") = 0) And dsGLHD.Tables(0).Rows(RowGlHd).Item("HdrUnqID") = intHdrID Then
                    drRows = DsFas.Tables("TransactionDetails").NewRow()
                    DsFas.Tables("TransactionDetails").Rows.Add(drRows)
                    With DsFas.Tables(0).Rows(DsFas.Tables(0).Rows.Count - 1)

                        ' Branch and voucher number come from the header row, and the GL head from
                        ' the line's OptnID.
                        .Item("OprtngBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                        .Item("VchType") = dsGLHD.Tables(0).Rows(RowGlHd).Item("VchType")
                        .Item("VchNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")
                        .Item("GLHeadID") = dsGLHD.Tables(0).Rows(RowGlHd).Item("OptnID")

                        If dsBsns.Tables(0).Rows(HdrID).Item("Ldgr") = "IDH" Then
                            ' When the actual main ledger equals MnLdgr, the main-ledger account
                            ' is looked up under OLedgr. Otherwise it is looked up under
                            ' ActMnLdgr. Both lookups use the shared group IntInsGrp and the
                            ' line's AcctSlNo.
                            If dsBsns.Tables(0).Rows(HdrID).Item("ActMnLdgr") = dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") Then
                                StrIntRet = FnSAM_sMnInstLdgrDet_SEL(strUniqueID, strOprBrID, IntInsGrp, dsBsns.Tables(0).Rows(HdrID).Item("BusnsDt"), dsBsns.Tables(0).Rows(HdrID).Item("OLedgr"), dsGLHD.Tables(0).Rows(RowGlHd).Item("AcctSlNo"))

                                ' Product and account are set only when the lookup finds a row
                                ' ("-1"). Otherwise they stay null and are left out of the
                                ' attribute XML.
                                If StrIntRet(0) = "-1" Then
                                    .Item("PrdID") = StrIntRet(1)
                                    .Item("AcctID") = StrIntRet(2)
                                End If

                                ' Outside CSH, the side is the opposite of GLHeadIDCD, so a "D"
                                ' head becomes "C". For CSH, the line's TxnType is kept as it is.
                                If dsBsns.Tables(0).Rows(HdrID).Item("MnLdgr") <> "CSH" Then

                                    If dsGLHD.Tables(0).Rows(RowGlHd).Item("GLHeadIDCD") = "D" Then
                                        .Item("TxnType") = "C"
                                    Else
                                        .Item("TxnType") = "D"
                                    End If

                                Else
                                    .Item("TxnType") = dsGLHD.Tables(0).Rows(RowGlHd).Item("TxnType")
                                End If

                                .Item("InitFrom") = dsBsns.Tables(0).Rows(HdrID).Item("OLedgr")
                            Else

                                StrIntRet = FnSAM_sMnInstLdgrDet_SEL(strUniqueID, strOprBrID, IntInsGrp, dsBsns.Tables(0).Rows(HdrID).Item("BusnsDt"), dsBsns.Tables(0).Rows(HdrID).Item("ActMnLdgr"), dsGLHD.Tables(0).Rows(RowGlHd).Item("AcctSlNo"))

                                If StrIntRet(0) = "-1" Then
                                    .Item("PrdID") = StrIntRet(1)
                                    .Item("AcctID") = StrIntRet(2)
                                End If
                                ' Here the side is the opposite of the line's own TxnType. For
                                ' example, a debit line of 250 becomes a credit with CrAmt 250 and
                                ' DrAmt 0.
                                If dsGLHD.Tables(0).Rows(RowGlHd).Item("TxnType") = "D" Then
                                    .Item("TxnType") = "C"
                                Else
                                    .Item("TxnType") = "D"
                                End If
                                .Item("InitFrom") = dsBsns.Tables(0).Rows(HdrID).Item("ActMnLdgr")
                            End If
                        Else
                            .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                            .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                            .Item("TxnType") = dsGLHD.Tables(0).Rows(RowGlHd).Item("TxnType")
                            .Item("InitFrom") = dsBsns.Tables(0).Rows(HdrID).Item("OLedgr")
                        End If
                        ' The account branch is always the header's BrID, even when product and
                        ' account come from the main-ledger lookup.
                        .Item("AcctBrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")

                        If Not dsGLHD.Tables(0).Rows(RowGlHd).IsNull("ValueDt") Then
                            .Item("ValDt") = Convert.ToString(dsGLHD.Tables(0).Rows(RowGlHd).Item("ValueDt"), cul)
                        Else
                            .Item("ValDt") = dsGLHD.Tables(0).Rows(RowGlHd).Item("ValueDt")
                        End If
                        If Not dsGLHD.Tables(0).Rows(RowGlHd).IsNull("AvailDt") Then
                            .Item("AvalDt") = Convert.ToString(dsGLHD.Tables(0).Rows(RowGlHd).Item("AvailDt"), cul)
                        Else
                            .Item("AvalDt") = dsGLHD.Tables(0).Rows(RowGlHd).Item("AvailDt")
                        End If
                        ' The amount goes to DrAmt or CrAmt according to the side chosen above. A
                        ' side other than "D" or "C" leaves both at 0.
                        If .Item("TxnType") = "D" Then
                            .Item("DrAmt") = dsGLHD.Tables(0).Rows(RowGlHd).Item("Amount")
                        Else
                            .Item("DrAmt") = 0
                        End If
                        If .Item("TxnType") = "C" Then
                            .Item("CrAmt") = dsGLHD.Tables(0).Rows(RowGlHd).Item("Amount")
                        Else
                            .Item("CrAmt") = 0
                        End If
                        .Item("CyID") = dsBsns.Tables(0).Rows(HdrID).Item("CyFK")
                        If dsGLHD.Tables(0).Rows(RowGlHd).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(RowGlHd).Item("Narration"))
                        End If
                    End With
                    ' Counts FAS lines for this header. It is reset to 0 on each call.
                    intiFAS = intiFAS + 1
                End If

            Next
            ' Serialised under the default NewDataSet root. Callers then cut out its inner content
            ' with GetTagValue.
            strVchEntry = FnXMLInAttrFrmt(DsFas)
            Return strVchEntry
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the caller's DataSet through ByRef with an empty TransactionDetails schema. All
    ''' columns are strings, amounts included, so DrAmt and CrAmt hold text.
    ''' </summary>
    Private Function FnInitDSForFAS(ByRef DsFas As DataSet)
        Try
            DsFas = New DataSet
            DsFas.Tables.Add("TransactionDetails")
            With DsFas.Tables(0).Columns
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
    ''' Fills the single HeaderLdgr row for dsBsns row HdrID. It also draws on strTxnID, IntInsGrp
    ''' and strOLdgr, which the caller must already have set for this header. FnInitHdrDS must run
    ''' just before, because the values always go into row 0; a second call without it would add a
    ''' blank second row. StrAppTag "N" makes the header pending and sent to edit. Any other tag
    ''' copies the approver and date from dsBsns and marks it approved.
    ''' </summary>
    Private Function FnAssignHdrDS(ByVal StrAppTag As String, Optional ByVal HdrID As Integer = 0)
        Dim drFlds As DataRow
        Dim strSqlVal As String
        Try
            drFlds = DsHdr.Tables("HeaderLdgr").NewRow()
            DsHdr.Tables("HeaderLdgr").Rows.Add(drFlds)

            With DsHdr.Tables(0).Rows(0)

                .Item("BrID") = dsBsns.Tables(0).Rows(HdrID).Item("BrID")
                .Item("PrdID") = dsBsns.Tables(0).Rows(HdrID).Item("PrdID")
                .Item("AcctID") = dsBsns.Tables(0).Rows(HdrID).Item("AcctID")
                .Item("OprBrID") = dsBsns.Tables(0).Rows(HdrID).Item("OprBrID")
                .Item("TxnID") = strTxnID
                .Item("FASTxnID") = dsBsns.Tables(0).Rows(HdrID).Item("FASTxnID")
                .Item("Baln") = dsBsns.Tables(0).Rows(HdrID).Item("Baln")
                .Item("TmpVch") = dsBsns.Tables(0).Rows(HdrID).Item("TmpVch")
                .Item("IsExists") = dsBsns.Tables(0).Rows(HdrID).Item("IsExists")
                ' A null status is written as "". This is why the modify path's IsDBNull test on
                ' the header status passes for every header.
                If Not dsBsns.Tables(0).Rows(HdrID).IsNull("GrdRecStatus") Then
                    .Item("GrdRecStatus") = dsBsns.Tables(0).Rows(HdrID).Item("GrdRecStatus")
                Else
                    .Item("GrdRecStatus") = ""
                End If
                ' InsGrpID and MnLdgrInsGrpID both take the shared group ID. These are Int32
                ' columns, so the group must be numeric text.
                .Item("InsGrpID") = IntInsGrp
                .Item("JVNo") = dsBsns.Tables(0).Rows(HdrID).Item("JVNo")
                .Item("OprType") = dsBsns.Tables(0).Rows(HdrID).Item("OprType")
                .Item("OprID") = dsBsns.Tables(0).Rows(HdrID).Item("OprID")
                .Item("TxnSrc") = dsBsns.Tables(0).Rows(HdrID).Item("TxnSrc")
                .Item("BusnsDt") = dsBsns.Tables(0).Rows(HdrID).Item("BusnsDt")
                .Item("CrtdDt") = dsBsns.Tables(0).Rows(HdrID).Item("CrtdDt")
                .Item("CrtdBy") = dsBsns.Tables(0).Rows(HdrID).Item("CrtdBy")
                .Item("CyFK") = dsBsns.Tables(0).Rows(HdrID).Item("CyFK")


                .Item("MnLdgrInsGrpID") = IntInsGrp
                .Item("MnLdgrInsGrpSlNo") = dsBsns.Tables(0).Rows(HdrID).Item("MnLdgrInsGrpSlNo")
                .Item("FrmIDH") = "N"
                .Item("Ldgr") = strOLdgr
                .Item("RVersion") = ""

                ' The cashier ID is copied only for the CSH ledger. Other ledgers leave the column
                ' null, and it is left out of the XML.
                If strOLdgr = "CSH" Then
                    .Item("CshrID") = dsBsns.Tables(0).Rows(HdrID).Item("CshrID")
                End If
                ' Reversal fields start blank, with SunRevTxnId 0 and SunReversed "N".
                .Item("SunRevBrId") = ""
                .Item("SunRevBusnsDt") = ""
                .Item("SunRevTxnId") = 0
                .Item("SunReversed") = "N"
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
            ' Naming the DataSet makes NewDataSet the root element of the header XML.
            DsHdr.DataSetName = "NewDataSet"
            strSqlVal = FnXMLInAttrFrmt(DsHdr)
            Return strSqlVal
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Replaces the caller's DataSet through ByRef with an empty HeaderLdgr table. InsGrpID, the
    ''' two main-ledger group columns and SunRevTxnId are Int32, so values written there must be
    ''' numeric. All other columns are strings.
    ''' </summary>
    Private Function FnInitHdrDS(ByRef DsHdr As DataSet)
        Try
            DsHdr = New DataSet
            DsHdr.Tables.Add("Table")
            DsHdr.Tables(0).TableName = "HeaderLdgr"
            With DsHdr.Tables(0).Columns
                .Add("BrID", System.Type.GetType("System.String"))
                .Add("PrdID", System.Type.GetType("System.String"))
                .Add("AcctID", System.Type.GetType("System.String"))
                .Add("OprBrID", System.Type.GetType("System.String"))
                .Add("TxnID", System.Type.GetType("System.String"))
                .Add("FASTxnID", System.Type.GetType("System.String"))
                .Add("Baln", System.Type.GetType("System.String"))
                .Add("TmpVch", System.Type.GetType("System.String"))
                .Add("IsExists", System.Type.GetType("System.String"))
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
                .Add("CshrID", System.Type.GetType("System.String"))
                .Add("SunRevBrId", System.Type.GetType("System.String"))
                .Add("SunRevBusnsDt", System.Type.GetType("System.String"))
                .Add("SunRevTxnId", System.Type.GetType("System.Int32"))
                .Add("SunReversed", System.Type.GetType("System.String"))
            End With

        Catch
            Throw
        End Try


    End Function
    ''' <summary>
    ''' Appends a DetailLdgr row for each dsGLHD row that belongs to intHdrID and has a non-zero
    ''' Amount, and sums those amounts into dblTotal. For example, 100 and 250.5 give 350.5. The
    ''' caller must have just reset dsResult with FnInitDetlDS, and strOLdgr, strTxnID and strJVNo
    ''' must already be set. Returns the detail XML under NewDataSet.
    ''' </summary>
    Private Function FnAssignDetlDS(Optional ByVal BrID As String = "", Optional ByVal HdrID As Integer = 0)
        Dim drRows As DataRow
        Dim strXMLDS As String
        Dim rtGLHd As Integer

        Try
            Dim intSlno As Integer = 0
            dblTotal = 0
            For rtGLHd = 0 To dsGLHD.Tables(0).Rows.Count - 1
                ' Both tests are late-bound, so HdrUnqID is compared with the integer intHdrID and
                ' Amount with 0 after conversion.
                If dsGLHD.Tables(0).Rows(rtGLHd).Item("HdrUnqID") = intHdrID And Not (dsGLHD.Tables(0).Rows(rtGLHd).Item("Amount") = 0) Then
                    drRows = dsResult.Tables("DetailLdgr").NewRow()
                    dsResult.Tables("DetailLdgr").Rows.Add(drRows)
                    With dsResult.Tables(0).Rows(dsResult.Tables("DetailLdgr").Rows.Count - 1)

                        .Item("OptnType") = dsGLHD.Tables(0).Rows(rtGLHd).Item("OptnType")
                        .Item("OptnTypeID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("OptnTypeID")
                        .Item("OptnName") = dsGLHD.Tables(0).Rows(rtGLHd).Item("OptnName")
                        .Item("OptnID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("OptnID")
                        .Item("TxnType") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnType")
                        .Item("Amount") = dsGLHD.Tables(0).Rows(rtGLHd).Item("Amount")
                        ' Adding the Object Amount to a Double is late-bound, so amounts stored as
                        ' text are converted. Non-numeric text throws here.
                        dblTotal = dblTotal + dsGLHD.Tables(0).Rows(rtGLHd).Item("Amount")
                        ' The sub-serial is the row's position within this header. If rows 0 and 1
                        ' belong to another header, this header's rows still get 1 and 2.
                        .Item("TxnIDSubSlNo") = intSlno + 1
                        .Item("SetlmntID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("SetlmntID")
                        .Item("SetlmntOptnName") = dsGLHD.Tables(0).Rows(rtGLHd).Item("SetlmntOptnName")
                        .Item("TxnID") = strTxnID
                        .Item("FASTxnID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("FASTxnID")
                        If Not dsGLHD.Tables(0).Rows(rtGLHd).IsNull("GrdRecStatus") Then
                            .Item("GrdRecStatus") = dsGLHD.Tables(0).Rows(rtGLHd).Item("GrdRecStatus")
                        Else
                            .Item("GrdRecStatus") = ""
                        End If

                        .Item("TokenNo") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TokenNo")

                        If strOLdgr = "BRS" And Not BrID = "" And (.Item("GrdRecStatus") = "NI" Or .Item("GrdRecStatus") = "MI" Or .Item("GrdRecStatus") = "I") Then
                            .Item("BRDID") = FnSetAutoNum("BRDID", strOprBrID)
                        End If

                        .Item("ContraOprtnID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("ContraOprtnID")
                        If Not dsGLHD.Tables(0).Rows(rtGLHd).IsNull("ValueDt") Then
                            .Item("ValueDt") = Convert.ToString(dsGLHD.Tables(0).Rows(rtGLHd).Item("ValueDt"), cul)
                        Else
                            .Item("ValueDt") = dsGLHD.Tables(0).Rows(rtGLHd).Item("ValueDt")
                        End If
                        If Not dsGLHD.Tables(0).Rows(rtGLHd).IsNull("AvailDt") Then
                            .Item("AvailDt") = Convert.ToString(dsGLHD.Tables(0).Rows(rtGLHd).Item("AvailDt"), cul)
                        Else
                            .Item("AvailDt") = dsGLHD.Tables(0).Rows(rtGLHd).Item("AvailDt")
                        End If

                        If dsGLHD.Tables(0).Rows(rtGLHd).IsNull("Narration") Then
                            .Item("Narration") = ""
                        Else
                            ' Non-null narration is encoded, and a null one becomes "".
                            .Item("Narration") = objEncodr.Encode(dsGLHD.Tables(0).Rows(rtGLHd).Item("Narration"))
                        End If
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnBrID")
                        .Item("TxnJVNo") = strJVNo
                        .Item("TxnBrID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnBrID")
                        .Item("TxnPrdID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnPrdID")
                        .Item("TxnACNo") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnACNo")

                        .Item("TxnChqNo") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnChqNo")
                        If Not dsGLHD.Tables(0).Rows(rtGLHd).IsNull("TxnChqDt") Then
                            .Item("TxnChqDt") = Convert.ToString(dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnChqDt"), cul)
                        Else
                            .Item("TxnChqDt") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnChqDt")
                        End If

                        .Item("TxnDraweeBnk") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnDraweeBnk")
                        .Item("TxnDraweeBrn") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnDraweeBrn")
                        .Item("TxnInFavourof") = dsGLHD.Tables(0).Rows(rtGLHd).Item("TxnInFavourof")
                        .Item("InstPost") = dsGLHD.Tables(0).Rows(rtGLHd).Item("InstPost")

                        .Item("Realised") = dsGLHD.Tables(0).Rows(rtGLHd).Item("Realised")
                        .Item("RealisedDt") = dsGLHD.Tables(0).Rows(rtGLHd).Item("RealisedDt")
                        .Item("HdrUnqID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("HdrUnqID")
                        ' AcctSlNo is carried only for IDH lines, and FnBuildFASRecs uses it to
                        ' find the main-ledger account.
                        If strOLdgr = "IDH" Then
                            .Item("AcctSlNo") = dsGLHD.Tables(0).Rows(rtGLHd).Item("AcctSlNo")
                        End If

                        .Item("InsGrpSlNo") = dsGLHD.Tables(0).Rows(rtGLHd).Item("InsGrpSlNo")


                        .Item("MnLdgrInsGrpID") = dsGLHD.Tables(0).Rows(rtGLHd).Item("MnLdgrInsGrpID")
                        .Item("MnLdgrInsGrpSlNo") = dsGLHD.Tables(0).Rows(rtGLHd).Item("MnLdgrInsGrpSlNo")
                        .Item("Ldgr") = strOLdgr
                    End With
                    intSlno = intSlno + 1

                End If
            Next

            ' These names fix the XML root and the element name of every line, which the gateway
            ' and the DetailLdgr lookups in the callers rely on.
            dsResult.DataSetName = "NewDataSet"
            dsResult.Tables(0).TableName = "DetailLdgr"
            strXMLDS = FnXMLInAttrFrmt(dsResult)
            Return strXMLDS
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Replaces the caller's DataSet through ByRef with an empty DetailLdgr table. The BRDID column
    ''' is added only when the strOLdgr field is "BRS" at this moment, so the ledger must be set
    ''' before this runs. TokenNo, AcctSlNo and the group serial columns are Int32.
    ''' </summary>
    Private Function FnInitDetlDS(ByRef dsResult As DataSet)
        Try
            dsResult = New DataSet
            dsResult.Tables.Add("DetailLdgr")
            With dsResult.Tables(0).Columns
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

                If (strOLdgr = "BRS") Then
                    .Add("BRDID", System.Type.GetType("System.String"))
                End If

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
                .Add("InstPost", System.Type.GetType("System.String"))

                .Add("Realised", System.Type.GetType("System.String"))
                .Add("RealisedDt", System.Type.GetType("System.String"))
                .Add("HdrUnqID", System.Type.GetType("System.String"))
                .Add("AcctSlNo", System.Type.GetType("System.Int32"))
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
    ''' Writes ItmVal as a string into column ItmName, either into row RowID or, when IsThisRw is
    ''' not "Y", into every row. A missing column is added as String only when RowID is 0. For any
    ''' later row the column must already exist or the write throws.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, ByVal RowID As Integer, Optional ByVal IsThisRw As String = "Y")
        Try
            Dim rcnt As Integer
            If RowID = 0 Then
                If Not DSet.Tables(0).Columns.Contains(ItmName) Then
                    DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
                End If
            End If

            If IsThisRw = "Y" Then
                ' ItmVal is already a String parameter, so a DBNull passed in fails at the call,
                ' not here.
                DSet.Tables(0).Rows(RowID).Item(ItmName) = ItmVal.ToString
            Else
                For rcnt = 0 To DSet.Tables(0).Rows.Count - 1
                    DSet.Tables(0).Rows(rcnt).Item(ItmName) = ItmVal.ToString
                Next rcnt
            End If

        Catch
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Reads the next value of the named sequence for a branch and commits it back with
    ''' SetNextValue. When the set call reports Changed other than "0", its returned Value is used
    ''' instead. If the get call returns no tables or no rows, no Return is reached and the function
    ''' yields Nothing.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strPurpose As String, ByVal strBrID As String)
        Dim dsTmp, dsTmp1 As DataSet
        Dim strTemp As String
        Try
            dsTmp = New DataSet
            dsTmp1 = New DataSet
            dsTmp = objTdll.FnXMLToDS(objseq.GetNextValue(strUniqueID, strPurpose, strBrID), "")
            If dsTmp.Tables.Count > 0 Then

                If dsTmp.Tables(0).Rows.Count > 0 Then
                    strTemp = dsTmp.Tables(0).Rows(0).Item("Value")
                    dsTmp1 = objTdll.FnXMLToDS(objseq.SetNextValue(strUniqueID, strTemp, strPurpose, "", strBrID), "")
                    ' The set call must return at least one row, or this read throws.
                    If dsTmp1.Tables(0).Rows(0).Item("Changed") <> "0" Then
                        strTemp = dsTmp1.Tables(0).Rows(0).Item("Value")
                    End If
                    Return strTemp
                End If
            End If

        Catch
            Throw

        Finally

        End Try

    End Function
    ''' <summary>
    ''' Switches every column of every table to attribute mapping and returns the DataSet's XML, so
    ''' each row becomes one element with its values as attributes and null values left out. The
    ''' change stays on the DataSet passed in. There must be at least one table, since Tables(0) is
    ''' read.
    ''' </summary>
    Private Function FnXMLInAttrFrmt(ByVal Dset As DataSet) As String
        Try
            Dim Columns As DataColumn = New System.Data.DataColumn
            For Table As Integer = 0 To Dset.Tables.Count - 1
                For Each Columns In Dset.Tables(Table).Columns
                    Columns.ColumnMapping = MappingType.Attribute
                Next
            Next
            ' Tables(0).DataSet is the same DataSet as Dset, so this is its whole XML, every table
            ' included.
            Return Dset.Tables(0).DataSet.GetXml()
        Catch
            Throw
        End Try
    End Function



    ''' <summary>
    ''' The account of ledger row intAcctSlNo of a posted group in a ledger
    ''' (SAM_sMnInstLdgrDet_SEL): "-1", the product and the account, or "0" when there is none.
    ''' </summary>
    Private Function FnSAM_sMnInstLdgrDet_SEL(ByVal strUniqueID As String, ByVal strOprBrID As String, ByVal IntInsGrp As String, ByVal strBusnDt As String, ByVal strMnLdgr As String, ByVal intAcctSlNo As Integer) As String()
        ' The parameters go to the stored procedure in this order: branch, group, business date,
        ' ledger, account serial. colParam is a shared field rebuilt on each call.
        colParam = New Collection
        colParam.Add(strOprBrID)
        colParam.Add(IntInsGrp)
        colParam.Add(strBusnDt)
        colParam.Add(strMnLdgr)
        colParam.Add(intAcctSlNo)
        Dim ds As DataSet = objTxn.FuncSPRtnDS(strUniqueID, "SAM_sMnInstLdgrDet_SEL", colParam)
        ' An empty first table returns "0" with blanks. A null PrdID or AcctID in a found row
        ' cannot convert through CStr and throws.
        If ds.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
        Return New String() {"-1", CStr(ds.Tables(0).Rows(0)("PrdID")), CStr(ds.Tables(0).Rows(0)("AcctID"))}
    End Function


End Class
