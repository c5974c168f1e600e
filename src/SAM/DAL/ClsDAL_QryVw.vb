Imports System.Web.HttpContext
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Xml
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTXMLMessage
Imports WELNONOFRW.FRW.TTReportFunctions
Imports WELNONO.WELNONOGEN
Namespace SAM.DAL
''' <summary>
''' Serves screen requests that run a configured query, view or stored procedure and return the rows
''' as XML. It also has helpers that build and reshape one-row flag datasets. The handlers that take
''' a message array share one path. The screen XML in element 1 is parsed into the shared ds and
''' colnEntVar fields. A row of the TBLCONTROLDEF table supplies the inputs, a data call fills DSObj
''' or a local dataset, and the outcome is written back into that same row before the XML is
''' rebuilt. Each handler returns "-1" in element 0 when rows came back, or "0" with a V017
''' validation message in the user's browser language, and the rebuilt XML in element 1. Because ds,
''' colnEntVar, strerrmsg, strlang and DSObj are instance fields, one instance should serve one
''' request at a time.
''' </summary>
Public Class ClsDAL_QryVw
#Region " Data member "

    ''' <summary>
    ''' Data access object for the stored-procedure calls; FnSAM_ExecQryVw uses its own local
    ''' instance instead.
    ''' </summary>
    Dim objDB As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objErr As New ErrorHandler()
    Dim ObjTHEMEPROCBS As New clsWELNONO()
    ''' <summary>
    ''' Resource reader that supplies the localized text of the V017 message.
    ''' </summary>
    Dim objtdll As New StrManip
    Dim objseq As New WELNONOFRW.FRW.TTSeqCreator.clsDAL_SeqCreator()
    Dim objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objxml As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Parses the incoming screen XML into ds and colnEntVar, appends messages to strerrmsg, and
    ''' rebuilds the XML at the end of each handler.
    ''' </summary>
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Reads entity variables such as evUsrBrwLang out of colnEntVar.
    ''' </summary>
    Dim objTHEMEPROCBSGEN As New clsWELNONOGEN
    Dim CnobjSQL As New SqlClient.SqlConnection
    Dim CnobjOLE As OleDb.OleDbConnection
    Dim StrRet(2) As String
    ''' <summary>
    ''' Result of the latest stored-procedure call; each handler overwrites it.
    ''' </summary>
    Dim DSObj As DataSet
    Dim objds As DataSet
    ''' <summary>
    ''' Screen dataset filled by each parse; its TBLCONTROLDEF row carries the inputs in and the
    ''' results out.
    ''' </summary>
    Dim ds As New DataSet
    Dim DRSQL As SqlClient.SqlDataReader
    Dim DROLE As OleDb.OleDbDataReader
  
    Dim colResult() As Collection
    ''' <summary>
    ''' Positional parameter list for a stored procedure, created anew before each call.
    ''' </summary>
    Dim colParam As Collection
    Dim lngRows, lngCols, lngloop As Long

    ''' <summary>
    ''' Schema text handed to every parse of the screen XML.
    ''' </summary>
    Private _ScrXmlSchema As String
    Private _ScrXmlCaption As String
    Dim intResult As Integer
    ''' <summary>
    ''' Entity variables from the screen XML, filled by the parse and passed back when the XML is
    ''' rebuilt.
    ''' </summary>
    Dim colnEntVar() As Collection
    Dim colparamname As Collection
    Dim StrLclRet(2) As String

    Dim strerrmsg As String ' Error message
    Dim strscreen As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim strTblName As String
    Dim strchanges As String
    Dim uniqueid As String
    Dim strxmlstring As String
    Dim dsby As DataSet
    ''' <summary>
    ''' Browser language read from evUsrBrwLang, used to pick the V017 text.
    ''' </summary>
    Dim strlang As String
#End Region

#Region " Properties "
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal value As String)
            _ScrXmlSchema = value
        End Set
    End Property

    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal value As String)
            _ScrXmlCaption = value
        End Set
    End Property
#End Region

#Region "Function - FnSAM_ExecQryVw"
    ''' <summary>
    ''' Runs the screen's Query as SQL text and stores the rows as XML in Result. Element 0 is "-1"
    ''' when the first table has rows, else "0", and then the schema also goes into RsltSchma and a
    ''' V017 message is added.
    ''' </summary>
    Public Function FnSAM_ExecQryVw(ByVal UniqueId As String, ByVal strXmlmsg() As String) As String()
        Dim objdal As New TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim dsqry As DataSet
        Dim struiname As String
        Dim strqry As String
        Dim strarr(2) As String
        Dim strres As String
        Try
            ' Fills ds and colnEntVar from the screen XML in element 1; element 0 of the array is
            ' not read.
            objXMLMsg.FuncGetXMLString(strXmlmsg(1), colnEntVar, ds, strerrmsg, _ScrXmlSchema)
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strqry = ds.Tables("TBLCONTROLDEF").Rows(0).Item("Query")
            ' InputType is read from whichever table comes first in ds, while Query is read by
            ' table name; the two match only when TBLCONTROLDEF is table 0.
            struiname = ds.Tables(0).Rows(0).Item("InputType")

            ' For input type V the stored text is treated as a table or view name, so a Query of
            ' vwBranches becomes SELECT * FROM vwBranches; any other type runs the text as
            ' written.
            If struiname = "V" Then
                strqry = "SELECT * FROM " & strqry
            End If

            dsqry = objdal.FuncQryRtnDS(UniqueId, strqry)

            ' A result with no tables and one whose first table is empty both count as "0".
            If dsqry.Tables.Count <> 0 Then
                If dsqry.Tables(0).Rows.Count <> 0 Then
                    strarr(0) = "-1"
                Else
                    strarr(0) = "0"
                End If
            Else
                strarr(0) = "0"
            End If

            If strarr(0) = "-1" Then
                ds.Tables("TBLCONTROLDEF").Rows(0).Item("Result") = dsqry.GetXml
            End If
            ' On no rows the schema is stored as well, so the caller still gets the column layout
            ' of the empty result.
            If strarr(0) = "0" Then
                strres = dsqry.GetXmlSchema
                ds.Tables("TBLCONTROLDEF").Rows(0).Item("RsltSchma") = dsqry.GetXmlSchema
                ds.Tables("TBLCONTROLDEF").Rows(0).Item("Result") = dsqry.GetXml
                strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "Validation", objtdll.FNReadResource("V017", strlang, "MSG"), "")
            End If
            ' Rebuilds the screen XML with the updated TBLCONTROLDEF row and any messages; it is
            ' returned in element 1.
            strarr(1) = objXMLMsg.FuncSetXMLString(colnEntVar, ds, strerrmsg)
            Return strarr
        Catch ex As Exception
            Throw
        End Try
    End Function
