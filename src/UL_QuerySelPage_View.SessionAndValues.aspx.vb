' Code-behind members for a query selection page that move values between the query string, hidden
' fields, session, view state and a two-table DataSet (dsFlds) exchanged with a server object.
' FnInitScrSessions packs the MID, SCR, MPT and ACR query values into a pipe-delimited hidden
' field. FnGetItAction later uses the second piece of that field as a session key prefix.
' FnInitDataset must build dsFlds before FnAssignToDataset copies the page controls into its
' single rows. Each save, fetch and delete method then refreshes that dataset, serializes it,
' sends it, reloads dsFlds from the reply and runs FnExecuteTask, while FnOMTaskGroupsProp turns
' TBLOMTASK rows into client script calls that FnGetOMTaskGroup registers and keeps in ViewState.
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Xml
Imports WELNONOFRW

Partial Public Class UL_QuerySelPage_View
    Inherits System.Web.UI.Page


#Region " All Page Load Events"


    '----------------------------------------------------------
    'To Set Querystring Values To Hidden Fields
    '----------------------------------------------------------
    Private Function FnInitScrSessions()
        Try

            ' The previous hidden value is captured first because the next statements overwrite
            ' HdnPageQryStrVal.Value, and each fallback must read the old pieces, not the
            ' half-built new string.
            Dim StrVal As String = HdnPageQryStrVal.Value

            ' A missing key yields Nothing, which VB string comparison treats as equal to "", so
            ' absent and empty parameters both take the fallback. Example: MID=7, SCR=Q1, MPT=X,
            ' ACR=T builds "7|Q1|X|T".
            If Request.QueryString("MID") <> "" Then
                HdnPageQryStrVal.Value = Request.QueryString("MID") & "|"
            Else
                HdnPageQryStrVal.Value = FnRetPageHdnVal(StrVal, 1) & "|"
            End If

            If Request.QueryString("SCR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("SCR") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrVal, 2) & "|"
            End If

            If Request.QueryString("MPT") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("MPT") & "|"
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrVal, 3) & "|"
            End If

            ' The fourth piece gets no trailing separator, so the value holds three pipes as long
            ' as the pieces themselves contain none.
            If Request.QueryString("ACR") <> "" Then
                HdnPageQryStrVal.Value += Request.QueryString("ACR")
            Else
                HdnPageQryStrVal.Value += FnRetPageHdnVal(StrVal, 4)
            End If

            ' HdnStrTag is overwritten only when the fourth piece is non-empty; otherwise it keeps
            ' whatever it held before.
            If FnRetPageHdnVal(HdnPageQryStrVal.Value, 4) <> "" Then
                HdnStrTag.Value = FnRetPageHdnVal(HdnPageQryStrVal.Value, 4)
            End If

        Catch
            Throw
        End Try
    End Function
#End Region

#Region " to return YES/NO for a passed value and return the passed value "

    '----------------------------------------------
    'To get true or false for the Passed control
    '----------------------------------------------
    Private Function FnRtnBlnValue(ByVal Ctrl As Object) As String
        Try
            ' Ctrl is Object, so Checked is resolved late at run time; a control without that
            ' property raises an exception, which the Catch rethrows unchanged.
            If Ctrl.Checked = True Then
                Return "Y"
            Else
                Return "N"
            End If
        Catch
            Throw
        End Try
    End Function


    '------------------------------------------------
    'To set the passed value in the passed control
    '------------------------------------------------
    Private Function FnSetBlnValue(ByRef Ctrl As Object, ByVal CtrlValue As String)
        Try
            ' Only the exact string "Y" checks the control; "N", empty or any other value clears
            ' it, mirroring the "Y"/"N" output of FnRtnBlnValue.
            If CtrlValue = "Y" Then
                Ctrl.Checked = True
            Else
                Ctrl.Checked = False
            End If
        Catch
            Throw
        End Try
    End Function

