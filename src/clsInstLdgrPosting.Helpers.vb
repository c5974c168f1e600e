' Builds and unpacks the XML messages used when ledger postings are approved, and defines the
' empty DataSet layouts that other parts of the class fill. FnAsgnXMLToStrVar parses an incoming
' message into class-level fields: the operation, user, branch, dates, instrument group, the BO
' grid XML and the deleted-record XML. FnRtnXMLForApprvl later turns most of those same fields
' into a one-row header XML. FnGetTblName decides which ledger header table is read from the
' parsed message. The FnInit functions return new, empty DataSets by reference, and FnAssignToDS
' and FnAssignToDStypInt then add columns to those sets and fill them in. FnSetAutoNum gets the
' next sequence number and reserves it.
#Region "NameSpace"
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Math
Imports System
Imports Microsoft.VisualBasic.DateAndTime

#End Region

Imports WELNONOFRW.FRW

Partial Public Class clsInstLdgrPosting
#Region "Variable Declaration"

#End Region

#Region "Function To Generate OutMessage for Approval Transaction"
    ''' <summary>
    ''' Returns the XML of a one-row "HeaderDetail" table holding the fields that FnAsgnXMLToStrVar
    ''' fills (menu, operation, branch, group, dates, source and user), so those fields are only set
    ''' here if that method ran earlier on the same object.
    ''' </summary>
    Private Function FnRtnXMLForApprvl() As String
        Try
            Dim dsHdrDetl As New DataSet
            Dim clmnsHdrDetl As DataColumnCollection
            Dim drHDRDtl As DataRow
            Dim strHdrDetl As String

            With dsHdrDetl
                ' The name "DETAIL" does not last, because it is replaced by "NewDataSet" further
                ' down, before the set is serialized.
                .DataSetName = "DETAIL"
                .Tables.Add("Table")
                clmnsHdrDetl = .Tables(0).Columns
                .Tables(0).TableName = "HeaderDetail"
            End With

            With clmnsHdrDetl
                .Add("ScrID", Type.GetType("System.String"))
                .Add("OprtnID", Type.GetType("System.String"))
                .Add("SetlmntID", Type.GetType("System.String"))
                .Add("BrID", Type.GetType("System.String"))
                .Add("UIMapID", Type.GetType("System.String"))
                .Add("InsGrpID", Type.GetType("System.String"))
                .Add("BusnDt", Type.GetType("System.String"))
                .Add("TxnSrc", Type.GetType("System.String"))
                .Add("CrtdDt", Type.GetType("System.String"))
                .Add("CrtdBy", Type.GetType("System.String"))
            End With

            ' A row must be added before any value is written to it; the With block below then
            ' reaches this one row as Rows.Item(0).
            drHDRDtl = dsHdrDetl.Tables(0).NewRow
            dsHdrDetl.Tables(0).Rows.Add(drHDRDtl)

            dsHdrDetl.DataSetName = "NewDataSet"

            With dsHdrDetl.Tables(0).Rows.Item(0)
                .Item("ScrID") = strMnuId
                .Item("OprtnID") = strOprID
                ' SetlmntID and UIMapID are sent as empty strings, so the header never carries a
                ' settlement or UI map at this stage.
                .Item("SetlmntID") = ""
                .Item("BrID") = strOprBrID
                .Item("UIMapID") = ""
                ' intInsGrpID is an integer written into a String column, so ADO.NET stores its
                ' text form, for example 12 becomes "12".
                .Item("InsGrpID") = intInsGrpID
                .Item("BusnDt") = strBusnDt
                .Item("TxnSrc") = strTxnSrc
                .Item("CrtdDt") = strLogDt
                .Item("CrtdBy") = strUserID
            End With

            strHdrDetl = objTdll.FnDSToXML(dsHdrDetl)

            Return strHdrDetl

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to assign XML Data and retrieve table name and Book code"
    ''' <summary>
    ''' Fills the class fields from an incoming message. The fields come from the entity collection,
    ''' the old operation ID and group ID come from the ledger header table that LdgrType selects,
    ''' and the BO, approval, deleted-record, IDH-check, source and header-column values come from
    ''' the first row of TBLCONTROL. Each of these tables must have a row 0, or the indexing throws.
    ''' strUnqID is not read here.
    ''' </summary>
    Private Function FnAsgnXMLToStrVar(ByVal strUnqID As String, ByVal strXML As String, ByVal LdgrType As String, Optional ByVal strPurp As String = "")
        Dim vColl() As Collection
        Try
            Dim obj As New WELNONOGEN.clsWELNONOGEN
            Dim ds As New DataSet
            Dim i As Integer
            Dim strControl(2) As String

            ' The table name must be resolved first, because it selects the header table read
            ' below. If LdgrType has no mapping, strTName is Nothing and the lookup at
            ' ds.Tables(strTName) cannot succeed.
            strTName = FnGetTblName(LdgrType, "L")
            ' vColl and ds are passed uninitialised and are then read, so this call is relied on
            ' to fill both of them from strXML.
            objXMLMsg.FuncGetXMLString(strXML, vColl, ds, StrErrMsg, "")
            With obj
                strOprBrID = .FnRtnEntColValue(vColl, "EVBRID")
                strUserID = .FnRtnEntColValue(vColl, "evUsrId")
                strMnuId = .FnRtnEntColValue(vColl, "evMnuId")
                strLogDt = .FnRtnEntColValue(vColl, "evLogDt")
                strLang = .FnRtnEntColValue(vColl, "evUsrBrwLang")
                strBusnDt = .FnRtnEntColValue(vColl, "EVBUSNSDT")
                StrOprTag = .FnRtnEntColValue(vColl, "evOprtnTag")
            End With

            ' Only the "RSAPP" purpose reads an IBT number, and for it the message must carry an
            ' IBT_tRegister table with at least one row.
            If strPurp = "RSAPP" Then
                strIBTNo = CStr(ds.Tables("IBT_tRegister").Rows(0)("IBTNo"))
            End If

            ' strOprID starts as the stored operation ID, and strOldOprID keeps that original
            ' value. strJVNo is cleared so that no journal number from an earlier call carries
            ' over.
            strOldOprID = CStr(ds.Tables(strTName).Rows(0)("OprID")) 'Getting Old OprID from DS Received from the DB
            strOprID = strOldOprID
            strJVNo = ""
            intInsGrpID = ds.Tables(strTName).Rows(0)("InsGrpID")

            ' The BO grid XML is parsed, changed and serialized again, so strBOXml ends up in
            ' attribute format whatever its incoming layout was.
            strBOXml = CStr(ds.Tables("TBLCONTROL").Rows(0)("BOXML"))
            DsBO = objTdll.FnXMLToDS(strBOXml, "")
            For i = 0 To DsBO.Tables(0).Rows.Count - 1
                ' A TokenNo that is empty or a single space becomes "0", so later code always
                ' receives a value it can treat as a number. Longer runs of blanks are left
                ' unchanged.
                If DsBO.Tables(0).Rows(i)("TokenNo") = "" Or DsBO.Tables(0).Rows(i)("TokenNo") = " " Then
                    DsBO.Tables(0).Rows(i)("TokenNo") = "0"
                End If
            Next
            strBOXml = objTdll.FnXMLInAttrFrmt(DsBO)
            strAppXml = CStr(ds.Tables("TBLCONTROL").Rows(0)("ActualApp"))
            strDelXML = CStr(ds.Tables("TBLCONTROL").Rows(0)("DeletedRec"))
            strIDHFetch = CStr(ds.Tables("TBLCONTROL").Rows(0)("CHKForIDH"))
            strTxnSrc = CStr(ds.Tables("TBLCONTROL").Rows(0)("TxnSrc"))

            ' The deleted records arrive without a root element, so they are wrapped in a
            ' NewDataSet element to make one well-formed XML document.
            strDelXML = "<NewDataSet>" + strDelXML + "</NewDataSet>"

            'Following condition is added to avoid Null value in Issue treatment.
            If ds.Tables("TBLCONTROL").Rows(0)("BusnHdnColumns") = "" Then
                ' With no hidden columns, the header field list is just BusnColumns.
                strHdrFlds = CStr(ds.Tables("TBLCONTROL").Rows(0)("BusnColumns"))
            Else
                ' The hidden columns are appended after a comma. For example, BusnColumns
                ' "BrID,PrdID" and BusnHdnColumns "AcctID" give "BrID,PrdID,AcctID".
                strHdrFlds = CStr(ds.Tables("TBLCONTROL").Rows(0)("BusnColumns") + "," + ds.Tables("TBLCONTROL").Rows(0)("BusnHdnColumns"))
            End If

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to Assign Data to DS"
    ''' <summary>
    ''' Writes one string value into column ItmName of the first table in DSet. With IsThisRw "Y"
    ''' only row RowID is set; otherwise every row is set and RowID is ignored. On an empty table
    ''' the loop writes nothing.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String, Optional ByVal RowID As Integer = 0, Optional ByVal IsThisRw As String = "N")
        Try
            ' The column is created only when RowID is 0, so a call with a non-zero RowID needs
            ' the column to exist already, or the assignment throws.
            If RowID = 0 Then
                If Not DSet.Tables(0).Columns.Contains(ItmName) Then
                    DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
                End If
            End If

            If IsDBNull(ItmVal) Then
                ItmVal = ""
            End If

            ' Only "Y" selects the single row. Any other value, including the default "N",
            ' overwrites the column in every row.
            If IsThisRw = "Y" Then
                DSet.Tables(0).Rows(RowID).Item(ItmName) = ItmVal.ToString
            Else
                For i As Integer = 0 To DSet.Tables(0).Rows.Count - 1
                    DSet.Tables(0).Rows(i).Item(ItmName) = ItmVal.ToString
                Next
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Works like FnAssignToDS in all-rows mode, but creates the column as Int32, so each string is
    ''' converted when it is assigned to a row. Text that cannot convert to an integer raises an
    ''' exception from that assignment. A column that already exists keeps its own type.
    ''' </summary>
    Private Function FnAssignToDStypInt(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            If Not DSet.Tables(0).Columns.Contains(ItmName) Then
                DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.Int32"))
            End If

            If IsDBNull(ItmVal) Then
                ItmVal = ""
            End If

            For i As Integer = 0 To DSet.Tables(0).Rows.Count - 1
                DSet.Tables(0).Rows(i).Item(ItmName) = ItmVal
            Next

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to Convert DataSet to XML with Attribute Format"
    ''' <summary>
    ''' Marks every column of every table as an XML attribute, so GetXml writes each row as one
    ''' element and its values as attributes. The column mappings stay changed on the DataSet passed
    ''' in, and the set needs at least one table because Tables(0) is used to reach it.
    ''' </summary>
    Private Function FnXMLInAttrFrmt(ByVal Dset As DataSet) As String
        Try
            Dim clmn As New DataColumn
            For i As Integer = 0 To Dset.Tables.Count - 1
                For Each clmn In Dset.Tables(i).Columns
                    clmn.ColumnMapping = System.Data.MappingType.Attribute
                Next
            Next
            Return Dset.Tables(0).DataSet.GetXml()
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Set automatic Code Generation "
    ''' <summary>
    ''' Reads the next sequence value for the given unique ID, purpose and branch, and then reserves
    ''' it through SetNextValue. If no table or no row comes back, the function reaches its end
    ''' without a Return and yields Nothing.
    ''' </summary>
    Private Function FnSetAutoNum(ByVal strUnqID As String, ByVal strPurpose As String, ByVal strBrID As String)
        Try
            Dim dsXML As New DataSet
            Dim dsCodes As New DataSet
            Dim ID As String
            With objseq
                dsXML = objTdll.FnXMLToDS(.GetNextValue(strUnqID, strPurpose, strBrID), "")
                If dsXML.Tables.Count > 0 Then
                    If dsXML.Tables(0).Rows.Count > 0 Then
                        ID = CStr(dsXML.Tables(0).Rows(0).Item("Value"))
                        ' SetNextValue may report that the number was changed. When "Changed" is
                        ' not "0", its own Value replaces the one first read. For example,
                        ' GetNextValue gives "105", SetNextValue answers Changed "1" with Value
                        ' "106", and "106" is returned.
                        dsCodes = objTdll.FnXMLToDS(.SetNextValue(strUnqID, ID, strPurpose, "", strBrID), "")
                        If dsCodes.Tables(0).Rows(0).Item("Changed") <> "0" Then ID = CStr(dsCodes.Tables(0).Rows(0).Item("Value"))
                        Return ID
                    End If
                End If
            End With
        Catch
            ' Each Catch in this class rethrows the same exception, so callers see the original
            ' error and its stack trace.
            Throw
        Finally
        End Try
    End Function
#End Region

#Region "Function to retrieve Table name"
    ''' <summary>
    ''' Maps a product type to its ledger header table. Only Purpose "L" sets a name, and the "B"
    ''' branches are empty. For example, "VAULT" with "L" gives "CSH_tInstLdgrHdr", and "SUN" or
    ''' "BRS" gives "INT_tInstLdgrHdr". Any other type or purpose returns Nothing.
    ''' </summary>
    Private Function FnGetTblName(ByVal PrdType As String, ByVal Purpose As String) As String
        Try
            Dim Tname As String
            Select Case PrdType
                Case "CSH", "VAULT"
                    If Purpose = "L" Then
                        Tname = "CSH_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then
                    End If
                Case "DEP"
                    If Purpose = "L" Then
                        Tname = "DEP_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then
                    End If
                Case "LON"
                    If Purpose = "L" Then
                        Tname = "LON_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then
                    End If
                Case "IDH"
                    If Purpose = "L" Then
                        Tname = "IDH_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then
                    End If
                Case "FAM"
                    If Purpose = "L" Then
                        Tname = "FAM_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then
                    End If
                Case "INS"
                    If Purpose = "L" Then
                        Tname = "INS_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then
                    End If
                Case "CUS"
                    If Purpose = "L" Then
                        ' CUS is the only type mapped to a share ledger table name rather than an
                        ' InstLdgrHdr name.
                        Tname = "CUS_tShrInstLdgrHdr"
                    ElseIf Purpose = "B" Then
                    End If
                Case "INT", "SUN", "BRS"
                    If Purpose = "L" Then
                        Tname = "INT_tInstLdgrHdr"
                    ElseIf Purpose = "B" Then
                    End If
            End Select
            Return Tname

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to initialize Detail DS as DataSet format"
    ''' <summary>
    ''' Replaces the caller's DataSet with a new one whose single "DetailLdgr" table has the detail
    ''' ledger layout and no rows. Every column is a string except InsGrpSlNo, MnLdgrInsGrpID and
    ''' MnLdgrInsGrpSlNo, which are Int32.
    ''' </summary>
    Private Function FnInitDetlDS(ByRef dsResult As DataSet)
        Try
            Dim dcClmnDtl As DataColumnCollection
            dsResult = New DataSet
            dsResult.Tables.Add("DetailLdgr")
            dcClmnDtl = dsResult.Tables(0).Columns
            With dcClmnDtl
                .Add("OptnType", Type.GetType("System.String"))
                .Add("OptnTypeID", Type.GetType("System.String")) 'Maybe to be joined or differentiated in future based on the combination of OptnTypeID and OptnName
                .Add("OptnName", Type.GetType("System.String"))
                .Add("OptnID", Type.GetType("System.String"))
                .Add("TxnType", Type.GetType("System.String"))
                .Add("TxnIDSubSlNo", Type.GetType("System.String"))
                .Add("SetlmntID", Type.GetType("System.String"))
                .Add("SetlmntOptnName", Type.GetType("System.String"))
                .Add("Amount", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("ContraOprtnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
                .Add("TxnBrID", Type.GetType("System.String"))
                .Add("TxnPrdID", Type.GetType("System.String"))
                .Add("TxnACNo", Type.GetType("System.String"))
                .Add("TxnJVNo", Type.GetType("System.String"))
                .Add("TxnChqNo", Type.GetType("System.String"))
                .Add("TxnChqDt", Type.GetType("System.String"))
                .Add("TXTMICRNO", Type.GetType("System.String"))
                .Add("CBOChequeType", Type.GetType("System.String"))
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
                .Add("Ldgr", Type.GetType("System.String"))
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region

#Region "Function to Initialize  DS(HdrReg) for IBT Register"
    ''' <summary>
    ''' Replaces the caller's DataSet with an empty "IBTRegister" table. The first block of columns
    ''' describes the originating and opposite sides of the transfer, and the second block holds the
    ''' audit and approval columns. All columns are strings, and no row is added.
    ''' </summary>
    Private Function FnInitIBTReg(ByRef DsReg As DataSet)
        Try
            Dim dcClmnsHdr As DataColumnCollection
            DsReg = New DataSet
            DsReg.Tables.Add("Table")
            DsReg.Tables(0).TableName = "IBTRegister"
            dcClmnsHdr = DsReg.Tables(0).Columns

            With dcClmnsHdr
                .Add("IBTNo", Type.GetType("System.String"))
                .Add("OprBrId", Type.GetType("System.String"))
                .Add("OrgBrId", Type.GetType("System.String"))
                .Add("OrgTxnId", Type.GetType("System.String"))
                .Add("MainLdgr", Type.GetType("System.String"))
                .Add("MainBrId", Type.GetType("System.String"))
                .Add("MainPrdId", Type.GetType("System.String"))
                .Add("MainAcctId", Type.GetType("System.String"))
                .Add("TxnAmt", Type.GetType("System.String"))
                .Add("OrgOprId", Type.GetType("System.String"))
                .Add("OppBrId", Type.GetType("System.String"))
                .Add("OppPrdId", Type.GetType("System.String"))
                .Add("OppAcctId", Type.GetType("System.String"))
                .Add("RestTxnId", Type.GetType("System.String"))
                .Add("OrgAppr", Type.GetType("System.String"))
                .Add("ResAppr", Type.GetType("System.String"))
                .Add("BusnsDt", Type.GetType("System.String"))
                .Add("ResDt", Type.GetType("System.String"))
                .Add("OrgMnuID", Type.GetType("System.String"))

                .Add("CrtdDt", Type.GetType("System.String"))
                .Add("CrtdBy", Type.GetType("System.String"))
                .Add("LstModDt", Type.GetType("System.String"))
                .Add("LstModBy", Type.GetType("System.String"))
                .Add("ApprvdDt", Type.GetType("System.String"))
                .Add("ApprvdBy", Type.GetType("System.String"))
                .Add("Approve", Type.GetType("System.String"))
                .Add("SendToEdit", Type.GetType("System.String"))
                .Add("Reject", Type.GetType("System.String"))
                .Add("LstApprvdDt", Type.GetType("System.String"))
                .Add("LstApprvdBy", Type.GetType("System.String"))
                .Add("OrgOptnType", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to Initialize Hdr DS  "
    ''' <summary>
    ''' Replaces the caller's DataSet with an empty "HeaderLdgr" table that has no rows. Its Int32
    ''' columns are InsGrpID, MnLdgrInsGrpID, MnLdgrInsGrpSlNo and SunRevTxnId, so values written to
    ''' them must convert to integers.
    ''' </summary>
    Private Function FnInitIBTHdrDS(ByRef DsHdr As DataSet)
        Try
            Dim dcClmnsHdr As DataColumnCollection
            DsHdr = New DataSet
            DsHdr.Tables.Add("Table")
            DsHdr.Tables(0).TableName = "HeaderLdgr"
            dcClmnsHdr = DsHdr.Tables(0).Columns

            With dcClmnsHdr
                .Add("BrID", Type.GetType("System.String"))
                .Add("PrdID", Type.GetType("System.String"))
                .Add("AcctID", Type.GetType("System.String"))
                .Add("OprBrID", Type.GetType("System.String"))
                .Add("TxnID", Type.GetType("System.String"))
                .Add("FASTxnID", Type.GetType("System.String"))
                .Add("GrdRecStatus", Type.GetType("System.String"))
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
                .Add("Ldgr", Type.GetType("System.String"))
                .Add("RVersion", Type.GetType("System.String"))
                .Add("SunRevBrId", Type.GetType("System.String"))
                .Add("SunRevBusnsDt", Type.GetType("System.String"))
                .Add("SunRevTxnId", Type.GetType("System.Int32"))
                .Add("SunReversed", Type.GetType("System.String"))
                .Add("IsIBT", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Function to initialize Detail DS as DataSet format"
    ''' <summary>
    ''' Has the same columns and types as FnInitDetlDS, but ContraOprtnID comes after GrdRecStatus
    ''' and CBOChequeType comes before TXTMICRNO. Code or XML that depends on column position
    ''' therefore sees a different order in the two layouts.
    ''' </summary>
    Private Function FnInitIBTDetlDS(ByRef dsResult As DataSet)
        Try
            Dim dcClmnDtl As DataColumnCollection
            dsResult = New DataSet
            dsResult.Tables.Add("DetailLdgr")
            dcClmnDtl = dsResult.Tables(0).Columns
            With dcClmnDtl
                .Add("OptnType", Type.GetType("System.String"))
                .Add("OptnTypeID", Type.GetType("System.String")) 'Maybe to be joined or differentiated in future based on the combination of OptnTypeID and OptnName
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
                .Add("ContraOprtnID", Type.GetType("System.String"))
                .Add("TxnBrID", Type.GetType("System.String"))
                .Add("TxnPrdID", Type.GetType("System.String"))
                .Add("TxnACNo", Type.GetType("System.String"))
                .Add("TxnJVNo", Type.GetType("System.String"))
                .Add("TxnChqNo", Type.GetType("System.String"))
                .Add("TxnChqDt", Type.GetType("System.String"))
                .Add("CBOChequeType", Type.GetType("System.String"))
                .Add("TXTMICRNO", Type.GetType("System.String"))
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
                .Add("Ldgr", Type.GetType("System.String"))
            End With
        Catch
            Throw
        End Try
    End Function
#End Region

End Class