#End Region ' FnSAM_ExecQryVw

    Public Function FuncSelectMenuOperations(ByVal XMLString As String) As String
        Try

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds a MenuOperations dataset whose Privilages table holds a single row with every
    ''' operation flag set to "0"; UpdateOperation then turns the granted flags to "1".
    ''' </summary>
    Public Function BuildOperationDataset()
        Try
            Dim ds As New DataSet
            ds.DataSetName = "MenuOperations"
            ds.Tables.Add("Privilages")

            With ds.Tables(0).Columns
                .Add("New", Type.GetType("System.String"))
                .Add("Modify", Type.GetType("System.String"))
                .Add("Confirm", Type.GetType("System.String"))
                .Add("Clear", Type.GetType("System.String"))
                .Add("Cancel", Type.GetType("System.String"))
                .Add("View", Type.GetType("System.String"))
                .Add("Print", Type.GetType("System.String"))
                .Add("Delete", Type.GetType("System.String"))
                .Add("Approve", Type.GetType("System.String"))
                .Add("Reject", Type.GetType("System.String"))
                .Add("Draft", Type.GetType("System.String"))
                .Add("GetDrafts", Type.GetType("System.String"))
                .Add("GetUnAuthorized", Type.GetType("System.String"))
                .Add("GetHistory", Type.GetType("System.String"))
                .Add("Execute", Type.GetType("System.String"))
                .Add("IsAuditReqd", Type.GetType("System.String"))
                .Add("IsHistReqd", Type.GetType("System.String"))
                .Add("IsChild", Type.GetType("System.String"))

            End With
            ' The row is added before it is filled, so Rows(0) addresses it, and UpdateOperation
            ' relies on this one row existing.
            Dim dr As DataRow
            dr = ds.Tables(0).NewRow
            ds.Tables(0).Rows.Add(dr)
            With ds.Tables(0).Rows(0)
                .Item("New") = "0"
                .Item("Modify") = "0"
                .Item("Confirm") = "0"
                .Item("Clear") = "0"
                .Item("Cancel") = "0"
                .Item("View") = "0"
                .Item("Print") = "0"
                .Item("Delete") = "0"
                .Item("Approve") = "0"
                .Item("Reject") = "0"
                .Item("Draft") = "0"
                .Item("GetDrafts") = "0"
                .Item("GetUnAuthorized") = "0"
                .Item("GetHistory") = "0"
                .Item("Execute") = "0"
                .Item("IsAuditReqd") = "0"
                .Item("IsHistReqd") = "0"
                .Item("IsChild") = "0"
            End With
            Return ds

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' For each row of the first table of ObjDataDS, the value in its second column names a flag
    ''' column in row 0 of ObjEmptyDs, which is set to "1". The result is returned as XML; for
    ''' example, rows naming "New" and "View" give New="1", View="1" and the rest "0".
    ''' </summary>
    Public Function UpdateOperation(ByVal ObjEmptyDs As DataSet, ByVal ObjDataDS As DataSet)

        If ObjDataDS.Tables.Count > 0 Then
            For i As Integer = 0 To ObjDataDS.Tables(0).Rows.Count - 1
                ' A name that is not a column of the flag row raises an error; a repeated name
                ' just sets the same flag again.
                ObjEmptyDs.Tables(0).Rows(0).Item(ObjDataDS.Tables(0).Rows(i).Item(1)) = "1"
            Next
        End If

        Return ObjEmptyDs.GetXml
    End Function
    ''' <summary>
    ''' Replaces the inner XML of the first element with that tag name and returns the whole
    ''' document as text; value is parsed as markup, so it must be well-formed.
    ''' </summary>
    Public Function SetTagValue(ByVal XMLStr As String, ByVal TagName As String, ByVal value As String) As String
        Dim xmldoc As New XmlDocument
        xmldoc.LoadXml(XMLStr)
        ' When no element has that name, the cast yields Nothing and the assignment below fails.
        Dim placeallocation As XmlElement = CType(xmldoc.GetElementsByTagName(TagName).Item(0), XmlElement)
        placeallocation.InnerXml = value
        Return xmldoc.InnerXml
    End Function
    ''' <summary>
    ''' Returns the inner XML of the first element with the tag name anywhere in the document, or an
    ''' empty string when there is none.
    ''' </summary>
    Public Shared Function GetTagValue(ByVal Str As String, _
                                            ByVal TagName As String) As String
        Dim xmldoc As New XmlDocument
        xmldoc.LoadXml(Str)

        Dim n As XmlNodeList
        n = xmldoc.GetElementsByTagName(TagName)

        If n.Count > 0 Then
            Return n(0).InnerXml
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Turns the first row of the first table into name/value rows, adding one for each column
    ''' whose value converts to True. For example, a row with New="1" and Modify="0" gives one row:
    ''' Value "1", Name "New".
    ''' </summary>
    Public Function DataSwapping(ByVal DS As DataSet) As DataSet

        Try

            Dim dsSwap As New DataSet
            dsSwap.DataSetName = "Dataset"
            dsSwap.Tables.Add("Table")
            With dsSwap.Tables(0).Columns
                .Add("Value", Type.GetType("System.String"))
                .Add("Name", Type.GetType("System.String"))
            End With

            ' Index of the next row to fill, equal to the number of matching columns so far.
            Dim new_row As Integer = 0
            If DS.Tables(0).Rows.Count > 0 Then
                For i As Integer = 0 To DS.Tables(0).Columns.Count - 1
                    ' The cell is converted to Boolean under late binding, so numeric text such as
                    ' "1" counts as true and "0" as false; text that is neither a number nor
                    ' True/False raises an error.
                    If DS.Tables(0).Rows(0).Item(i) Then
                        Dim dr As DataRow
                        dr = dsSwap.Tables(0).NewRow
                        dsSwap.Tables(0).Rows.Add(dr)

                        dsSwap.Tables(0).Rows(new_row).Item(0) = DS.Tables(0).Rows(0).Item(i)
                        ' Assigning the DataColumn stores its text form, which for a plain column
                        ' is its name.
                        dsSwap.Tables(0).Rows(new_row).Item(1) = DS.Tables(0).Columns(i)
                        new_row = new_row + 1
                    End If
                Next
            End If
            Return dsSwap
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Same layout as DataSwapping, but keeps the columns whose value converts to False; for
    ''' example, Modify="0" gives Value "0", Name "Modify".
    ''' </summary>
    Public Function DataOthersSwapping(ByVal DS As DataSet) As DataSet

        Try

            Dim dsSwap As New DataSet
            dsSwap.DataSetName = "Dataset"
            dsSwap.Tables.Add("Table")
            With dsSwap.Tables(0).Columns
                .Add("Value", Type.GetType("System.String"))
                .Add("Name", Type.GetType("System.String"))
            End With

            Dim new_row As Integer = 0
            If DS.Tables(0).Rows.Count > 0 Then
                For i As Integer = 0 To DS.Tables(0).Columns.Count - 1
                    If Not DS.Tables(0).Rows(0).Item(i) Then
                        Dim dr As DataRow
                        dr = dsSwap.Tables(0).NewRow
                        dsSwap.Tables(0).Rows.Add(dr)

                        dsSwap.Tables(0).Rows(new_row).Item(0) = DS.Tables(0).Rows(0).Item(i)
                        dsSwap.Tables(0).Rows(new_row).Item(1) = DS.Tables(0).Columns(i)
                        new_row = new_row + 1
                    End If
                Next
            End If
            Return dsSwap
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the same false-flag list as DataOthersSwapping, but reads row 0 of the first table
    ''' without first checking the row count.
    ''' </summary>
    Public Function DataMenuOthersSwapping(ByVal DS As DataSet) As DataSet

        Try

            Dim dsSwap As New DataSet
            dsSwap.DataSetName = "Dataset"
            dsSwap.Tables.Add("Table")
            With dsSwap.Tables(0).Columns
                .Add("Value", Type.GetType("System.String"))
                .Add("Name", Type.GetType("System.String"))
            End With

            Dim new_row As Integer = 0

            For i As Integer = 0 To DS.Tables(0).Columns.Count - 1
                If Not DS.Tables(0).Rows(0).Item(i) Then
                    Dim dr As DataRow
                    dr = dsSwap.Tables(0).NewRow
                    dsSwap.Tables(0).Rows.Add(dr)

                    dsSwap.Tables(0).Rows(new_row).Item(0) = DS.Tables(0).Rows(0).Item(i)
                    dsSwap.Tables(0).Rows(new_row).Item(1) = DS.Tables(0).Columns(i)
                    new_row = new_row + 1
                End If
            Next

            Return dsSwap
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Adds a string column named ItmName to the first table and puts ItmVal into it on row 0; a
    ''' name already present makes the add fail, and the table must already have a row 0.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet, ByVal ItmName As String, ByVal ItmVal As String)
        Try
            DSet.Tables(0).Columns.Add(ItmName, Type.GetType("System.String"))
            DSet.Tables(0).Rows(0).Item(ItmName) = ItmVal.ToString()
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' The name of the screen's branch BrId (SAM_sSelBrName), put as XML in the Result column:
    ''' "-1" and the screen XML, or "0" with V017 when there is no such branch.
    ''' </summary>
    Public Function Fn_SAM_sSelBrName(ByVal UniqueId As String, ByVal strXmlmsg() As String) As String()
        Dim strarr(2) As String
        ' Same parse as the other handlers: fills the shared ds and colnEntVar from element 1.
        objXMLMsg.FuncGetXMLString(strXmlmsg(1), colnEntVar, ds, strerrmsg, _ScrXmlSchema)
        colParam = New Collection
        ' BrId from the screen row is the procedure's only parameter.
        colParam.Add(ds.Tables("TBLCONTROLDEF").Rows(0).Item("BrId"))
        DSObj = objDB.FuncSPRtnDS(UniqueId, "SAM_sSelBrName", colParam)
        strarr(0) = If(DSObj.Tables(0).Rows.Count = 0, "0", "-1")
        ' Result is written on both paths, so when no branch matches it holds the XML of an empty
        ' result.
        ds.Tables("TBLCONTROLDEF").Rows(0).Item("Result") = DSObj.GetXml
        If strarr(0) = "0" Then
            ' The language is read only on the no-match path, since only the message needs it.
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            ds.Tables("TBLCONTROLDEF").Rows(0).Item("RsltSchma") = DSObj.GetXmlSchema
            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "Validation", objtdll.FNReadResource("V017", strlang, "MSG"), "")
        End If
        strarr(1) = objXMLMsg.FuncSetXMLString(colnEntVar, ds, strerrmsg)
        Return strarr
    End Function

    ''' <summary>
    ''' The GetIt acronym of the menu (SAM_sFetchAcronym): "-1" and the acronym, or "0".
    ''' </summary>
    Public Function Fn_SAM_sFetchAcronym(ByVal UniqueId As String, ByVal MnuId As String) As String()
        ' No parse here: the menu id is passed in directly and the screen XML is not touched.
        colParam = New Collection
        colParam.Add(MnuId)
        DSObj = objDB.FuncSPRtnDS(UniqueId, "SAM_sFetchAcronym", colParam)
        If DSObj.Tables(0).Rows.Count = 0 Then Return New String() {"0", ""}
        ' Only the first column of the first row is returned; any further rows are ignored.
        Return New String() {"-1", CStr(DSObj.Tables(0).Rows(0)(0))}
    End Function

    ''' <summary>
    ''' The input type and query configured for the screen's purpose Purp (SAM_SelPurp), put in
    ''' the InputType and Query columns: "-1" and the screen XML, or "0" with V017 when none is configured.
    ''' </summary>
    Public Function FnSAM_SelPurp(ByVal UniqueId As String, ByVal strXmlmsg() As String) As String()
        Dim strarr(2) As String
        objXMLMsg.FuncGetXMLString(strXmlmsg(1), colnEntVar, ds, strerrmsg, _ScrXmlSchema)
        colParam = New Collection
        colParam.Add(ds.Tables("TBLCONTROLDEF").Rows(0).Item("Purp"))
        DSObj = objDB.FuncSPRtnDS(UniqueId, "SAM_SelPurp", colParam)
        ' Starts at "0" and switches to "-1" only when a purpose row exists.
        strarr(0) = "0"
        If DSObj.Tables(0).Rows.Count <> 0 Then
            strarr(0) = "-1"
            ' FnSAM_ExecQryVw and FnSAM_ExecSP read these same columns, so the XML returned here
            ' can be passed on to them.
            ds.Tables("TBLCONTROLDEF").Rows(0).Item("InputType") = DSObj.Tables(0).Rows(0).Item("InputType")
            ds.Tables("TBLCONTROLDEF").Rows(0).Item("Query") = DSObj.Tables(0).Rows(0).Item("Query")
        Else
            strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "Validation", objtdll.FNReadResource("V017", strlang, "MSG"), "")
        End If
        strarr(1) = objXMLMsg.FuncSetXMLString(colnEntVar, ds, strerrmsg)
        Return strarr
    End Function

    ''' <summary>
    ''' Runs the configured procedure Query with the screen's branch (@p_BrId) and puts its rows as
    ''' XML in Result: "-1" and the screen XML, or "0" with V017 when it gives no rows.
    ''' </summary>
    Public Function FnSAM_ExecSP(ByVal UniqueId As String, ByVal strXmlmsg() As String) As String()
        Dim strarr(2) As String
        objXMLMsg.FuncGetXMLString(strXmlmsg(1), colnEntVar, ds, strerrmsg, _ScrXmlSchema)
        strlang = objTHEMEPROCBSGEN.FnRtnEntColValue(colnEntVar, "evUsrBrwLang")
        colParam = New Collection
        colParam.Add(ds.Tables("TBLCONTROLDEF").Rows(0).Item("BrId"))
        ' Here the Query column holds a procedure name, not SQL text.
        DSObj = objDB.FuncSPRtnDS(UniqueId, ds.Tables("TBLCONTROLDEF").Rows(0).Item("Query"), colParam)
        ds.Tables("TBLCONTROLDEF").Rows(0).Item("Result") = DSObj.GetXml
        ' AndAlso skips the row check when the procedure returned no tables.
        If DSObj.Tables.Count <> 0 AndAlso DSObj.Tables(0).Rows.Count <> 0 Then
            strarr(0) = "-1"
        Else
            strarr(0) = "0"
            ' As in FnSAM_ExecQryVw, the schema of the empty result goes into RsltSchma so the
            ' column layout still reaches the screen.
            ds.Tables("TBLCONTROLDEF").Rows(0).Item("RsltSchma") = DSObj.GetXmlSchema
            strerrmsg = objXMLMsg.FuncAppendMessage(strerrmsg, "V017", "Validation", objtdll.FNReadResource("V017", strlang, "MSG"), "")
        End If
        strarr(1) = objXMLMsg.FuncSetXMLString(colnEntVar, ds, strerrmsg)
        Return strarr
    End Function

End Class
End Namespace
