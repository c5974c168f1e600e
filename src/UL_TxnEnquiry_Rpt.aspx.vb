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

    ''' <summary>
    ''' ASP.NET assigns each of these fields to the markup control whose ID matches the field name.
    ''' Renaming either side leaves the field Nothing, so the two must change together. WithEvents
    ''' lets handlers bind to these controls with Handles clauses.
    ''' </summary>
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
    ''' <summary>
    ''' Hidden inputs go to the browser and come back on each postback. They are how values can
    ''' outlast a request, because the page fields below are rebuilt every time.
    ''' </summary>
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

    ''' <summary>
    ''' ASP.NET creates a new page object for every request. All of these initializers therefore run
    ''' again on each request and postback, and nothing stored in these fields survives to the next
    ''' one.
    ''' </summary>
    Dim objOMan As OM_TransactionEnquiry = New OM_TransactionEnquiry()
    Dim objTdll As StrManip = New StrManip()
    Dim objUIFunctions As clsUIFunctions = New clsUIFunctions()
    ''' <summary>
    ''' VB runs field initializers in the order they are declared. objUIFunctions must stay above
    ''' this line, or it is still Nothing here and the page throws a NullReferenceException while it
    ''' is being built.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")
    Dim objErr As WELNONOFRW.FRW.TTErrorHandler.ErrorHandler = New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler()
    Dim strlang As String
    ''' <summary>
    ''' This starts as an empty DataSet with no tables. dsFlds, declared further down, stays Nothing
    ''' until it is assigned.
    ''' </summary>
    Dim dsXML As DataSet = New DataSet()
    ''' <summary>
    ''' This starts as an empty ERRMSG element, not an empty string. Code reading it therefore
    ''' always gets well-formed XML even when no error has been added.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    ''' <summary>
    ''' Defaults to False on every request unless something assigns it later in the same request.
    ''' </summary>
    Dim blnAllowOverride As Boolean = False
    Dim StrRtnErrMsg As String
    Dim StrReportId As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Unlike dsXML, this has no initializer. It is Nothing until it is assigned, so reading from
    ''' it first throws.
    ''' </summary>
    Dim dsFlds As DataSet
    Dim objAudTrl As WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial = New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial()
    Dim objSecurity As WELNONO.SAM.ClsSecurity = New WELNONO.SAM.ClsSecurity()
    Dim ObjWELNONO As clsWELNONO = New clsWELNONO
    Dim objXmlMsg As WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage = New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As OM_MainPage = New OM_MainPage
    ''' <summary>
    ''' The array is declared but never allocated here. It is Nothing until assigned, so indexing or
    ''' reading its length first throws.
    ''' </summary>
    Dim ColnEntVar As Collection()
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' These hold bare page file names with no folder.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_TxnEnquiry_View.aspx"
    Dim StrAddPageName As String = "UL_TxnEnquiry_Add.aspx"

    ''' <summary>
    ''' In VB, the explicit MyBase.New call runs first. The field initializers above run after it,
    ''' before the rest of this constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
End Class
