' Serves a screen that runs a transaction enquiry and maintains slab records (duration, amount or
' percentage ranges) through an XML message exchange. Each public entry point parses the incoming
' XML with objXMLMsg.FuncGetXMLString into the shared ColnEntVar collections and the dsOM DataSet,
' works on them, and returns a string array. In that array, element 0 holds a status ("-1" where
' the work succeeded, "0" in most failure paths) and element 1 holds the XML rebuilt from
' ColnEntVar, dsOM and the accumulated StrErrMsg. FnSetToDB and FnDeleteFrmDB copy session values
' such as user, menu, login date and operation tag into fields. The helpers they reach (FnExecute,
' FnConfirm, FnSetDraft and the record-queue calls) then read those fields, so a call to one of
' them must come first. Connections and transactions in objTxn are keyed by strUnqID, which is
' built from those same fields.
Option Explicit On

Imports System.Data
Imports System.XML
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports WELNONOFRW.FRW.TTDropdownList

Partial Public Class OM_TransactionEnquiry
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' strTxnFlg starts as "N" and is set to "Y" only by FnConfirm and FnSetDraft after they begin
    ''' a transaction. Nothing in this class sets it back, so catch blocks that test it see whatever
    ''' an earlier call on this instance left. strScrMVal holds the slab ID used as the record key
    ''' in queue and draft calls, and XMLSchema is the schema passed to every parse.
    ''' </summary>
    Private strLang As String, strTxnFlg As String = "N", strKeyID, strScrMVal, strConn As String, StrErrMsg As String, XMLSchema As String, ScrCaptnSchema As String
    ''' <summary>
    ''' strUnqID is always composed as strUsrID &amp; strMnuID &amp; strLogDt before a connection is
    ''' opened. Every objTxn call for begin, commit, rollback or close must use that same string, or
    ''' it will address a different connection.
    ''' </summary>
    Private strScrID, strUsrID, strOPRTN, strMnuID, strLogDt, strUnqID, strOprBrID, strBusnDt As String, strslabID As String
    Private strLyears, strLMon, strLDay, strUYears, strUmon, strUday, strLAmt, strUAmt As String
    ''' <summary>
    ''' dsUna receives a copy of the record prepared in FnSetDetl. FnSetDetl serializes that copy
    ''' when it queues the record through FnSetUnAuthorize.
    ''' </summary>
    Private dsUna As New DataSet
    ''' <summary>
    ''' strslabdet holds the range text produced by FnSlabDetails, which FnSetDetl writes into the
    ''' SlabDetail column.
    ''' </summary>
    Private strLper, strUper As String, strslabdet As String

    Private objAdds As New DAL_Address()
    ''' <summary>
    ''' objBSyGen and objBnkSysGen are separate instances of the same class. Both read or replace
    ''' entity values inside ColnEntVar, for example evTaskName.
    ''' </summary>
    Private objBSyGen As New WELNONOGEN.clsWELNONOGEN
    Private objBnkSysGen As New WELNONOGEN.clsWELNONOGEN
    Private objDALBSy As New DAL_WELNONO.clsWELNONO
    Private objDAL As New DAL_TransactionEnquiry
    Private objBL As New BL_TxnEnquiry
    ''' <summary>
    ''' objTxn owns every connection and transaction opened here. Its calls are keyed by the
    ''' strUnqID string rather than by an object reference.
    ''' </summary>
    Private objTxn As New Global.TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    ''' <summary>
    ''' objSeqGen is the sequence store behind FuncAcctID, FnGenID and FnSetID.
    ''' </summary>
    Private objSeqGen As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator
    ''' <summary>
    ''' objUnAuth manages the queue of records awaiting approval: check, fetch, insert, update,
    ''' approve, reject and delete. Callers compare its status strings directly ("-1", "0" and, for
    ''' approve, "1" to "5").
    ''' </summary>
    Private objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Private objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objDrafts As New WELNONOFRW.FRW.TTDraft.DAL_Draft
    ''' <summary>
    ''' ColnEntVar is filled by each FuncGetXMLString call and read back by FuncSetXMLString, so
    ''' changes to it show up in the returned XML. Element 9, item 1 is read directly as the default
    ''' branch ID.
    ''' </summary>
    Private ColnEntVar() As Collection
    ''' <summary>
    ''' dsOM is reparsed from the request at the start of most methods, and several methods replace
    ''' it entirely. The tables TBLCONTROL, TBLCONTROLDEF, TBLOMTASK and SAM_tSlabInfo are looked up
    ''' by name, so a request missing one of them throws.
    ''' </summary>
    Private dsOM As DataSet

#Region " FnCollectionOfTask "
    ''' <summary>
    ''' The caller must set this before any entry point runs, because every FuncGetXMLString call in
    ''' this class passes XMLSchema. FnExecute also copies it into objBL.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal value As String)
            XMLSchema = value
        End Set
    End Property
    ''' <summary>
    ''' FnSetDetl uses this caption schema to read the display caption of SlabID, and FnExecute
    ''' hands it to objBL.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            Return ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property

    Private _ParentScrId As String
    Public Property ParentScrId() As String
        Get
            Return _ParentScrId
        End Get
        Set(ByVal value As String)
            _ParentScrId = value
        End Set
    End Property

    ''' <summary>
    ''' When this is non-empty, FnSetUnAuthorize also checks the queue under this menu ID. It
    ''' inserts _ParentXML there before queuing the screen's own record.
    ''' </summary>
    Private _ParentMnuId As String
    Public Property ParentMnuId() As String
        Get
            Return _ParentMnuId
        End Get
        Set(ByVal value As String)
            _ParentMnuId = value
        End Set
    End Property

    ''' <summary>
    ''' This is the XML that FnSetUnAuthorize queues under _ParentMnuId when no entry exists there
    ''' yet.
    ''' </summary>
    Private _ParentXML As String
    Public Property ParentXML() As String
        Get
            Return _ParentXML
        End Get
        Set(ByVal value As String)
            _ParentXML = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Only parses the request and serializes it back with status "-1"; no database call is made.
    ''' The Finally still closes whatever connection is keyed by the strUnqID left from an earlier
    ''' call.
    ''' </summary>
    Public Function FnFetchFrmDB(ByVal XMLStr As String) As String()
        Dim FetchMessage(2) As String
        Try
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)

            FetchMessage(0) = "-1"
            FetchMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return FetchMessage
        Catch
            Throw
        Finally
            objTxn.FuncCloseConnection(strUnqID)
        End Try

    End Function

    ''' <summary>
    ''' Captures the session values from the request into fields and then dispatches on the
    ''' operation tag. "E" goes to the enquiry; "NC", "MC", "A", "GC" and "R" go to FnConfirm's
    ''' transaction; "NF" and "GF" save a draft. Any other tag returns the array with both elements
    ''' unset.
    ''' </summary>
    Public Function FnSetToDB(ByVal XMLStr As String, ByVal AllowOverride As Boolean) As String()
        Try

            Dim SetMessage(2) As String
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)

            ' These fields must be filled before dispatch, because FnExecute, FnConfirm,
            ' FnSetDraft and the queue helpers build strUnqID from them and pass them to every
            ' data call.
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUsrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strOprBrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")

            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")


            Select Case strOPRTN
                Case "E"
                    SetMessage = FnExecute(XMLStr)

                Case "NC", "MC", "A", "GC", "R"
                    SetMessage = FnConfirm(XMLStr, AllowOverride)
                Case "NF", "GF"
                    SetMessage = FnSetDraft(XMLStr)

            End Select
            Return SetMessage
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the enquiry. It opens a connection and a dirty-read transaction, reads the criteria
    ''' from the first row of TBLCONTROL and validates them through objBL. Only when validation
    ''' returns a status other than "0" does it query through objDAL. A "-1" query result stores the
    ''' returned data (element 1) in the DSet column so that it travels back inside the serialized
    ''' XML.
    ''' </summary>
    Public Function FnExecute(ByVal XMLstr As String) As String()
        Try

            Dim ExecuteMessage(2) As String
            Dim dsExec As New DataSet
            strConn = objBConfg.GetCnStr
            ' Concatenation with no separator. For example, user "U1", menu "M5" and a login-date
            ' string "L" give "U1M5L". The Finally block closes by the same key.
            strUnqID = strUsrID & strMnuID & strLogDt

            objTxn.FuncCreateConnection(strUnqID, strConn)
            ' Dirty-read isolation lets the enquiry see rows that other transactions have not yet
            ' committed.
            objTxn.FuncBeginTransaction(strUnqID, Global.TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.DirtyRead)

            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)

            Dim strTodayTxn, strTranID, strBrID, strPrdID, strActID, strCrDr As String
            Dim lstrtDt, lstEndDr As Date
            Dim strEntBy, strAuthBy, strunauth, strLedger As String
            Dim dUpamt, dLowAmt As Double
            ' Every criterion comes from row 0 of TBLCONTROL. An empty table makes Rows(0) throw,
            ' and the Catch rethrows after the optional rollback.
            strTodayTxn = dsOM.Tables("TBLCONTROL").Rows(0)("TdyTxn")
            strTranID = dsOM.Tables("TBLCONTROL").Rows(0)("TranId")
            strBrID = dsOM.Tables("TBLCONTROL").Rows(0)("BrId")
            ' An empty branch falls back to the session branch, the same value FnInitPage writes
            ' into BrId.
            If strBrID = "" Then strBrID = ColnEntVar(9).Item(1)
            strPrdID = dsOM.Tables("TBLCONTROL").Rows(0)("PrdId")
            strActID = dsOM.Tables("TBLCONTROL").Rows(0)("AcctId")
            ' Only the exact words "CREDIT" and "DEBIT" are shortened to "C" and "D"; any other
            ' value, including "", is passed on unchanged.
            strCrDr = dsOM.Tables("TBLCONTROL").Rows(0)("CrDr")
            If strCrDr = "CREDIT" Then strCrDr = "C"
            If strCrDr = "DEBIT" Then strCrDr = "D"
            ' An empty field or the unfilled input mask "__/__/____" counts as no date and becomes
            ' the fixed literal date in the code. Anything else goes through CDate under the
            ' current culture, which throws on text it cannot parse. The same rule applies to
            ' EndDt below.
            If dsOM.Tables("TBLCONTROL").Rows(0)("StrtDt") = "" Or dsOM.Tables("TBLCONTROL").Rows(0)("StrtDt") = "__/__/____" Then
                lstrtDt = "01/01/1900"
            Else
                lstrtDt = CDate(dsOM.Tables("TBLCONTROL").Rows(0)("StrtDt"))
            End If
            If dsOM.Tables("TBLCONTROL").Rows(0)("EndDt") = "" Or dsOM.Tables("TBLCONTROL").Rows(0)("EndDt") = "__/__/____" Then
                lstEndDr = "01/01/1900"
            Else
                lstEndDr = CDate(dsOM.Tables("TBLCONTROL").Rows(0)("EndDt"))
            End If
            ' Val reads only the leading numeric part and never throws. "" or "abc" gives 0,
            ' "12.5x" gives 12.5, and "1,000" gives 1 because Val stops at the comma.
            dLowAmt = Val(dsOM.Tables("TBLCONTROL").Rows(0)("LowAmt"))
            dUpamt = Val(dsOM.Tables("TBLCONTROL").Rows(0)("UpAmt"))

            ' CStr on a DBNull cell throws, so these four columns must carry a value (an empty
            ' string is fine).
            strEntBy = CStr(dsOM.Tables("TBLCONTROL").Rows(0)("EntBy"))
            strAuthBy = CStr(dsOM.Tables("TBLCONTROL").Rows(0)("AuthBy"))
            strunauth = CStr(dsOM.Tables("TBLCONTROL").Rows(0)("UnauthTxns"))
            strLedger = CStr(dsOM.Tables("TBLCONTROL").Rows(0)("Ledger"))
            ' objBL receives the raw XMLstr, so its schema and caption properties are set before
            ' the validation call.
            objBL.ScrXmlSchema = XMLSchema
            objBL.ScrXmlCaption = ScrXmlCaption

            ' The validation result becomes the method's result. A status of "0" skips the query,
            ' and the validation array is returned as produced.
            ExecuteMessage = objBL.FnFieldValidation(XMLstr, lstrtDt, lstEndDr, dLowAmt, dUpamt)
            If ExecuteMessage(0) <> "0" Then

                ' strBusnDt is set only in FnSetToDB from evBusnsDt, so this path relies on
                ' FnExecute being reached through FnSetToDB.
                ExecuteMessage = objDAL.FnGetData(strUnqID, strTodayTxn, strTranID, strBrID, strPrdID, strActID, strCrDr, lstrtDt, lstEndDr, dLowAmt, _
                                       dUpamt, strEntBy, strAuthBy, CDate(strBusnDt), strunauth, strLedger)
                If ExecuteMessage(0) = "-1" Then
                    ' "-1" from FnGetData means data came back in element 1. Other statuses leave
                    ' DSet untouched but still reach the serialization below.
                    dsOM.Tables("TBLCONTROL").Rows(0)("DSet") = ExecuteMessage(1)
                End If
                ' Element 1 is overwritten with the full screen XML in every non-"0" case, so the
                ' caller never receives FnGetData's raw element 1.
                ExecuteMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            End If
            Return ExecuteMessage


        Catch

            ' This method never sets strTxnFlg itself, so the rollback depends on a "Y" left by
            ' FnConfirm or FnSetDraft earlier on this instance.
            If strTxnFlg = "Y" Then

                objTxn.FuncRollbackTransaction(strUnqID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUnqID)
        End Try
    End Function
    ''' <summary>
    ''' Reads the session values, opens a connection and a dirty-read transaction under the composed
    ''' key, and returns a status in element 0 with the reserialized XML in element 1. The
    ''' connection is closed on both the normal and the exception path.
    ''' </summary>
    Public Function FnDeleteFrmDB(ByVal XMLStr As String) As String()
        Try

            Dim FetchMessage(2) As String
            Dim DeleteMessage(2) As String
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strOprBrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrId")

            strUsrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strConn = objBConfg.GetCnStr
            strUnqID = strUsrID & strMnuID & strLogDt
            objTxn.FuncCreateConnection(strUnqID, strConn)
            objTxn.FuncBeginTransaction(strUnqID, Global.TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.DirtyRead)

            If FetchMessage(0) = "-1" Then

                If FetchMessage(0) = "-1" Then
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P002", "PROCESS", objTTDepr.FNReadResource("P002", strLang, "MSG"))
                    objTxn.FuncCommitTransaction(strUnqID)

                    DeleteMessage(0) = "-1"
                Else
                    objTxn.FuncRollbackTransaction(strUnqID)
                    DeleteMessage(0) = "0"
                End If
            Else
                objTxn.FuncRollbackTransaction(strUnqID)
                DeleteMessage(0) = "0"
            End If
            DeleteMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            objTxn.FuncCloseConnection(strUnqID)
            Return DeleteMessage
        Catch
            ' On any exception the transaction is rolled back, then the connection is closed, and
            ' the exception is rethrown.
            objTxn.FuncRollbackTransaction(strUnqID)
            objTxn.FuncCloseConnection(strUnqID)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reacts only to the control named "CHKTdyTxn". A TdyTxn value of "Y" sets evTaskName to
    ''' disable both date tasks; any other value enables them. For other controls the request is
    ''' simply reserialized with status "-1".
    ''' </summary>
    Public Function FnCallFrmUIEvent(ByVal XMLStr As String, ByVal Ctrl As String, ByVal EventName As String, Optional ByVal AllowOverRide As Boolean = False) As String()
        Try
            Dim dsTodayTxn As New DataSet
            Dim CallUIEventMsg(2) As String

            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            If Ctrl = "CHKTdyTxn" Then
                If dsOM.Tables("TBLCONTROL").Rows(0)("TdyTxn") = "Y" Then
                    ' evTaskName carries a pipe-separated list of task names, so two tasks are
                    ' sent in one value.
                    objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Tsk_StartDateDisable|Tsk_EndDateDisable")
                Else
                    objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Tsk_Enable|Tsk_EndDateEnable")


                End If
            End If
            CallUIEventMsg(0) = "-1"
            CallUIEventMsg(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return CallUIEventMsg
        Catch
            If strTxnFlg = "Y" Then objTxn.FuncCloseConnection(strUnqID)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the opening state from a fresh DataSet. TdyTxn is set to "Y" and the matching disable
    ''' tasks are set, so the first screen agrees with the "Y" branch of FnCallFrmUIEvent. BrId is
    ''' filled from the session branch.
    ''' </summary>
    Public Function FnInitPage(ByVal XMLStr As String, Optional ByVal AllowOverRide As Boolean = False) As String()
        Try
            Dim FetchMessage(2) As String
            dsOM = New DataSet
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)

            ' The task value must match TdyTxn = "Y" set just below; otherwise the date controls
            ' would contradict the flag.
            objBnkSysGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Tsk_StartDateDisable|Tsk_EndDateDisable")
            dsOM.Tables("TBLCONTROL").Rows(0)("TdyTxn") = "Y"
            dsOM.Tables("TBLCONTROL").Rows(0)("BrId") = ColnEntVar(9).Item(1)
            FetchMessage(0) = "-1"
            FetchMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)

            Return FetchMessage

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fetches list items for the given purpose through objDALBSy under the current strUnqID and
    ''' returns them as XML. dsOM is replaced with the list data, and later calls on this instance
    ''' see it until the next parse.
    ''' </summary>
    Public Function FnRtnListItem(ByVal purpose As String, ByVal XMLStr As String) As String
        Try

            dsOM = New DataSet
            objDALBSy.FuncInitComp()
            dsOM = objDALBSy.FnRtnListItem(strUnqID, purpose, Nothing, Nothing)

            Return objTTDepr.FnDSToXML(dsOM)

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the next ID from the sequence named by strPurpose and branch. It reads the current
    ''' sequence state first. When no row exists, it initializes the sequence with the fixed
    ''' arguments shown and continues only if that returns a value above 0. When strOprn ends in
    ''' "C", the value is committed with SetNextValue; otherwise GetNextValue's value is returned
    ''' without committing. Any step that yields no rows leaves strReqID as Nothing. The three
    ''' branches below repeat the same inner logic.
    ''' </summary>
    Public Function FuncAcctID(ByVal UniqueId As String, ByVal strPurpose As String, Optional ByVal strBranchID As String = "", Optional ByVal strOprn As String = "", Optional ByVal strPrefix As String = "", Optional ByVal strSufix As String = "") As String
        Dim dsSeq As New DataSet
        Dim dsTemp As New DataSet
        Dim strSeqXML As String
        Dim strTmpXML As String
        Dim strReqID As String
        Dim ErrorMsg() As String
        Dim ValuesColl As New Collection
        Dim AttribColl As New Collection
        Dim iCtrs As New Collection
        Try
            With objSeqGen
                ' The current state decides the path. A table with rows means the sequence exists;
                ' an empty table or no table leads to initialization.
                strTmpXML = .GetCurrentValue(UniqueId, strPurpose, strBranchID)
                dsSeq = objTTDepr.FnXMLToDS(strTmpXML)

                If dsSeq.Tables.Count > 0 Then
                    If dsSeq.Tables(0).Rows.Count > 0 Then
                        strSeqXML = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                        dsTemp = objTTDepr.FnXMLToDS(strSeqXML)
                        If dsTemp.Tables.Count > 0 Then
                            If dsTemp.Tables(0).Rows.Count > 0 Then
                                ' Right(strOprn, 1) checks only the last character. "NC" or "GC"
                                ' commit the value, while "V" or "" return it without committing.
                                If Right(strOprn, 1) = "C" Then
                                    strTmpXML = .SetNextValue(UniqueId, dsTemp.Tables(0).Rows(0).Item("Value"), strPurpose, dsTemp.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                    ' A "Changed" value of "1" means the first value is not used:
                                    ' one more GetNextValue/SetNextValue pair runs, and the ID
                                    ' comes from the second SetNextValue result. If that retry
                                    ' returns no rows, strTmpXML still holds the first
                                    ' SetNextValue result, and the ID is read from it.
                                    If objTTDepr.FnXMLToDS(strTmpXML).Tables(0).Rows(0).Item("Changed") = "1" Then
                                        strSeqXML = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                                        dsTemp = objTTDepr.FnXMLToDS(strSeqXML)
                                        If dsTemp.Tables.Count > 0 Then
                                            If dsTemp.Tables(0).Rows.Count > 0 Then
                                                strTmpXML = .SetNextValue(UniqueId, dsTemp.Tables(0).Rows(0).Item("Value"), strPurpose, dsTemp.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                            End If
                                        End If
                                        strReqID = objTTDepr.FnXMLToDS(strTmpXML).Tables(0).Rows(0).Item("Value")
                                    Else
                                        ' SetNextValue reported no change, so the value from
                                        ' GetNextValue is the ID.
                                        strReqID = objTTDepr.FnXMLToDS(strSeqXML).Tables(0).Rows(0).Item("Value")
                                    End If
                                Else
                                    strReqID = objTTDepr.FnXMLToDS(strSeqXML).Tables(0).Rows(0).Item("Value")
                                End If
                            End If
                        End If
                    Else
                        ' The sequence has state but no row yet. It is initialized, and only a
                        ' result above 0 lets a value be taken; otherwise Nothing is returned.
                        If .InitializeSeqProperties(UniqueId, strPurpose, 1, 1, 10000, strPrefix, strSufix, "", "", strBranchID) > 0 Then
                            strSeqXML = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                            dsTemp = objTTDepr.FnXMLToDS(strSeqXML)
                            If dsTemp.Tables.Count > 0 Then
                                If dsTemp.Tables(0).Rows.Count > 0 Then
                                    If Right(strOprn, 1) = "C" Then
                                        strTmpXML = .SetNextValue(UniqueId, dsTemp.Tables(0).Rows(0).Item("Value"), strPurpose, dsTemp.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                        If objTTDepr.FnXMLToDS(strTmpXML).Tables(0).Rows(0).Item("Changed") = "1" Then
                                            strSeqXML = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                                            dsTemp = objTTDepr.FnXMLToDS(strSeqXML)
                                            If dsTemp.Tables.Count > 0 Then
                                                If dsTemp.Tables(0).Rows.Count > 0 Then
                                                    strTmpXML = .SetNextValue(UniqueId, dsTemp.Tables(0).Rows(0).Item("Value"), strPurpose, dsTemp.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                                End If
                                            End If
                                            strReqID = objTTDepr.FnXMLToDS(strTmpXML).Tables(0).Rows(0).Item("Value")
                                        Else
                                            strReqID = objTTDepr.FnXMLToDS(strSeqXML).Tables(0).Rows(0).Item("Value")
                                        End If
                                    Else
                                        strReqID = objTTDepr.FnXMLToDS(strSeqXML).Tables(0).Rows(0).Item("Value")
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' GetCurrentValue's XML produced no tables at all, which is handled the same
                    ' way as an empty table.
                    If .InitializeSeqProperties(UniqueId, strPurpose, 1, 1, 10000, strPrefix, strSufix, "", "", strBranchID) > 0 Then
                        strSeqXML = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                        dsTemp = objTTDepr.FnXMLToDS(strSeqXML)
                        If dsTemp.Tables.Count > 0 Then
                            If dsTemp.Tables(0).Rows.Count > 0 Then
                                If Right(strOprn, 1) = "C" Then
                                    strTmpXML = .SetNextValue(UniqueId, dsTemp.Tables(0).Rows(0).Item("Value"), strPurpose, dsTemp.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                    If objTTDepr.FnXMLToDS(strTmpXML).Tables(0).Rows(0).Item("Changed") = "1" Then
                                        strSeqXML = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                                        dsTemp = objTTDepr.FnXMLToDS(strSeqXML)
                                        If dsTemp.Tables.Count > 0 Then
                                            If dsTemp.Tables(0).Rows.Count > 0 Then
                                                strTmpXML = .SetNextValue(UniqueId, dsTemp.Tables(0).Rows(0).Item("Value"), strPurpose, dsTemp.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                            End If
                                        End If
                                        strReqID = objTTDepr.FnXMLToDS(strTmpXML).Tables(0).Rows(0).Item("Value")
                                    Else
                                        strReqID = objTTDepr.FnXMLToDS(strSeqXML).Tables(0).Rows(0).Item("Value")
                                    End If
                                Else
                                    strReqID = objTTDepr.FnXMLToDS(strSeqXML).Tables(0).Rows(0).Item("Value")
                                End If
                            End If
                        End If
                    End If
                End If
            End With
            Return strReqID
        Catch Ex As Exception
            Throw
        End Try
    End Function
    '' Function to view data from database 
    Public Function FnView(ByVal strUnqID As String, ByVal XMLStr As String) As String()
        ' Dispatches on strOPRTN, which this method does not set; it uses the tag captured by an
        ' earlier FnSetToDB or FnDeleteFrmDB call on this instance.
        Try
            Dim ViewMessage(2) As String
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)

            ' "V" and "M" read the record through FnFetchDetls, and "G", "U" and "H" read it by
            ' key through FnFetchHDU. Any other tag returns an array with unset elements.
            Select Case strOPRTN
                Case "V", "M"
                    ViewMessage = FnFetchDetls(strUnqID, XMLStr)
                Case "G", "U", "H"
                    ViewMessage = FnFetchHDU(strUnqID, XMLStr)
            End Select
            Return ViewMessage
        Catch
            Throw
        End Try
    End Function
#Region "Set Details"
    ''' <summary>
    ''' Wraps the record-changing operations in one dirty-read transaction under strUnqID. "NC",
    ''' "MC" and "GC" go to FnSetDetl, "A" to FnApprove and "R" to FnReject. The callee decides
    ''' whether to commit or roll back. This method rolls back only on an exception, and its Finally
    ''' always closes the connection.
    ''' </summary>
    Private Function FnConfirm(ByVal XMLStr As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim ConfirmMessage(2) As String

            strConn = objBConfg.GetCnStr
            strUnqID = strUsrID & strMnuID & strLogDt
            objTxn.FuncCreateConnection(strUnqID, strConn)
            objTxn.FuncBeginTransaction(strUnqID, Global.TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.DirtyRead)
            ' The flag must be set right after BeginTransaction so the Catch below knows a
            ' rollback is possible.
            strTxnFlg = "Y"
            If strOPRTN = "NC" Or strOPRTN = "MC" Or strOPRTN = "GC" Then

                ' ConfirmMessage is a fresh array, so element 0 is Nothing, which VB string
                ' comparison treats as "". The test therefore passes and FnSetDetl runs.
                If ConfirmMessage(0) <> "0" Then
                    ConfirmMessage = FnSetDetl(strUnqID, XMLStr, AllowOverride)
                End If

            ElseIf strOPRTN = "A" Then

                ConfirmMessage = FnApprove(strUnqID, XMLStr, AllowOverride)

            ElseIf strOPRTN = "R" Then

                ConfirmMessage = FnReject(strUnqID, XMLStr, AllowOverride)
            End If


            Return ConfirmMessage
        Catch
            If strTxnFlg = "Y" Then

                objTxn.FuncRollbackTransaction(strUnqID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUnqID)
        End Try
    End Function

    ''' <summary>
    ''' Prepares a new or modified slab record for storage and for the approval queue. The parsed
    ''' request is copied into SameDS. For new records the slab ID is synchronized with the
    ''' sequence. Approval markers are set depending on whether objUnAuth says approval is needed.
    ''' The range text from FnSlabDetails goes into SlabDetail, and dsUna keeps the copy to be
    ''' queued. The transaction opened by FnConfirm is committed or rolled back here, and the
    ''' serialized dsOM is returned either way.
    ''' </summary>
    Private Function FnSetDetl(ByVal strUnqID As String, ByVal Xmlstr As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim SetDtlMessage(2) As String
            Dim SameDS As New DataSet
            Dim dsSameUna As New DataSet
            objXMLMsg.FuncGetXMLString(Xmlstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            Dim strCurSlabID As String
            Dim ErrMsgId As String
            Dim UnAuthMessage(2) As String
            Dim SetReturnMessage(2) As String
            ' SlabID from the first SAM_tSlabInfo row becomes strScrMVal, the key used by every
            ' queue call below. HDU_PK_ID is kept in strKeyID for the draft deletion.
            strCurSlabID = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID"))
            strScrMVal = strCurSlabID
            strKeyID = dsOM.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")

            ' SameDS is a separate copy, so the markers added below do not appear in dsOM, which
            ' is what gets serialized back to the screen.
            SameDS = dsOM.Copy()
            If strOPRTN = "NC" Or strOPRTN = "GC" Then
                strslabID = dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID")
                ' FnSetID writes the entered ID to the sequence and may return a different value.
                ' For example, entering "S10" while the sequence reports a change to "S11" gives
                ' "S11", and both dsOM and SameDS are then updated.
                strslabID = FnSetID(strUnqID, strslabID, "Slab")
                If dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID") <> strslabID Then
                    dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID") = strslabID
                    ' The P010 message text gets the SlabID caption from ScrCaptnSchema as its
                    ' parameters (the caption is passed twice, joined by "|"). The new ID is then
                    ' appended after " : ".
                    ErrMsgId = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "SlabID")
                    ErrMsgId = WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage.FnAssgnMsgParam(ErrMsgId & "|" & ErrMsgId, objTTDepr.FNReadResource("P010", strLang, "MSG"))
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P010", "PROCESS", ErrMsgId & " : " & strslabID)
                End If
                SameDS.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID") = strslabID

                strScrMVal = dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID")
                ' FnChkApprv returning "0" takes the auto-approval path, where the record is
                ' marked approved by "Auto". Any other status marks it as pending and sent for
                ' editing.
                UnAuthMessage = objUnAuth.FnChkApprv(strUnqID, strMnuID)
                If UnAuthMessage(0) = "0" Then
                    FnAssignToDS(SameDS, "LSTAPPRVDBY", "Auto")
                    FnAssignToDS(SameDS, "LSTAPPRVDDT", strLogDt)
                    FnAssignToDS(SameDS, "APPROVE", "Y")
                    FnAssignToDS(SameDS, "REJECT", "N")
                    FnAssignToDS(SameDS, "SENDTOEDIT", "N")
                    ' FnSlabDetails reads row 0 of the first table, so that table must carry
                    ' SlabType and the limit columns of that type.
                    strslabdet = FnSlabDetails(SameDS)
                    SameDS.Tables(0).Rows(0).Item("SlabDetail") = strslabdet
                    dsUna = SameDS.Copy()

                Else
                    ' FnAssignToDS skips empty values. These calls therefore add the LSTAPPRVDBY,
                    ' LSTAPPRVDDT and REJECT columns but leave their cells as DBNull.
                    FnAssignToDS(SameDS, "LSTAPPRVDBY", "")
                    FnAssignToDS(SameDS, "LSTAPPRVDDT", "")
                    FnAssignToDS(SameDS, "APPROVE", "N")
                    FnAssignToDS(SameDS, "REJECT", "")
                    FnAssignToDS(SameDS, "SENDTOEDIT", "Y")
                    strslabdet = FnSlabDetails(SameDS)
                    SameDS.Tables(0).Rows(0).Item("SlabDetail") = strslabdet
                    dsUna = SameDS.Copy()


                End If
                ' These run after dsUna was copied, so CRTDBY and CRTDDT exist only in SameDS and
                ' not in the queued XML.
                FnAssignToDS(SameDS, "CRTDBY", strUsrID)
                FnAssignToDS(SameDS, "CRTDDT", strLogDt)

                If SetReturnMessage(0) = "-1" Then StrErrMsg = SetReturnMessage(1)
                If strOPRTN = "GC" And SetReturnMessage(0) = "-1" Then
                    ' For a confirmed draft ("GC"), the draft stored under HDU_PK_ID is deleted. A
                    ' "0" result adds Err007; otherwise element 1 carries the accumulated
                    ' messages.
                    SetReturnMessage = objDrafts.FnDeleteDraft(strUnqID, strKeyID)
                    If SetReturnMessage(0) = "0" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err007", "Error", objTTDepr.FNReadResource("Err007", strLang, "MSG"))
                    Else
                        SetReturnMessage(1) = StrErrMsg
                    End If
                End If
            ElseIf strOPRTN = "MC" Then

                ' For a modification, dsUna is copied before the markers below are assigned, so
                ' the queued copy has SlabDetail but none of these markers.
                strslabdet = FnSlabDetails(SameDS)
                SameDS.Tables(0).Rows(0).Item("SlabDetail") = strslabdet
                dsUna = SameDS.Copy()

                UnAuthMessage = objUnAuth.FnChkApprv(strUnqID, strMnuID)
                If UnAuthMessage(0) = "0" Then
                    FnAssignToDS(SameDS, "APPROVE", "Y")
                    FnAssignToDS(SameDS, "SENDTOEDIT", "Y")
                    FnAssignToDS(SameDS, "REJECT", "N")
                    FnAssignToDS(SameDS, "LSTMODDT", strLogDt)
                    FnAssignToDS(SameDS, "LSTMODBY", strUsrID)
                Else
                    FnAssignToDS(SameDS, "SENDTOEDIT", "Y")
                    FnAssignToDS(SameDS, "REJECT", "N")
                    FnAssignToDS(SameDS, "LSTMODDT", strLogDt)
                    FnAssignToDS(SameDS, "LSTMODBY", strUsrID)

                End If
                If SetReturnMessage(0) = "-1" Then
                    StrErrMsg = SetReturnMessage(1)
                End If
            End If

            If SetReturnMessage(0) = "-1" Then
                SetReturnMessage = objUnAuth.FnChkApprv(strUnqID, strMnuID)
                If SetReturnMessage(0) = "-1" Then
                    ' The queued record is the XML of dsUna, the snapshot taken above.
                    ' FnSetUnAuthorize reads strMnuID, strScrMVal, strOprBrID and strUsrID from
                    ' fields.
                    SetReturnMessage = FnSetUnAuthorize(objTTDepr.FnDSToXML(dsUna), strUnqID, strOPRTN, strLogDt, strUsrID)
                    If SetReturnMessage(0) = "0" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err009", "Error", objTTDepr.FNReadResource("Err009", strLang, "MSG"))
                    End If
                Else
                    SetReturnMessage(0) = "-1"
                End If

            End If
            ' Both outcomes serialize the same dsOM with StrErrMsg. Only the status and whether
            ' the transaction is committed differ.
            If SetReturnMessage(0) = "-1" Then

                objTxn.FuncCommitTransaction(strUnqID)
                SetDtlMessage(0) = "-1"
                SetDtlMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)


            Else
                objTxn.FuncRollbackTransaction(strUnqID)
                SetDtlMessage(0) = "0"
                SetDtlMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)

            End If
            Return SetDtlMessage
        Catch
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads a record for view or modify. It takes SlabID as strScrMVal and copies TBLCONTROLDEF
    ''' and TBLOMTASK aside. It may rebuild dsOM around a fetched slab table, then maps the outcome
    ''' to a result. A "-1" status returns the built XML, "6" adds message P009, and anything else
    ''' adds P019.
    ''' </summary>
    Public Function FnFetchDetls(ByVal strUnqID As String, ByVal XMLstr As String) As String()
        Try
            Dim UnAuth As String
            Dim FetchDtlsMessage(2) As String
            Dim UnAuthMessage(2) As String
            Dim ValidateMessage(2) As String
            Dim dsold As New DataSet
            Dim DtUna As DataTable
            Dim dsHDU As DataTable
            Dim dsOMTasks As DataTable
            Dim strslabID As String
            DtUna = New DataTable("SAM_tSlabInfo")
            dsHDU = New DataTable("TBLCONTROLDEF")
            dsOMTasks = New DataTable("TBLOMTASK")

            Dim objRec As DAL_TransactionEnquiry = objDAL
            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)

            strslabID = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID"))

            strScrMVal = strslabID
            Dim dtDsDet As New DataSet
            ' The copies are taken before dsOM can be replaced, because the rebuilt DataSet needs
            ' these two tables unchanged.
            dsHDU = dsOM.Tables("TBLCONTROLDEF").Copy()
            dsOMTasks = dsOM.Tables("TBLOMTASK").Copy()
            If UnAuthMessage(0) = "-1" Then

                dsold = objTTDepr.FnXMLToDS(UnAuthMessage(1))
                DtUna = dsold.Tables(0).Copy
                DtUna.TableName = "SAM_tSlabInfo"

                ' The rebuilt DataSet holds exactly three tables, with the fetched slab data
                ' renamed SAM_tSlabInfo, and is named "DETAIL" for serialization.
                dsOM = New DataSet
                dsOM.Tables.Add(DtUna)
                dsOM.Tables.Add(dsHDU)
                dsOM.Tables.Add(dsOMTasks)
                dsOM.DataSetName = "DETAIL"
                ' The matching slab group is enabled and made visible, while the other two get
                ' ROWHIDE "Y". Each call with IsNewDataRow True appends a TBLOMTASK row, so one
                ' pass adds three rows.
                If dsold.Tables(0).Rows(0).Item("SlabType") = "Duration" Then
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "show duration")
                    FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "Y", "Y", "N", "N", "N", Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N", "N", "N", "Y", "N", Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N", "N", "N", "Y", "N", Nothing, True)
                End If
                If dsold.Tables(0).Rows(0).Item("SlabType") = "Amount" Then
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                    FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "Y", "Y", "N", "N", "N", Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N", "N", "N", "Y", "N", Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N", "N", "N", "Y", "N", Nothing, True)
                End If
                If dsold.Tables(0).Rows(0).Item("SlabType") = "Percentage" Then
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                    FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "Y", "Y", "N", "N", "N", Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N", "N", "N", "Y", "N", Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N", "N", "N", "Y", "N", Nothing, True)
                End If

                UnAuthMessage(0) = "-1"

                objDALBSy.FnReturnRecStatusEnt(strUnqID, strLang, strMnuID, strScrMVal, ColnEntVar, strOPRTN, "Y", "N", "N")

                UnAuthMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)

            ElseIf strOPRTN = "M" And UnAuthMessage(0) = "0" Then

                ' Looks up the queued record by menu, slab ID and branch. On "-1", FnChkRtnDS
                ' unpacks it into dsOM and sets the task rows.
                UnAuthMessage = objUnAuth.FnFetchFrmUnAuth(strUnqID, strMnuID, strScrMVal, strOprBrID)

                If UnAuthMessage(0) = "-1" Then
                    UnAuthMessage = FnChkRtnDS(objTTDepr.FnXMLToDS(UnAuthMessage(1)), XMLstr, strOPRTN)
                End If
            End If
            If UnAuthMessage(0) = "-1" Then
                FetchDtlsMessage(0) = "-1"
                FetchDtlsMessage(1) = UnAuthMessage(1)

            ElseIf UnAuthMessage(0) = "6" Then

                FetchDtlsMessage(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P009", "VALIDATION", objTTDepr.FNReadResource("P009", strLang, "MSG"))
                FetchDtlsMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Else

                FetchDtlsMessage(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P019", "VALIDATION", objTTDepr.FNReadResource("P019", strLang, "MSG"))
                FetchDtlsMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            End If

            Return FetchDtlsMessage
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Approves the queued record for this menu, slab ID and branch through objUnAuth.FnApprove,
    ''' then maps its status to a message key and a commit or rollback. Status "1" carries the
    ''' record back: the first cell holds the record XML and the remaining columns hold queue
    ''' metadata. Statuses "2" to "5" are rewritten to "-1" and committed. Any other status keeps
    ''' the Err014 message and is rolled back.
    ''' </summary>
    Private Function FnApprove(ByVal strUnqID As String, ByVal Xmlstr As String, ByVal AllowOverride As Boolean) As String()

        Try

            Dim ins As New DataSet
            Dim dsapprov As New DataSet
            Dim CheckerMessage(2) As String
            Dim UnAuthMessage(2) As String
            Dim ErrMsg As String = "Err014"
            objXMLMsg.FuncGetXMLString(Xmlstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            ' The parameter is overwritten with the same composition FnConfirm used, so the commit
            ' or rollback below targets FnConfirm's transaction.
            strUnqID = strUsrID & strMnuID & strLogDt
            strScrMVal = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID"))
            Dim dsRcd As New DataSet
            With objUnAuth
                UnAuthMessage = .FnApprove(strUnqID, strMnuID, strScrMVal, strOprBrID, strUsrID, strLogDt)

            End With
            If UnAuthMessage(0) = "1" Then
                dsRcd = objTTDepr.FnXMLToDS(UnAuthMessage(1))
                ' Column 0 of the queue row holds the stored record as XML, which becomes both the
                ' new dsOM and the working copy dsapprov.
                ins = objTTDepr.FnXMLToDS(dsRcd.Tables(0).Rows(0).Item(0))
                dsOM = ins.Copy()
                dsapprov = ins.Copy
                ' The loop starts at 1 because column 0 is the record XML itself. Every other
                ' queue column is copied into dsapprov by name.
                For i As Integer = 1 To dsRcd.Tables(0).Columns.Count - 1
                    FnAssignToDS(dsapprov, dsRcd.Tables(0).Columns(i).ToString, dsRcd.Tables(0).Rows(0).Item(i))
                Next
                ' An "Approve" column may already have been copied in from the queued record.
                ' The existing column is then written directly.
                If dsapprov.Tables(0).Columns.Contains("Approve") = False Then
                    FnAssignToDS(dsapprov, "APPROVE", "Y")
                    FnAssignToDS(dsapprov, "SENDTOEDIT", "N")
                Else
                    dsapprov.Tables(0).Rows(0).Item("Approve") = "Y"
                    dsapprov.Tables(0).Rows(0).Item("SENDTOEDIT") = "N"
                End If


                FnAssignToDS(dsapprov, "REJECT", "N")


                If UnAuthMessage(0) = "-1" Then
                    If UnAuthMessage(0) = "-1" Then
                        UnAuthMessage = objUnAuth.FnDeleteUnAuth(strUnqID, strMnuID, strScrMVal, strOprBrID)
                        If UnAuthMessage(0) = "-1" Then
                            ErrMsg = "P003"
                        Else
                            ErrMsg = "Err014"
                        End If
                    Else
                        ErrMsg = "Err014"
                    End If
                End If
            ElseIf UnAuthMessage(0) = "2" Then
                ErrMsg = "P003"
                UnAuthMessage(0) = "-1"

            ElseIf UnAuthMessage(0) = "3" Then
                ErrMsg = "P007"
                UnAuthMessage(0) = "-1"

            ElseIf UnAuthMessage(0) = "4" Then
                ErrMsg = "Prc010"
                UnAuthMessage(0) = "-1"

            ElseIf UnAuthMessage(0) = "5" Then
                ErrMsg = "P008"
                UnAuthMessage(0) = "-1"
            End If
            ' Exactly one message is appended per call, either the key chosen above or the default
            ' Err014.
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, ErrMsg, "PROCESS", objTTDepr.FNReadResource(ErrMsg, strLang, "MSG"))
            If UnAuthMessage(0) = "-1" Then
                CheckerMessage(0) = "-1"

                objTxn.FuncCommitTransaction(strUnqID)
            Else
                CheckerMessage(0) = "0"

                objTxn.FuncRollbackTransaction(strUnqID)
            End If
            CheckerMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return CheckerMessage

        Catch
            Throw
        End Try
    End Function
    
    ''' <summary>
    ''' Rejects the queued record for this menu, slab ID and branch. On "-1" it appends P004 and
    ''' commits; otherwise it appends Err006 and rolls back. Element 0 of the result is the status
    ''' returned by objUnAuth.FnReject, and element 1 is replaced with the serialized screen.
    ''' </summary>
    Private Function FnReject(ByVal strUnqID As String, ByVal Xmlstr As String, ByVal AllowOverride As Boolean) As String()

        Try
            Dim dsreject As New DataSet
            Dim RejectMessage(2) As String

            objXMLMsg.FuncGetXMLString(Xmlstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)

            strScrMVal = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID"))
            RejectMessage = objUnAuth.FnReject(strUnqID, strMnuID, strScrMVal, strOprBrID)
            If RejectMessage(0) <> "0" Then

                dsreject = dsOM.Copy()
                FnAssignToDS(dsreject, "REJECT", "Y")
                FnAssignToDS(dsreject, "LSTMODDT", strLogDt)
                FnAssignToDS(dsreject, "LSTMODBY", strUsrID)
            End If
            If RejectMessage(0) = "-1" Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P004", "PROCESS", objTTDepr.FNReadResource("P004", strLang, "MSG"))
                objTxn.FuncCommitTransaction(strUnqID)
            Else
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err006", "Error", objTTDepr.FNReadResource("Err006", strLang, "MSG"))
                objTxn.FuncRollbackTransaction(strUnqID)
            End If
            RejectMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)

            Return RejectMessage

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Saves the whole parsed screen as a draft keyed by menu, slab ID and branch, inside its own
    ''' dirty-read transaction. On "-1" it appends P005 and commits; otherwise it appends Err004 and
    ''' rolls back. The Finally always closes the connection.
    ''' </summary>
    Private Function FnSetDraft(ByVal Xmlstr As String) As String()
        Try
            Dim DraftMessage(2) As String
            Dim DraftXml As String

            objXMLMsg.FuncGetXMLString(Xmlstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            ' The draft body is the complete parsed DataSet as XML, so FnChkRtnDS can later
            ' rebuild dsOM from it.
            DraftXml = objTTDepr.FnDSToXML(dsOM)

            strScrMVal = CStr(dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID"))
            strConn = objBConfg.GetCnStr
            strUnqID = strUsrID & strMnuID & strLogDt
            objTxn.FuncCreateConnection(strUnqID, strConn)
            objTxn.FuncBeginTransaction(strUnqID, Global.TTDataAccess.FRW.TTDataAccess.DAComCon.UdtTransactionLevel.DirtyRead)
            strTxnFlg = "Y"

            With objDrafts
                .FnInitComp()
                DraftMessage = .FnInsertDraft(strUnqID, strMnuID, strScrMVal, strOprBrID, "", DraftXml, strUsrID, strLogDt)
            End With

            If DraftMessage(0) = "-1" Then
                objTxn.FuncCommitTransaction(strUnqID)
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P005", "PROCESS", objTTDepr.FNReadResource("P005", strLang, "MSG"))
                DraftMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Else
                objTxn.FuncRollbackTransaction(strUnqID)
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err004", "Error", objTTDepr.FNReadResource("Err004", strLang, "MSG"))
                DraftMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            End If
            Return DraftMessage
        Catch
            If strTxnFlg = "Y" Then
                objTxn.FuncRollbackTransaction(strUnqID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUnqID)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Puts a record on the approval queue. For "MC" it first looks for an existing entry under
    ''' this menu, slab ID and branch: none means insert, and an existing entry is updated with
    ''' ModBy and ModDt. For other operations it inserts. Key, branch, user and date come from
    ''' fields, not parameters, so they must already be set. Insert results other than "-1" are
    ''' normalized to "0"; the update result is returned as is.
    ''' </summary>
    Public Function FnSetUnAuthorize(ByVal Xmlstr As String, ByVal UnqID As String, ByVal Oprtn As String, Optional ByVal ModDt As String = "", Optional ByVal ModBy As String = "") As String()
        Try
            Dim SetUnAuthMessage() As String
            Dim FetchMessage(2) As String
            ReDim SetUnAuthMessage(2)
            With objUnAuth
                .FuncInitComp()
                If Oprtn = "MC" Then
                    FetchMessage = .FnFetchFrmUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID)
                    If FetchMessage(0) = "0" Then
                        ' When a parent menu is set and has no queued entry, the parent XML is
                        ' inserted first. The screen's own record is inserted only if that
                        ' succeeds; a failed parent insert returns "0" without inserting it.
                        If _ParentMnuId <> "" Then
                            FetchMessage = objUnAuth.FnFetchFrmUnAuth(UnqID, _ParentMnuId, strScrMVal, strOprBrID)
                            If FetchMessage(0) = "0" Then
                                SetUnAuthMessage = objUnAuth.FnInsertUnAuth(UnqID, _ParentMnuId, strScrMVal, strOprBrID, "", strUsrID, strLogDt, _ParentXML)
                                If SetUnAuthMessage(0) = "-1" Then
                                    SetUnAuthMessage = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                                    If SetUnAuthMessage(0) <> "-1" Then SetUnAuthMessage(0) = "0"
                                Else
                                    SetUnAuthMessage(0) = "0"
                                End If
                            Else
                                ' The parent entry already exists, so only the screen's own record
                                ' is inserted.
                                SetUnAuthMessage = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                                If SetUnAuthMessage(0) <> "-1" Then SetUnAuthMessage(0) = "0"
                            End If
                        Else
                            SetUnAuthMessage = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                            If SetUnAuthMessage(0) <> "-1" Then SetUnAuthMessage(0) = "0"
                        End If
                    Else
                        SetUnAuthMessage = objUnAuth.FnUpdateUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", Xmlstr, ModBy, ModDt)
                    End If
                Else
                    ' Same parent-first rule as the modify path. For example, "NC" with an empty
                    ' _ParentMnuId makes a single insert, and a result of "2" is returned as "0".
                    If _ParentMnuId <> "" Then
                        FetchMessage = objUnAuth.FnFetchFrmUnAuth(UnqID, _ParentMnuId, strScrMVal, strOprBrID)
                        If FetchMessage(0) = "0" Then
                            SetUnAuthMessage = objUnAuth.FnInsertUnAuth(UnqID, _ParentMnuId, strScrMVal, strOprBrID, "", strUsrID, strLogDt, _ParentXML)
                            If SetUnAuthMessage(0) = "-1" Then
                                SetUnAuthMessage = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                                If SetUnAuthMessage(0) <> "-1" Then SetUnAuthMessage(0) = "0"
                            Else
                                SetUnAuthMessage(0) = "0"
                            End If
                        Else
                            SetUnAuthMessage = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                            If SetUnAuthMessage(0) <> "-1" Then SetUnAuthMessage(0) = "0"
                        End If
                    Else
                        SetUnAuthMessage = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                        If SetUnAuthMessage(0) <> "-1" Then SetUnAuthMessage(0) = "0"
                    End If
                End If
            End With
            Return SetUnAuthMessage
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Loads a record by the HDU_PK_ID key. "G" reads a draft and "U" reads a queued record, and
    ''' either is unpacked by FnChkRtnDS. An empty key returns status "0" with the request XML. Any
    ''' final status other than "-1" appends V017 and reserializes dsOM, replacing element 1.
    ''' </summary>
    Public Function FnFetchHDU(ByVal strUnqID As String, ByVal XMLstr As String) As String()
        Try

            Dim UnAuth As String
            Dim FetchDtlsMessage(2) As String
            Dim UnAuthMessage(2) As String
            Dim dsold As New DataSet
            Dim DtUna As DataTable
            Dim dsHDU As DataTable
            Dim dsOMTasks As DataTable
            Dim strslabID As String

            DtUna = New DataTable("SAM_tSlabInfo")
            dsHDU = New DataTable("TBLCONTROLDEF")
            dsOMTasks = New DataTable("TBLOMTASK")

            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            ' HDU_PK_ID from the first TBLCONTROLDEF row is the only lookup key here; slab ID is
            ' not used.
            strKeyID = dsOM.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")
            If strKeyID <> "" Then
                If strOPRTN = "G" Then
                    UnAuthMessage = objDrafts.FnGetDraft(strUnqID, strKeyID)

                    If UnAuthMessage(0) = "-1" Then
                        UnAuthMessage = FnChkRtnDS(objTTDepr.FnXMLToDS(UnAuthMessage(1)), XMLstr, strOPRTN)
                    End If
                ElseIf strOPRTN = "U" Then

                    UnAuthMessage = objUnAuth.FnGETUnAuth(strUnqID, strKeyID)
                    If UnAuthMessage(0) = "-1" Then
                        UnAuthMessage = FnChkRtnDS(objTTDepr.FnXMLToDS(UnAuthMessage(1)), XMLstr, strOPRTN)
                    End If
                ElseIf strOPRTN = "H" Then

                    dsHDU = dsOM.Tables("TBLCONTROLDEF").Copy()
                    dsOMTasks = dsOM.Tables("TBLOMTASK").Copy()

                    If UnAuthMessage(0) = "-1" Then
                        dsold = objTTDepr.FnXMLToDS(UnAuthMessage(1))
                        DtUna = dsold.Tables(0).Copy
                        DtUna.TableName = "SAM_tSlabInfo"

                        dsOM = New DataSet
                        dsOM.Tables.Add(DtUna)
                        dsOM.Tables.Add(dsHDU)
                        dsOM.Tables.Add(dsOMTasks)
                        dsOM.DataSetName = "DETAIL"

                        If dsold.Tables(0).Rows(0).Item("SlabType") = "Duration" Then
                            objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "show duration")
                            FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "Y", "Y", "N", "N", "N", Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N", "N", "N", "Y", "N", Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N", "N", "N", "Y", "N", Nothing, True)
                        End If
                        If dsold.Tables(0).Rows(0).Item("SlabType") = "Amount" Then
                            objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                            FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "Y", "Y", "N", "N", "N", Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N", "N", "N", "Y", "N", Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N", "N", "N", "Y", "N", Nothing, True)
                        End If
                        If dsold.Tables(0).Rows(0).Item("SlabType") = "Percentage" Then
                            objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                            FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "Y", "Y", "N", "N", "N", Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N", "N", "N", "Y", "N", Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N", "N", "N", "Y", "N", Nothing, True)
                        End If

                        If UnAuthMessage(0) = "-1" Then
                            objDALBSy.FnReturnRecStatusEnt(strUnqID, strLang, strMnuID, strScrMVal, ColnEntVar, strOPRTN, strOprBrID, "N", "N")
                            UnAuthMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)

                        End If

                    End If
                End If


            Else
                ' These values are replaced straight away by the V017 block below, because "0" is
                ' not "-1".
                UnAuthMessage(0) = "0"
                UnAuthMessage(1) = XMLstr
            End If
            If UnAuthMessage(0) <> "-1" Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V017", "Validation", objTTDepr.FNReadResource("V017", strLang, "MSG"))
                UnAuthMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            End If
            Return UnAuthMessage
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Unpacks a stored record. The first cell of DS's first row must hold the record's XML, which
    ''' is parsed into a DataSet that replaces dsOM. The slab-type task rows are set, and the
    ''' request's HDU_PK_ID is written back. If DS has no tables or rows, element 0 stays unset; an
    ''' empty inner DataSet gives "0". Element 1 always serializes dsOM, which is still the parsed
    ''' request when nothing was loaded.
    ''' </summary>
    Public Function FnChkRtnDS(ByVal DS As DataSet, ByVal XMLstr As String, Optional ByVal Oprtn As String = "") As String()
        Try
            Dim DsFrmUnAuth As String
            Dim strslabID As String
            Dim dsSrc As New DataSet
            Dim FrmUnAuthMessage(2) As String
            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            ' The key is read from the request before dsOM is replaced, so it can be restored into
            ' the loaded record afterwards.
            strslabID = CStr(dsOM.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID"))
            If DS.Tables.Count > 0 Then
                If DS.Tables(0).Rows.Count > 0 Then

                    DsFrmUnAuth = DS.Tables(0).Rows(0).Item(0)
                    DS = New DataSet
                    DS = objTTDepr.FnXMLToDS(DsFrmUnAuth)
                    If DS.Tables.Count > 0 Then
                        If DS.Tables(0).Rows.Count > 0 Then
                            dsOM = New DataSet
                            dsOM = DS.Copy
                            ' Tables(0) of the stored XML is taken as the slab table, so its
                            ' SlabType decides which group is shown and which two are hidden. A
                            ' type outside the three adds no task rows.
                            If dsOM.Tables(0).Rows(0).Item("SlabType") = "Duration" Then
                                objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "show duration")
                                FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "Y", "Y", "N", "N", "N", Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N", "N", "N", "Y", "N", Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N", "N", "N", "Y", "N", Nothing, True)
                            ElseIf dsOM.Tables(0).Rows(0).Item("SlabType") = "Amount" Then
                                objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                                FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "Y", "Y", "N", "N", "N", Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N", "N", "N", "Y", "N", Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N", "N", "N", "Y", "N", Nothing, True)
                            ElseIf dsOM.Tables(0).Rows(0).Item("SlabType") = "Percentage" Then
                                objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                                FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "Y", "Y", "N", "N", "N", Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N", "N", "N", "Y", "N", Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N", "N", "N", "Y", "N", Nothing, True)


                            End If

                            ' The stored XML must itself contain TBLCONTROLDEF with a row, or this
                            ' write throws. Restoring the key keeps later calls addressing the
                            ' record that was requested.
                            dsOM.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID") = strslabID

                            FrmUnAuthMessage(0) = "-1"

                            ' "U" passes the operating branch to FnReturnRecStatusEnt, while other
                            ' operations pass "Y" in that position.
                            If Oprtn = "U" Then
                                objDALBSy.FnReturnRecStatusEnt(strUnqID, strLang, strMnuID, strScrMVal, ColnEntVar, strOPRTN, strOprBrID, "N", "N")
                            Else
                                objDALBSy.FnReturnRecStatusEnt(strUnqID, strLang, strMnuID, strScrMVal, ColnEntVar, strOPRTN, "Y", "N", "N")
                            End If
                           
                        Else
                            FrmUnAuthMessage(0) = "0"

                        End If

                    Else
                        FrmUnAuthMessage(0) = "0"

                    End If

                End If

            End If
            FrmUnAuthMessage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return FrmUnAuthMessage
        Catch
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Adds ItmName as a new string column on the first table unless it has one, then fills every
    ''' row with ItmVal. An empty ItmVal still adds the column but leaves every row as it was.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            ' Only Tables(0) is changed; other tables never get the column, and an existing column
            ' keeps its type.
            If Not DSet.Tables(0).Columns.Contains(ItmName) Then DSet.Tables(0).Columns.Add(ItmName, System.Type.GetType("System.String"))
            For iRow As Integer = 0 To DSet.Tables(0).Rows.Count - 1

                If ItmVal <> "" Then DSet.Tables(0).Rows(iRow).Item(ItmName) = ItmVal.ToString
            Next
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the range text stored in SlabDetail from row 0 of the first table, according to
    ''' SlabType. For example, Duration 1/0/0 to 2/6/15 gives "1-2 Years ,0-6 Months ,0-15 Days ",
    ''' Amount 1000 to 5000 gives "Amount Range(1000-5000)", and Percentage 5 to 10 gives
    ''' "Percentage Range(5-10)". Any other type returns Nothing, and a DBNull limit makes CStr
    ''' throw.
    ''' </summary>
    Public Function FnSlabDetails(ByVal dsslab As DataSet) As String
        Dim strSlabdet, strSlabDet1, strLowerLimt, strUpperLimt As String
        Dim strLyear, strUYear, strLMon, strupmon, strlDay, strUday As String
        Dim stramt, struamt, strlper, struper As String

        'Returns the Slabdet as string to insert into base Table

        If dsslab.Tables(0).Rows(0).Item("SlabType") = "Duration" Then


            strLyear = CStr(dsslab.Tables(0).Rows(0).Item("LowerLmtYrs"))

            strLMon = CStr(dsslab.Tables(0).Rows(0).Item("LowerLmtMns"))
            strlDay = CStr(dsslab.Tables(0).Rows(0).Item("LowerLmtDays"))
            strUYear = CStr(dsslab.Tables(0).Rows(0).Item("UpperLmtYrs"))
            strupmon = CStr(dsslab.Tables(0).Rows(0).Item("UpperLmtMns"))
            strUday = CStr(dsslab.Tables(0).Rows(0).Item("UpperLmtDays"))

            ' Because every piece has gone through CStr, + here joins text and does not add
            ' numbers.
            strSlabDet1 = strLyear + "-" + strUYear + " Years ," + strLMon + "-" + strupmon + " Months ," + strlDay + "-" + strUday + " Days "

            strSlabdet = strSlabDet1

        ElseIf dsslab.Tables(0).Rows(0).Item("SlabType") = "Amount" Then

            stramt = CStr(dsslab.Tables(0).Rows(0).Item("LowerLimitAmt"))

            struamt = CStr(dsslab.Tables(0).Rows(0).Item("UpperLimitAmt"))

            strLowerLimt = "Amount Range" + "(" + stramt + "-" + struamt + ")"

            strSlabdet = strLowerLimt

        ElseIf dsslab.Tables(0).Rows(0).Item("SlabType") = "Percentage" Then

            strlper = CStr(dsslab.Tables(0).Rows(0).Item("LowerLimitPerc"))

            struper = CStr(dsslab.Tables(0).Rows(0).Item("UpperLimitPerc"))
            strUpperLimt = "Percentage Range" + "(" + strlper + "-" + struper + ")"

            strSlabdet = strUpperLimt


        Else

        End If

        Return strSlabdet
    End Function

#Region "Genarate ID"
    ''' <summary>
    ''' Takes the next value of the sequence named by strPurpose and returns the Value of its first
    ''' row. If the XML has no table or no row, the function ends without a Return and yields
    ''' Nothing.
    ''' </summary>
    Private Function FnGenID(ByVal strUniqueID As String, ByVal strPurpose As String, Optional ByVal strBrID As String = "") As String
        Try
            Dim strSeqXML As String
            Dim dsSeq As New DataSet
            Dim dsTemp As New DataSet
            With objSeqGen
                strSeqXML = .GetNextValue(strUniqueID, strPurpose, strBrID)
                dsSeq = objTTDepr.FnXMLToDS(strSeqXML)
                If dsSeq.Tables.Count > 0 Then
                    If dsSeq.Tables(0).Rows.Count > 0 Then
                        Dim strReqID As String
                        strReqID = CStr(dsSeq.Tables(0).Rows(0).Item("Value"))

                        Return strReqID
                    End If
                End If
            End With

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Writes strCurVal to the sequence and returns the sequence's Value when "Changed" is anything
    ''' other than "0"; otherwise it keeps strCurVal. For example, "S10" with Changed "1" and Value
    ''' "S11" returns "S11". A result with no table or row throws.
    ''' </summary>
    Private Function FnSetID(ByVal strUniqueID As String, ByVal strCurVal As String, ByVal strPurpose As String, Optional ByVal strBrID As String = "") As String
        Try
            Dim strSeqXml As String
            Dim dsTemp As New DataSet
            Dim dsSeqSet As New DataSet
            With objSeqGen
                strSeqXml = .SetNextValue(strUniqueID, strCurVal, strPurpose, "", strBrID)
            End With
            dsSeqSet = objTTDepr.FnXMLToDS(strSeqXml)
            If dsSeqSet.Tables(0).Rows(0).Item("Changed") <> "0" Then
                Return CStr(dsSeqSet.Tables(0).Rows(0).Item("Value"))
            Else
                Return strCurVal
            End If
        Catch
            Throw
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Writes one TBLOMTASK row telling the client how to treat a control: enable, visible,
    ''' read-only, row hide, clear and focus target. Omitted flags are written as "". For example,
    ''' ("LTXTGN_AmountSlab", "N", "N", "N", "Y", "N", Nothing, True) appends a row with ROWHIDE "Y"
    ''' and FOCUSTOCTRL "".
    ''' </summary>
    Public Function FnTaskGroup(ByRef dsTask As DataSet, ByVal CtlID As String, Optional ByVal yRnEnable As Char = Nothing, Optional ByVal yRnVisible As Char = Nothing, Optional ByVal yRnReadOnly As Char = Nothing, Optional ByVal yRnRowHide As Char = Nothing, Optional ByVal yRnClearCtl As Char = Nothing, Optional ByVal FocusToCtlID As String = Nothing, Optional ByVal IsNewDataRow As Boolean = False)
        Try
            Dim tRows As Integer
            Dim tRow As DataRow
            ' tRows starts as the index of the last row. Without IsNewDataRow, that last row is
            ' overwritten; an empty table gives -1 and Rows(-1) throws.
            tRows = dsTask.Tables("TBLOMTASK").Rows.Count - 1

            If IsNewDataRow Then
                tRows = tRows + 1
                ' With IsNewDataRow, tRows equals Rows.Count, so this test always holds and a
                ' fresh row is appended at exactly that index.
                If dsTask.Tables("TBLOMTASK").Rows.Count <= tRows Then
                    tRow = dsTask.Tables("TBLOMTASK").NewRow
                    dsTask.Tables("TBLOMTASK").Rows.Add(tRow)

                End If
            End If

            dsTask.Tables("TBLOMTASK").Rows(tRows).Item("CTLID") = CtlID
            ' Not binds looser than =, so this reads Not (flag = Nothing). An omitted Char
            ' parameter is character code 0, and that case writes "".
            If Not yRnEnable = Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("ENABLE") = yRnEnable
            Else
                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("ENABLE") = ""
            End If
            If Not yRnVisible = Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("VISIBLE") = yRnVisible
            Else
                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("VISIBLE") = ""
            End If
            If Not yRnReadOnly = Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("READONLY") = yRnReadOnly
            Else

                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("READONLY") = ""
            End If
            If Not yRnRowHide = Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("ROWHIDE") = yRnRowHide
            Else

                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("ROWHIDE") = ""
            End If
            If Not yRnClearCtl = Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("CLEARCTL") = yRnClearCtl
            Else

                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("CLEARCTL") = ""
            End If

            ' String comparison treats Nothing and "" as equal, so an empty focus target is also
            ' written as "".
            If Not FocusToCtlID = Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("FOCUSTOCTRL") = FocusToCtlID
            Else

                dsTask.Tables("TBLOMTASK").Rows(tRows).Item("FOCUSTOCTRL") = ""
            End If
        Catch
            Throw
        End Try
    End Function
End Class
