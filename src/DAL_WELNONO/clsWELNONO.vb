Option Explicit On 
Imports System.Xml
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.Services.WebService
Namespace DAL_WELNONO
Partial Public Class clsWELNONO
    ''' <summary>
    ''' The helper objects below are created with the instance and shared by every method of the
    ''' class; FuncInitComp replaces objErr and objDB with new instances.
    ''' </summary>
    Dim objBRVld As New WELNONO.BRValidation.ClsBRValidation
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objApprval As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim objBnkSysGen As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim strConn As String
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objConfig As New WELNONOFRW.FRW.TTConfig.clsConfiguration
    Dim objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    ''' <summary>
    ''' ObjTxn runs every stored procedure and query in this class, keyed by the caller's unique id;
    ''' FnRtnXMLForTTSel and FnReturnRecStatusTxn open and close that id's connection themselves.
    ''' </summary>
    Dim ObjTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objSeq As New WELNONOFRW.FRW.TTSeqCreator.DAComCon_SeqCreator()

    Dim CnobjSQL As SqlConnection
    Dim CnobjOLE As OleDbConnection

    ''' <summary>
    ''' Parameter collections are rebuilt at the start of each call, in the order the procedure
    ''' expects its parameters, so nothing carries over from an earlier call.
    ''' </summary>
    Dim colPurpose As Collection
    Dim colParam As Collection
    Dim colParamName As Collection

    ''' <summary>
    ''' DSObj holds the last procedure result for whichever method ran last; each method reassigns
    ''' it before reading it.
    ''' </summary>
    Dim DSObj As DataSet
    Dim DRSQL As SqlDataReader
    Dim DROLE As OleDbDataReader
    Dim P_CnStr As String
    Dim P_strType As String
    Private ScrCaptnSchema As String
    Dim strBRXml As String
    ''' <summary>
    ''' strProcNm, strPrmColl and inti hold the split text and loop index of FnRtnXMLForTTSel;
    ''' FnGetMenuPage reuses inti as its loop index too.
    ''' </summary>
    Dim strProcNm() As String
    Dim strPrmColl() As String
    Dim inti As Integer

    Public ReadOnly Property GetDBType() As String
        Get
            ' Read from configuration on every access, not cached; FuncInitComp casts this text to
            ' the data access type enumeration, so it must be text that converts to that
            ' enumeration.
            Return objConfig.FnGetConfigDet("DBType")
        End Get
    End Property

    Public ReadOnly Property GetCnStr() As String
        Get
            Return objConfig.FnGetConfigDet("ConString")
        End Get
    End Property

    ''' <summary>
    ''' The screen caption schema is handed unchanged to business rule validation in FnCallFrmILP,
    ''' so it must be set before that call.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Get
            ScrXmlCaption = ScrCaptnSchema
        End Get
        Set(ByVal value As String)
            ScrCaptnSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Loads the connection string and database type from configuration and gives a fresh data
    ''' access object that type; a configuration value that does not convert makes the cast throw,
    ''' and the exception is rethrown to the caller.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            objErr = New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
            P_CnStr = GetCnStr
            P_strType = GetDBType
            objDB = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objDB.propDBType = CType(P_strType, TTDataAccess.FRW.TTDataAccess.DataAccess.UdtDataAccessType)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns a two-element result whose element 1 is always the ledger XML to carry on with;
    ''' element 0 is "-1" when the ledger is "IDH", otherwise the status of the last check run
    ''' (record version lookup or business rule validation).
    ''' </summary>
    Public Function FnCallFrmILP(ByVal strUnqID As String, ByVal strLdgr As String, ByVal StrTotXML As String, _
ByVal DsLdgr As DataSet, ByVal Apprv As String, ByVal strOprtnTag As String, ByVal strOprID As String, ByVal strAppropXml As String, ByVal strLang As String, _
ByVal AllowOverride As Boolean) As String()
        Try
            Dim StrtblTxn As Integer
            Dim ErrDS(2) As String
            Dim DsTxn As New DataSet
            Dim DsAcct As New DataSet
            ' Stays "-1" unless a record version lookup or a validation replaces the whole array.
            ErrDS(0) = "-1"
            Dim strXML As String = "<Ledger>" & StrTotXML & "</Ledger>"
            ' DsTxn comes from the whole ledger as received; its first HeaderLdgr row later
            ' supplies the creation date, creator and operating branch for every validation call.
            DsTxn = objTdll.FnXMLToDS(strXML)
            ' StrTotXML is cleared so it can collect the ledger rewritten with current record
            ' versions.
            StrTotXML = ""
            If strLdgr <> "IDH" Then
                If AllowOverride = False Then
                    ' Without override, current record versions are fetched; FnSAM_sGetAcctRVER
                    ' returns "0" when none exist, so anything else means rows came back.
                    ErrDS = FnSAM_sGetAcctRVER(strUnqID, strXML, "")
                    If ErrDS(0) <> "0" Then
                        Dim DSRvers As New DataSet
                        DSRvers = objTdll.FnXMLToDS(ErrDS(1))
                        Dim J, I As Integer
                        ' Each DTbl row holds one account's dataset as XML in DSet; its header
                        ' takes the RVersion of every returned table matching by TxnID, or by
                        ' branch, product and account together, so the last match wins.
                        For J = 0 To DsLdgr.Tables("DTbl").Rows.Count - 1
                            DsAcct = New DataSet
                            DsAcct = objTdll.FnXMLToDS(DsLdgr.Tables("DTbl").Rows(J).Item("DSet"))
                            For I = 0 To DSRvers.Tables.Count - 1
                                If DsAcct.Tables("HeaderLdgr").Rows(0).Item("TxnID") = DSRvers.Tables(I).Rows(0).Item("TxnID") Or _
                                (DsAcct.Tables("HeaderLdgr").Rows(0).Item("BrID") = DSRvers.Tables(I).Rows(0).Item("BrID") And _
                                DsAcct.Tables("HeaderLdgr").Rows(0).Item("PrdID") = DSRvers.Tables(I).Rows(0).Item("PrdID") And _
                                DsAcct.Tables("HeaderLdgr").Rows(0).Item("AcctID") = DSRvers.Tables(I).Rows(0).Item("AcctID")) Then
                                    DsAcct.Tables("HeaderLdgr").Rows(0).Item("RVersion") = DSRvers.Tables(I).Rows(0).Item("RVersion")
                                End If
                            Next I
                            ' The updated account is written back in attribute form and appended
                            ' to the rebuilt ledger.
                            StrTotXML &= objTdll.FnXMLInAttrFrmt(DsAcct)
                        Next J
                    End If
                    ' If no version rows came back or DsLdgr has no rows, the received ledger is
                    ' kept unchanged.
                    If StrTotXML <> "" Then
                        strXML = "<Ledger>" & StrTotXML & "</Ledger>"
                    End If
                End If
                ' Accounts are validated one by one, each wrapped with the appropriation XML; the
                ' first validation returning "0" replaces the ledger XML with its element 1 and
                ' stops the loop.
                For StrtblTxn = 0 To DsLdgr.Tables("DTbl").Rows.Count - 1
                    DsAcct = New DataSet
                    DsAcct = objTdll.FnXMLToDS(DsLdgr.Tables("DTbl").Rows(StrtblTxn).Item("DSet"))
                    ' Each account's validation XML carries only that account plus the
                    ' appropriation XML, wrapped as NewLdgrDS then Ledger.
                    strBRXml = "<NewLdgrDS>" & "<Ledger>" & objTdll.FnXMLInAttrFrmt(DsAcct) & strAppropXml & "</Ledger></NewLdgrDS>"
                    ErrDS = objBRVld.FnBrValidation(CStr(DsAcct.Tables("HeaderLdgr").Rows(0).Item("OprID")), strBRXml, strOprtnTag, strUnqID, strLang, AllowOverride, ScrCaptnSchema, CStr(DsTxn.Tables("HeaderLdgr").Rows(0).Item("CrtdDt")), _
CStr(DsTxn.Tables("HeaderLdgr").Rows(0).Item("CrtdBy")), "BO", CStr(DsTxn.Tables("HeaderLdgr").Rows(0).Item("OprBrID")))
                    If ErrDS(0) = "0" Then
                        strXML = ErrDS(1)
                        Exit For
                    End If
                Next StrtblTxn
            End If
            ' Element 1 is overwritten on every path, so whatever the last call put there is
            ' replaced by the ledger XML.
            ErrDS(1) = strXML
            Return ErrDS
        Catch
            Throw
        End Try
    End Function


    'Return the string to construct the XML
    Public Function FnRtnXMLForTTSel(ByVal StrUniqueID As String, ByVal strParam As String) As String()
        Try
            DSObj = New DataSet
            colParam = New Collection
            ' The connection is opened here and always closed in Finally, even when the procedure
            ' fails.
            ObjTxn.FuncCreateConnection(StrUniqueID, objBConfg.GetCnStr)
            ' strParam is "Procedure" or "Procedure:p1.p2.p3"; for example "SAM_x:1.AB" calls
            ' SAM_x with the parameters "1" and "AB", in that order.
            strProcNm = strParam.Split(":")
            ' No colon means the procedure is called without parameters.
            If InStr(1, strParam, ":") = 0 Then
                DSObj = ObjTxn.FuncSPRtnDS(StrUniqueID, strProcNm(0))
            Else
                If strProcNm.Length > 1 Then
                    strPrmColl = strProcNm(1).Split(".")
                    If strPrmColl.Length >= 1 Then
                        ' Parameters are added in the order they appear after the colon; "Proc:"
                        ' gives one empty parameter.
                        For inti = 1 To strPrmColl.Length
                            colParam.Add(strPrmColl(inti - 1))
                        Next
                        DSObj = ObjTxn.FuncSPRtnDS(StrUniqueID, strProcNm(0), colParam)
                    Else
                        DSObj = ObjTxn.FuncSPRtnDS(StrUniqueID, strProcNm(0))
                    End If
                End If
            End If
            ' Element 0 is the result data as XML and element 1 its schema; element 2 is left
            ' empty.
            Dim RtnStr(2) As String
            RtnStr(0) = objTdll.FnDSToXML(DSObj)
            RtnStr(1) = DSObj.GetXmlSchema

            Return RtnStr
        Catch ex As Exception
            Throw
        Finally
            ' The shared field is cleared so the result is not held after the call.
            DSObj = Nothing
            ObjTxn.FuncCloseConnection(StrUniqueID)
        End Try
    End Function

    ''' <summary>
    ''' The record versions of the accounts in a ledger XML (SAM_sGetAcctRVER): "-1" and the XML of
    ''' one table per account (TxnID, BrID, PrdID, AcctID, RVersion), or "0" when there is none.
    ''' </summary>
    Public Function FnSAM_sGetAcctRVER(ByVal StrUnqID As String, ByVal strIBTXml As String, ByVal strPurp As String) As String()
        ' The ledger XML and the purpose are the procedure's two parameters, in that order.
        colParam = New Collection
        colParam.Add(strIBTXml)
        colParam.Add(strPurp)
        DSObj = ObjTxn.FuncSPRtnDS(StrUnqID, "SAM_sGetAcctRVER", colParam)
        ' With no result table the status is "0", which FnCallFrmILP treats as nothing to update.
        If DSObj.Tables.Count = 0 Then Return New String() {"0", ""}
        Return New String() {"-1", objTdll.FnDSToXML(DSObj)}
    End Function

    ''' <summary>
    ''' The screen that a GetIt acronym opens for the user's role (SAM_sGetMenuPage): "-1", then
    ''' ProgramName, Hlevel, MnuId, MnuName, MenuSlNo, HelpPath, AccessRights, ScreenId, MenuPath
    ''' and IsChild; "0" when the role has no such screen.
    ''' </summary>
    Public Function FnGetMenuPage(ByVal strUniqID As String, ByVal strAcronym As String, ByVal UsrId As String, ByVal strRoleId As String) As String()
        ' Eleven slots: slot 0 is the status and slots 1 to 10 take result columns 0 to 9 of the
        ' first row.
        Dim MnuTbl(10) As String
        colParam = New Collection
        colParam.Add(strAcronym)
        colParam.Add(UsrId)
        colParam.Add(strRoleId)
        DSObj = ObjTxn.FuncSPRtnDS(strUniqID, "SAM_sGetMenuPage", colParam)
        MnuTbl(0) = "0"
        ' Only the first row is read; the procedure must return at least one table, or Tables(0)
        ' throws.
        If DSObj.Tables(0).Rows.Count > 0 Then
            MnuTbl(0) = "-1"
            ' Columns are taken by position, so the procedure's column order must match the order
            ' the summary lists.
            For inti = 1 To 10
                MnuTbl(inti) = CStr(DSObj.Tables(0).Rows(0)(inti - 1))
            Next
        End If
        Return MnuTbl
    End Function

    ''' <summary>
    ''' The list of a purpose. FRW_SSELQUERY gives the query text or the procedure (column 0) and
    ''' its kind (column 2): "Q" runs the text; a procedure is called with the purpose.
    ''' </summary>
    Public Function FnRtnListItem(ByVal strUnqID As String, ByVal strPurpose As String, ByVal ColChoice As Collection, ByVal ColCondtn As Collection) As DataSet
        colPurpose = New Collection
        colPurpose.Add(strPurpose)
        ' FRW_SSELQUERY itself receives the purpose, and only its first row is used.
        DSObj = ObjTxn.FuncSPRtnDS(strUnqID, "FRW_SSELQUERY", colPurpose)
        ' "Q" means column 0 is query text run as it stands; any other kind treats column 0 as a
        ' procedure name, called with the same purpose collection.
        If DSObj.Tables(0).Rows(0).Item(2) = "Q" Then
            Return ObjTxn.FuncQryRtnDS(strUnqID, DSObj.Tables(0).Rows(0).Item(0))
        End If
        Return ObjTxn.FuncSPRtnDS(strUnqID, DSObj.Tables(0).Rows(0).Item(0), colPurpose)
    End Function

    ''' <summary>
    ''' The branch of a directory user (SAM_sGetBrIDForADSUsr): "-1" and the branch, or "0" and ""
    ''' when the user has no account here.
    ''' </summary>
    Public Function FnSAM_sGetBrIDForADSUsr(ByVal StrUnqID As Object, ByVal strUserID As Object) As Object()
        colParam = New Collection
        colParam.Add(strUserID)
        ' Only the first column of the first row is returned; the procedure must return a table,
        ' or Tables(0) throws.
        DSObj = ObjTxn.FuncSPRtnDS(StrUnqID, "SAM_sGetBrIDForADSUsr", colParam)
        If DSObj.Tables(0).Rows.Count = 0 Then Return New Object() {"0", ""}
        Return New Object() {"-1", DSObj.Tables(0).Rows(0)(0)}
    End Function

    ''' <summary>
    ''' Returns the day of the year, three digits wide, for a date text that CDate can read under
    ''' the current culture; for example 15 March 2024 gives 31 + 29 + 15 = 75, returned as "075".
    ''' </summary>
    Public Function FuncGetJulienDate(ByVal strJulienDt As String) As String
        Try
            Dim varDate As Date
            Dim Year As Double
            Dim i, NoDays, Iter As Integer
            varDate = CDate(strJulienDt)
            Year = varDate.Year
            ' Century years are leap only when divisible by 400, so 1900 gets 28 February days and
            ' 2000 gets 29.
            If Year Mod 100 = 0 And Year Mod 400 <> 0 Then
                NoDays = 28
            Else
                If Year Mod 4 = 0 Then
                    NoDays = 29
                Else
                    NoDays = 28
                End If
            End If
            Iter = CInt(CDate(strJulienDt).Month)
            i = 0
            ' Adds the lengths of all months before the date's month; January gives no months, so
            ' 5 January returns "005".
            For RowID As Integer = 1 To Iter - 1
                Dim tempValue As Integer = 0
                If RowID = 2 Then
                    tempValue = CInt(Val(NoDays))
                ElseIf RowID = 1 Or RowID = 3 Or RowID = 5 Or RowID = 7 Or RowID = 8 Or RowID = 10 Or RowID = 12 Then
                    tempValue = 31
                Else
                    tempValue = 30
                End If
                i += tempValue
            Next
            ' Format pads to three digits; 31 December in a leap year gives 366.
            FuncGetJulienDate = Format(CInt(CDate(strJulienDt).Day) + i, "000")
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns a four-element array: "-1" with the next sequence value and its client value, or "0"
    ''' with the message; element 3 is never set, and with no tables every element stays Nothing.
    ''' </summary>
    Public Function FuncGetTxnID(ByVal UniqueId As String, ByVal strPurpose As String, ByVal strBranchID As String, ByVal strTransDate As String) As String()
        Dim strSeqInfoXML As String
        Dim DS_SeqInfo As New DataSet
        Dim strSeqInfo() As String = New String(3) {}
        Try
            ' The sequence object returns XML with Value, ClientVal and ErrMsg; an empty ErrMsg
            ' means a value was issued.
            strSeqInfoXML = objSeq.GetNextValue(UniqueId, strPurpose, strBranchID)
            DS_SeqInfo = objTdll.FnXMLToDS(strSeqInfoXML)

            If DS_SeqInfo.Tables.Count > 0 Then
                If DS_SeqInfo.Tables(0).Rows.Count > 0 Then
                    If DS_SeqInfo.Tables(0).Rows(0).Item("ErrMsg") = "" Then
                        strSeqInfo(0) = "-1"
                        strSeqInfo(1) = CStr(DS_SeqInfo.Tables(0).Rows(0).Item("Value"))
                        strSeqInfo(2) = CStr(DS_SeqInfo.Tables(0).Rows(0).Item("ClientVal"))
                    Else
                        strSeqInfo(0) = "0"
                        strSeqInfo(1) = CStr(DS_SeqInfo.Tables(0).Rows(0).Item("ErrMsg"))
                    End If
                Else
                    strSeqInfo(0) = "0"
                    strSeqInfo(1) = "No Such Detail found"
                End If
            End If

            Return strSeqInfo
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns "-1" and the sequence value in every case; element 2 is "Changed" when the sequence
    ''' reports Changed = "1", otherwise "0".
    ''' </summary>
    Public Function FuncSetTxnID(ByVal UniqueId As String, ByVal strPurpose As String, ByVal strBranchID As String, ByVal strTranID As String, ByVal strTransDate As String) As String()
        Dim strSeqInfoXML As String
        Dim DS_SeqInfo As New DataSet
        Dim strSeqInfo() As String = New String(2) {}
        Try
            ' The transaction id the caller proposes is passed to the sequence with an empty
            ' fourth argument; the transaction date is not passed on.
            strSeqInfoXML = objSeq.SetNextValue(UniqueId, strTranID, strPurpose, "", strBranchID)
            DS_SeqInfo = objTdll.FnXMLToDS(strSeqInfoXML)

            ' The first row of the first table must exist, or this line throws and the exception
            ' reaches the caller.
            If DS_SeqInfo.Tables(0).Rows(0).Item("Changed") = "1" Then
                strSeqInfo(0) = "-1"
                strSeqInfo(1) = CStr(DS_SeqInfo.Tables(0).Rows(0).Item("Value"))
                strSeqInfo(2) = "Changed"
            Else
                strSeqInfo(0) = "-1"
                strSeqInfo(1) = CStr(DS_SeqInfo.Tables(0).Rows(0).Item("Value"))
                strSeqInfo(2) = "0"
            End If
            Return strSeqInfo
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets the EVRECSTATUS entry of the given collections: the pending-level count followed by the
    ''' P014 message when approvals are pending, otherwise a message chosen by the approve and
    ''' reject flags.
    ''' </summary>
    Public Function FnReturnRecStatusTxn(ByVal strUniqueId As String, ByVal strlang As String, ByVal strApprvXML As String, ByVal ColnEntVar() As Collection, _
    Optional ByVal strApprove As String = "N", Optional ByVal strReject As String = "N")
        Dim strEntryStatusTxn As String
        'open the connection to the DB
        Dim strEntryDet() As String = New String(2) {}
        Try
            strConn = objBConfg.GetCnStr
            ObjTxn.FuncCreateConnection(strUniqueId, strConn)
            ' Element 0 of "-1" with a nonzero count in element 1 means approval levels are still
            ' pending; And evaluates both sides, so element 1 must convert to a number in every
            ' case.
            strEntryDet = objApprval.Fn_SAM_sSelPenApprvLvl(strUniqueId, strApprvXML)

            With objBnkSysGen
                If strEntryDet(0) = "-1" And CDbl(strEntryDet(1)) <> 0 Then
                    strEntryStatusTxn = strEntryDet(1) & objTdll.FNReadResource("P014", strlang, "MSG")
                    .FnChngEntColValues(ColnEntVar, "EVRECSTATUS", strEntryStatusTxn)

                ElseIf (strApprove = "N" And strReject = "N") Then
                    .FnChngEntColValues(ColnEntVar, "EVRECSTATUS", objTdll.FNReadResource("P012", strlang, "MSG"))
                ElseIf strApprove = "N" And strReject = "Y" Then
                    .FnChngEntColValues(ColnEntVar, "EVRECSTATUS", objTdll.FNReadResource("P013", strlang, "MSG"))
                ElseIf strApprove = "Y" And strReject = "N" Then
                    .FnChngEntColValues(ColnEntVar, "EVRECSTATUS", objTdll.FNReadResource("P011", strlang, "MSG"))
                End If

            End With
        Catch
            Throw
        Finally
            ' The connection opened above is closed whether or not the lookup succeeds.
            ObjTxn.FuncCloseConnection(strUniqueId)
        End Try
    End Function

    ''' <summary>
    ''' Works like FnReturnRecStatusTxn but looks up pending levels by menu, main value and
    ''' operating branch, and does not open or close a connection itself.
    ''' </summary>
    Public Function FnReturnRecStatusEnt(ByVal strUniqueId As String, ByVal strlang As String, ByVal strMnuID As String, ByVal strMainVal As String, ByVal ColnEntVar() As Collection, ByVal strmode As String, ByVal StrOprBrID As String, _
    Optional ByVal strApprove As String = "N", Optional ByVal strReject As String = "N")
        Dim strEntryStatusEnt As String
        Dim strEntryDet() As String = New String(2) {}
        Try
            strEntryDet = objApprval.Fn_SAM_sSelPenApprvLvlEnt(strUniqueId, strMnuID, strMainVal, StrOprBrID)

            With objBnkSysGen
                If strEntryDet(0) = "-1" And CDbl(strEntryDet(1)) <> 0 Then
                    strEntryStatusEnt = strEntryDet(1) & objTdll.FNReadResource("P014", strlang, "MSG")
                    .FnChngEntColValues(ColnEntVar, "EVRECSTATUS", strEntryStatusEnt)
                ElseIf (strmode = "H") Then
                    .FnChngEntColValues(ColnEntVar, "EVRECSTATUS", objTdll.FNReadResource("P021", strlang, "MSG"))
                ElseIf strApprove = "N" And strReject = "N" Then
                    .FnChngEntColValues(ColnEntVar, "EVRECSTATUS", objTdll.FNReadResource("P012", strlang, "MSG"))
                ElseIf strApprove = "N" And strReject = "Y" Then
                    .FnChngEntColValues(ColnEntVar, "EVRECSTATUS", objTdll.FNReadResource("P013", strlang, "MSG"))
                ElseIf strApprove = "Y" And strReject = "N" Then
                    .FnChngEntColValues(ColnEntVar, "EVRECSTATUS", objTdll.FNReadResource("P011", strlang, "MSG"))
                End If

            End With
        Catch
            Throw
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Turns GetIt input such as "ACCT/N" (separator "/") into an XML fragment describing the
    ''' screen to open, and fills ColnGetIt with the same values for the caller; blank input returns
    ''' "" and leaves the collection untouched.
    ''' </summary>
    Public Function FnGetItCommonForAJAX(ByVal GetItVal As String, ByVal ScrId As String, ByVal UsrId As String, ByVal strRoleId As String, ByRef ColnGetIt As Collection, ByVal StrSeperator As String) As String
        Try
            Dim MnuTbl(10), strToSend As String
            Dim strArr() As String
            Dim intLen As Integer
            Dim strURL, strMode, strReturnStr As String
            If Trim(GetItVal) = "" Then
                Return ""
            End If
            ' Only the first character of the separator is used; the first part is the screen
            ' acronym and the second, if any, the screen type.
            strArr = GetItVal.Split(CChar(StrSeperator))
            ' The time of day is appended to the screen and user to make a unique connection key
            ' for the lookup.
            MnuTbl = FnGetMenuPage(ScrId & UsrId & Now.TimeOfDay.ToString, strArr(0), UsrId, strRoleId)
            strToSend = "<HasValues>" & MnuTbl(0).Trim & "</HasValues>"
            ' "-1" means the role has the screen; otherwise only the HasValues tag is returned.
            If CDbl(MnuTbl(0)) = -1 Then
                'Build XML to be sent to the aspx page
                strToSend += "<ProgramName>" & MnuTbl(1) & "</ProgramName>"
                strToSend += "<Hlevel>" & MnuTbl(2) & "</Hlevel>"
                strToSend += "<MnuId>" & MnuTbl(3).Trim & "</MnuId>"
                strToSend += "<MnuName>" & MnuTbl(4) & "</MnuName>"
                strToSend += "<MenuSlNo>" & MnuTbl(5) & "</MenuSlNo>"
                strToSend += "<HelpPath>" & MnuTbl(6) & "</HelpPath>"
                strToSend += "<AccessRights>" & MnuTbl(7).Trim & "</AccessRights>"
                strToSend += "<ScreenId>" & MnuTbl(8).Trim & "</ScreenId>"
                strToSend += "<MenuPath>" & MnuTbl(9).Trim & "</MenuPath>"
                strToSend += "<IsChild>" & MnuTbl(10).Trim & "</IsChild>"
                strToSend += "<SplitLength>" & strArr.Length & "</SplitLength>"
                ' Collection.Add rejects a key already present, so ColnGetIt must not already hold
                ' any of the keys added here.
                ColnGetIt.Add(strArr.Length, "SplitLength")
                intLen = strArr.Length
                ' One part gives screen type "E"; with more parts, only "N", "M" or "EV" (trimmed,
                ' any case) are kept and anything else becomes "E". Mode is "Z" and key fields are
                ' empty in both cases.
                Select Case intLen
                    Case 0
                        'do nothing
                    Case 1 'Program File Name and Delete as default
                        ColnGetIt.Add(strArr(0), "ScrAcronym")
                        ColnGetIt.Add("E", "ScrType")
                        ColnGetIt.Add("Z", "Mode")
                        ColnGetIt.Add("", "KeyFields")

                        strToSend += "<ScrAcronym>" & strArr(0) & "</ScrAcronym>"
                        strToSend += "<ScrType>E</ScrType>"
                        strToSend += "<Mode>Z</Mode>"
                        strToSend += "<KeyFields></KeyFields>"
                    Case Else
                        ColnGetIt.Add(strArr(0), "ScrAcronym")
                        strToSend += "<ScrAcronym>" & strArr(0) & "</ScrAcronym>"

                        strMode = Trim(UCase(strArr(1)))
                        Select Case strMode
                            Case "N", "M", "EV"
                                ' The type is normalised in place, so the URL choice below sees
                                ' the trimmed upper-case value or "E".
                                strArr(1) = Trim(UCase(strArr(1)))
                            Case Else
                                strArr(1) = "E"
                        End Select
                        ColnGetIt.Add(strArr(1), "ScrType")
                        ColnGetIt.Add("Z", "Mode")
                        ColnGetIt.Add("", "KeyFields")

                        strToSend += "<ScrType>" & strArr(1) & "</ScrType>"
                        strToSend += "<Mode>Z</Mode>"
                        strToSend += "<KeyFields></KeyFields>"
                End Select
                'Add the hastable variables itself into collection so that the variables can be used in the calling function
                ColnGetIt.Add(MnuTbl(0).Trim, "HasValues")
                ColnGetIt.Add(MnuTbl(8).Trim, "ScreenId")
                ColnGetIt.Add(MnuTbl(3).Trim, "MnuId")
                ColnGetIt.Add(MnuTbl(9).Trim, "MenuPath")
                ColnGetIt.Add(MnuTbl(7).Trim, "AccessRights")
                ColnGetIt.Add(MnuTbl(10).Trim, "IsChild")

                'frame url
                If strArr.Length > 1 Then
                    ' Types "EV" and "N" open through the page's FnNewWindow script, with the menu
                    ' name passed twice; "M" and "E" navigate to the program with a query string.
                    strMode = UCase(strArr(1))
                    Select Case strMode
                        Case "EV", "N"
                            strURL = "FnNewWindow('" & MnuTbl(1) & "','','" & MnuTbl(3) & "','" & MnuTbl(4) & "','" & _
                             MnuTbl(7) & "','" & MnuTbl(4) & "','','" & MnuTbl(6) & "','" & MnuTbl(8) & "','" & MnuTbl(9) & "','" & strArr(1) & "')"

                            ' The collection gets the call wrapped in a script tag, while the
                            ' XML's URL carries the bare call.
                            strReturnStr = "<SCRIPT language='javascript'>" & strURL & "</SCRIPT>"
                            ColnGetIt.Add(strReturnStr, "PageType")

                            strToSend += "<URL>" & strURL & "</URL>"
                        Case Else
                            ' For example, program P.aspx with rights R, menu 7, screen S, path X
                            ' and child flag N gives "P.aspx?ACR=R&MID=7&SCR=S&MPT=X&CHILD=N".
                            strURL = MnuTbl(1) & "?ACR=" & MnuTbl(7).Trim & "&MID=" & MnuTbl(3).Trim & "&SCR=" & MnuTbl(8).Trim & "&MPT=" & MnuTbl(9).Trim & "&CHILD=" & MnuTbl(10).Trim
                            ColnGetIt.Add(strURL, "PageType")
                            strToSend += "<URL>" & strURL & "</URL>"
                    End Select
                Else
                    strURL = MnuTbl(1) & "?ACR=" & MnuTbl(7).Trim & "&MID=" & MnuTbl(3).Trim & "&SCR=" & MnuTbl(8).Trim & "&MPT=" & MnuTbl(9).Trim & "&CHILD=" & MnuTbl(10).Trim
                    ColnGetIt.Add(strURL, "PageType")
                    strToSend += "<URL>" & strURL & "</URL>"
                End If
            Else
                ' ColnGetIt is passed ByRef, so the caller's variable becomes Nothing when the
                ' screen is not found.
                ColnGetIt = Nothing
            End If
            Return strToSend
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' The charges taken on a transaction of an operation and option for the account
    ''' (SAM_sGetChrgs), as the XML of their rows: Amt and PrdChrgID; no row when none.
    ''' </summary>
    Public Function Fn_SAM_sGetChrgs(ByVal StrUnqID As String, ByVal strMnuID As String, ByVal strOprID As String, ByVal strSetlmntID As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String) As String
        ' Parameters go in the procedure's order: menu, operation, settlement option, branch,
        ' product, account, business date.
        colParam = New Collection
        colParam.Add(strMnuID)
        colParam.Add(strOprID)
        colParam.Add(strSetlmntID)
        colParam.Add(strBrID)
        colParam.Add(strPrdID)
        colParam.Add(strAcctID)
        colParam.Add(strBusnDt)
        ' The result dataset's own XML is returned, so the calling code reads the procedure's
        ' column names directly.
        Return ObjTxn.FuncSPRtnDS(StrUnqID, "SAM_sGetChrgs", colParam).GetXml()
    End Function

    ''' <summary>
    ''' The interest work an operation type starts on the account (SAM_sGetIntCalcPurpose):
    ''' "-1" and the ledger XML of the offset entry to post (HeaderLdgr, DetailLdgr), or "" when
    ''' there is none; "0" and the message when the interest cannot be worked.
    ''' </summary>
    Public Function Fn_SAM_sGetIntCalcPurpose(ByVal StrUnqID As String, ByVal StrOprType As String, ByVal strBrID As String, ByVal strPrdID As String, ByVal strAcctID As String, ByVal strBusnDt As String, ByVal strValueDt As String, ByVal strUsrID As String, ByVal dblTotal As String, ByVal strLang As String, ByVal IntInsGrp As String, ByVal IntIGrpSlNo As Integer) As String()
        ' Eleven parameters in the procedure's order; the total travels as text and the group
        ' serial number as an integer.
        colParam = New Collection
        colParam.Add(StrOprType)
        colParam.Add(strBrID)
        colParam.Add(strPrdID)
        colParam.Add(strAcctID)
        colParam.Add(strBusnDt)
        colParam.Add(strValueDt)
        colParam.Add(strUsrID)
        colParam.Add(dblTotal)
        colParam.Add(strLang)
        colParam.Add(IntInsGrp)
        colParam.Add(IntIGrpSlNo)
        DSObj = ObjTxn.FuncSPRtnDS(StrUnqID, "SAM_sGetIntCalcPurpose", colParam)
        ' Status and Result are read from the first row, so the procedure must return a row in
        ' every case.
        Return New String() {CStr(DSObj.Tables(0).Rows(0)("Status")), CStr(DSObj.Tables(0).Rows(0)("Result"))}
    End Function

    ''' <summary>
    ''' The general-ledger heads of an operation (SAM_sSelOprsOptions): "-1" and the XML of their
    ''' rows.
    ''' </summary>
    Public Function Fn_SAM_sSelOprsOptions(ByVal strUniqueID As String, ByVal strOprID As String, ByVal StrSetlmntID As String) As String()
        colParam = New Collection
        colParam.Add(strOprID)
        colParam.Add(StrSetlmntID)
        ' The status is "-1" on every return; an empty result shows only as XML with no rows.
        Return New String() {"-1", ObjTxn.FuncSPRtnDS(strUniqueID, "SAM_sSelOprsOptions", colParam).GetXml()}
    End Function

End Class
End Namespace
