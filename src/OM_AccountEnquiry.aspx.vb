Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.TTUnAuthorized
Imports System.DirectoryServices
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTDraft
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTAuthenticate
Imports WELNONOFRW.FRW.TTWorkflow
Imports WELNONOFRW.FRW.Own_OM
Imports WELNONO.WELNONOGEN
Imports WELNONO.DAL_WELNONO
Imports WELNONO.DAL_Address
Imports System.Xml
Imports System.Xml.XPath
Imports System.Type
Imports System.Math


''' <summary>
''' An ASP.NET page that serves account-enquiry and slab-record requests sent as XML messages. Each
''' public entry point unpacks the message into the entity-variable collection ColnEntVar and the
''' dataset dsOM through objXMLMsg, acts on the database, and packs dsOM plus the accumulated
''' StrErrMsg back into XML. FnSetToDB dispatches save actions by operation tag to FnExecute,
''' FnConfirm or FnSetDraft, and FnView dispatches view tags to FnFetchDetls or FnFetchHDU. Results
''' are string arrays whose element 0 is a status ("-1" success, "0" failure) and element 1 the
''' reply XML. Context fields such as strOPRTN, strMnuID and strUnqID are filled by FnSetToDB or
''' FnDeleteFrmDB and read by the helpers afterwards, so those entry points must run first on the
''' same instance.
''' </summary>
Public Class OM_AccountEnquiry
    Inherits System.Web.UI.Page
    Protected WithEvents TTSFieldDtls As TTSelector.TTSelector
    ''' <summary>
    ''' Dataset holding the tables of the most recently parsed request; every FuncGetXMLString call
    ''' replaces its contents, and FuncSetXMLString serialises it into each reply.
    ''' </summary>
    Dim dsOM As DataSet
    ''' <summary>
    ''' Entity variables carried in the message header; FnRtnEntColValue reads them by name, while
    ''' FnExecute also reads one positionally as ColnEntVar(9)(1).
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim strLang As String
    ''' <summary>
    ''' Set to "Y" once FnConfirm or FnSetDraft has begun a transaction; the exception handlers test
    ''' it before calling FuncRollbackTransaction.
    ''' </summary>
    Dim strTxnFlg As String = "N"
    ''' <summary>
    ''' HDU_PK_ID taken from TBLCONTROLDEF, used as the key when drafts or pending records are read
    ''' or deleted.
    ''' </summary>
    Dim strKeyID As String
    ''' <summary>
    ''' Key value of the record being handled (the slab id), passed to the pending-record and draft
    ''' stores and to the record-status lookup.
    ''' </summary>
    Dim strScrMVal As String
    Dim strConn As String
    ''' <summary>
    ''' Message list built up by FuncAppendMessage during a call and returned inside the reply XML.
    ''' </summary>
    Dim StrErrMsg As String
    ''' <summary>
    ''' Schema passed to every FuncGetXMLString call; it is set through ScrXmlSchema.
    ''' </summary>
    Dim XMLSchema As String
    ''' <summary>
    ''' Caption schema, set through ScrXmlCaption and read by FnReadCaption when composing the P010
    ''' message.
    ''' </summary>
    Dim ScrCaptnSchema As String
    Dim strScrID As String
    Dim strUsrID As String
    Dim strOPRTN As String
    Dim strMnuID As String
    Dim strLogDt As String
    ''' <summary>
    ''' Connection and transaction key formed as user id &amp; menu id &amp; login date, so calls
    ''' with the same three values share one key in objTxn.
    ''' </summary>
    Dim strUnqID As String
    Dim strOprBrID As String
    Dim strBusnDt As String
    Dim strslabID As String
    Dim strLyears, strLMon, strLDay As String
    Dim strUYears, strUmon, strUday As String
    Dim strLAmt, strUAmt As String
    ''' <summary>
    ''' Snapshot of the record dataset prepared in FnSetDetl; its serialised form is what
    ''' FnSetUnAuthorize stores as the pending record.
    ''' </summary>
    Dim dsUna As New DataSet
    Dim strLper, strUper As String
    ''' <summary>
    ''' Slab summary text produced by FnSlabDetails and written into the SlabDetail column.
    ''' </summary>
    Dim strslabdet As String
    ''' <summary>
    ''' When _ParentMnuId is not empty, FnSetUnAuthorize also creates a pending entry under this
    ''' parent menu, carrying _ParentXML as its content.
    ''' </summary>
    Private _ParentMnuId As String
    Private _ParentScrId As String
    Private _ParentXML As String
    Private objAdds As New DAL_Address

    Private objBSyGen As New clsWELNONOGEN
    Private objBnkSysGen As New clsWELNONOGEN
    Private objWELNONOGEN1 As New clsWELNONOGEN
    Private objDALBSy As New clsWELNONO
    Private objDAL As New DAL_TransactionEnquiry
    Private objBL As New BL_TxnEnquiry
    Private objTxn As New DAComCon
    Private objXMLMsg As New clsXMLMessage
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Private objSeqGen As New DAComCon_SeqCreator
    Private objUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Private objTTDepr As New StrManip
    Private objDrafts As New DAL_Draft

    ''' <summary>
    ''' Must be set before any method that parses XML, since FuncGetXMLString validates against
    ''' XMLSchema; FnExecute also hands it to objBL.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return XMLSchema
        End Get
        Set(ByVal Value As String)
            XMLSchema = Value
        End Set
    End Property


    ''' <summary>
    ''' FnExecute passes this to objBL, and FnSetDetl reads the SlabID caption from it when a slab
    ''' id is renumbered.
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
    ''' Parent screen id, held for callers alongside the parent menu id and parent XML.
    ''' </summary>
    Public Property ParentScrId() As String
        Get
            Return _ParentScrId
        End Get
        Set(ByVal Value As String)
            _ParentScrId = Value
        End Set
    End Property
    ''' <summary>
    ''' Read by FnSetUnAuthorize; a non-empty value makes it insert a parent-menu pending entry
    ''' before the record's own entry.
    ''' </summary>
    Public Property ParentMnuId() As String
        Get
            Return _ParentMnuId
        End Get
        Set(ByVal Value As String)
            _ParentMnuId = Value
        End Set
    End Property
    ''' <summary>
    ''' XML stored as the parent-menu pending entry when FnSetUnAuthorize has to create one.
    ''' </summary>
    Public Property ParentXML() As String
        Get
            Return _ParentXML
        End Get
        Set(ByVal Value As String)
            _ParentXML = Value
        End Set
    End Property

    ''' <summary>
    ''' Parses the request and returns it reserialised with status "-1", without reading the
    ''' database; the Finally block closes whatever connection is keyed by the current strUnqID.
    ''' </summary>
    Public Function FnFetchFrmDB(ByVal XMLStr As String) As String()
        Try
            ' VB array bounds are inclusive, so (2) gives three elements; only 0 and 1 are filled.
            Dim ArrFrmDBStr(2) As String
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            ArrFrmDBStr(0) = "-1"
            ArrFrmDBStr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            FnFetchFrmDB = ArrFrmDBStr
        Catch ex As Exception
            Throw
        Finally
            objTxn.FuncCloseConnection(strUnqID)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for save actions; it copies the header values into the shared fields that
    ''' FnExecute, FnConfirm, FnSetDraft and their helpers read, then dispatches on the operation
    ''' tag.
    ''' </summary>
    Public Function FnSetToDB(ByVal XMLStr As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim ArrStrSetToDB(2) As String
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            strScrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUsrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strOPRTN = objBSyGen.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strOprBrID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBrId")
            strMnuID = objBSyGen.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strLogDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evLogDt")
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strBusnDt = objBSyGen.FnRtnEntColValue(ColnEntVar, "evBusnsDt")

            ' "E" runs the enquiry; "NC", "MC", "GC", "A" and "R" go through FnConfirm's
            ' transaction; "NF" and "GF" save a draft. Any other tag returns the array with every
            ' element Nothing.
            Select Case strOPRTN
                Case "E" : ArrStrSetToDB = FnExecute(XMLStr)
                Case "NC", "MC", "A", "GC", "R" : ArrStrSetToDB = FnConfirm(XMLStr, AllowOverride)
                Case "NF", "GF" : ArrStrSetToDB = FnSetDraft(XMLStr)
            End Select
            Return ArrStrSetToDB
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the transaction enquiry: opens a connection with a ReadCommitted transaction, reads
    ''' filter values from the first TBLCONTROL row, validates them through objBL, queries
    ''' objDAL.FnGetData, and returns the result inside the reserialised request. No commit is
    ''' issued here; the Finally block closes the connection on every path.
    ''' </summary>
    Public Function FnExecute(ByVal XMLstr As String) As String()
        Try
            Dim arrlstr(2) As String
            Dim dsAcctInfo As New DataSet
            Dim ActID, CrDr, TrnBrId, TranId As String
            Dim EntityID As String
            Dim LwrAmt, UprAmt As Double
            Dim EntBy, AuthBy, TdyTxn, Ledger As String
            Try

                strConn = objBConfg.GetCnStr
                ' Same composition as in FnConfirm and FnSetDraft, so every method derives the
                ' same key from the header values set by FnSetToDB.
                strUnqID = strUsrID & strMnuID & strLogDt
                objTxn.FuncCreateConnection(strUnqID, strConn)
                objTxn.FuncBeginTransaction(strUnqID, DAComCon.UdtTransactionLevel.ReadCommitted)
                Dim StrtDt, Enddt As Date
                ' The request is parsed again here because FnExecute is public and receives the
                ' raw XML independently of FnSetToDB's earlier parse.
                objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
                TdyTxn = dsOM.Tables("TBLCONTROL").Rows(0).Item("TdyTxn")
                TranId = dsOM.Tables("TBLCONTROL").Rows(0).Item("TranId")
                TrnBrId = dsOM.Tables("TBLCONTROL").Rows(0).Item("BrId")
                ' A blank branch falls back to the first item of the entity-variable collection at
                ' index 9.
                If TrnBrId = "" Then
                    TrnBrId = ColnEntVar(9)(1)
                End If
                EntityID = dsOM.Tables("TBLCONTROL").Rows(0).Item("PrdId")
                ActID = dsOM.Tables("TBLCONTROL").Rows(0).Item("AcctId")
                CrDr = dsOM.Tables("TBLCONTROL").Rows(0).Item("CrDr")
                ' Normalises the label to a code: "CREDIT" gives "C" and "DEBIT" gives "D"; any
                ' other value, including blank, passes through unchanged.
                If CrDr = "CREDIT" Then CrDr = "C"
                If CrDr = "DEBIT" Then CrDr = "D"
                ' A blank value or the untouched input mask "__/__/____" both mean no start date
                ' and are replaced with a fixed early default, so the data layer always receives a
                ' Date. VB's Or evaluates both comparisons.
                If dsOM.Tables("TBLCONTROL").Rows(0).Item("StrtDt") = "" Or dsOM.Tables("TBLCONTROL").Rows(0).Item("StrtDt") = "__/__/____" Then
                    StrtDt = "01/01/1900"
                Else
                    StrtDt = dsOM.Tables("TBLCONTROL").Rows(0).Item("StrtDt")
                End If
                If dsOM.Tables("TBLCONTROL").Rows(0).Item("EndDt") = "" Or dsOM.Tables("TBLCONTROL").Rows(0).Item("EndDt") = "__/__/____" Then
                    Enddt = "01/01/1900"
                Else
                    Enddt = dsOM.Tables("TBLCONTROL").Rows(0).Item("EndDt")
                End If
                ' Val reads only the leading numeric part: "" gives 0, "2500.50" gives 2500.5, and
                ' "1,000" gives 1 because parsing stops at the comma.
                LwrAmt = Val(dsOM.Tables("TBLCONTROL").Rows(0).Item("LowAmt"))
                UprAmt = Val(dsOM.Tables("TBLCONTROL").Rows(0).Item("UpAmt"))
                EntBy = dsOM.Tables("TBLCONTROL").Rows(0).Item("EntBy")
                AuthBy = dsOM.Tables("TBLCONTROL").Rows(0).Item("AuthBy")
                Dim UnauthTxns As String = dsOM.Tables("TBLCONTROL").Rows(0).Item("UnauthTxns")
                Ledger = dsOM.Tables("TBLCONTROL").Rows(0).Item("Ledger")
                objBL.ScrXmlSchema = XMLSchema
                objBL.ScrXmlCaption = ScrXmlCaption
                ' Field validation runs before any query; a "0" status returns its array
                ' unchanged, skipping the data fetch.
                arrlstr = objBL.FnFieldValidation(XMLstr, StrtDt, Enddt, LwrAmt, UprAmt)
                If arrlstr(0) <> "0" Then
                    ' CDate parses the business date from the header using the current culture and
                    ' throws if it is not a date; UnauthTxns and Ledger are passed through as
                    ' received.
                    arrlstr = objDAL.FnGetData(strUnqID, TdyTxn, TranId, TrnBrId, EntityID, ActID, CrDr, StrtDt, Enddt, LwrAmt, UprAmt, EntBy, AuthBy, CDate(strBusnDt), UnauthTxns, Ledger)
                    ' On success the fetched data (element 1) is stored in the DSet column of
                    ' TBLCONTROL so it travels back inside the reply XML, and element 1 is then
                    ' overwritten with that serialised reply.
                    If arrlstr(0) = "-1" Then
                        dsOM.Tables("TBLCONTROL").Rows(0).Item("DSet") = arrlstr(1)
                    End If
                    arrlstr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
                End If
                Return arrlstr
            Catch ex As Exception
                If strTxnFlg = "Y" Then
                    objTxn.FuncRollbackTransaction(strUnqID)
                End If
                Throw
            End Try
        Finally
            ' Closing here covers the validation-failure return, the success return and the
            ' rethrown exception alike.
            objTxn.FuncCloseConnection(strUnqID)
        End Try
    End Function
    ''' <summary>
    ''' Reads the header values, opens a ReadCommitted transaction under strUnqID, commits or rolls
    ''' back according to arrStrDelete(0), and returns dsOM reserialised with the matching status.
    ''' On an exception it rolls back and closes before rethrowing, because this method closes
    ''' explicitly instead of in a Finally block.
    ''' </summary>
    Public Function FnDeleteFrmDB(ByVal XMLStr As String) As String()
        Try
            Dim arrStrDelete(2) As String

            Dim arrStrSetToDB(2) As String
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
            objTxn.FuncBeginTransaction(strUnqID, DAComCon.UdtTransactionLevel.ReadCommitted)

            If arrStrDelete(0) = "-1" Then
                If arrStrDelete(0) = "-1" Then
                    ' P002 is appended before the commit so that the success message appears in
                    ' the reply built below.
                    StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P002", "PROCESS", objTTDepr.FNReadResource("P002", strLang, "MSG"), "")
                    objTxn.FuncCommitTransaction(strUnqID)
                    arrStrSetToDB(0) = "-1"
                Else
                    objTxn.FuncRollbackTransaction(strUnqID)
                    arrStrSetToDB(0) = "0"
                End If
            Else
                objTxn.FuncRollbackTransaction(strUnqID)
                arrStrSetToDB(0) = "0"
            End If
            arrStrSetToDB(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            objTxn.FuncCloseConnection(strUnqID)
            Return arrStrSetToDB
        Catch ex As Exception
            objTxn.FuncRollbackTransaction(strUnqID)
            objTxn.FuncCloseConnection(strUnqID)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Parses the request and returns it reserialised with status "-1"; the control and event
    ''' arguments do not change the result.
    ''' </summary>
    Public Function FnCallFrmUIEvent(ByVal XMLStr As String, ByVal Ctrl As String, ByVal EventName As String, Optional ByVal AllowOverride As Boolean = False) As String()
        Try
            Dim ds As New DataSet
            Dim arrobj(2) As String
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)

            arrobj(0) = "-1"
            arrobj(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)

            Return arrobj
        Catch ex As Exception
            If strTxnFlg = "Y" Then
                objTxn.FuncCloseConnection(strUnqID)
            End If
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Prepares the initial page: parses into a local dataset named DETAIL, not dsOM, stamps the
    ''' user's branch into TBLCONTROL and presets the product type for some screens. TBLCONTROL must
    ''' arrive with at least one row.
    ''' </summary>
    Public Function FnInitPage(ByVal strXml As String, Optional ByVal AllowOverride As Boolean = False) As String()

        Try
            Dim ds As New DataSet
            Dim arrstrInitPage(2) As String
            ds.DataSetName = "DETAIL"
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, StrErrMsg, XMLSchema)
            strScrID = objWELNONOGEN1.FnRtnEntColValue(ColnEntVar, "evScrId")
            ds.Tables("TBLCONTROL").Rows(0)("BranchId") = objWELNONOGEN1.FnRtnEntColValue(ColnEntVar, "evBrId")

            ' VB cases do not fall through, so only ACCENQLON sets "LON" and ACCENQDEP sets "DEP";
            ' the ACCENQBAM, ACCENQCUS, ACCENQALM and ACCENQCSH screens and any other id leave
            ' PrdType as received.
            Select Case strScrID
                Case "ACCENQLON"
                    ds.Tables("TBLCONTROL").Rows(0)("PrdType") = "LON"
                Case "ACCENQBAM"
                Case "ACCENQCUS"
                Case "ACCENQDEP"
                    ds.Tables("TBLCONTROL").Rows(0)("PrdType") = "DEP"
                Case "ACCENQALM"
                Case "ACCENQCSH"
            End Select
            arrstrInitPage(0) = "-1"
            arrstrInitPage(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, StrErrMsg)

            Return arrstrInitPage
        Catch ex As Exception

            Throw
        End Try
    End Function

    ''' <summary>
    ''' Looks up list items for the given purpose through objDALBSy under the current strUnqID and
    ''' returns them as XML; XMLStr does not feed the lookup, and dsOM is replaced by the result.
    ''' </summary>
    Public Function FnRtnListItem(ByVal purpose As String, ByVal XMLStr As String) As String
        Try
            dsOM = New DataSet
            objDALBSy.FuncInitComp()
            dsOM = objDALBSy.FnRtnListItem(strUnqID, purpose, Nothing, Nothing)

            Return objTTDepr.FnDSToXML(dsOM)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a sequence value for the purpose and branch. The current value is read first; if the
    ''' sequence has no row, or the reply has no table, it is created with InitializeSeqProperties
    ''' and the next value is read. Operations ending in "C" also reserve the value through
    ''' SetNextValue, while other operations only peek at it. The same steps appear in three
    ''' branches, and strOut stays Nothing when any reply comes back empty.
    ''' </summary>
    Public Function FuncAcctID(ByVal UniqueId As String, ByVal strPurpose As String, Optional ByVal strBranchID As String = "", Optional ByVal strOprn As String = "", Optional ByVal strPrefix As String = "", Optional ByVal strSufix As String = "") As String
        Dim dsCurr As New DataSet
        Dim dsNext As New DataSet
        Dim strCurr, strNext, strLtst, strOut As String
        Dim lngOut As Integer
        Try
            With objSeqGen
                strCurr = .GetCurrentValue(UniqueId, strPurpose, strBranchID)
                dsCurr = objTTDepr.FnXMLToDS(strCurr, "")
                If dsCurr.Tables.Count > 0 Then
                    If dsCurr.Tables(0).Rows.Count > 0 Then
                        strNext = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                        dsNext = objTTDepr.FnXMLToDS(strNext, "")
                        If dsNext.Tables.Count > 0 Then
                            If dsNext.Tables(0).Rows.Count > 0 Then
                                ' The last character of the operation decides whether the value is
                                ' reserved: "NC", "MC" and "GC" end in "C" and reserve it, while
                                ' "N", "V" or "" only read it. For example, Right("GC", 1) = "C".
                                If Right(strOprn, 1) = "C" Then
                                    strLtst = .SetNextValue(UniqueId, dsNext.Tables(0).Rows(0).Item("Value"), strPurpose, dsNext.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                    ' A Changed value of "1" in the SetNextValue reply triggers a
                                    ' second read-and-set round, and the answer is then taken from
                                    ' that last reply; any other value keeps the value first read.
                                    If objTTDepr.FnXMLToDS(strLtst, "").Tables(0).Rows(0).Item("Changed") = "1" Then
                                        strNext = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                                        dsNext = objTTDepr.FnXMLToDS(strNext, "")
                                        If dsNext.Tables.Count > 0 Then
                                            If dsNext.Tables(0).Rows.Count > 0 Then
                                                strLtst = .SetNextValue(UniqueId, dsNext.Tables(0).Rows(0).Item("Value"), strPurpose, dsNext.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                            End If
                                        End If
                                        strOut = objTTDepr.FnXMLToDS(strLtst, "").Tables(0).Rows(0).Item("Value")
                                    Else
                                        strOut = objTTDepr.FnXMLToDS(strNext, "").Tables(0).Rows(0).Item("Value")
                                    End If
                                Else
                                    strOut = objTTDepr.FnXMLToDS(strNext, "").Tables(0).Rows(0).Item("Value")
                                End If
                            End If
                        End If
                    Else
                        ' This path runs when the current-value reply has a table but no rows; a
                        ' result greater than zero is required before the first value is read,
                        ' otherwise the function returns Nothing.
                        lngOut = .InitializeSeqProperties(UniqueId, strPurpose, 1, 1, 10000, strPrefix, strSufix, "", "", strBranchID, 0, 0)
                        If lngOut > 0 Then
                            strNext = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                            dsNext = objTTDepr.FnXMLToDS(strNext, "")
                            If dsNext.Tables.Count > 0 Then
                                If dsNext.Tables(0).Rows.Count > 0 Then
                                    If Right(strOprn, 1) = "C" Then
                                        strLtst = .SetNextValue(UniqueId, dsNext.Tables(0).Rows(0).Item("Value"), strPurpose, dsNext.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                        If objTTDepr.FnXMLToDS(strLtst, "").Tables(0).Rows(0).Item("Changed") = "1" Then
                                            strNext = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                                            dsNext = objTTDepr.FnXMLToDS(strNext, "")
                                            If dsNext.Tables.Count > 0 Then
                                                If dsNext.Tables(0).Rows.Count > 0 Then
                                                    strLtst = .SetNextValue(UniqueId, dsNext.Tables(0).Rows(0).Item("Value"), strPurpose, dsNext.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                                End If
                                            End If
                                            strOut = objTTDepr.FnXMLToDS(strLtst, "").Tables(0).Rows(0).Item("Value")
                                        Else
                                            strOut = objTTDepr.FnXMLToDS(strNext, "").Tables(0).Rows(0).Item("Value")
                                        End If
                                    Else
                                        strOut = objTTDepr.FnXMLToDS(strNext, "").Tables(0).Rows(0).Item("Value")
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' This path runs when the current-value reply parses to no tables at all, and
                    ' it repeats the initialise-then-read steps above.
                    lngOut = .InitializeSeqProperties(UniqueId, strPurpose, 1, 1, 10000, strPrefix, strSufix, "", "", strBranchID, 0, 0)
                    If lngOut > 0 Then
                        strNext = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                        dsNext = objTTDepr.FnXMLToDS(strNext, "")
                        If dsNext.Tables.Count > 0 Then
                            If dsNext.Tables(0).Rows.Count > 0 Then
                                If Right(strOprn, 1) = "C" Then
                                    strLtst = .SetNextValue(UniqueId, dsNext.Tables(0).Rows(0).Item("Value"), strPurpose, dsNext.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                    If objTTDepr.FnXMLToDS(strLtst, "").Tables(0).Rows(0).Item("Changed") = "1" Then
                                        strNext = .GetNextValue(UniqueId, strPurpose, strPrefix, strSufix, strBranchID)
                                        dsNext = objTTDepr.FnXMLToDS(strNext, "")
                                        If dsNext.Tables.Count > 0 Then
                                            If dsNext.Tables(0).Rows.Count > 0 Then
                                                strLtst = .SetNextValue(UniqueId, dsNext.Tables(0).Rows(0).Item("Value"), strPurpose, dsNext.Tables(0).Rows(0).Item("ErrMsg"), strBranchID)
                                            End If
                                        End If
                                        strOut = objTTDepr.FnXMLToDS(strLtst, "").Tables(0).Rows(0).Item("Value")
                                    Else
                                        strOut = objTTDepr.FnXMLToDS(strNext, "").Tables(0).Rows(0).Item("Value")
                                    End If
                                Else
                                    strOut = objTTDepr.FnXMLToDS(strNext, "").Tables(0).Rows(0).Item("Value")
                                End If
                            End If
                        End If
                    End If
                End If
            End With

            Return strOut
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on strOPRTN, which this method does not read from XMLStr, so FnSetToDB or
    ''' FnDeleteFrmDB must have set it earlier. "V" and "M" use FnFetchDetls; "G", "U" and "H" use
    ''' FnFetchHDU; any other tag returns an array of Nothing.
    ''' </summary>
    Public Function FnView(ByVal strUnqID As String, ByVal XMLStr As String) As String()
        Try
            Dim arrView(2) As String
            objXMLMsg.FuncGetXMLString(XMLStr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            Select Case strOPRTN
                Case "V", "M" : arrView = FnFetchDetls(strUnqID, XMLStr)
                Case "G", "U", "H" : arrView = FnFetchHDU(strUnqID, XMLStr)
            End Select
            Return arrView
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Owns the transaction for the confirm, approve and reject actions: it opens a connection and
    ''' a ReadCommitted transaction, marks strTxnFlg, and lets FnSetDetl, FnApprove or FnReject
    ''' commit or roll back. On an exception it rolls back, and the Finally block closes the
    ''' connection.
    ''' </summary>
    Private Function FnConfirm(ByVal XMLStr As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim arrConfirm(2) As String
            strConn = objBConfg.GetCnStr
            strUnqID = strUsrID & strMnuID & strLogDt
            objTxn.FuncCreateConnection(strUnqID, strConn)
            objTxn.FuncBeginTransaction(strUnqID, DAComCon.UdtTransactionLevel.ReadCommitted)
            strTxnFlg = "Y"
            If strOPRTN = "NC" Or strOPRTN = "MC" Or strOPRTN = "GC" Then
                If arrConfirm(0) <> "0" Then
                    arrConfirm = FnSetDetl(strUnqID, XMLStr, AllowOverride)
                End If
            ElseIf strOPRTN = "A" Then
                arrConfirm = FnApprove(strUnqID, XMLStr, AllowOverride)
            ElseIf strOPRTN = "R" Then
                arrConfirm = FnReject(strUnqID, XMLStr, AllowOverride)
            End If
            Return arrConfirm
        Catch ex As Exception
            If strTxnFlg = "Y" Then
                objTxn.FuncRollbackTransaction(strUnqID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUnqID)
        End Try
    End Function

    ''' <summary>
    ''' Saves a new, draft-derived or modified slab record. For "NC" and "GC" it renumbers the slab
    ''' id through the sequence store, then sets approval flags depending on whether the menu needs
    ''' approval. It builds the slab summary, snapshots the record into dsUna for the pending-record
    ''' store, then commits or rolls back and returns dsOM with the messages.
    ''' </summary>
    Private Function FnSetDetl(ByVal strUnqID As String, ByVal Xmlstr As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim dstmp As New DataSet
            Dim strslbID As String
            Dim arrFnSetDataStr(2), ArrAuthoriz(2) As String
            Dim ArrSetToDB(2) As String
            Dim TempStr As String
            objXMLMsg.FuncGetXMLString(Xmlstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            strLang = objBSyGen.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            ' Both SAM_tSlabInfo and TBLCONTROLDEF must arrive with a first row; reading a missing
            ' row throws before the transaction can do anything.
            strslbID = dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID")
            strScrMVal = strslbID
            strKeyID = dsOM.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")

            ' The flag columns are added to a deep copy so that the dsOM returned to the client
            ' keeps its original shape.
            dstmp = dsOM.Copy()
            Select Case strOPRTN
                Case "NC", "GC"
                    strslabID = dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID")
                    ' FnSetID returns the stored next value when the sequence reports a change, so
                    ' the id the user typed can be replaced, for example "S10" becoming "S12".
                    strslabID = FnSetID(strUnqID, strslabID, "Slab")
                    If dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID") <> strslabID Then
                        dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID") = strslabID
                        TempStr = objXMLMsg.FnReadCaption(ScrCaptnSchema, "SAM_tSlabInfo", "SlabID")
                        ' The SlabID caption is passed twice, pipe-separated, as the parameters of
                        ' the P010 resource text, and the final id is appended after " : ".
                        TempStr = objXMLMsg.FnAssgnMsgParam(TempStr & "|" & TempStr, objTTDepr.FNReadResource("P010", strLang, "MSG"))
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P010", "PROCESS", TempStr & " : " & strslabID, "")
                    End If
                    dstmp.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID") = strslabID
                    strScrMVal = dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID")
                    ' Element 0 of "0" is handled as auto-approval: the record is stamped approved
                    ' by "Auto" at the login time. Any other status leaves it unapproved and
                    ' marked for editing.
                    ArrAuthoriz = objUnAuth.FnChkApprv(strUnqID, strMnuID)
                    If ArrAuthoriz(0) = "0" Then
                        ' FnAssignToDS adds the column when it is missing and writes the value to
                        ' every row of the first table.
                        FnAssignToDS(dstmp, "LSTAPPRVDBY", "Auto")
                        FnAssignToDS(dstmp, "LSTAPPRVDDT", strLogDt)
                        FnAssignToDS(dstmp, "APPROVE", "Y")
                        FnAssignToDS(dstmp, "REJECT", "N")
                        FnAssignToDS(dstmp, "SENDTOEDIT", "N")
                        ' FnSlabDetails and the SlabDetail write both use Tables(0), so the slab
                        ' table must be the first table and must already have a SlabDetail column;
                        ' setting a missing column throws.
                        strslabdet = FnSlabDetails(dstmp)
                        dstmp.Tables(0).Rows(0).Item("SlabDetail") = strslabdet
                        ' The snapshot is taken before CRTDBY and CRTDDT are added below, so those
                        ' two columns are not part of the stored pending record.
                        dsUna = dstmp.Copy
                    Else
                        ' Empty values are not written by FnAssignToDS, so LSTAPPRVDBY,
                        ' LSTAPPRVDDT and REJECT gain a column whose rows stay DBNull.
                        FnAssignToDS(dstmp, "LSTAPPRVDBY", "")
                        FnAssignToDS(dstmp, "LSTAPPRVDDT", "")
                        FnAssignToDS(dstmp, "APPROVE", "N")
                        FnAssignToDS(dstmp, "REJECT", "")
                        FnAssignToDS(dstmp, "SENDTOEDIT", "Y")
                        strslabdet = FnSlabDetails(dstmp)
                        dstmp.Tables(0).Rows(0).Item("SlabDetail") = strslabdet
                        dsUna = dstmp.Copy
                    End If

                    FnAssignToDS(dstmp, "CRTDBY", strUsrID)
                    FnAssignToDS(dstmp, "CRTDDT", strLogDt)
                    If ArrSetToDB(0) = "-1" Then
                        StrErrMsg = ArrSetToDB(1)
                    End If


                    If strOPRTN = "GC" And ArrSetToDB(0) = "-1" Then
                        ' For a record that came from a draft ("GC"), the draft keyed by HDU_PK_ID
                        ' is removed in the same transaction; a "0" result adds Err007.
                        ArrSetToDB = objDrafts.FnDeleteDraft(strUnqID, strKeyID)
                        If ArrSetToDB(0) = "0" Then
                            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err007", "Error", objTTDepr.FNReadResource("Err007", strLang, "MSG"), "")
                        Else
                            ArrSetToDB(1) = StrErrMsg
                        End If
                    End If

                Case "MC"
                    ' For "MC" the summary and the dsUna snapshot are taken before the
                    ' modification flags are assigned, so the stored snapshot carries the record
                    ' as submitted plus its SlabDetail.
                    strslabdet = FnSlabDetails(dstmp)
                    dstmp.Tables(0).Rows(0).Item("SlabDetail") = strslabdet
                    dsUna = dstmp.Copy
                    ArrAuthoriz = objUnAuth.FnChkApprv(strUnqID, strMnuID)
                    If ArrAuthoriz(0) = "0" Then
                        FnAssignToDS(dstmp, "APPROVE", "Y")
                        FnAssignToDS(dstmp, "SENDTOEDIT", "Y")
                        FnAssignToDS(dstmp, "REJECT", "N")
                        FnAssignToDS(dstmp, "LSTMODDT", strLogDt)
                        FnAssignToDS(dstmp, "LSTMODBY", strUsrID)

                    Else
                        FnAssignToDS(dstmp, "SENDTOEDIT", "Y")
                        FnAssignToDS(dstmp, "REJECT", "N")
                        FnAssignToDS(dstmp, "LSTMODDT", strLogDt)
                        FnAssignToDS(dstmp, "LSTMODBY", strUsrID)
                    End If

                    If ArrSetToDB(0) = "-1" Then
                        StrErrMsg = ArrSetToDB(1)
                    End If
            End Select

            If ArrSetToDB(0) = "-1" Then
                ArrSetToDB = objUnAuth.FnChkApprv(strUnqID, strMnuID)
                If ArrSetToDB(0) = "-1" Then
                    ' The serialised dsUna snapshot is stored as the pending record under the
                    ' current operation tag; a "0" result appends Err009.
                    ArrSetToDB = FnSetUnAuthorize(objTTDepr.FnDSToXML(dsUna), strUnqID, strOPRTN, strLogDt, strUsrID)
                    If ArrSetToDB(0) = "0" Then
                        StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err009", "Error", objTTDepr.FNReadResource("Err009", strLang, "MSG"), "")
                    End If
                Else
                    ArrSetToDB(0) = "-1"
                End If
            End If

            ' Both outcomes reply with dsOM, which for "NC"/"GC" already carries any renumbered
            ' SlabID and the P010 message.
            If ArrSetToDB(0) = "-1" Then
                objTxn.FuncCommitTransaction(strUnqID)
                arrFnSetDataStr(0) = "-1"
                arrFnSetDataStr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)

            Else
                objTxn.FuncRollbackTransaction(strUnqID)
                arrFnSetDataStr(0) = "0"
                arrFnSetDataStr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            End If

            Return arrFnSetDataStr
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    ' view
    Public Function FnFetchDetls(ByVal strUnqID As String, ByVal XMLstr As String) As String()
        ' Loads a slab record for viewing ("V") or modification ("M"). A fetched record is rebuilt
        ' into a fresh DETAIL dataset made of the slab table and copies of the request's control
        ' tables, and the task rows make only the group matching SlabType visible. For "M" without
        ' a direct fetch, the record is taken from the pending store by menu, slab id and branch.
        ' The final status maps "-1" to success, "6" to P009 and anything else to P019.
        Try
            Dim arrstrFetch1(2) As String
            Dim value(2) As String
            Dim ds As New DataSet
            Dim strSlabID As String
            Dim dtExt11, dttblDef, dttblTsk As DataTable
            Dim dsTmp As DataSet


            dtExt11 = New DataTable("SAM_tSlabInfo")
            dttblDef = New DataTable("TBLCONTROLDEF")
            dttblTsk = New DataTable("TBLOMTASK")
            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            strSlabID = dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID")
            strScrMVal = strSlabID
            dsTmp = New DataSet
            ' Copy is needed because a DataTable can belong to only one DataSet; copies can be
            ' added to the new dsOM after the old one is discarded.
            dttblDef = dsOM.Tables("TBLCONTROLDEF").Copy
            dttblTsk = dsOM.Tables("TBLOMTASK").Copy

            If arrstrFetch1(0) = "-1" Then
                ds = objTTDepr.FnXMLToDS(arrstrFetch1(1), "")
                dtExt11 = ds.Tables(0).Copy
                ' The slab table is renamed because the parsed reply's first table can carry
                ' another name, while the reply schema expects SAM_tSlabInfo.
                dtExt11.TableName = "SAM_tSlabInfo"
                dsOM = New DataSet()
                dsOM.Tables.Add(dtExt11)
                dsOM.Tables.Add(dttblDef)
                dsOM.Tables.Add(dttblTsk)
                dsOM.DataSetName = "DETAIL"
                ' The three SlabType checks are independent; the matching group gets enable and
                ' visible "Y", and the other two get row-hide "Y". An unrecognised type adds no
                ' task rows. IsNewDataRow True appends one TBLOMTASK row per call.
                If ds.Tables(0).Rows(0).Item("SlabType") = "Duration" Then
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "show duration")
                    FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "Y"c, "Y"c, "N"c, "N"c, "N"c, Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)

                End If
                If ds.Tables(0).Rows(0).Item("SlabType") = "Amount" Then
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                    FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "Y"c, "Y"c, "N"c, "N"c, "N"c, Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)

                End If
                If ds.Tables(0).Rows(0).Item("SlabType") = "Percentage" Then
                    objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                    FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "Y"c, "Y"c, "N"c, "N"c, "N"c, Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                    FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)

                End If
                arrstrFetch1(0) = "-1"
                objDALBSy.FnReturnRecStatusEnt(strUnqID, strLang, strMnuID, strScrMVal, ColnEntVar, strOPRTN, "Y", "N", "N")
                arrstrFetch1(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Else
                If strOPRTN = "M" And arrstrFetch1(0) = "0" Then
                    arrstrFetch1 = objUnAuth.FnFetchFrmUnAuth(strUnqID, strMnuID, strScrMVal, strOprBrID)
                    If arrstrFetch1(0) = "-1" Then
                        ' A pending record found for "M" goes through FnChkRtnDS, which unpacks
                        ' the stored XML and rebuilds dsOM in the same way as above.
                        arrstrFetch1 = FnChkRtnDS(objTTDepr.FnXMLToDS(arrstrFetch1(1), ""), XMLstr, strOPRTN)
                    End If
                End If
            End If
            If arrstrFetch1(0) = "-1" Then
                value(0) = "-1"
                value(1) = arrstrFetch1(1)
            ElseIf arrstrFetch1(0) = "6" Then
                value(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P009", "VALIDATION", objTTDepr.FNReadResource("P009", strLang, "MSG"), "")
                value(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Else
                value(0) = "0"
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P019", "VALIDATION", objTTDepr.FNReadResource("P019", strLang, "MSG"), "")
                value(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            End If

            Return value
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Approves a pending slab record within FnConfirm's transaction. objUnAuth.FnApprove returns a
    ''' status; for "1" its payload is a row whose first column holds the stored record XML and
    ''' whose other columns are merged into a copy as extra fields, followed by the approval flags.
    ''' Statuses "2" to "5" map to P003, P007, Prc010 and P008 and are turned into "-1" so the
    ''' transaction commits. strErr starts as Err014, which is reported when no branch changes it.
    ''' </summary>
    Private Function FnApprove(ByVal strUnqID As String, ByVal Xmlstr As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim arrStrApprove(2) As String
            Dim strErr As String = "Err014"
            Dim PDCDS, dstmp, ds As New DataSet
            Dim k As Integer
            Dim arrStr(2) As String
            objXMLMsg.FuncGetXMLString(Xmlstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            ' The key is recomputed from the shared fields; it matches the key FnConfirm used to
            ' open the transaction.
            strUnqID = strUsrID & strMnuID & strLogDt
            strScrMVal = dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID")
            arrStrApprove = objUnAuth.FnApprove(strUnqID, strMnuID, strScrMVal, strOprBrID, strUsrID, strLogDt)
            If arrStrApprove(0) = "1" Then
                dstmp = objTTDepr.FnXMLToDS(arrStrApprove(1), "")
                ' dsOM is replaced with the stored record, so the reply shows the approved data
                ' rather than the request.
                PDCDS = objTTDepr.FnXMLToDS(dstmp.Tables(0).Rows(0).Item(0), "")
                dsOM = PDCDS.Copy
                ds = PDCDS.Copy
                ' Column 0 holds the record XML itself, so the loop starts at 1; with columns XML,
                ' By and Dt it runs for k = 1 and 2.
                For k = 1 To dstmp.Tables(0).Columns.Count - 1
                    FnAssignToDS(ds, dstmp.Tables(0).Columns(k).ToString, dstmp.Tables(0).Rows(0).Item(k))
                Next
                ' Without an existing Approve column the flags are added through FnAssignToDS;
                ' otherwise they are overwritten in the first row only.
                If Not ds.Tables(0).Columns.Contains("Approve") Then
                    FnAssignToDS(ds, "APPROVE", "Y")
                    FnAssignToDS(ds, "SENDTOEDIT", "N")
                Else
                    ds.Tables(0).Rows(0).Item("Approve") = "Y"
                    ds.Tables(0).Rows(0).Item("SENDTOEDIT") = "N"
                End If
                FnAssignToDS(ds, "REJECT", "N")

                If arrStrApprove(0) = "-1" Then
                    If arrStrApprove(0) = "-1" Then
                        arrStrApprove = objUnAuth.FnDeleteUnAuth(strUnqID, strMnuID, strScrMVal, strOprBrID)
                        If arrStrApprove(0) = "-1" Then
                            strErr = "P003"
                        Else
                            strErr = "Err014"
                        End If
                    Else
                        strErr = "Err014"
                    End If
                End If
            ElseIf arrStrApprove(0) = "2" Then
                strErr = "P003"
                arrStrApprove(0) = "-1"
            ElseIf arrStrApprove(0) = "3" Then
                strErr = "P007"
                arrStrApprove(0) = "-1"
            ElseIf arrStrApprove(0) = "4" Then
                strErr = "Prc010"
                arrStrApprove(0) = "-1"
            ElseIf arrStrApprove(0) = "5" Then
                strErr = "P008"
                arrStrApprove(0) = "-1"
            End If
            ' Exactly one message is appended, chosen by the final strErr, before the
            ' commit-or-rollback decision.
            StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, strErr, "PROCESS", objTTDepr.FNReadResource(strErr, strLang, "MSG"), "")
            If arrStrApprove(0) = "-1" Then
                arrStr(0) = "-1"
                objTxn.FuncCommitTransaction(strUnqID)
            Else
                arrStr(0) = "0"
                objTxn.FuncRollbackTransaction(strUnqID)
            End If
            arrStr(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return arrStr
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Rejects a pending slab record within FnConfirm's transaction: "-1" from objUnAuth.FnReject
    ''' commits with P004, and any other status rolls back with Err006. The reply is built from dsOM
    ''' as parsed from the request.
    ''' </summary>
    Private Function FnReject(ByVal strUnqID As String, ByVal Xmlstr As String, ByVal AllowOverride As Boolean) As String()
        Try
            Dim arrStrReject(2) As String
            Dim ds As New DataSet

            objXMLMsg.FuncGetXMLString(Xmlstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            strScrMVal = dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID")
            arrStrReject = objUnAuth.FnReject(strUnqID, strMnuID, strScrMVal, strOprBrID)
            ' Any status other than "0" produces a copy carrying REJECT "Y" and the modifier's
            ' stamp.
            If arrStrReject(0) <> "0" Then
                ds = dsOM.Copy
                FnAssignToDS(ds, "REJECT", "Y")
                FnAssignToDS(ds, "LSTMODDT", strLogDt)
                FnAssignToDS(ds, "LSTMODBY", strUsrID)
            End If
            If arrStrReject(0) = "-1" Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P004", "PROCESS", objTTDepr.FNReadResource("P004", strLang, "MSG"), "")
                objTxn.FuncCommitTransaction(strUnqID)
            Else
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err006", "Error", objTTDepr.FNReadResource("Err006", strLang, "MSG"), "")
                objTxn.FuncRollbackTransaction(strUnqID)
            End If
            arrStrReject(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return arrStrReject
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Saves the request as a draft keyed by menu, slab id and branch under its own connection and
    ''' transaction. It commits with P005 or rolls back with Err004, and the Finally block closes
    ''' the connection on every path.
    ''' </summary>
    Private Function FnSetDraft(ByVal Xmlstr As String) As String()
        Try
            Dim arrStrSetDraft(2) As String
            Dim strXml As String
            objXMLMsg.FuncGetXMLString(Xmlstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            ' The draft content is serialised right after parsing, so it holds the record exactly
            ' as the user sent it.
            strXml = objTTDepr.FnDSToXML(dsOM)
            strScrMVal = dsOM.Tables("SAM_tSlabInfo").Rows(0).Item("SlabID")
            strConn = objBConfg.GetCnStr
            strUnqID = strUsrID & strMnuID & strLogDt
            objTxn.FuncCreateConnection(strUnqID, strConn)
            objTxn.FuncBeginTransaction(strUnqID, DAComCon.UdtTransactionLevel.ReadCommitted)
            strTxnFlg = "Y"
            With objDrafts
                .FnInitComp()
                arrStrSetDraft = .FnInsertDraft(strUnqID, strMnuID, strScrMVal, strOprBrID, "", strXml, strUsrID, strLogDt)
            End With
            If arrStrSetDraft(0) = "-1" Then
                objTxn.FuncCommitTransaction(strUnqID)
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "P005", "PROCESS", objTTDepr.FNReadResource("P005", strLang, "MSG"), "")
                arrStrSetDraft(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Else
                objTxn.FuncRollbackTransaction(strUnqID)
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "Err004", "Error", objTTDepr.FNReadResource("Err004", strLang, "MSG"), "")
                arrStrSetDraft(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            End If
            Return arrStrSetDraft
        Catch ex As Exception
            If strTxnFlg = "Y" Then
                objTxn.FuncRollbackTransaction(strUnqID)
            End If
            Throw
        Finally
            objTxn.FuncCloseConnection(strUnqID)
        End Try
    End Function
    ''' <summary>
    ''' Writes a pending record for approval and returns "-1" on success or "0" on failure. For "MC"
    ''' it first looks for an entry under the current menu: a "0" lookup leads to an insert, while
    ''' any other result updates that entry with the new XML and modifier stamp. For all other
    ''' operations it inserts. When a parent menu is set and the parent lookup returns "0", the
    ''' parent entry is inserted first with ParentXML, then the record's own entry; if the parent
    ''' insert fails, the own entry is skipped. For example, "NC" with parent "P1" not yet stored
    ''' inserts two entries.
    ''' </summary>
    Public Function FnSetUnAuthorize(ByVal Xmlstr As String, ByVal UnqID As String, ByVal Oprtn As String, Optional ByVal ModDt As String = "", Optional ByVal ModBy As String = "") As String()
        Try
            Dim arr2StrRes(2) As String
            With objUnAuth
                .FuncInitComp()

                If Oprtn = "MC" Then
                    arr2StrRes = .FnFetchFrmUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID)
                    If arr2StrRes(0) = "0" Then
                        If _ParentMnuId <> "" Then
                            arr2StrRes = objUnAuth.FnFetchFrmUnAuth(UnqID, ParentMnuId, strScrMVal, strOprBrID)
                            If arr2StrRes(0) = "0" Then
                                arr2StrRes = objUnAuth.FnInsertUnAuth(UnqID, ParentMnuId, strScrMVal, strOprBrID, "", strUsrID, strLogDt, ParentXML)
                                If arr2StrRes(0) = "-1" Then
                                    arr2StrRes = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                                    ' Any status other than "-1" from the insert is normalised to
                                    ' "0" so callers need only test for "-1".
                                    If arr2StrRes(0) <> "-1" Then
                                        arr2StrRes(0) = "0"
                                    End If
                                Else
                                    arr2StrRes(0) = "0"
                                End If
                            Else
                                arr2StrRes = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                                If arr2StrRes(0) <> "-1" Then
                                    arr2StrRes(0) = "0"
                                End If
                            End If

                        Else
                            arr2StrRes = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                            If arr2StrRes(0) <> "-1" Then
                                arr2StrRes(0) = "0"
                            End If
                        End If


                    Else
                        ' An entry already exists for "MC", so it is updated in place rather than
                        ' duplicated.
                        arr2StrRes = objUnAuth.FnUpdateUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", Xmlstr, ModBy, ModDt)
                    End If
                Else
                    If _ParentMnuId <> "" Then
                        arr2StrRes = objUnAuth.FnFetchFrmUnAuth(UnqID, ParentMnuId, strScrMVal, strOprBrID)
                        If arr2StrRes(0) = "0" Then
                            arr2StrRes = objUnAuth.FnInsertUnAuth(UnqID, ParentMnuId, strScrMVal, strOprBrID, "", strUsrID, strLogDt, ParentXML)
                            If arr2StrRes(0) = "-1" Then
                                arr2StrRes = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                                If arr2StrRes(0) <> "-1" Then
                                    arr2StrRes(0) = "0"
                                End If
                            Else
                                arr2StrRes(0) = "0"
                            End If
                        Else
                            arr2StrRes = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                            If arr2StrRes(0) <> "-1" Then
                                arr2StrRes(0) = "0"
                            End If
                        End If

                    Else
                        arr2StrRes = objUnAuth.FnInsertUnAuth(UnqID, strMnuID, strScrMVal, strOprBrID, "", strUsrID, strLogDt, Xmlstr)
                        If arr2StrRes(0) <> "-1" Then
                            arr2StrRes(0) = "0"
                        End If
                    End If

                End If
            End With
            Return arr2StrRes


        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Loads a record by the HDU_PK_ID in the request: "G" reads it from drafts, "U" from the
    ''' pending store, and both unpack it through FnChkRtnDS; "H" rebuilds dsOM with slab task
    ''' groups. An empty key gives status "0". Every non-success status appends V017 and rebuilds
    ''' the reply from dsOM.
    ''' </summary>
    Public Function FnFetchHDU(ByVal strUnqID As String, ByVal XMLstr As String) As String()
        Try
            Dim arrstrFetchHDU(2) As String
            Dim ds As New DataSet
            Dim dtExt11, dttblDef, dttblTsk As DataTable


            dtExt11 = New DataTable("SAM_tSlabInfo")
            dttblDef = New DataTable("TBLCONTROLDEF")
            dttblTsk = New DataTable("TBLOMTASK")
            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            strKeyID = dsOM.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")

            ' An empty key skips all lookups, since drafts and pending records are found only by
            ' this id.
            If strKeyID <> "" Then
                If strOPRTN = "G" Then
                    arrstrFetchHDU = objDrafts.FnGetDraft(strUnqID, strKeyID)
                    If arrstrFetchHDU(0) = "-1" Then
                        arrstrFetchHDU = FnChkRtnDS(objTTDepr.FnXMLToDS(arrstrFetchHDU(1), ""), XMLstr, strOPRTN)
                    End If
                ElseIf strOPRTN = "U" Then
                    arrstrFetchHDU = objUnAuth.FnGETUnAuth(strUnqID, strKeyID)
                    If arrstrFetchHDU(0) = "-1" Then
                        arrstrFetchHDU = FnChkRtnDS(objTTDepr.FnXMLToDS(arrstrFetchHDU(1), ""), XMLstr, strOPRTN)
                    End If
                ElseIf strOPRTN = "H" Then
                    ' Copies of the control tables are taken before dsOM is replaced so they can
                    ' be added to the rebuilt dataset.
                    dttblDef = dsOM.Tables("TBLCONTROLDEF").Copy
                    dttblTsk = dsOM.Tables("TBLOMTASK").Copy

                    If arrstrFetchHDU(0) = "-1" Then
                        ds = objTTDepr.FnXMLToDS(arrstrFetchHDU(1), "")
                        dtExt11 = ds.Tables(0).Copy
                        dtExt11.TableName = "SAM_tSlabInfo"
                        dsOM = New DataSet()
                        dsOM.Tables.Add(dtExt11)
                        dsOM.Tables.Add(dttblDef)
                        dsOM.Tables.Add(dttblTsk)
                        dsOM.DataSetName = "DETAIL"
                        If ds.Tables(0).Rows(0).Item("SlabType") = "Duration" Then
                            objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "show duration")
                            FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "Y"c, "Y"c, "N"c, "N"c, "N"c, Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)

                        End If
                        If ds.Tables(0).Rows(0).Item("SlabType") = "Amount" Then
                            objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                            FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "Y"c, "Y"c, "N"c, "N"c, "N"c, Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)

                        End If
                        If ds.Tables(0).Rows(0).Item("SlabType") = "Percentage" Then
                            objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                            FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "Y"c, "Y"c, "N"c, "N"c, "N"c, Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                            FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)

                        End If
                        If arrstrFetchHDU(0) = "-1" Then
                            ' The record-status call here passes strOprBrID, where FnFetchDetls
                            ' passes "Y" in the same position.
                            objDALBSy.FnReturnRecStatusEnt(strUnqID, strLang, strMnuID, strScrMVal, ColnEntVar, strOPRTN, strOprBrID, "N", "N")
                            arrstrFetchHDU(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
                        End If

                    End If

                End If
            Else
                ' The raw request is placed in element 1 here, but the V017 block below replaces
                ' it with serialised dsOM.
                arrstrFetchHDU(0) = "0"
                arrstrFetchHDU(1) = XMLstr
            End If
            If arrstrFetchHDU(0) <> "-1" Then
                StrErrMsg = objXMLMsg.FuncAppendMessage(StrErrMsg, "V017", "Validation", objTTDepr.FNReadResource("V017", strLang, "MSG"), "")
                arrstrFetchHDU(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            End If
            Return arrstrFetchHDU
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Unpacks a stored record: the first column of DS's first row holds record XML, which is
    ''' parsed and copied into dsOM. The slab task groups are then set by SlabType, the request's
    ''' HDU_PK_ID is restored, and the record status is refreshed. A parsed record without tables or
    ''' rows gives "0"; an empty outer DS leaves element 0 as Nothing, which callers treat as not
    ''' "-1".
    ''' </summary>
    Public Function FnChkRtnDS(ByVal DS As DataSet, ByVal XMLstr As String, Optional ByVal Oprtn As String = "") As String()
        Try
            Dim arrstrSetHDU(2) As String
            Dim strHDU As String

            objXMLMsg.FuncGetXMLString(XMLstr, ColnEntVar, dsOM, StrErrMsg, XMLSchema)
            ' The key is read from the request before dsOM is replaced, because the stored copy's
            ' TBLCONTROLDEF value may differ; it is written back below.
            strHDU = dsOM.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID")

            If DS.Tables.Count > 0 Then
                If DS.Tables(0).Rows.Count > 0 Then
                    Dim strXMLHDU As String = DS.Tables(0).Rows(0).Item(0)
                    DS = New DataSet
                    DS = objTTDepr.FnXMLToDS(strXMLHDU, "")
                    If DS.Tables.Count > 0 Then
                        If DS.Tables(0).Rows.Count > 0 Then

                            dsOM = New DataSet()
                            dsOM = DS.Copy
                            ' ElseIf makes the slab types exclusive; each branch adds three
                            ' TBLOMTASK rows, one per slab group.
                            If dsOM.Tables(0).Rows(0).Item("SlabType") = "Duration" Then
                                objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "show duration")
                                FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "Y"c, "Y"c, "N"c, "N"c, "N"c, Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                            ElseIf dsOM.Tables(0).Rows(0).Item("SlabType") = "Amount" Then
                                objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show Amount")
                                FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "Y"c, "Y"c, "N"c, "N"c, "N"c, Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)

                            ElseIf dsOM.Tables(0).Rows(0).Item("SlabType") = "Percentage" Then
                                objBSyGen.FnChngEntColValues(ColnEntVar, "evTaskName", "Show percentage")
                                FnTaskGroup(dsOM, "LTXTGN_PercentageSlab", "Y"c, "Y"c, "N"c, "N"c, "N"c, Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_DurationSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)
                                FnTaskGroup(dsOM, "LTXTGN_AmountSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True)

                            End If
                            dsOM.Tables("TBLCONTROLDEF").Rows(0).Item("HDU_PK_ID") = strHDU
                            arrstrSetHDU(0) = "-1"
                            ' "U" passes strOprBrID in the position where other operations pass
                            ' "Y".
                            If Oprtn = "U" Then

                                objDALBSy.FnReturnRecStatusEnt(strUnqID, strLang, strMnuID, strScrMVal, ColnEntVar, strOPRTN, strOprBrID, "N", "N")
                            Else
                                objDALBSy.FnReturnRecStatusEnt(strUnqID, strLang, strMnuID, strScrMVal, ColnEntVar, strOPRTN, "Y", "N", "N")
                            End If
                        Else
                            arrstrSetHDU(0) = "0"
                        End If
                    Else
                        arrstrSetHDU(0) = "0"
                    End If
                End If
            End If
            arrstrSetHDU(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsOM, StrErrMsg)
            Return arrstrSetHDU
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Adds ItmName as a string column to the first table when missing and writes ItmVal into every
    ''' row. An empty ItmVal writes nothing, so a new column stays DBNull and an existing value is
    ''' kept. For example, ("REJECT", "") on a table without REJECT only adds the column. The
    ''' function has no return type and returns Nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            If Not DSet.Tables(0).Columns.Contains(ItmName) Then DSet.Tables(0).Columns.Add(ItmName, GetType(System.String))
            For i As Integer = 0 To DSet.Tables(0).Rows.Count - 1
                If (ItmVal <> "") Then
                    DSet.Tables(0).Rows(i).Item(ItmName) = ItmVal.ToString
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds a one-line summary of the slab in the first row of the first table, based on
    ''' SlabType. Duration with years 1-2, months 0-6 and days 0-15 gives "1-2 Years ,0-6 Months
    ''' ,0-15 Days ". Amount 100 to 500 gives "Amount Range(100-500)", and percentage uses
    ''' "Percentage Range(...)". Any other type returns Nothing. A DBNull limit throws when assigned
    ''' to a String.
    ''' </summary>
    Public Function FnSlabDetails(ByVal dsslab As DataSet) As String
        Dim FnslabDtls As String
        Dim strslabdurdtls, stramtslabdtls, strperlabdtls As String
        Dim strlyrs, strlmns, strldays, strlamt, strlper As String
        Dim strUyrs, strUmns, strUdays, strUAmt, strUper As String
        If dsslab.Tables(0).Rows(0).Item("SlabType") = "Duration" Then
            strlyrs = dsslab.Tables(0).Rows(0).Item("LowerLmtYrs")
            strlmns = dsslab.Tables(0).Rows(0).Item("LowerLmtMns")
            strldays = dsslab.Tables(0).Rows(0).Item("LowerLmtDays")
            strUyrs = dsslab.Tables(0).Rows(0).Item("UpperLmtYrs")
            strUmns = dsslab.Tables(0).Rows(0).Item("UpperLmtMns")
            strUdays = dsslab.Tables(0).Rows(0).Item("UpperLmtDays")

            strslabdurdtls = strlyrs & "-" & strUyrs & " Years" & " ," & strlmns & "-" & strUmns & " Months" & " ," & strldays & "-" & strUdays & " Days "
            FnslabDtls = strslabdurdtls
        ElseIf dsslab.Tables(0).Rows(0).Item("SlabType") = "Amount" Then
            strlamt = dsslab.Tables(0).Rows(0).Item("LowerLimitAmt")
            strUAmt = dsslab.Tables(0).Rows(0).Item("UpperLimitAmt")
            stramtslabdtls = "Amount Range(" & strlamt & "-" & strUAmt & ")"
            FnslabDtls = stramtslabdtls
        ElseIf dsslab.Tables(0).Rows(0).Item("SlabType") = "Percentage" Then
            strlper = dsslab.Tables(0).Rows(0).Item("LowerLimitPerc")
            strUper = dsslab.Tables(0).Rows(0).Item("UpperLimitPerc")
            strperlabdtls = "Percentage Range(" & strlper & "-" & strUper & ")"
            FnslabDtls = strperlabdtls
        Else
        End If
        Return FnslabDtls
    End Function

    ''' <summary>
    ''' Reads the next sequence value for the purpose and branch without reserving it; it returns
    ''' Nothing when the reply has no table or no row.
    ''' </summary>
    Private Function FnGenID(ByVal strUniqueID As String, ByVal strPurpose As String, Optional ByVal strBrID As String = "") As String
        Dim strTempID As String
        Dim dsNext As New DataSet
        Try
            With objSeqGen
                dsNext = objTTDepr.FnXMLToDS(.GetNextValue(strUniqueID, strPurpose, strBrID), "")
                If dsNext.Tables.Count > 0 Then
                    If dsNext.Tables(0).Rows.Count > 0 Then
                        strTempID = dsNext.Tables(0).Rows(0).Item("Value")
                        Return strTempID
                    End If
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Offers strCurVal to the sequence store through SetNextValue. A Changed value other than "0"
    ''' means the store supplied a different value, which is returned; otherwise the candidate is
    ''' kept. The reply must contain a first row, or reading it throws.
    ''' </summary>
    Private Function FnSetID(ByVal strUniqueID As String, ByVal strCurVal As String, ByVal strPurpose As String, Optional ByVal strBrID As String = "") As String
        Dim strTempID As String
        Dim dsset As New DataSet
        Try
            With objSeqGen
                dsset = objTTDepr.FnXMLToDS(.SetNextValue(strUniqueID, strCurVal, strPurpose, "", strBrID), "")
                If dsset.Tables(0).Rows(0).Item("Changed") <> "0" Then
                    strTempID = dsset.Tables(0).Rows(0).Item("Value")
                Else
                    strTempID = strCurVal
                End If
                Return strTempID
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes one control-state row into TBLOMTASK: control id plus enable, visible, read-only,
    ''' row-hide and clear flags and a focus target. An omitted Char is Nothing (Chr(0)) and an
    ''' omitted or empty focus id is Nothing, so either is written as "". For example,
    ''' ("LTXTGN_AmountSlab", "N"c, "N"c, "N"c, "Y"c, "N"c, Nothing, True) appends a row with
    ''' ROWHIDE "Y" and FOCUSTOCTRL "". The function returns Nothing.
    ''' </summary>
    Public Function FnTaskGroup(ByRef dsTask As DataSet, ByVal CtlID As String, Optional ByVal yRnEnable As Char = Nothing, Optional ByVal yRnVisible As Char = Nothing, Optional ByVal yRnReadOnly As Char = Nothing, Optional ByVal yRnRowHide As Char = Nothing, Optional ByVal yRnClearCtl As Char = Nothing, Optional ByVal FocusToCtlID As String = Nothing, Optional ByVal IsNewDataRow As Boolean = False) As Object
        Try
            ' Without IsNewDataRow the last existing row is overwritten, which requires the table
            ' to have at least one row; an empty table gives index -1 and throws.
            Dim RowIdx As Integer = dsTask.Tables("TBLOMTASK").Rows.Count - 1
            Dim drTask As DataRow
            If IsNewDataRow Then
                RowIdx = RowIdx + 1
                ' RowIdx now equals Rows.Count, so this test holds whenever IsNewDataRow is True,
                ' and each such call appends exactly one row.
                If dsTask.Tables("TBLOMTASK").Rows.Count <= RowIdx Then
                    drTask = dsTask.Tables("TBLOMTASK").NewRow()
                    dsTask.Tables("TBLOMTASK").Rows.Add(drTask)
                End If
            End If
            dsTask.Tables("TBLOMTASK").Rows(RowIdx)("CTLID") = CtlID
            If yRnEnable <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("ENABLE") = yRnEnable
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("ENABLE") = ""
            End If
            If yRnVisible <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("VISIBLE") = yRnVisible
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("VISIBLE") = ""
            End If
            If yRnReadOnly <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("READONLY") = yRnReadOnly
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("READONLY") = ""
            End If
            If yRnRowHide <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("ROWHIDE") = yRnRowHide
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("ROWHIDE") = ""
            End If
            If yRnClearCtl <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("CLEARCTL") = yRnClearCtl
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("CLEARCTL") = ""
            End If
            If FocusToCtlID <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("FOCUSTOCTRL") = FocusToCtlID
            Else
                dsTask.Tables("TBLOMTASK").Rows(RowIdx)("FOCUSTOCTRL") = ""
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function


End Class
