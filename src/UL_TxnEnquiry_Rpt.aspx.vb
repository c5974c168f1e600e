' Code-behind for the transaction enquiry screen, which does all of its work by round trips to an
' OM object. Each action first loads the form into dsFlds with FnAssignToDataset. FnCallOM then
' serialises the entity variables (ColnEntVar) and dsFlds to XML and calls the OM's init, event or
' set-to-DB entry. It parses the reply back into those same fields, stores them for the next
' postback and runs the tasks the OM named. Execute and Print take the same search path and put
' the result DataSet into the session, the grid and a hidden field.
Imports System.Web
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports Microsoft.Reporting.WebForms
Imports WELNONO.DAL_WELNONO

Imports WELNONOFRW.FRW.TTDeveloper
Imports TTtext.FRW
Imports TTDateWeb.TTControl
Imports TTMultiSelector.TTMultiSelector
Imports TTSelector.TTSelector
Partial Public Class UL_TxnEnquiry_Rpt
    Inherits System.Web.UI.Page

    Protected WithEvents btnChildMnu As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnParent As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As System.Web.UI.WebControls.Xml
    Protected WithEvents Xml2 As System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As System.Web.UI.WebControls.Label
    Protected WithEvents HDNCommon As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPageQryStrVal As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents ToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents VTTDEndDt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents VTTDStrtDt_TEXT As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGCaption As System.Web.UI.WebControls.Label
    Protected WithEvents btnHidden As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblQryResHead As System.Web.UI.WebControls.Label
    Protected WithEvents TTSFieldDtls As Global.TTSelector.TTSelector
    Protected WithEvents divDet As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents HdnDSet As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hidden1 As System.Web.UI.HtmlControls.HtmlInputHidden

    Private designerPlaceholderDeclaration As System.Object

    Dim objOMan As OM_TransactionEnquiry = New OM_TransactionEnquiry()
    Dim objTdll As StrManip = New StrManip()
    Dim objUIFunctions As clsUIFunctions = New clsUIFunctions()
    ''' <summary>
    ''' Delimiter looked up once per page instance under the "GetIt" key.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As WELNONOFRW.FRW.TTErrorHandler.ErrorHandler = New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler()
    Dim strlang As String
    Dim dsXML As DataSet = New DataSet()
    ''' <summary>
    ''' Empty message element sent as the error block on every OM call.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    Dim blnAllowOverride As Boolean = False
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    Dim dsFlds As DataSet
    Dim objAudTrl As WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial = New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial()
    Dim objSecurity As WELNONO.SAM.ClsSecurity = New WELNONO.SAM.ClsSecurity()
    Dim ObjWELNONO As clsWELNONO = New clsWELNONO
    Dim objXmlMsg As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As OM_MainPage = New OM_MainPage
    ''' <summary>
    ''' Entity variables that go out with every OM request and are replaced by the OM's reply.
    ''' </summary>
    Dim ColnEntVar As Collection()
    Dim blnHasChildPage As Boolean = False
    Dim StrOpenPageName As String = "UL_TxnEnquiry_View.aspx"
    Dim StrAddPageName As String = "UL_TxnEnquiry_Add.aspx"

    Public Sub New()
        MyBase.New()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#Region " Screen functions "
    ''' <summary>
    ''' The screen's captions, one DETAIL/Table per field (PageCtlName, PageCtlCaption), which
    ''' ProcAsgnValToCaptn localises and the OM and BL read their message captions from.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        ' Each entry is "control name|caption"; for example, "TranId|Transaction Id" becomes
        ' <Table><PageCtlName>TranId</PageCtlName><PageCtlCaption>Transaction
        ' Id</PageCtlCaption></Table>.
        Dim strCaptions() As String = {"PGCaption|Transaction Enquiry", "TdyTxn|Todays Transaction", "TranId|Transaction Id", _
            "BrId|Branch Id", "PrdId|Product Id", "AcctId|Account Id", "BO|Business Operation", "SO|Settlement Options", _
            "AccSta|Account Status", "IBT|IBT Only", "StrtDt|Start Date", "EndDt|End Date", "LowAmt|Lower Amt", _
            "UpAmt|Upper Amount", "EntBy|Entered By", "DelTxns|Deleted Transactions", "UnauthTxns|Unauthorized Transactions", _
            "InstType|Instrument Type", "InstId|Instrument Id", "AuthBy|Authorised By", "Ledger|Ledger", "CrDr|Credit/Debit"}
        Dim strXml As String = "<DETAIL>"
        For Each strCaption As String In strCaptions
            ' Splits the entry twice, so a caption holding a second "|" would keep only the text
            ' before it.
            strXml &= "<Table><PageCtlName>" & Split(strCaption, "|")(0) & "</PageCtlName><PageCtlCaption>" & Split(strCaption, "|")(1) & "</PageCtlCaption></Table>"
        Next
        Return strXml & "</DETAIL>"
    End Function

    ''' <summary>
    ''' Hands the screen XML of the form to an OM function and takes its answer back: the entity
    ''' variables and the fields, kept for the next postback, and the messages (StrRtnErrMsg).
    ''' Returns the OM's status.
    ''' </summary>
    Private Function FnCallOM(ByVal strFunction As String, Optional ByVal CtlName As String = "", Optional ByVal EventName As String = "") As String
        Dim SAM_31 As String()
        ' Stamps evDateTime before serialising: the date in Global_asax.DateFormat, two spaces,
        ' then the TimeSpan text such as 14:05:30.1234567.
        FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
        Dim strXml As String = objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg)
        ' Only "Init" and "Event" are matched by name; any other value, including "SetToDB", goes
        ' to FnSetToDB.
        Select Case strFunction
            Case "Init"
                SAM_31 = objOMan.FnInitPage(strXml, blnAllowOverride)
            Case "Event"
                SAM_31 = objOMan.FnCallFrmUIEvent(strXml, CtlName, EventName, blnAllowOverride)
            Case Else
                SAM_31 = objOMan.FnSetToDB(strXml, blnAllowOverride)
        End Select
        ' Element 1 of the OM's array is the reply XML; it overwrites ColnEntVar, dsFlds,
        ' StrRtnErrMsg and StrDetXmlSchema. These are stored next, and FnExecuteTask runs after
        ' them because it reads evTaskName from the refreshed entity.
        objXmlMsg.FuncGetXMLString(SAM_31(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
        AsgnEntColintoStorage()
        AsgnDsfldsintoSession()
        FnExecuteTask()
        ' Element 0 is the status; FnExecuteValues compares it with "-1".
        Return SAM_31(0)
    End Function

    Public Function FnPageInitFuncs() As String
        ' The form values must be in dsFlds before FnCallOM serialises it.
        FnAssignToDataset()
        Return FnCallOM("Init")
    End Function

    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        FnAssignToDataset()
        Return FnCallOM("Event", CtlName, EventName)
    End Function

    ''' <summary>
    ''' Execute (E): the OM validates the form and searches; the transactions found (TBLCONTROL
    ''' DSet) fill the grid and are kept for the postbacks that follow.
    ''' </summary>
    Public Function FnExecuteValues() As String
        FnAssignToDataset()
        FnExecuteValues = FnCallOM("SetToDB")
        ' Only a "-1" status touches the grid, session and hidden field; any other status leaves
        ' the previous results in place.
        If FnExecuteValues = "-1" Then
            Dim dsGrid As New DataSet
            ' A null or empty DSet leaves dsGrid as a new empty DataSet, so the grid and session
            ' are emptied rather than kept.
            If FnChkDBNull(dsFlds.Tables("TBLCONTROL").Rows(0)("DSet"), "String") <> "" Then
                dsGrid = objTdll.FnXMLToDS(dsFlds.Tables("TBLCONTROL").Rows(0)("DSet"))
            End If
            Session("GrdValue") = dsGrid
            Session("flg") = 3
            TTSFieldDtls.DataSource = dsGrid
            ' The raw DSet XML is also written to the page for the browser side.
            HdnDSet.Value = FnChkDBNull(dsFlds.Tables("TBLCONTROL").Rows(0)("DSet"), "String")
        End If
    End Function

    ''' <summary>
    ''' Print (P): the form is validated and searched as on Execute; the report code stays in the
    ''' session for the report window.
    ''' </summary>
    Public Function FnPrintValues() As String
        ' The tag is set to "E" so the OM performs the Execute search, then set back to "P".
        ' evRptCode is read after the round trip, so it holds the value from the OM's reply.
        FnChangeColValues("evOprtnTag", "E")
        FnPrintValues = FnExecuteValues()
        FnChangeColValues("evOprtnTag", "P")
        Session("evRptCode") = FnRtnColValue("evRptCode")
    End Function

    ''' <summary>
    ''' Clear (L): the form's fields and the grid.
    ''' </summary>
    Public Function FnClearDataset()
        ' Sets every column of the single TBLCONTROL row to DBNull; this needs row 0 to exist.
        With dsFlds.Tables("TBLCONTROL").Rows(0)
            For Each dcFld As DataColumn In dsFlds.Tables("TBLCONTROL").Columns
                .Item(dcFld) = DBNull.Value
            Next
        End With
        ' After the fields are nulled, the OM task data in dsFlds is cleared as well.
        ProcClearOMTaskDS(dsFlds)
    End Function

    Public Function FnClearCtls()
        ' Drops the stored grid rows so later postbacks do not rebind old results.
        Session.Remove("GrdValue")
        TTSFieldDtls.DataSource = Nothing
        FnRetriveFromDs()
    End Function

    Public Function FnFocusToFirstCtl()
        SetFocus("TXTTranId")
    End Function

    ''' <summary>
    ''' The OM's tasks (evTaskName, separated by "|"): the date fields are disabled or enabled, and
    ''' the browser runs FnExecuteTasks for each.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Dim strScript As String = ""
        ' With no tasks, the method returns before any script is registered.
        If FnRtnColValue("evTaskName") = "" Then Exit Function
        For Each strTask As String In Split(FnRtnColValue("evTaskName"), "|")
            ' For example, "Tsk_StartDateDisable|Tsk_EndDateEnable" disables the start date,
            ' enables the end date and builds
            ' "FnExecuteTasks('Tsk_StartDateDisable');FnExecuteTasks('Tsk_EndDateEnable');". Names
            ' not listed below change no control but are still passed to the browser.
            Select Case strTask
                Case "Tsk_StartDateDisable"
                    TTDStrtDt.Enabled = False
                Case "Tsk_EndDateDisable"
                    TTDEndDt.Enabled = False
                ' Tsk_Enable turns on only the start date control.
                Case "Tsk_Enable"
                    TTDStrtDt.Enabled = True
                Case "Tsk_EndDateEnable"
                    TTDEndDt.Enabled = True
            End Select
            strScript &= "FnExecuteTasks('" & strTask & "');"
        Next
        ' A separate script key when IsFromPB is set lets both task scripts register in one
        ' request; registering twice under the same key keeps only the first script.
        RegisterStartupScript(If(IsFromPB, "DefaultExecuteTask", "ExecuteTask"), "<SCRIPT language='javascript'>" & strScript & "</SCRIPT>")
    End Function
#End Region
End Class