#End Region

    ' Replace Something for DBNull and System.Null
    '----------------------------------------------
    Public Function FnChkDBNull(ByVal strValue, ByVal StrType)
        Dim StrCaseValue As String
        Try
            'To check if the column is in known format
            'If it is in known format convert it to UPPERCASE
            StrCaseValue = UCase(Trim(StrType))

            'Select the checks according to the given format
            Select Case StrCaseValue
                ' The type name is compared trimmed and upper-cased, so " int32 " matches. DBNull
                ' becomes "" for String and 0 for the integer and Double types, and any other type
                ' name leaves the value untouched.
                Case UCase("String")
                    If IsDBNull(strValue) Then
                        strValue = ""
                    End If

                Case UCase("Int16"), UCase("Int32"), UCase("Int64")
                    If IsDBNull(strValue) Then
                        strValue = 0
                    End If

                Case UCase("Double")
                    If IsDBNull(strValue) Then
                        strValue = 0
                    End If
            End Select

            'Replace <CR><LF> with no value
            strValue = Replace(strValue, Chr(13) & Chr(10), "")
            'Replace <CR> with no value
            strValue = Replace(strValue, Chr(13), "")
            'Replace <LF> with no value
            strValue = Replace(strValue, Chr(10), "")

            ' Line breaks are stripped before trimming, so the result is a single line; a 0
            ' substituted for DBNull comes back as the string "0" after Replace and Trim.
            Return Trim(strValue)

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Any CHILD value other than exactly "YES" or "NO" leaves IsChildPage as it already was, yet
    ''' that value is still written to ViewState, so the stored flag matches the field after this
    ''' runs.
    ''' </summary>
    Private Function FnVerifyChildPage()
        Try

            'Check whether this page being executed as CHILD page
            If Request.QueryString("CHILD") Is Nothing Then
                'If 'CHILD' querystring is not passed to this page then this page is executed as parent page
                IsChildPage = False
            ElseIf Request.QueryString("CHILD") = "YES" Then
                'If 'CHILD' querystring is passed to this page as 'YES' then this page is executed as child page
                IsChildPage = True
            ElseIf Request.QueryString("CHILD") = "NO" Then
                'If 'CHILD' querystring is passed to this page as 'NO' then this page is executed as parent page
                IsChildPage = False
            End If

            'Setting IsChildPage to the View State
            ViewState("IsChildPage") = IsChildPage

        Catch
            Throw
        End Try
    End Function

#Region "Get Toolbar Action,If action is modify then get previous values"


    '----------------------------------------------------------
    'To Retrieve Key field value based upon the passed Toolbar Action
    '----------------------------------------------------------
    Private Function FnGetItAction()
        Dim StrFnGetItAction As String
        Try
            ' The second pipe piece, the SCR value placed by FnInitScrSessions, is used as a
            ' session key prefix; for SCR "Q1" the code reads Session("Q1PrntTlBarAXN") and
            ' Session("Q1CALLED").
            StrFnGetItAction = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)

            ' Both keys must be present. The stored toolbar action is written to evOprtnTag before
            ' ProcRetKeyFldValFrmSes parses the CALLED string and sets ToolTxt, so the column
            ' already holds the parent action when the toolbar action runs.
            If Not Session(StrFnGetItAction & "PrntTlBarAXN") Is Nothing Then
                If Not Session(StrFnGetItAction & "CALLED") Is Nothing Then
                    FnChangeColValues("evOprtnTag", Session(StrFnGetItAction & "PrntTlBarAXN"), False)
                    ProcRetKeyFldValFrmSes(Session(StrFnGetItAction & "CALLED"))
                End If
            End If

        Catch
            Throw
        End Try
    End Function
#End Region

    'Format: 'FnTaskGroupsProp('SWITCH','ENABLE','VISIBLE','READONLY','ROWHIDE','CTLCLEAR','FOCUSTOCTRL')',... and so on
    Private Function FnOMTaskGroupsProp(ByVal dsFlds As DataSet) As String
        Try
            Dim IntCols As Integer
            Dim StrRtnOMTask As String
            Dim StrCtlId As String
            Dim StrFocusToCtrl As String
            Dim StrEnable As String
            Dim StrVisible As String
            Dim StrReadOnly As String
            Dim StrRowHide As String
            Dim StrClearCtrl As String
            ' Each TBLOMTASK row with a non-blank CTLID adds one line of client script; rows with
            ' a blank CTLID are skipped entirely, including their focus target.
            For IntCols = 0 To dsFlds.Tables("TBLOMTASK").Rows.Count - 1
                Dim dRow As DataRow = dsFlds.Tables("TBLOMTASK").Rows(IntCols)
                StrCtlId = ""

                StrCtlId = Trim(FnChkDBNull(dRow.Item("CTLID"), "String"))
                ' The flag values are lower-cased, while the control id and the focus target keep
                ' their case.
                StrEnable = LCase(Trim(FnChkDBNull(dRow.Item("ENABLE"), "String")))
                StrVisible = LCase(Trim(FnChkDBNull(dRow.Item("VISIBLE"), "String")))
                StrReadOnly = LCase(Trim(FnChkDBNull(dRow.Item("READONLY"), "String")))
                StrRowHide = LCase(Trim(FnChkDBNull(dRow.Item("ROWHIDE"), "String")))
                StrClearCtrl = LCase(Trim(FnChkDBNull(dRow.Item("CLEARCTL"), "String")))
                StrFocusToCtrl = Trim(FnChkDBNull(dRow.Item("FOCUSTOCTRL"), "String"))

                'Format: 'FnTaskGroupsProp('SWITCH','ENABLE','VISIBLE','READONLY','ROWHIDE','CTLCLEAR','FOCUSTOCTRL')',... and so on

                If StrCtlId <> "" Then
                    ' FOCUSTOCTRL is not part of the script call despite the format note; it is
                    ' handled on the server below. Example: CTLID "pnlA", ENABLE "Y", VISIBLE "N"
                    ' and the others empty give FnTaskGroupsProp('pnlA','y','n','','','') followed
                    ' by CRLF.
                    StrRtnOMTask += "FnTaskGroupsProp('" & StrCtlId & "','" & StrEnable & "','" & StrVisible & "','" & StrReadOnly & "','" & StrRowHide & "','" & StrClearCtrl & "')" & vbCrLf
                    If StrFocusToCtrl <> "" Then
                        ' When several rows name a focus target, SetFocus is called once for each
                        ' of them, and ViewState keeps the target from the last such row.
                        ViewState("FocusToCtrl") = StrFocusToCtrl
                        SetFocus(StrFocusToCtrl)
                    End If
                End If
            Next

            ' StrRtnOMTask starts as Nothing, so with no qualifying rows Nothing is returned,
            ' which the caller's comparison with "" treats as empty.
            Return StrRtnOMTask

        Catch
            Throw
        End Try
    End Function

    '----------------------------------------------------------
    'To Get Object Manager Task Group Properties
    '----------------------------------------------------------
    Private Function FnGetOMTaskGroup(ByVal dsFlds As DataSet)
        Try
            Dim StrTaskProperties As String

            StrTaskProperties = FnOMTaskGroupsProp(dsFlds)

            ' The script is stored in ViewState in both branches; the second argument tells
            ' ProcRegStartOMTask whether a startup script under the "OMTask" key is already
            ' registered on this page.
            If StrTaskProperties <> "" Then
                If IsStartupScriptRegistered("OMTask") = False Then
                    ViewState("OMTaskGroup") = StrTaskProperties
                    ProcRegStartOMTask(StrTaskProperties, False)
                Else
                    ViewState("OMTaskGroup") = StrTaskProperties
                    ProcRegStartOMTask(StrTaskProperties, True)
                End If
            End If

        Catch
            Throw
        End Try
    End Function

#Region "Assign Caption from Resource file"


    '--------------------------------------------------
    'To Assign Value to Caption from resource file
    '--------------------------------------------------
    Private Function FnAsgnCaptn(ByRef xmlDoc As XmlDocument, ByVal strCaptn As String, ByVal StrName As String, ByVal ResValue As String) As String
        Try
            Dim StrXPath As String
            Dim objXmlNode As XmlNode
            Dim objXmlNodeList As XmlNodeList
            Dim BlnSuccess As Boolean = False

            ' An empty ResValue compares equal to Nothing in VB, so a blank resource value leaves
            ' both the document and the caption unchanged.
            If ResValue <> Nothing Then
                ' The path starts from the document node, so it matches only when the root element
                ' is DETAIL and a Table child has a PageCtlName equal to StrName.
                StrXPath = "DETAIL/Table[PageCtlName='" + StrName + "']/PageCtlName"
                objXmlNode = xmlDoc.SelectSingleNode(StrXPath)

                If IsNothing(objXmlNode) = False Then
                    ' Only the first PageCtlCaption sibling of the matched PageCtlName is
                    ' rewritten, and the change is made in place inside xmlDoc.
                    objXmlNodeList = objXmlNode.ParentNode.SelectNodes("PageCtlCaption")
                    If objXmlNodeList.Count > 0 Then
                        objXmlNodeList.Item(0).InnerText = ResValue
                        BlnSuccess = True
                    End If
                End If
            End If

            ' The resource text is returned only when a caption node was actually updated; for
            ' example, a name not found in the XML returns strCaptn unchanged.
            If BlnSuccess Then
                Return ResValue
            Else
                Return strCaptn
            End If

        Catch
            Throw
        End Try
    End Function

#End Region

#Region " Assigning Session Variables from Other Bc "


    '--------------------------------------------------
    'To Set Session Values from Other BC Pages
    '--------------------------------------------------
    Private Function FnAssgnSessValFrmOM()
        Try
            'get Session variable value from otherbc
            Dim intCols As Integer
            Dim arrSplit As String()
            Dim SplitStr() As String
            ' evOMSessionValue holds comma-separated key|value pairs, so "BrCode|101,Mode|E" sets
            ' Session("BrCode") to "101" and Session("Mode") to "E". Empty entries, such as one
            ' after a trailing comma, are skipped.
            If FnRtnColValue("evOMSessionValue") <> "" Then
                arrSplit = FnSplit(FnRtnColValue("evOMSessionValue"), ",")
                For intCols = 0 To arrSplit.Length - 1
                    If arrSplit(intCols) <> "" Then
                        ReDim SplitStr(2)
                        ' Each non-empty entry needs a '|', because element 1 is read
                        ' unconditionally and an entry without one throws, which the Catch
                        ' rethrows. Pieces after the second are ignored, and an entry with an
                        ' empty key is skipped.
                        SplitStr = FnSplit(arrSplit(intCols), "|")
                        If SplitStr(0) <> "" Then
                            Session(SplitStr(0)) = SplitStr(1)
                        End If
                    End If
                Next

            End If

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Splitting function"


    '--------------------------------------------------
    'To split the passed value at passed condition
    '--------------------------------------------------
    Private Function FnSplit(ByVal Value As String, ByVal Splitter As String) As String()
        Try
            Dim Temp() As String
            ' This uses the Visual Basic Split function, so a separator that never appears returns
            ' a one-element array holding the whole value.
            Temp = Split(Value, Splitter)
            Return Temp
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Control Specific Tasks"

    '--------------------------------------------------
    'To Perform Control Level Preset And Validations
    '--------------------------------------------------
    Private Function FnCtlSpecTasks(ByVal CtlID As String)
        Try
            Select Case CtlID
            End Select
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Change Attribute Name in Xml of Hidden Control"

    '--------------------------------------------------------------------------------------------
    'To Change the Attribute name in the Hidden Control which holds the Xml to be deserialized
    '--------------------------------------------------------------------------------------------
    '^^^------------------------------------------------------------------------------^^^

    '<ICD KEY="Attribute value got in the below variable has to have the Column
    'names as elements so that it can be assigned" />

    '************************** Function to Change Attribute to element *******************************
    Private Function FnChangeAttribute(ByVal HdnCtlName As String) As String
        Try

            ' Despite its name, HdnCtlName carries XML text. A blank or whitespace-only value
            ' yields "" without any parsing.
            If Trim(HdnCtlName) <> "" Then
                'Variable Declaration

                Dim DstmpXML As New DataSet
                Dim DataCol As DataColumn

                'Assign HdnCtlName To Xml which is to be de-serialized
                DstmpXML = objTdll.FnXMLToDS(HdnCtlName, "")
                ' The first table's columns are switched to element mapping whatever their
                ' previous mapping was, so GetXml writes their values as child elements rather
                ' than attributes; a value held in attribute A="1" comes out as an <A>1</A> child.
                For Each DataCol In DstmpXML.Tables(0).Columns
                    DataCol.ColumnMapping = MappingType.Element
                Next
                ' GetXml serializes the whole dataset that owns the first table, so any other
                ' tables are included with their column mappings unchanged.
                HdnCtlName = DstmpXML.Tables(0).DataSet.GetXml
            Else
                HdnCtlName = ""
            End If
            Return HdnCtlName
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Get values in session to key field and call 'Fetch' "

    '----------------------------------------------------------
    'To set the Key field values (this is clled from EXECUEQRY )
    '----------------------------------------------------------
    'This will check the Keyword and assign the Key field
    'KeyWords = "<Key FldValue><Seperator><Key Fldname><Seperator><Toolbar Action>"
    '            1234/12345    ,              BRID            ,         Z
    '----------------------------------------------------------
    Public Function ProcRetKeyFldValFrmSes(ByVal KeyWords As String)
        Try
            Dim Index As Integer
            Dim arrKeyValues() As String
            ' KeyWords is split on StrSeperator, and the third piece (index 2) is taken as the
            ' toolbar action, as in the header example whose action is Z.
            arrKeyValues = Split(KeyWords, StrSeperator)
            For Index = 3 To arrKeyValues.Length - 1
                Select Case Index
                    Case 2
                        CType(TXTCboSel, TextBox).Text = arrKeyValues(2).ToString & StrSeperator
                    Case Else

                End Select
            Next
            ' "C" is kept in ToolTxt but runs FnToolbarActions with "M"; an empty action becomes
            ' "Z" in both places; any other value is passed through unchanged. With fewer than
            ' three pieces ToolTxt becomes "Z" and FnToolbarActions is not called.
            If arrKeyValues.Length > 2 Then
                Select Case arrKeyValues(2)
                    Case "C"
                        ToolTxt.Value = arrKeyValues(2)
                        FnToolbarActions("M", True)
                    Case ""
                        ToolTxt.Value = "Z"
                        FnToolbarActions("Z", True)

                    Case Else
                        ToolTxt.Value = arrKeyValues(2)
                        FnToolbarActions(ToolTxt.Value, True)

                End Select
            Else
                ToolTxt.Value = "Z"
            End If

        Catch
            Throw
        End Try
    End Function
#End Region

#Region "For Handling Document Specific Session Variables"
    '-----------------------------------------------------------------------
    'Function Name		:	FnAsgnSessionVar
    'Function Parameters:	None
    'Return Value		:	None
    'Calls				:	FnRtnColValue
    Public Function FnAsgnSessionVar()
        Try

            ' The tag held in ViewState("OprtnTagTemp") takes priority over the evOprtnTag column.
            ' In both cases only the first character is kept and "G" is stored as "N", so a tag
            ' "GX" yields "N" and "MX" yields "M".
            If ViewState("OprtnTagTemp") <> Nothing Then
                If Left(ViewState("OprtnTagTemp"), 1) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(ViewState("OprtnTagTemp"), 1)
                End If
            Else
                If Left(FnRtnColValue("evOprtnTag"), 1) = "G" Then
                    Session("ParentPgAction") = "N"
                Else
                    Session("ParentPgAction") = Left(FnRtnColValue("evOprtnTag"), 1)
                End If
            End If

        Catch
            Throw
        End Try
    End Function
    '-----------------------------------------------------------------------
    'End OF Function Name		:	FnAsgnSessionVar
    '-----------------------------------------------------------------------

    '-----------------------------------------------------------------------
    'Function Name		:	FnRetSessionVar
    'Function Parameters:	None
    'Return Value		:	None
    'Calls				:	FnChangeColValues,FnAssignToDataset
    Public Function FnRetSessionVar()
        Try

            ' This reverses FnAsgnSessionVar: the saved action goes into ToolTxt and evOprtnTag,
            ' and then FnAssignToDataset refreshes dsFlds from the controls. A missing session
            ' entry converts to Nothing.
            ToolTxt.Value = CType(Session("ParentPgAction"), String)
            FnChangeColValues("evOprtnTag", ToolTxt.Value, False)
            FnAssignToDataset()
        Catch
            Throw
        End Try
    End Function
    '-----------------------------------------------------------------------
    'End OF Function Name		:	FnRetSessionVar
    '-----------------------------------------------------------------------
#End Region

#Region "Procedure to save values to database"

    '--------------------------------------------------------------
    'Procedure	Name	:	FnSaveValues()
    'Procedure Parameters:	None
    'Calls 					:	componnet method 
    '___________________________________________________________

    Public Function FnSaveValues()
        Try
            ' The dataset is refreshed from the controls before serialization, so the server
            ' receives the current page values. The timestamp is the date in
            ' Global_asax.DateFormat, then two spaces, then the time of day.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            ' The server call returns at least two strings. Element 1 is XML parsed back into
            ' ColnEntVar and dsFlds, element 0 is this method's result, and FnExecuteTask runs
            ' only after dsFlds holds the reply.
            Dim StrRes() As String = objOMan.FnSetToDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRes(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnSaveValues = StrRes(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function

#End Region

#Region "Procedure to Fetch values from database"
    '--------------------------------------------------------------
    'Procedure	Name	:	FnRetValues()
    'Procedure Parameters:	None
    'Calls 					:	componnet method 
    '___________________________________________________________

    Public Function FnRetValues() As String
        ' These are the same steps as FnSaveValues, but through FnFetchFrmDB; what is fetched
        ' depends on the values already placed in ColnEntVar and dsFlds.
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            Dim StrRes() As String = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRes(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnRetValues = StrRes(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Procedure to get Unauthorised Record"
    '--------------------------------------------------------------
    'Procedure	Name	:	FnGetUnauthorised()
    'Procedure Parameters:	None
    'Calls 					:	componnet method 
    '___________________________________________________________

    Public Function FnGetUnauthorised() As String
        ' This uses the same FnFetchFrmDB call and arguments as FnRetValues; nothing in this
        ' method itself narrows the request to unauthorised records.
        Try
            Dim StrRes() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            StrRes = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRes(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetUnauthorised = StrRes(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Procedure to Get History Drafts of Released Record"
    '----------------------------------------------------------
    'Function	Name	:	FnGetHistoryValues()
    'Function Parameters:	None
    'Calls 					:	component method
    '___________________________________________________________
    Public Function FnGetHistoryValues() As String
        ' This is step for step the same as FnRetValues, so which history drafts come back rests
        ' on the state sent in dsFlds and ColnEntVar.
        Try
            Dim StrRes() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            StrRes = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRes(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetHistoryValues = StrRes(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Procedure to get Draft values of selected record"
    Public Function FnGetDraftValues() As String
        Try
            '--------------------------------------------------------------
            'Procedure	Name	:	FnGetDraftValues
            'Procedure Parameters:	None
            'Calls 					:	componnet method 
            '___________________________________________________________
            Dim StrRes() As String
            ' This is also identical in steps to FnRetValues. The returned element 0 is taken as
            ' the method's result before FnExecuteTask runs.
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            StrRes = objOMan.FnFetchFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg), blnAllowOverride)
            objXmlMsg.FuncGetXMLString(StrRes(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnGetDraftValues = StrRes(0)

            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Procedure to Delete values from database"

    '--------------------------------------------------------------
    'Procedure	Name	:	FnDeleteValues()
    'Procedure Parameters:	None
    'Calls 					:	componnet method 
    '___________________________________________________________

    Public Function FnDeleteValues() As String
        Try
            Dim StrRes() As String
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Date.Now.Date, Global_asax.DateFormat) & "  " & Date.Now.TimeOfDay.ToString, False)
            ' Unlike the other calls, FnDeleteFrmDB receives no blnAllowOverride argument. The
            ' reply is still parsed back into dsFlds before FnExecuteTask runs.
            StrRes = objOMan.FnDeleteFrmDB(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            objXmlMsg.FuncGetXMLString(StrRes(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnDeleteValues = StrRes(0)
            FnExecuteTask(False)
        Catch
            Throw
        End Try
    End Function
#End Region

#Region "Initialising & Assigning dataset"
    '--------------------------------------------------------------
    'Function Name		:	FnInitDataset
    'Function Parameters:	None
    'Calls 					:	None
    '--------------------------------------------------------------

    Public Function FnInitDataset()
        Try
            Dim dsCols As DataColumnCollection
            Dim dRow As DataRow

            ' Each call replaces dsFlds with a new DataSet named DETAIL and discards any previous
            ' rows, so its GetXml root element is DETAIL.
            dsFlds = New DataSet()
            dsFlds.DataSetName = "DETAIL"

            '---------------------------------------------------------------------------------------------------------------
            With dsFlds.Tables
                '---------------------------------    Add a table to the dataset 'TBLCONTROLDEF'    -------------------------------

                .Add("TBLCONTROLDEF")
                ' The row is added before the columns exist. The columns added afterwards give it
                ' DBNull in every field, so the table holds one empty row after this runs.
                dRow = .Item("TBLCONTROLDEF").NewRow()
                .Item("TBLCONTROLDEF").Rows.Add(dRow)

                '---------------------------------    Add columns to table 'TBLCONTROLDEF'  ----------------------------------

                'refer each time the table is modified
                dsCols = .Item("TBLCONTROLDEF").Columns
                With dsCols
                    ' TBLCONTROLDEF is created first, which makes it Tables(0); FnAssignToDataset
                    ' relies on this when it writes through dsFlds.Tables(0).
                    .Add("HDU_PK_ID", Type.GetType("System.String"))
                    .Add("BrId", Type.GetType("System.String"))
                    .Add("DBrId", Type.GetType("System.String"))
                    .Add("Purp", Type.GetType("System.String"))
                    .Add("InputType", Type.GetType("System.String"))
                    .Add("Query", Type.GetType("System.String"))
                    .Add("Result", Type.GetType("System.String"))
                    .Add("RsltSchma", Type.GetType("System.String"))
                End With

                With dsCols
                    .Add("OprBrID", Type.GetType("System.String"))
                End With

                '-------------------------------   Add a table to the dataset 'TBLOMTASK'    -------------------------------

                .Add("TBLOMTASK")
                ' TBLOMTASK also starts with one empty row. FnOMTaskGroupsProp skips that row
                ' because its CTLID reads as "" through FnChkDBNull.
                dRow = .Item("TBLOMTASK").NewRow()
                .Item("TBLOMTASK").Rows.Add(dRow)

                dsCols = .Item("TBLOMTASK").Columns
                With dsCols
                    .Add("CTLID", Type.GetType("System.String"))
                    .Add("ENABLE", Type.GetType("System.String"))
                    .Add("VISIBLE", Type.GetType("System.String"))
                    .Add("READONLY", Type.GetType("System.String"))
                    .Add("ROWHIDE", Type.GetType("System.String"))
                    .Add("CLEARCTL", Type.GetType("System.String"))
                    .Add("FOCUSTOCTRL", Type.GetType("System.String"))
                End With

            End With
        Catch
            Throw
        End Try
    End Function

    '-----------------------------------------------------------------------
    'Function Name		:	FnAssignToDataset
    'Function Parameters:	None
    'Calls 					:	ProcClearOMTaskDS
    '-----------------------------------------------------------------------

    Public Function FnAssignToDataset()
        Try
            Dim dRowCntrlDef, dRowPrimTheme As DataRow

            ' FnInitDataset must have run first, because dsFlds and both tables are used without
            ' checks; the row-count guard only re-creates a missing first row.
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dRowCntrlDef = dsFlds.Tables("TBLCONTROLDEF").NewRow()
                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dRowCntrlDef)
            End If

            ' TBLCONTROLDEF is written by name here and as Tables(0) below; both refer to the same
            ' row only while it stays the first table.
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("OprBrID") = (HDNOprBrID.Value).ToString
            End With

            With dsFlds.Tables(0).Rows(0)
                ' TXTCboBr and TXTCboSel are cast to TextBox, so CType throws if either one is a
                ' control of another type.
                .Item("BrId") = CType(TXTCboBr, TextBox).Text.ToString
                .Item("DBrId") = DTXTCboBr.Text.ToString
                .Item("Purp") = CType(TXTCboSel, TextBox).Text.ToString
                .Item("InputType") = HdnInpTyp.Value.ToString
                .Item("Query") = HdnQry.Value.ToString
                .Item("HDU_PK_ID") = HDN_HDU_PK_ID.Value.ToString
                .Item("Result") = HdnRslt.Value.ToString
                .Item("RsltSchma") = HdnRsltSchma.Value.ToString
            End With

            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dRowPrimTheme = dsFlds.Tables("TBLOMTASK").NewRow()
                dsFlds.Tables("TBLOMTASK").Rows.Add(dRowPrimTheme)
            End If

            ' ProcClearOMTaskDS runs after the row guard, so it receives a TBLOMTASK table that
            ' has at least one row.
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
#End Region

End Class
