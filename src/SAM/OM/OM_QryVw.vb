Imports System.Xml
Imports System
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web

Imports TTDataAccess.FRW.TTDataAccess.IsolationLevels
Imports TTDataAccess.FRW.TTDataAccess
Imports TTDataAccess.FRW
Imports WELNONO.SAM.BL
Imports WELNONO.SAM.DAL

Namespace SAM.OM

''' <summary>
''' Handles one screen whose records are keyed by MnuId. Each public method unpacks the screen's XML
''' message into the entity collection ColnEntVar and a DataSet, calls the data or business layer
''' over a connection identified by a unique id string, and packs the result back into a string
''' array. In that array, slot 0 is a status and slot 1 is the XML reply.
''' </summary>
Public Class OM_QryVw
    Dim objBbkConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    'Primary class creation
    Dim objBLQry As New BL.clsBlQryVw
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim blnAllowOverride As Boolean = False
    Dim objSys As New WELNONOFRW.FRW.TTDeveloper.StrManip 'Added froendoffice
    Dim passval As String

    ''' <summary>
    ''' Filled by FuncGetXMLString at the start of most methods and read back by FuncSetXMLString,
    ''' so it carries the entity values of the latest parse on this instance.
    ''' </summary>
    Dim ColnEntVar() As Collection 'Added from Frontoffice 
    Dim ds As DataSet 'Added from Frontoffice
    Dim dsreturn As DataSet ''Added from Frontoffice 
    Dim tmpDs As DataSet 'Added from Frontoffice
    Dim mode As String
    Dim Dsparam As New DataSet  'Added from Frontoffice
    Dim Returnval As String 'Added from Frontoffice
    Dim strFetch As String 'Added from Frontoffice
    Dim strerrmsg As String ''Added from Frontoffice
    Dim _ScrXmlSchema As String
    Dim _ScrXmlCaption As String
    Dim ObjDalQry As New ClsDAL_QryVw
    Dim objDALBsnVal As New clsDALBusnValidation()
    Dim strconn As String
    ''' <summary>
    ''' VB's (2) bound gives three slots (0 to 2). Slot 0 is the status and slot 1 the serialized
    ''' message passed to the business layer.
    ''' </summary>
    Dim StrRet(2) As String
    Dim strScreen As String
    ''' <summary>
    ''' Kept between calls on the same instance. FnFetchFrmDB tests slot 0 before fetching, and
    ''' FnInitPage leaves its request XML in slot 1.
    ''' </summary>
    Dim StrLclRet(2) As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim struniqueid As String
    Dim strScrMnVal As String
    Dim tranmode1 As Boolean
    Dim tranmode2 As Boolean
    ''' <summary>
    ''' Shared connection helper. Every FuncCreateConnection is matched by a FuncCloseConnection
    ''' with the same unique id string in a Finally block.
    ''' </summary>
    Dim objtxn As New DAComCon
    Dim strtxnflag As String
    Dim strScrChangXML As String
    Dim strPKID As String
    Dim StrScrId As String
    Dim StrBrId As String
    Dim strQry As String
    Dim strInpType As String
    Dim strResult(2) As String
    Dim objdraft As New WELNONOFRW.FRW.TTDraft.DAL_Draft
    Dim objuna As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
    Dim dsby As New DataSet
    Dim ds1 As New DataSet
    Dim dssupd As New DataSet
    Dim strscreenxml As String
    Dim strMsgID As String
    Dim dsdraft, dss, dssnew As New DataSet
    Dim colparam As Collection
    ''' <summary>
    ''' Starts with no tables. FnFetchFrmDB copies it only when it holds at least one table and
    ''' otherwise replies with the request DataSet.
    ''' </summary>
    Dim DsSel As New DataSet
    Dim strlang As String
    Dim dsnew As New DataSet
    Dim dt As New DataTable
    Dim objadd As New DAL_Address
    ''' <summary>
    ''' Column that FnDeleteFrmDB reads the record key from.
    ''' </summary>
    ReadOnly KeyField1 As String = "MnuId"


    ''' <summary>
    ''' Prepares the initial screen state. It stamps the caller's branch into the control row, looks
    ''' up that branch's name, and returns "-1" with the re-serialized message. Unlike the other
    ''' methods, the connection key here starts with the screen id rather than the menu id.
    ''' </summary>
    Public Function FnInitPage(ByVal strXml As String) As String()
        ' Declared outside the Try so the Finally can close the connection even when parsing fails
        ' before the key is built.
        Dim strCrtdDate As String = Nothing
        Try
            Dim strUserId As String
            Dim strLogdt As String
            Dim MnuId As String
            Dim DsDetail As DataSet
            Dim strCn As String
            Dim strAuth As String
            Dim dsr As DataSet
            Dim StrResult2(2) As String
            DsDetail = New DataSet
            Dim StrInitRet(2) As String
            ' The DataSet name is set before parsing, so the serialized reply is produced under
            ' DETAIL.
            DsDetail.DataSetName = "DETAIL"
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, DsDetail, strerrmsg, _ScrXmlSchema)
            MnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            StrScrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strUserId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strLogdt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            ' The same branch value goes into both OprBrID and BrId of row 0 in TBLCONTROLDEF, so
            ' that table must already have a row.
            DsDetail.Tables("TBLCONTROLDEF").Rows(0).Item("OprBrID") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            strAuth = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            DsDetail.Tables("TBLCONTROLDEF").Rows(0).Item("BrId") = strAuth
            ' Connection key made by plain concatenation, e.g. screen "S1", user "U1", login "L"
            ' gives "S1U1L". The Finally must close the connection with this same string.
            strCrtdDate = StrScrId & strUserId & strLogdt
            strCn = objBbkConfig.GetCnStr
            objtxn.FuncCreateConnection(strCrtdDate, strCn)
            ' Only slot 1 is refreshed here. Fn_SAM_sSelBrName takes the whole array as its
            ' request, after the schema and caption are handed to the data layer.
            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, DsDetail, strerrmsg)

            ObjDalQry.ScrXmlSchema = _ScrXmlSchema
            ObjDalQry.ScrXmlCaption = _ScrXmlCaption
            StrResult2 = ObjDalQry.Fn_SAM_sSelBrName(strCrtdDate, StrLclRet)
            Dim DsInitRt As DataSet
            ' Parsing the reply also overwrites ColnEntVar with the entity values the data layer
            ' sent back.
            objXMLMsg.FuncGetXMLString(StrResult2(1), ColnEntVar, DsInitRt, strerrmsg, _ScrXmlSchema)
            ' Any status other than "0" counts as found. The Result cell holds nested XML whose
            ' first table's first row gives BrName, which is written into DBrId.
            If StrResult2(0) <> "0" Then
                dsr = objTDll.FnXMLToDS(DsInitRt.Tables("TBLCONTROLDEF").Rows(0).Item("Result"), "")
                Dim BrName As String = dsr.Tables(0).Rows(0).Item("BrName")
                DsDetail.Tables("TBLCONTROLDEF").Rows(0).Item("DBrId") = BrName
            End If

            ' "-1" is the status this class returns when the reply is a normal result.
            StrInitRet(0) = "-1"
            StrInitRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, DsDetail, strerrmsg)
            Return StrInitRet
        Catch ex As Exception
            Throw
        Finally
            objtxn.FuncCloseConnection(strCrtdDate)
        End Try
    End Function

    ''' <summary>
    ''' Opens a ReadCommitted transaction keyed by menu id, user and login date. Only for operation
    ''' tag "Z" does it run the query through the business layer. For any other tag execution
    ''' reaches End Function and the caller gets Nothing.
    ''' </summary>
    Public Function FnSetToDB(ByVal strXml As String, ByVal allowoverride As String) As String()
        Try
            Dim objTTCommon As New DAComCon
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            StrScrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            struniqueid = strScreen & strCrtdBy & strCrtdDt
            StrBrId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            strconn = objBbkConfig.GetCnStr
            tranmode1 = objtxn.FuncCreateConnection(struniqueid, strconn)
            objtxn.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            passval = objTDll.FnDSToXML(ds)
            If mode = "Z" Then

                StrBrId = ds.Tables("TBLCONTROLDEF").Rows(0).Item("BrId")
                strInpType = ds.Tables("TBLCONTROLDEF").Rows(0).Item("InputType")
                strQry = ds.Tables("TBLCONTROLDEF").Rows(0).Item("Query")
                Dim strPurp As String = ds.Tables("TBLCONTROLDEF").Rows(0).Item("Purp")

                ' An empty Purp returns status "" with the V002 message suffixed by "Query".
                ' Result is set to an XML with an empty Table, so the screen receives an empty
                ' result set instead of rows from an earlier run.
                If strPurp = "" Then
                    strResult(0) = ""
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "Validation", objTDll.FNReadResource("V002", strlang, "MSG") & "Query", "")
                    Dim StrXmlPath As String = "<NewDataSet><Table></Table></NewDataSet>"
                    ds.Tables("TBLCONTROLDEF").Rows(0).Item("Result") = StrXmlPath
                    strResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    Return strResult
                Else
                    ' The request is re-serialized into StrRet(1) and the business layer's array
                    ' is returned unchanged, after the schema and caption are copied to it.
                    StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    objBLQry.ScrXmlSchema = _ScrXmlSchema
                    objBLQry.ScrXmlCaption = _ScrXmlCaption
                    strResult = objBLQry.Fn_sSAM_SelQry(struniqueid, StrRet)
                    Return strResult
                End If
            End If

        Catch ex As Exception
            ' Any failure rolls back the transaction and rethrows. The Finally then closes the
            ' connection.
            objtxn.FuncRollbackTransaction(struniqueid)
            Throw
        Finally
            objtxn.FuncCloseConnection(struniqueid)
        End Try
    End Function
    ''' <summary>
    ''' Dispatches on evOprtnTag: M, N, G, U, Z/V and H. Tag W does nothing. HDU_PK_ID is read from
    ''' row 0 of the first table before dispatch, so every request must carry that column. A
    ''' connection is opened without a transaction.
    ''' </summary>
    Public Function FnFetchFrmDB(ByVal strXml As String, ByVal allowoverride As String) As String()
        Try
            Dim dsrtn As DataSet
            Dim DsTmp As DataSet
            Dim mode As String
            Dim strInpType, strPurp, strBranchId, strQry As String
            Dim StrRtn() As String
            dsrtn = New DataSet
            DsTmp = New DataSet
            StrRtn = New String(2) {}
            objXMLMsg.FuncGetXMLString(strXml, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            mode = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evOprtnTag")
            strPKID = ds.Tables(0).Rows(0).Item("HDU_PK_ID")
            strconn = objBbkConfig.GetCnStr
            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evLogDt")
            struniqueid = strScreen & strCrtdBy & strCrtdDt
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            strBranchId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            tranmode1 = objtxn.FuncCreateConnection(struniqueid, strconn)
            ' Must run before FnFetchFrmUnAuth or FnGETUnAuth are called on objuna below.
            objuna.FuncInitComp()
            If mode = "M" Then
                ' StrLclRet is a field, so a "0" status left by an earlier call on this instance
                ' makes this call return that earlier slot 1 as the message.
                If StrLclRet(0) = "0" Then
                    strerrmsg = StrLclRet(1)
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    Return StrLclRet
                Else
                    Dim DsTmp1 As New DataSet
                    ' strScrMnVal is passed as it stands on the instance. Within this method it is
                    ' assigned only in the not-found branch below and in mode H.
                    StrLclRet = objuna.FnFetchFrmUnAuth(struniqueid, strScreen, strScrMnVal, strBranchId)
                    ' Status "6" yields the P010 message. Slot 1 ends up holding the request
                    ' DataSet serialized with that message.
                    If StrLclRet(0) = "6" Then
                        strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P010", "PROCESS", objTDll.FNReadResource("P010", strlang, "MSG"), "")
                        StrLclRet(1) = strerrmsg
                        StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    ElseIf StrLclRet(0) <> "0" Then

                        ' Two-level XML: the returned slot 1 is parsed, and its first cell is
                        ' itself XML whose first row supplies the menu columns copied onto row 0
                        ' of ds.
                        dsreturn = objTDll.FnXMLToDS(StrLclRet(1), "")
                        DsTmp1 = objTDll.FnXMLToDS(dsreturn.Tables(0).Rows(0).Item(0), "")
                        ds.Tables(0).Rows(0).Item("MnuId") = DsTmp1.Tables(0).Rows(0).Item("MnuId")
                        ds.Tables(0).Rows(0).Item("MnuName") = DsTmp1.Tables(0).Rows(0).Item("MnuName")
                        ds.Tables(0).Rows(0).Item("HLevel") = DsTmp1.Tables(0).Rows(0).Item("HLevel")
                        ds.Tables(0).Rows(0).Item("MnuType") = DsTmp1.Tables(0).Rows(0).Item("MnuType")
                        ds.Tables(0).Rows(0).Item("ScrId") = DsTmp1.Tables(0).Rows(0).Item("ScrId")
                        ds.Tables(0).Rows(0).Item("New_AssignValueApplicable") = DsTmp1.Tables(0).Rows(0).Item("New_AssignValueApplicable")

                        '' Added for New Authorizaton Process'
                        ds.Tables(0).Rows(0).Item("New_AssignValueAvailable") = DsTmp1.Tables(0).Rows(0).Item("New_AssignValueAvailable")
                        ds.Tables(0).Rows(0).Item("ProgramName") = DsTmp1.Tables(0).Rows(0).Item("ProgramName")
                        ds.Tables(0).Rows(0).Item("HelpPath") = DsTmp1.Tables(0).Rows(0).Item("HelpPath")
                        ds.Tables(0).Rows(0).Item("MenuSlNo") = DsTmp1.Tables(0).Rows(0).Item("MenuSlNo")
                        ds.Tables(0).Rows(0).Item("Acronym") = DsTmp1.Tables(0).Rows(0).Item("Acronym")
                        '' End'
                        ds.Tables(0).Rows(0).Item("BrId") = strBranchId
                        If mode = "M" Then
                            If StrRtn(0) = "-1" Then
                                Dim tmpds As New DataSet
                                tmpds = objTDll.FnXMLToDS(StrRtn(1), "")
                                objWELNONOGEN.FnChngEntColValues(ColnEntVar, "evRecModifiedStatus", tmpds.Tables(0).Rows(0).Item("SendToEdit"))
                                objWELNONOGEN.FnChngEntColValues(ColnEntVar, "evModifiedBy", tmpds.Tables(0).Rows(0).Item("LstModBy"))
                                objWELNONOGEN.FnChngEntColValues(ColnEntVar, "evModifiedDate", tmpds.Tables(0).Rows(0).Item("LstModDt"))
                                tmpds = Nothing
                            End If
                        End If
                        ' Called before serialization, so anything it writes into ColnEntVar is
                        ' included in the reply.
                        ObjWELNONO.FnReturnRecStatusEnt(struniqueid, strlang, strScreen, strScrMnVal, ColnEntVar, mode, strBranchId, "N", "N")
                        StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    Else
                        ' Status "0" means nothing pending. The key is taken from the request's
                        ' MnuId.
                        strScrMnVal = ds.Tables(0).Rows(0).Item("MnuId")
                        If DsSel.Tables.Count > 0 Then
                            dss = DsSel.Copy
                            dss.DataSetName = "DETAIL"
                            ' The V041 message is read in en-US regardless of strlang, and status
                            ' "0" is returned with the copied selection.
                            If (dss.Tables(0).Rows(0).Item("MnuType") = "M") Then
                                strMsgID = "V041"
                                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, strMsgID, _
                                    "PROCESS", objTDll.FNReadResource(strMsgID, "en-US", "MSG"), "")
                                'Actually the record is present in Select table, but since Menu type is not selected in main page (after fetch menu type might be disabled)
                                'the intial page will be treated as no record in Modify.
                                StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dss, strerrmsg)
                                StrLclRet(0) = "0"
                            Else
                                ObjWELNONO.FnReturnRecStatusEnt(struniqueid, strlang, strScreen, strScrMnVal, ColnEntVar, mode, strBranchId, "N", "N")
                                StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dss, strerrmsg)
                                StrLclRet(0) = "-1"
                            End If
                        Else
                            ' With no selection tables, the request DataSet itself is sent back
                            ' with status "-1".
                            StrLclRet(0) = "-1"
                            ObjWELNONO.FnReturnRecStatusEnt(struniqueid, strlang, strScreen, strScrMnVal, ColnEntVar, mode, strBranchId, "N", "N")
                            StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                        End If
                    End If
                    Return StrLclRet
                End If
            ElseIf mode = "N" Then
                ' Same early return on a stored "0" status as in mode M.
                If StrLclRet(0) = "0" Then
                    strerrmsg = StrLclRet(1)
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    Return StrLclRet
                Else
                    Dim strAry() As String
                    StrLclRet(0) = "-1"
                    ' TreeValue_TreeValue holds XML whose "value" is split on "#". For "P1#x",
                    ' HLevel becomes "P1". For "#x" or "", the first part is empty and HLevel
                    ' falls back to the current MnuId. Split of "" still yields one empty element,
                    ' so strAry(0) exists.
                    dsrtn = objTDll.FnXMLToDS(ds.Tables(0).Rows(0).Item("TreeValue_TreeValue"), "")
                    strAry = Split(dsrtn.Tables(0).Rows(0).Item("value"), "#")
                    If (Len(strAry(0)) > 0) Then
                        ds.Tables(0).Rows(0)("HLevel") = strAry(0)
                    Else
                        ds.Tables(0).Rows(0)("HLevel") = ds.Tables(0).Rows(0)("MnuId")
                    End If
                    ' MnuId is cleared so the new record goes back without an id.
                    ds.Tables(0).Rows(0)("MnuId") = ""
                    objtxn.FuncCloseConnection(struniqueid)
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    Return StrLclRet
                End If
            ElseIf mode = "G" Then
                ' Loads a saved draft by primary key. When the outer table has rows, its first
                ' cell is parsed as the draft record and the key is put back into HDU_PK_ID. With
                ' no rows, execution falls through and the caller gets Nothing.
                StrLclRet = objdraft.FnGetDraft(struniqueid, strPKID)
                dsdraft = objTDll.FnXMLToDS(StrLclRet(1), "")
                If dsdraft.Tables(0).Rows.Count > 0 Then
                    dsdraft = objTDll.FnXMLToDS(dsdraft.Tables(0).Rows(0).Item(0), "")
                    dsdraft.Tables(0).Rows(0).Item("HDU_PK_ID") = strPKID
                    StrLclRet(0) = "-1"
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsdraft, strerrmsg)
                    Return StrLclRet
                End If
            ElseIf mode = "U" Then
                ' Loads the unauthorized record by primary key through the same two-level XML,
                ' keeping the status FnGETUnAuth returned.
                StrLclRet = objuna.FnGETUnAuth(struniqueid, strPKID)
                dss = objTDll.FnXMLToDS(StrLclRet(1), "")
                dsnew = objTDll.FnXMLToDS(dss.Tables(0).Rows(0).Item(0), "")
                ObjWELNONO.FnReturnRecStatusEnt(struniqueid, strlang, strScreen, strScrMnVal, ColnEntVar, mode, strBranchId, "N", "N")
                StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dsnew, strerrmsg)
                Return StrLclRet
            ElseIf mode = "W" Then

            ElseIf mode = "Z" Or mode = "V" Then
                ' Same query path as tag Z in FnSetToDB, reached here for Z or V, over the
                ' connection opened above and without a transaction.
                strBranchId = ds.Tables("TBLCONTROLDEF").Rows(0).Item("BrId")
                strInpType = ds.Tables("TBLCONTROLDEF").Rows(0).Item("InputType")
                strQry = ds.Tables("TBLCONTROLDEF").Rows(0).Item("Query")
                strPurp = ds.Tables("TBLCONTROLDEF").Rows(0).Item("Purp")
                If strPurp = "" Then
                    strResult(0) = ""
                    strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V002", "Validation", objTDll.FNReadResource("V002", strlang, "MSG") & "Query", "")
                    Dim StrXmlPath As String = "<NewDataSet><Table></Table></NewDataSet>"
                    ds.Tables("TBLCONTROLDEF").Rows(0).Item("Result") = StrXmlPath
                    strResult(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    Return strResult
                Else
                    StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                    objBLQry.ScrXmlSchema = _ScrXmlSchema
                    objBLQry.ScrXmlCaption = _ScrXmlCaption
                    strResult = objBLQry.Fn_sSAM_SelQry(struniqueid, StrRet)
                    Return strResult
                End If
            ElseIf mode = "H" Then

                ' In mode H the record key comes from HDU_PK_ID instead of MnuId. The reply is
                ' built as in the not-found branch of mode M.
                strScrMnVal = ds.Tables(0).Rows(0).Item("HDU_PK_ID")
                If DsSel.Tables.Count > 0 Then
                    dss = DsSel.Copy
                    dss.DataSetName = "DETAIL"
                    ObjWELNONO.FnReturnRecStatusEnt(struniqueid, strlang, strScreen, strScrMnVal, ColnEntVar, mode, strBranchId, "N", "N")
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, dss, strerrmsg)
                    StrLclRet(0) = "-1"
                Else
                    StrLclRet(0) = "-1"
                    ObjWELNONO.FnReturnRecStatusEnt(struniqueid, strlang, strScreen, strScrMnVal, ColnEntVar, mode, strBranchId, "N", "N")
                    StrLclRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)
                End If
                Return StrLclRet
            End If
        Catch ex As Exception
            objtxn.FuncRollbackTransaction(struniqueid)
            Throw
        Finally
            objtxn.FuncCloseConnection(struniqueid)
        End Try
    End Function
    ''' <summary>
    ''' Uses its own entity array, connection helper and unique id, so it does not touch the shared
    ''' ColnEntVar or objtxn. Both outcomes of FnDelUnAuthRecs are committed. Only an exception
    ''' rolls back.
    ''' </summary>
    Public Function FnDeleteFrmDB(ByVal strXml As String) As String()

        Dim objTTCommon As New DAComCon
        Dim objDalRecTTTxn As New WELNONO.DAL_WELNONO.clsWELNONO
        Dim DsTTvar As New DataSet
        Dim arrColnEntVar() As Collection
        Dim objTTUnAuth As New WELNONOFRW.FRW.TTUnAuthorized.TTUnAuthorized
        ' Declared outside the Try so the Catch and Finally can use the same key.
        Dim struniqueid As String
        Try
            Dim StrRetVal(2) As String
            objXMLMsg.FuncGetXMLString(strXml, arrColnEntVar, ds, strerrmsg, _ScrXmlSchema)
            Dim StrTag As String
            Dim strUniqueKey As String
            Dim strCn As String
            Dim strMnuId As String
            Dim strUserId As String
            Dim strLogdt As String
            Dim StrBrId As String
            StrTag = objWELNONOGEN.FnRtnEntColValue(arrColnEntVar, "evOprtnTag")
            strCn = objBbkConfig.GetCnStr
            strMnuId = objWELNONOGEN.FnRtnEntColValue(arrColnEntVar, "evMnuId")
            strUserId = objWELNONOGEN.FnRtnEntColValue(arrColnEntVar, "evUsrId")
            strLogdt = objWELNONOGEN.FnRtnEntColValue(arrColnEntVar, "evLogDt")
            StrBrId = objWELNONOGEN.FnRtnEntColValue(arrColnEntVar, "evBrId")
            StrScrId = objWELNONOGEN.FnRtnEntColValue(arrColnEntVar, "evScrId")
            struniqueid = strMnuId & strUserId & strLogdt
            strlang = objWELNONOGEN.FnRtnEntColValue(arrColnEntVar, "evUsrBrwLang")
            strUniqueKey = ds.Tables(0).Rows(0).Item(KeyField1)
            objTTCommon.FuncCreateConnection(struniqueid, strCn)
            objTTCommon.FuncBeginTransaction(struniqueid, DAComCon.UdtTransactionLevel.ReadCommitted)
            StrRetVal = objTTUnAuth.FnDelUnAuthRecs(struniqueid, StrScrId, strUniqueKey, StrBrId)
            ' "-1" from the delete yields the P002 message. Any other status becomes "0", and the
            ' returned slot 1 is used as the message text.
            If StrRetVal(0) = "-1" Then
                StrRetVal(0) = "-1"
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "P002", "Process", objTDll.FNReadResource("P002", strlang, "MSG"), "")
                StrRetVal(1) = objXMLMsg.FuncSetXMLString(arrColnEntVar, ds, strerrmsg)
            Else
                StrRetVal(0) = "0"
                strerrmsg = StrRetVal(1)
                StrRetVal(1) = objXMLMsg.FuncSetXMLString(arrColnEntVar, ds, strerrmsg)
            End If

            objTTCommon.FuncCommitTransaction(struniqueid)
            Return StrRetVal

        Catch ex As Exception
            objTTCommon.FuncRollbackTransaction(struniqueid)
            Throw
        Finally
            objTTCommon.FuncCloseConnection(struniqueid)
        End Try

    End Function
    ''' <summary>
    ''' Replaces the shared ds with the list built for strPurpose and returns it serialized as XML.
    ''' </summary>
    Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strxml As String) As String
        Try
            ds = New DataSet
            Dim struniqueid As String
            ObjWELNONO.FuncInitComp()
            ds = ObjWELNONO.FnRtnListItem(struniqueid, strPurpose, Nothing, Nothing)
            Return objTDll.FnDSToXML(ds)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' No As clause, so the string array is returned as Object. IsParent on row 0 chooses which
    ''' evTASKNAME value is written back into the entity values.
    ''' </summary>
    Public Function FnCallFrmUIEvent(ByVal xmlstr As String, ByVal ctrlname As String, ByVal Eventname As String)

        objXMLMsg.FuncGetXMLString(xmlstr, ColnEntVar, ds, strerrmsg, _ScrXmlSchema)
        If ds.Tables(0).Rows(0).Item("IsParent") = True Then
            objWELNONOGEN.FnChngEntColValues(ColnEntVar, "evTASKNAME", "TopLevel D")
        Else
            objWELNONOGEN.FnChngEntColValues(ColnEntVar, "evTASKNAME", "TopLevelEn")
        End If
        StrRet(0) = "-1"
        StrRet(1) = objXMLMsg.FuncSetXMLString(ColnEntVar, ds, strerrmsg)

        Return StrRet
    End Function

    ''' <summary>
    ''' Copied into the data and business layer objects just before their calls.
    ''' </summary>
    Public Property ScrXmlCaption() As String
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
        Get
            Return _ScrXmlCaption
        End Get
    End Property

    ''' <summary>
    ''' Passed to every FuncGetXMLString call, so it must be set before any public method runs.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
        Get
            Return _ScrXmlSchema
        End Get
    End Property

#Region "ut"

    ''' <summary>
    ''' Adds a string column and fills row 0. It throws if a column of that name already exists or
    ''' the first table has no row. It has no return value, so it returns Nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Builds an address XML for the given operation. For NC or GC, a "0" from FnChkApprv stamps
    ''' auto-approval fields; any other status leaves the record unapproved and flagged for edit. MC
    ''' stamps the modifier and time. PURPOSE, ID and SUBID are always added. It relies on the
    ''' struniqueid and strScreen fields set by an earlier call.
    ''' </summary>
    Private Function FnAssignAddsToDS(ByVal Purp As String, ByVal KeyFldID As String, ByVal SubID As String, ByVal strAddsXml As String, ByVal AccessdDt As String, ByVal AccessdBy As String, ByVal Oprtn As String) As String
        Try
            Dim SpAdds As New DataSet
            Dim dtrec As New DataTable
            Dim strAuth(2) As String
            Dim xmloutput As String
            SpAdds = objTDll.FnXMLToDS(strAddsXml, "")

            If Oprtn = "NC" Or Oprtn = "GC" Then
                strAuth = objuna.FnChkApprv(struniqueid, strScreen)
                If strAuth(0) = "0" Then
                    FnAssignToDSAdd(SpAdds, "LSTAPPRVDBY", "Auto")
                    FnAssignToDSAdd(SpAdds, "LSTAPPRVDDT", AccessdDt)
                    FnAssignToDSAdd(SpAdds, "APPROVE", "Y")
                    FnAssignToDSAdd(SpAdds, "REJECT", "N")
                    FnAssignToDSAdd(SpAdds, "SENDTOEDIT", "N")
                Else
                    FnAssignToDS(SpAdds, "LSTAPPRVDBY", "")
                    FnAssignToDS(SpAdds, "LSTAPPRVDDT", "")
                    FnAssignToDS(SpAdds, "APPROVE", "N")
                    FnAssignToDS(SpAdds, "REJECT", "")
                    FnAssignToDS(SpAdds, "SENDTOEDIT", "Y")

                End If
                FnAssignToDSAdd(SpAdds, "CRTDBY", AccessdBy)
                FnAssignToDSAdd(SpAdds, "CRTDDT", AccessdDt)
            ElseIf Oprtn = "MC" Then
                FnAssignToDSAdd(SpAdds, "LSTMODBY", AccessdBy)
                FnAssignToDSAdd(SpAdds, "LSTMODDT", AccessdDt)
            End If
            FnAssignToDSAdd(SpAdds, "PURPOSE", Purp)
            FnAssignToDSAdd(SpAdds, "ID", KeyFldID)
            FnAssignToDSAdd(SpAdds, "SUBID", SubID)
            xmloutput = objTDll.FnXMLInAttrFrmt(SpAdds)
            Return xmloutput
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same body as FnAssignToDS, so the same duplicate-column and missing-row rules apply.
    ''' </summary>
    Private Function FnAssignToDSAdd(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Replaces the content of the first element named TagName. value is parsed as markup, not
    ''' escaped, and a missing element throws NullReferenceException.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim Dom As XmlDocument
        Dim ANode As XmlElement
        Dom = New XmlDocument
        ' With no resolver, external entities and DTDs in the input are not fetched.
        Dom.XmlResolver = Nothing
        Dom.LoadXml(XMLStr)
        ANode = Dom.GetElementsByTagName(TagName).Item(0)
        ANode.InnerXml = value
        SetTagValue = Dom.InnerXml

    End Function
    ''' <summary>
    ''' Returns the inner XML of the first matching element, or "" when there is none. It is Shared
    ''' and uses no instance state.
    ''' </summary>
    Public Shared Function GetTagValue(ByVal Str As String, ByVal TagName As String) As String
        Dim Dom As XmlDocument
        Dim NodeList As XmlNodeList
        Dom = New XmlDocument
        Dom.XmlResolver = Nothing
        Dom.LoadXml(Str)
        NodeList = Dom.GetElementsByTagName(TagName)
        If NodeList.Count > 0 Then
            Return NodeList.Item(0).InnerXml
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Uses the caller's unique id for the connection and closes it in the Finally.
    ''' </summary>
    Public Function Fn_OM_sFetchAcronym(ByVal struniqueid As String, ByVal MnuId As String) As String
        Try
            Dim RetArr(2) As String
            strconn = objBbkConfig.GetCnStr
            objtxn.FuncCreateConnection(struniqueid, strconn)
            RetArr = ObjDalQry.Fn_SAM_sFetchAcronym(struniqueid, MnuId)
            ' The string status is compared with the number -1 by VB conversion. Any other status
            ' reaches Exit Function, which returns Nothing.
            If RetArr(0) = -1 Then
                Return RetArr(1)
            Else
                Exit Function
            End If
        Catch ex As Exception
            Throw
        Finally
            objtxn.FuncCloseConnection(struniqueid)
        End Try
    End Function
#End Region 'utilities

End Class
End Namespace
