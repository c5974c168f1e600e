' Turns ledger rows returned by named stored procedures into posting XML and passes them to
' clsInstLdgrPosting. Each posting method calls a data wrapper that runs its procedure through
' FnRtnLdgrDetl, which names the result tables HeaderLdgr, DetailLdgr and TransactionDetails and
' returns their XML with status "-1", or "0" when nothing comes back. The method reads that XML
' into a DataSet and copies it, because the ledger builder nests details under their header and
' the FAS builder keeps only TransactionDetails, and both remove tables from the DataSet they are
' given. Most methods also build a small reference XML with branch, business date, user and the
' first header's InsGrpID. Session values parsed from the caller's XML live in instance fields, so
' methods that parse nothing reuse what the last parsing call stored.
Imports System.Text
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Public Class clsAutoRenewal
    ''' <summary>
    ''' StrManip instance that does every DataSet and XML conversion here: FnDSToXML, FnXMLToDS and
    ''' FnXMLInAttrFrmt.
    ''' </summary>
    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objVchEntry As New FAS.clsDAL_VoucherEntry
    Private objseq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objApprval As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objEncodr As New WELNONOFRW.FRW.TTDeveloper.Encoder
    Private objBRVld As New BRValidation.ClsBRValidation
    Private ObjApprptn As New DALAppropriation.clsDALAppropriation
    Private objBnkSys As New DAL_WELNONO.clsWELNONO
    Private objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    ''' <summary>
    ''' FuncGetXMLString fills this with the session entries of the caller's XML, and
    ''' FnRtnEntColValue reads them back by key; each parsing call overwrites it for the whole
    ''' instance.
    ''' </summary>
    Private ColnEntVar() As Collection
    Private ObjIntRoutine As New clsIRC_IntRoutine
    Private ObjILP As New clsInstLdgrPosting

    Private strConn As String
    Private strUnqID As String
    Private ScrCaptnSchema As String
    ''' <summary>
    ''' FuncGetXMLString and FnInsertInstLdgrEntry both receive StrErrMsg, so every method of the
    ''' instance shares one message value.
    ''' </summary>
    Private StrErrMsg As String
    Private strMnuID As String
    ''' <summary>
    ''' strUsrID, strLang and StrBusnsDt are set only by methods that parse session XML. FnPLPosting
    ''' reads all three, and the batch FnAutoRenewal reads strLang, without setting them. They
    ''' therefore hold the last parsing call's values on this instance, or Nothing on a new one.
    ''' </summary>
    Private strUsrID As String
    Private strLogDt As String
    Private strLang As String
    Private StrBusnsDt As String
    Private dsOM As New DataSet
    Private ds As New DataSet
    Private strFlg As String

    Private inti As Integer

    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Screen path. It parses the session XML, sends the screen's DataSet back to ARC_sAutoRenewal
    ''' as XML, and posts only when the procedure returns "-1" and Approve is "Y". It returns the
    ''' fetch array with element 0 replaced by the posting result, so element 1 still carries the
    ''' ledger XML from the procedure.
    ''' </summary>
    Public Function FnAutoRenewal(ByVal strUnqID As String, ByVal strXml As String, ByVal Approve As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim RetArr(2) As String
            Dim PostArr(4) As String
            Dim ds As New DataSet
            Dim TmpDsDepositAccount As New DataSet
            Dim TmpDsSchedule As New DataSet
            Dim DsLdgr As New DataSet
            Dim FASLdgr As New DataSet
            Dim strDsXML As String = ""
            Dim BrID As String
            Dim PrdID As String

            Dim AutoARtType As String

            Dim TxnID As String
            Dim RwInsGrpID As String

            Dim UnPostLdgr As String
            Dim StrFASLdgr As String
            Dim AutoARt As String

            ' ColnEntVar receives the session entries and the local ds receives the screen's
            ' tables; this local shadows the field of the same name.
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, StrErrMsg, "")

            strUsrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrBusnsDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            ' The screen XML must carry DEP_tDepAcctMst and TBLCONTROL with at least one row each,
            ' or these reads throw. BrID fills the reference XML, while the fetch below is given a
            ' blank branch and product.
            BrID = ds.Tables("DEP_tDepAcctMst").Rows(0)("BrID")
            PrdID = ds.Tables("DEP_tDepAcctMst").Rows(0)("PrdID")

            AutoARtType = ds.Tables("TBLCONTROL").Rows(0)("OldAcctID")

            ' Escaped markup in the FnDSToXML output is turned back into tags before the XML goes
            ' to the procedure. The replaces cannot overlap: "&amp;lt;" has no "&lt;" inside it,
            ' so the first replace leaves it for the fourth. For example "&lt;Row&gt;" becomes
            ' "<Row>", and "&amp;gt;&amp;#xD;&amp;#xA;" becomes a bare ">", which drops the
            ' escaped CR LF.
            strDsXML = Replace(Replace(Replace(Replace(Replace(objTdll.FnDSToXML(ds), _
                     "&lt;", "<"), "&gt;", ">"), "&amp;quot;", """"), "&amp;lt;", "<"), _
                     "&amp;gt;&amp;#xD;&amp;#xA;", ">")

            ' The business date is passed as both business date and value date, with "SCR" as the
            ' source. Approve is passed through as well, so without "Y" the procedure still runs
            ' and its result comes back unposted.
            RetArr = FnARC_sAutoRenewal(strUnqID, StrBusnsDt, StrBusnsDt, strUsrID, "", "", "", Approve, strDsXML, "SCR")

            ' Any status other than "-1", or any Approve other than "Y", skips posting, and the
            ' fetch status is returned as it is.
            If RetArr(0) = "-1" And Approve = "Y" Then

                TmpDsSchedule = objTdll.FnXMLToDS(RetArr(1), "")
                ' Three copies are needed. FnSetLdgrPost strips TransactionDetails and
                ' FnSetFASPost strips HeaderLdgr and DetailLdgr from the DataSet they receive, and
                ' FASLdgr stays whole so its header row can still supply FASTxnID.
                DsLdgr = TmpDsSchedule.Copy()
                FASLdgr = TmpDsSchedule.Copy()
                UnPostLdgr = FnSetLdgrPost(TmpDsSchedule)
                StrFASLdgr = FnSetFASPost(DsLdgr)

                ' Reference XML for the posting: branch, business date used as both business date
                ' and created date, user, and the first HeaderLdgr row's InsGrpID as FASTxnID.
                AutoARt = "<NewDataSet>"
                AutoARt = AutoARt & "<BrID>" & BrID & "</BrID>"
                AutoARt = AutoARt & "<BusnDt>" & StrBusnsDt & "</BusnDt>"
                AutoARt = AutoARt & "<CrtdBy>" & strUsrID & "</CrtdBy>"
                AutoARt = AutoARt & "<CrtdDt>" & StrBusnsDt & "</CrtdDt>"
                AutoARt += "<FASTxnID>" + FASLdgr.Tables("HeaderLdgr").Rows(0)("InsGrpID") + "</FASTxnID>"
                AutoARt = AutoARt & "</NewDataSet>"

                ' When the ledger XML is empty nothing is posted. PostArr(0) then stays Nothing
                ' and becomes element 0 of the result.
                If UnPostLdgr <> "" Then

                    ' Source "ONSCR" and the caller's AllowOverride set this path apart from the
                    ' batch overload, which passes "SEI" and True.
                    PostArr = ObjILP.FnInsertInstLdgrEntry(strUnqID, UnPostLdgr, "", StrFASLdgr, AutoARt, "ONSCR", strLang, StrErrMsg, _
                                                       AllowOverride, "", Nothing)

                End If

            Else

                PostArr(0) = RetArr(0)

            End If

            ' Only element 0 is overwritten. On the posting path it takes FnInsertInstLdgrEntry's
            ' first element; otherwise it is the fetch status copied back unchanged.
            RetArr(0) = PostArr(0)

            Return RetArr


        Catch

            ' A bare Throw rethrows with the original stack trace; nothing is logged or cleaned up
            ' on the way out.
            Throw

        End Try

    End Function

    ''' <summary>
    ''' Batch path. No XML is parsed, and branch, product, user and business date come in as
    ''' parameters. Approve goes to the procedure as "N", yet a "-1" result is posted at once with
    ''' source "SEI" and override True, whatever AllowOverride holds.
    ''' </summary>
    Public Function FnAutoRenewal(ByVal strUnqID As String, ByVal StrBusnsDt As String, ByVal strUsrID As String, ByVal StrBrID As String, _
                            ByVal StrPrdID As String, ByVal AllowOverride As String) As String()

        Try

            Dim RetArr(2) As String
            Dim PostArr(4) As String
            Dim ds As New DataSet
            Dim TmpDsDepositAccount As New DataSet
            Dim TmpDsSchedule As New DataSet
            Dim DsLdgr As New DataSet
            Dim FASLdgr As New DataSet
            Dim strXML As String = ""
            Dim BrID As String
            Dim PrdID As String

            Dim AutoARtType As String

            Dim TxnID As String
            Dim RwInsGrpID As String

            Dim UnPostLdgr As String
            Dim StrFASLdgr As String
            Dim AutoARt As String

            ' The account and XML are blank, the branch and product are filled in, and the source
            ' is an empty string.
            RetArr = FnARC_sAutoRenewal(strUnqID, StrBusnsDt, StrBusnsDt, strUsrID, StrBrID, StrPrdID, "", "N", "", "")

            ' This overload has no approval gate: any "-1" goes straight on to posting.
            If RetArr(0) = "-1" Then

                TmpDsSchedule = objTdll.FnXMLToDS(RetArr(1), "")
                DsLdgr = TmpDsSchedule.Copy()
                FASLdgr = TmpDsSchedule.Copy()
                UnPostLdgr = FnSetLdgrPost(TmpDsSchedule)
                StrFASLdgr = FnSetFASPost(DsLdgr)

                AutoARt = "<NewDataSet>"
                ' BrID comes from the StrBrID parameter here, not from a DataSet column.
                AutoARt = AutoARt & "<BrID>" & StrBrID & "</BrID>"
                AutoARt = AutoARt & "<BusnDt>" & StrBusnsDt & "</BusnDt>"
                AutoARt = AutoARt & "<CrtdBy>" & strUsrID & "</CrtdBy>"
                AutoARt = AutoARt & "<CrtdDt>" & StrBusnsDt & "</CrtdDt>"
                AutoARt += "<FASTxnID>" + FASLdgr.Tables("HeaderLdgr").Rows(0)("InsGrpID") + "</FASTxnID>"
                AutoARt = AutoARt & "</NewDataSet>"

                If UnPostLdgr <> "" Then

                    ' strLang is the instance field, which this overload never sets, so it holds
                    ' whatever the last session-parsing call stored.
                    PostArr = ObjILP.FnInsertInstLdgrEntry(strUnqID, UnPostLdgr, "", StrFASLdgr, AutoARt, "SEI", strLang, StrErrMsg, _
                                                       True, "", Nothing)

                End If

            Else

                PostArr(0) = RetArr(0)

            End If

            RetArr(0) = PostArr(0)

            Return RetArr


        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Builds the ledger XML from HeaderLdgr and DetailLdgr joined on HdrUnqID. It changes the
    ''' DataSet it is given, removing a table and adding a relation, so callers pass a copy. A
    ''' second call on the same DataSet throws, because TransactionDetails is already gone and a
    ''' relation named "Ldgr" already exists.
    ''' </summary>
    Public Function FnSetLdgrPost(ByVal DsLdgr As DataSet) As String

        Try

            Dim Rel As DataRelation
            Dim oDs As New DataSet
            Dim xmlString As String

            ' After the removal, Tables(0) and Tables(1) are HeaderLdgr and DetailLdgr, in the
            ' positional order FnRtnLdgrDetl gave them.
            DsLdgr.Tables.Remove("TransactionDetails")
            Rel = DsLdgr.Relations.Add("Ldgr", DsLdgr.Tables(0).Columns("HdrUnqID"), DsLdgr.Tables(1).Columns("HdrUnqID"))
            ' Nested places each DetailLdgr row inside its parent HeaderLdgr element, and the tag
            ' rewriting below depends on that.
            Rel.Nested = True
            xmlString = objTdll.FnXMLInAttrFrmt(DsLdgr)

            xmlString.Replace(vbCrLf, "")
            xmlString.Replace(vbCr, "")
            xmlString.Replace(vbLf, "")
            ' These rewrites give each header its own Ledger wrapper. For <NewDataSet><HeaderLdgr
            ' A="1"><DetailLdgr B="2" /></HeaderLdgr></NewDataSet>, the root tags are dropped and
            ' </HeaderLdgr> becomes </NewDataSet></Ledger>. The header start gains
            ' <Ledger><NewDataSet>, and A="1"> becomes A="1" />. The result is
            ' <Ledger><NewDataSet><HeaderLdgr A="1" /><DetailLdgr B="2" /></NewDataSet></Ledger>.
            xmlString = xmlString.Replace("<NewDataSet>", "")
            xmlString = xmlString.Replace("</NewDataSet>", "")
            xmlString = xmlString.Replace("</HeaderLdgr>", "</NewDataSet></Ledger>")
            xmlString = xmlString.Replace("<HeaderLdgr", "<Ledger><NewDataSet><HeaderLdgr")
            ' Every quote directly followed by ">" is turned into an empty-element close. This
            ' fits only start tags that end right after an attribute value.
            xmlString = xmlString.Replace(""">", """ />")

            Return xmlString

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Keeps only TransactionDetails by removing the other two tables from the DataSet it is given.
    ''' It returns that table in FnXMLInAttrFrmt form with CR and LF stripped, and keeps the
    ''' NewDataSet root, unlike the ledger XML. It throws if either table is already gone.
    ''' </summary>
    Public Function FnSetFASPost(ByVal FASLdgr As DataSet) As String

        Try

            FASLdgr.Tables.Remove("HeaderLdgr")
            FASLdgr.Tables.Remove("DetailLdgr")
            Dim xmlString As String = objTdll.FnXMLInAttrFrmt(FASLdgr)
            xmlString = xmlString.Replace(vbCrLf, "")
            xmlString = xmlString.Replace(vbCr, "")
            xmlString = xmlString.Replace(vbLf, "")

            Return xmlString

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' The posting methods below share one shape. They read session values from strXML, fetch
    ''' ledger detail, build ledger XML with FnSetPLLdgrPost and FAS XML with FnSetPLFASPost from
    ''' separate copies, then post under source "SEI" with override True. They return the posting
    ''' array, or the fetch's "0" in element 0 when it finds nothing.
    ''' </summary>
    Public Function FnJLPosting_DIV(ByVal strUnqID As String, ByVal StrLoginID As String, ByVal ValueDt As String, ByVal StrBrID As String, ByVal strXML As String, ByVal AllowOverride As String) As String()

        Try

            Dim RetArr(2) As String
            Dim PostArr(4) As String
            Dim ds As New DataSet
            Dim TmpDsSchedule As New DataSet
            Dim DsLdgr As New DataSet
            Dim FASLdgr As New DataSet
            Dim UnPostLdgr As String = ""
            Dim StrFASLdgr As New StringBuilder
            Dim FinalLdgr As New StringBuilder
            Dim FinalFASLdgr As New StringBuilder
            Dim PLCrrMonLdgr As New StringBuilder
            Dim PLCrrMonFASLdgr As New StringBuilder
            Dim RefInfo As New StringBuilder
            Dim PostLdgr As New StringBuilder
            Dim PostFAS As New StringBuilder

            ' Parsing the session XML refreshes the shared fields that RefInfo and the posting
            ' call read below.
            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, ds, StrErrMsg, "")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strUsrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")
            StrBusnsDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            ' The whole session XML goes to the procedure as its last argument.
            RetArr = FnJL_GetLdgrDetl_DIV(strUnqID, ValueDt, StrLoginID, StrBrID, strXML)

            If RetArr(0) = "-1" Then

                ds = objTdll.FnXMLToDS(RetArr(1), "")
                ' The two copies are kept apart because FnSetPLLdgrPost drops TransactionDetails
                ' and FnSetPLFASPost drops HeaderLdgr and DetailLdgr in place.
                DsLdgr = ds.Copy()
                FASLdgr = ds.Copy()
                PostLdgr.Append(FnSetPLLdgrPost(DsLdgr))
                PostFAS.Append(FnSetPLFASPost(FASLdgr))

                RefInfo.Append("<NewDataSet>")
                RefInfo.Append("<BrID>").Append(StrBrID).Append("</BrID>")
                RefInfo.Append("<BusnDt>").Append(StrBusnsDt).Append("</BusnDt>")
                RefInfo.Append("<CrtdBy>").Append(strUsrID).Append("</CrtdBy>")
                RefInfo.Append("<CrtdDt>").Append(StrBusnsDt).Append("</CrtdDt>")
                ' After FnSetPLLdgrPost, index 0 of DsLdgr is still HeaderLdgr, so FASTxnID is the
                ' first header row's InsGrpID.
                RefInfo.Append("<FASTxnID>").Append(DsLdgr.Tables(0).Rows(0)("InsGrpID")).Append("</FASTxnID>")
                RefInfo.Append("</NewDataSet>")

                If PostLdgr.ToString <> "" Then

                    PostArr = ObjILP.FnInsertInstLdgrEntry(strUnqID, PostLdgr.ToString, "", PostFAS.ToString, RefInfo.ToString, _
                                                       "SEI", strLang, StrErrMsg, True, "", Nothing)

                End If

            Else

                ' Here element 0 is the fetch's "0", and elements 1 to 4 stay Nothing.
                PostArr(0) = RetArr(0)

            End If

            ' Unlike FnAutoRenewal, this returns the posting array itself, so the fetched ledger
            ' XML is not handed back.
            Return PostArr

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Same flow as FnJLPosting_DIV, fetched through FAM_sGetLdgrDetl, with Nothing as the last
    ''' posting argument.
    ''' </summary>
    Public Function FnFAMPosting(ByVal strUnqID As String, ByVal StrLoginID As String, ByVal ValueDt As String, ByVal StrBrID As String, ByVal strXML As String, ByVal AllowOverride As String) As String()

        Try

            Dim RetArr(2) As String
            Dim PostArr(4) As String
            Dim ds As New DataSet
            Dim TmpDsSchedule As New DataSet
            Dim DsLdgr As New DataSet
            Dim FASLdgr As New DataSet
            Dim UnPostLdgr As String = ""
            Dim StrFASLdgr As New StringBuilder
            Dim FinalLdgr As New StringBuilder
            Dim FinalFASLdgr As New StringBuilder
            Dim PLCrrMonLdgr As New StringBuilder
            Dim PLCrrMonFASLdgr As New StringBuilder
            Dim RefInfo As New StringBuilder
            Dim PostLdgr As New StringBuilder
            Dim PostFAS As New StringBuilder

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, ds, StrErrMsg, "")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strUsrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")
            StrBusnsDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            RetArr = FnFAM_GetLdgrDetl(strUnqID, ValueDt, StrLoginID, StrBrID, strXML)

            If RetArr(0) = "-1" Then

                ds = objTdll.FnXMLToDS(RetArr(1), "")
                DsLdgr = ds.Copy()
                FASLdgr = ds.Copy()
                PostLdgr.Append(FnSetPLLdgrPost(DsLdgr))
                PostFAS.Append(FnSetPLFASPost(FASLdgr))

                RefInfo.Append("<NewDataSet>")
                RefInfo.Append("<BrID>").Append(StrBrID).Append("</BrID>")
                RefInfo.Append("<BusnDt>").Append(StrBusnsDt).Append("</BusnDt>")
                RefInfo.Append("<CrtdBy>").Append(strUsrID).Append("</CrtdBy>")
                RefInfo.Append("<CrtdDt>").Append(StrBusnsDt).Append("</CrtdDt>")
                RefInfo.Append("<FASTxnID>").Append(DsLdgr.Tables(0).Rows(0)("InsGrpID")).Append("</FASTxnID>")
                RefInfo.Append("</NewDataSet>")

                If PostLdgr.ToString <> "" Then

                    PostArr = ObjILP.FnInsertInstLdgrEntry(strUnqID, PostLdgr.ToString, "", PostFAS.ToString, RefInfo.ToString, _
                                                       "SEI", strLang, StrErrMsg, True, "", Nothing)

                End If

            Else

                PostArr(0) = RetArr(0)

            End If

            Return PostArr

        Catch ex As Exception
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Like FnFAMPosting, but the fetch goes through FAM_sGetLdgrDetlDEP and the optional Amt,
    ''' Nothing by default, is forwarded as the last posting argument.
    ''' </summary>
    Public Function FnFAMPostingDEP(ByVal strUnqID As String, ByVal StrLoginID As String, ByVal ValueDt As String, ByVal StrBrID As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal Amt As String = Nothing) As String()

        Try

            Dim RetArr(2) As String
            Dim PostArr(4) As String
            Dim ds As New DataSet
            Dim TmpDsSchedule As New DataSet
            Dim DsLdgr As New DataSet
            Dim FASLdgr As New DataSet
            Dim UnPostLdgr As String = ""
            Dim StrFASLdgr As New StringBuilder
            Dim FinalLdgr As New StringBuilder
            Dim FinalFASLdgr As New StringBuilder
            Dim PLCrrMonLdgr As New StringBuilder
            Dim PLCrrMonFASLdgr As New StringBuilder
            Dim RefInfo As New StringBuilder
            Dim PostLdgr As New StringBuilder
            Dim PostFAS As New StringBuilder

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, ds, StrErrMsg, "")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strUsrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")
            StrBusnsDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            RetArr = FnFAM_GetLdgrDetlDEP(strUnqID, ValueDt, StrLoginID, StrBrID, strXML)

            If RetArr(0) = "-1" Then

                ds = objTdll.FnXMLToDS(RetArr(1), "")
                DsLdgr = ds.Copy()
                FASLdgr = ds.Copy()
                PostLdgr.Append(FnSetPLLdgrPost(DsLdgr))
                PostFAS.Append(FnSetPLFASPost(FASLdgr))

                RefInfo.Append("<NewDataSet>")
                RefInfo.Append("<BrID>").Append(StrBrID).Append("</BrID>")
                RefInfo.Append("<BusnDt>").Append(StrBusnsDt).Append("</BusnDt>")
                RefInfo.Append("<CrtdBy>").Append(strUsrID).Append("</CrtdBy>")
                RefInfo.Append("<CrtdDt>").Append(StrBusnsDt).Append("</CrtdDt>")
                RefInfo.Append("<FASTxnID>").Append(DsLdgr.Tables(0).Rows(0)("InsGrpID")).Append("</FASTxnID>")
                RefInfo.Append("</NewDataSet>")

                If PostLdgr.ToString <> "" Then

                    PostArr = ObjILP.FnInsertInstLdgrEntry(strUnqID, PostLdgr.ToString, "", PostFAS.ToString, RefInfo.ToString, _
                                                       "SEI", strLang, StrErrMsg, True, "", Amt)

                End If

            Else

                PostArr(0) = RetArr(0)

            End If

            Return PostArr

        Catch ex As Exception
            Throw
        End Try

    End Function



    ''' <summary>
    ''' Same flow, fetched through JL_sGetLdgrDetl, with Amt forwarded to FnInsertInstLdgrEntry as
    ''' its last argument.
    ''' </summary>
    Public Function FnJLPosting(ByVal strUnqID As String, ByVal StrLoginID As String, ByVal ValueDt As String, ByVal StrBrID As String, ByVal strXML As String, ByVal AllowOverride As String, Optional ByVal Amt As String = Nothing) As String()

        Try

            Dim RetArr(2) As String
            Dim PostArr(4) As String
            Dim ds As New DataSet
            Dim TmpDsSchedule As New DataSet
            Dim DsLdgr As New DataSet
            Dim FASLdgr As New DataSet
            Dim UnPostLdgr As String = ""
            Dim StrFASLdgr As New StringBuilder
            Dim FinalLdgr As New StringBuilder
            Dim FinalFASLdgr As New StringBuilder
            Dim PLCrrMonLdgr As New StringBuilder
            Dim PLCrrMonFASLdgr As New StringBuilder
            Dim RefInfo As New StringBuilder
            Dim PostLdgr As New StringBuilder
            Dim PostFAS As New StringBuilder

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, ds, StrErrMsg, "")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strUsrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")
            StrBusnsDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            RetArr = FnJL_GetLdgrDetl(strUnqID, ValueDt, StrLoginID, StrBrID, strXML)

            If RetArr(0) = "-1" Then

                ds = objTdll.FnXMLToDS(RetArr(1), "")
                DsLdgr = ds.Copy()
                FASLdgr = ds.Copy()
                PostLdgr.Append(FnSetPLLdgrPost(DsLdgr))
                PostFAS.Append(FnSetPLFASPost(FASLdgr))

                RefInfo.Append("<NewDataSet>")
                RefInfo.Append("<BrID>").Append(StrBrID).Append("</BrID>")
                RefInfo.Append("<BusnDt>").Append(StrBusnsDt).Append("</BusnDt>")
                RefInfo.Append("<CrtdBy>").Append(strUsrID).Append("</CrtdBy>")
                RefInfo.Append("<CrtdDt>").Append(StrBusnsDt).Append("</CrtdDt>")
                RefInfo.Append("<FASTxnID>").Append(DsLdgr.Tables(0).Rows(0)("InsGrpID")).Append("</FASTxnID>")
                RefInfo.Append("</NewDataSet>")

                If PostLdgr.ToString <> "" Then

                    PostArr = ObjILP.FnInsertInstLdgrEntry(strUnqID, PostLdgr.ToString, "", PostFAS.ToString, RefInfo.ToString, _
                                                       "SEI", strLang, StrErrMsg, True, "", Amt)

                End If

            Else

                PostArr(0) = RetArr(0)

            End If

            Return PostArr

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Cash journal variant. Only the ledger XML is built, through FnSetPLCashLdgrPost, so the FAS
    ''' and reference arguments reach FnInsertInstLdgrEntry as empty strings.
    ''' </summary>
    Public Function FnJLCashPosting(ByVal strUnqID As String, ByVal StrLoginID As String, ByVal ValueDt As String, ByVal StrBrID As String, ByVal strXML As String, ByVal AllowOverride As String) As String()

        Try

            Dim RetArr(2) As String
            Dim PostArr(4) As String
            Dim ds As New DataSet
            Dim TmpDsSchedule As New DataSet
            Dim DsLdgr As New DataSet
            Dim FASLdgr As New DataSet
            Dim UnPostLdgr As String = ""
            Dim StrFASLdgr As New StringBuilder
            Dim FinalLdgr As New StringBuilder
            Dim FinalFASLdgr As New StringBuilder
            Dim PLCrrMonLdgr As New StringBuilder
            Dim PLCrrMonFASLdgr As New StringBuilder
            Dim RefInfo As New StringBuilder
            Dim PostLdgr As New StringBuilder
            Dim PostFAS As New StringBuilder

            objXMLMsg.FuncGetXMLString(strXML, ColnEntVar, ds, StrErrMsg, "")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strUsrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")
            StrBusnsDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            RetArr = FnJLCash_GetLdgrDetl(strUnqID, ValueDt, StrLoginID, StrBrID, strXML)

            If RetArr(0) = "-1" Then

                ds = objTdll.FnXMLToDS(RetArr(1), "")
                DsLdgr = ds.Copy()
                ' No FAS copy is made, and TransactionDetails stays in the ledger DataSet.
                PostLdgr.Append(FnSetPLCashLdgrPost(DsLdgr))


                If PostLdgr.ToString <> "" Then

                    PostArr = ObjILP.FnInsertInstLdgrEntry(strUnqID, PostLdgr.ToString, "", PostFAS.ToString, RefInfo.ToString, _
                                                       "SEI", strLang, StrErrMsg, True, "", Nothing)

                End If

            Else

                PostArr(0) = RetArr(0)

            End If

            Return PostArr

        Catch ex As Exception
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Applies the same tag rewriting as FnSetPLLdgrPost, joined on TxnID. TransactionDetails is
    ''' not removed, so all three tables stay in the DataSet passed to FnXMLInAttrFrmt. It changes
    ''' its argument and throws if relation "Ldgr" already exists.
    ''' </summary>
    Public Function FnSetPLCashLdgrPost(ByVal DsLdgr As DataSet) As String

        Try

            Dim Rel As DataRelation
            Dim xmlString As New StringBuilder
            Dim oDs As New DataSet

            Rel = DsLdgr.Relations.Add("Ldgr", DsLdgr.Tables(0).Columns("TxnID"), DsLdgr.Tables(1).Columns("TxnID"))
            Rel.Nested = True
            xmlString.Append(objTdll.FnXMLInAttrFrmt(DsLdgr))

            ' StringBuilder.Replace edits the builder in place and returns the same instance, so
            ' these calls take effect without assignment, and the reassignments below keep that
            ' instance.
            xmlString.Replace(vbCrLf, "")
            xmlString.Replace(vbCr, "")
            xmlString.Replace(vbLf, "")
            xmlString = xmlString.Replace("<NewDataSet>", "")
            xmlString = xmlString.Replace("</NewDataSet>", "")
            xmlString = xmlString.Replace("</HeaderLdgr>", "</NewDataSet></Ledger>")
            xmlString = xmlString.Replace("<HeaderLdgr", "<Ledger><NewDataSet><HeaderLdgr")
            xmlString = xmlString.Replace(""">", """ />")

            Return xmlString.ToString

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Posts the branch's P&amp;L entries for a value date. It parses no session XML, so
    ''' StrBusnsDt, strUsrID and strLang come from fields set by an earlier parsing call on this
    ''' instance. With no declared return type it returns an Object that holds the String array.
    ''' </summary>
    Public Function FnPLPosting(ByVal strUnqID As String, ByVal StrLoginID As String, ByVal ValueDt As String, ByVal StrBrID As String, ByVal AllowOverride As String)

        Try
            Dim RetArr(2) As String
            Dim PostArr(4) As String
            Dim ds As New DataSet
            Dim TmpDsSchedule As New DataSet
            Dim DsLdgr As New DataSet
            Dim FASLdgr As New DataSet
            Dim UnPostLdgr As String = ""
            Dim StrFASLdgr As New StringBuilder
            Dim FinalLdgr As New StringBuilder
            Dim FinalFASLdgr As New StringBuilder
            Dim PLCrrMonLdgr As New StringBuilder
            Dim PLCrrMonFASLdgr As New StringBuilder
            Dim RefInfo As New StringBuilder
            Dim PostLdgr As New StringBuilder
            Dim PostFAS As New StringBuilder

            RetArr = FnPL_GetLdgrDetl(strUnqID, ValueDt, StrLoginID, StrBrID)

            If RetArr(0) = "-1" Then

                ds = objTdll.FnXMLToDS(RetArr(1), "")
                DsLdgr = ds.Copy()
                FASLdgr = ds.Copy()
                PostLdgr.Append(FnSetPLLdgrPost(DsLdgr))
                PostFAS.Append(FnSetPLFASPost(FASLdgr))

                RefInfo.Append("<NewDataSet>")
                RefInfo.Append("<BrID>").Append(StrBrID).Append("</BrID>")
                RefInfo.Append("<BusnDt>").Append(StrBusnsDt).Append("</BusnDt>")
                RefInfo.Append("<CrtdBy>").Append(strUsrID).Append("</CrtdBy>")
                RefInfo.Append("<CrtdDt>").Append(StrBusnsDt).Append("</CrtdDt>")
                RefInfo.Append("<FASTxnID>").Append(DsLdgr.Tables(0).Rows(0)("InsGrpID")).Append("</FASTxnID>")
                RefInfo.Append("</NewDataSet>")

                If PostLdgr.ToString <> "" Then

                    PostArr = ObjILP.FnInsertInstLdgrEntry(strUnqID, PostLdgr.ToString, "", PostFAS.ToString, RefInfo.ToString, _
                                                       "SEI", strLang, StrErrMsg, True, "", Nothing)

                End If

            Else

                PostArr(0) = RetArr(0)

            End If

            Return PostArr

        Catch ex As Exception
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Same as FnSetFASPost. It removes HeaderLdgr and DetailLdgr in place and returns
    ''' TransactionDetails with line breaks stripped, and it throws if either table is missing.
    ''' </summary>
    Public Function FnSetPLFASPost(ByVal FASLdgr As DataSet) As String

        Try

            FASLdgr.Tables.Remove("HeaderLdgr")
            FASLdgr.Tables.Remove("DetailLdgr")
            Dim xmlString As String = objTdll.FnXMLInAttrFrmt(FASLdgr)
            xmlString = xmlString.Replace(vbCrLf, "")
            xmlString = xmlString.Replace(vbCr, "")
            xmlString = xmlString.Replace(vbLf, "")

            Return xmlString

        Catch

            Throw

        End Try

    End Function

    ''' <summary>
    ''' Like FnSetLdgrPost, but header and detail rows are joined on TxnID. It gives the same
    ''' one-Ledger-block-per-header output and changes the DataSet it is given.
    ''' </summary>
    Public Function FnSetPLLdgrPost(ByVal DsLdgr As DataSet) As String

        Try

            Dim Rel As DataRelation
            Dim xmlString As New StringBuilder
            Dim oDs As New DataSet

            DsLdgr.Tables.Remove("TransactionDetails")
            Rel = DsLdgr.Relations.Add("Ldgr", DsLdgr.Tables(0).Columns("TxnID"), DsLdgr.Tables(1).Columns("TxnID"))
            Rel.Nested = True
            xmlString.Append(objTdll.FnXMLInAttrFrmt(DsLdgr))

            ' Because StringBuilder.Replace works in place, these calls do strip CR and LF from
            ' the builder.
            xmlString.Replace(vbCrLf, "")
            xmlString.Replace(vbCr, "")
            xmlString.Replace(vbLf, "")
            xmlString = xmlString.Replace("<NewDataSet>", "")
            xmlString = xmlString.Replace("</NewDataSet>", "")
            xmlString = xmlString.Replace("</HeaderLdgr>", "</NewDataSet></Ledger>")
            xmlString = xmlString.Replace("<HeaderLdgr", "<Ledger><NewDataSet><HeaderLdgr")
            xmlString = xmlString.Replace(""">", """ />")

            Return xmlString.ToString

        Catch

            Throw

        End Try

    End Function

#Region "Data calls."
    ''' <summary>
    ''' Renews the deposits due on the business date (ARC_sAutoRenewal): those of the screen's
    ''' DataSet XML, or, with no XML, every one of the branch and product. "-1" and the XML of the
    ''' renewal's HeaderLdgr, DetailLdgr and TransactionDetails rows, or "0" when none is due.
    ''' </summary>
    Private Function FnARC_sAutoRenewal(ByVal strUnqID As String, ByVal StrBusnsDt As String, ByVal StrValueDt As String, ByVal strUsrID As String, ByVal StrBrID As String, ByVal StrPrdID As String, ByVal StrAcctID As String, ByVal Approve As String, ByVal strDsXML As String, ByVal strSource As String) As String()
        ' The arguments are forwarded to FnRtnLdgrDetl as the ParamArray, in this order.
        Return FnRtnLdgrDetl(strUnqID, "ARC_sAutoRenewal", StrBusnsDt, StrValueDt, strUsrID, StrBrID, StrPrdID, StrAcctID, Approve, strDsXML, strSource)
    End Function

    ''' <summary>
    ''' The journal entries of the screen XML (JL_sGetLdgrDetl), as FnARC_sAutoRenewal.
    ''' </summary>
    Private Function FnJL_GetLdgrDetl(ByVal strUnqID As String, ByVal ValueDt As String, ByVal StrLoginID As String, ByVal StrBrID As String, ByVal strXML As String) As String()
        Return FnRtnLdgrDetl(strUnqID, "JL_sGetLdgrDetl", ValueDt, StrLoginID, StrBrID, strXML)
    End Function

    ''' <summary>
    ''' The dividend journal entries of the screen XML (JL_sGetLdgrDetl_DIV).
    ''' </summary>
    Private Function FnJL_GetLdgrDetl_DIV(ByVal strUnqID As String, ByVal ValueDt As String, ByVal StrLoginID As String, ByVal StrBrID As String, ByVal strXML As String) As String()
        Return FnRtnLdgrDetl(strUnqID, "JL_sGetLdgrDetl_DIV", ValueDt, StrLoginID, StrBrID, strXML)
    End Function

    ''' <summary>
    ''' The fixed-asset entries of the screen XML (FAM_sGetLdgrDetl).
    ''' </summary>
    Private Function FnFAM_GetLdgrDetl(ByVal strUnqID As String, ByVal ValueDt As String, ByVal StrLoginID As String, ByVal StrBrID As String, ByVal strXML As String) As String()
        Return FnRtnLdgrDetl(strUnqID, "FAM_sGetLdgrDetl", ValueDt, StrLoginID, StrBrID, strXML)
    End Function

    ''' <summary>
    ''' The fixed-asset entries of the screen XML against a deposit (FAM_sGetLdgrDetlDEP).
    ''' </summary>
    Private Function FnFAM_GetLdgrDetlDEP(ByVal strUnqID As String, ByVal ValueDt As String, ByVal StrLoginID As String, ByVal StrBrID As String, ByVal strXML As String) As String()
        Return FnRtnLdgrDetl(strUnqID, "FAM_sGetLdgrDetlDEP", ValueDt, StrLoginID, StrBrID, strXML)
    End Function

    ''' <summary>
    ''' The cash journal entries of the screen XML (JLCash_sGetLdgrDetl).
    ''' </summary>
    Private Function FnJLCash_GetLdgrDetl(ByVal strUnqID As String, ByVal ValueDt As String, ByVal StrLoginID As String, ByVal StrBrID As String, ByVal strXML As String) As String()
        Return FnRtnLdgrDetl(strUnqID, "JLCash_sGetLdgrDetl", ValueDt, StrLoginID, StrBrID, strXML)
    End Function

    ''' <summary>
    ''' The P&amp;L ledger entries of the branch for the value date (PL_sGetLdgrDetl).
    ''' </summary>
    Private Function FnPL_GetLdgrDetl(ByVal strUnqID As String, ByVal ValueDt As String, ByVal StrLoginID As String, ByVal StrBrID As String) As String()
        ' Only four arguments follow the procedure name, since no session XML is passed for P&L.
        Return FnRtnLdgrDetl(strUnqID, "PL_sGetLdgrDetl", ValueDt, StrLoginID, StrBrID)
    End Function

    ''' <summary>
    ''' Runs a procedure that returns the header, detail and transaction-detail rows of a posting:
    ''' "-1" and their XML as HeaderLdgr, DetailLdgr and TransactionDetails, or "0" when it returns
    ''' no header row.
    ''' </summary>
    Private Function FnRtnLdgrDetl(ByVal strUnqID As String, ByVal strSPName As String, ByVal ParamArray objParams() As Object) As String()
        ' objParams goes to FnRtnDS as one array, in the order the wrapper supplied.
        Dim dsLdgr As DataSet = FnRtnDS(strUnqID, strSPName, objParams)
        ' Fewer than three result tables, or no header row, gives {"0", "", ""}. The posting
        ' methods then return that "0" without building any XML.
        If dsLdgr.Tables.Count < 3 OrElse dsLdgr.Tables(0).Rows.Count = 0 Then Return New String() {"0", "", ""}
        ' Tables are named by position, so the procedure's result sets must come in the order
        ' header, detail, transaction details. The builders look tables up by these names and
        ' throw when one is missing.
        dsLdgr.Tables(0).TableName = "HeaderLdgr"
        dsLdgr.Tables(1).TableName = "DetailLdgr"
        dsLdgr.Tables(2).TableName = "TransactionDetails"
        ' GetXml writes the data without schema, and the third element is always empty.
        Return New String() {"-1", dsLdgr.GetXml(), ""}
    End Function
#End Region
End Class
