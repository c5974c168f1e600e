' Declares the server controls of a query view page and the page-level fields that later code
' works with. Every control field is declared WithEvents, so event handlers can attach to it
' through Handles clauses. ASP.NET assigns each field from the markup element whose runat=server
' id matches the field name. A new page instance is built for each request, so the field
' initializers below run again every time, and any value that must survive a postback has to
' travel in a hidden input or view state rather than in these fields.
Imports System
Imports System.Data
Imports System.Xml
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports WELNONO.DAL_WELNONO
Imports THEMEPROCBS.Authorization.Components
Imports WELNONOFRW.Utility
Imports THEMEPROCBS.Queue.Components
Imports System.Data.SqlClient

Partial Public Class UL_QuerySelPage_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' These are plain HTML input buttons, so their server-side event is ServerClick rather than
    ''' Click when a handler is wired to one of them.
    ''' </summary>
    Protected WithEvents BtnParent As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHome As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnLogout As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnExit As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnHelp As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnGetIt As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents Xml1 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnGHUHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' Hidden inputs carry their Value through the form post in both directions, so text set by
    ''' client script can be read on the server after postback, and values set on the server reach
    ''' the browser.
    ''' </summary>
    Protected WithEvents HDNCommon As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPageQryStrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScrType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgvalue As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnErrMsg As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtGetIt As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnToolHidden As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents ToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents PrevToolTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrMsgTxt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnMenuID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnScreenID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnxml As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdndt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LBLCmpName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdMenuPath As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBankName As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdPrdDesc As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents tdBusDt As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbUsrPnl As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbDatePnl As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents HdnStrTag As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblRecStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HDN_HDU_PK_ID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTXTPGCaption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divDet As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents sbOprTag As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents hdnLstDets As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents cblColumnNames As Global.System.Web.UI.WebControls.CheckBoxList
    ''' <summary>
    ''' The Global prefix makes name lookup start at the root namespace, so a namespace inside this
    ''' project with the same name cannot shadow these control types.
    ''' </summary>
    Protected WithEvents TTSFieldDtls As Global.TTSelector.TTSelector
    Protected WithEvents TXTCboSel As Global.TTtext.FRW.TTtext
    Protected WithEvents LTXTCboSel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TTFTXTCboSel As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents sbModifiedBy As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbModifiedDate As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbRecModifiedStatus As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents sbProcess As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTCboBr As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTCboBr As Global.TTtext.FRW.TTtext
    Protected WithEvents TTFTXTCboBr As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HdnInpTyp As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnQry As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents VTXTBrId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HdnSelRow As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnRslt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnDesc As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DTXTCboBr As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTCboBr As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DTXTCboSel As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTCboSel As Global.System.Web.UI.WebControls.Label
    Protected WithEvents HdnRsltSchma As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnErrCnt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnPstBck As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnHdnView As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents HDNOprBrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnOperationId As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnBusinessDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HdnBranchId As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNQryVUAcronym As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Xml2 As Global.System.Web.UI.WebControls.Xml
    Protected WithEvents btnChildMnu As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents divKeyF As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' Instance fields are initialized in declaration order, so this object must exist before the
    ''' next declaration reads it.
    ''' </summary>
    Dim objUIFunctions As New clsUIFunctions
    ''' <summary>
    ''' Reads the delimiter once for each page instance. Moving this declaration above
    ''' objUIFunctions would call FnGetDelimiter on Nothing and throw a NullReferenceException while
    ''' the page is being constructed.
    ''' </summary>
    Dim StrSeperator As String = objUIFunctions.FnGetDelimiter("GetIt")

    ''' <summary>
    ''' VB runs the field initializers inside this constructor, after the base constructor and
    ''' before this empty body. If any of them fails, for example because a helper's constructor
    ''' throws, the page cannot be created.
    ''' </summary>
    Public Sub New()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'The Web Form Designer requires the following declaration.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Fields declared with Dim at class level are Private, so only code in this class and its
    ''' other partial parts can use them.
    ''' </summary>
    Dim strlang As String
    Dim strds() As String   'Contains the string which cotains the application connection details
    Dim strXml As String
    Dim dsXML As New DataSet
    ''' <summary>
    ''' Starts as an empty ERRMSG root element rather than an empty string, so it is well-formed XML
    ''' before any message is added.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"
    Dim blnAllowOverride As Boolean = False 'Flag to Set If No Parent/Table PK
    Dim StrRtnErrMsg As String
    Dim StrXmlCaption As String
    Dim StrDetXmlSchema As String
    ''' <summary>
    ''' Both names share the one As clause, so both are DataSet variables. Because there is no New,
    ''' each stays Nothing until it is assigned.
    ''' </summary>
    Dim dsFlds, dsQry As DataSet
    Dim objAudTrl As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial
    Dim objSecurity As New SAM.ClsSecurity
    Dim ObjTHEMEPROCBS As New DAL_WELNONO.clsWELNONO
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim ObjOmMgr As New OM_MainPage
    ''' <summary>
    ''' An array of Collection that is Nothing until it is sized with ReDim or assigned. Indexing it
    ''' before then throws.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Dim objdb As New Global.TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objCnStr As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    ''' <summary>
    ''' Holds no reader until one is assigned. An open SqlDataReader keeps its connection busy until
    ''' the reader is closed.
    ''' </summary>
    Dim dar As SqlDataReader
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    ''' <summary>
    ''' Has no initializer, so it starts as False, the default for Boolean fields.
    ''' </summary>
    Dim IsChildPage As Boolean
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objOMan As New SAM.OM.OM_QryVw
    Dim blnHasChildPage As Boolean = False
    ''' <summary>
    ''' The two page file names are stored as literal strings, so they do not change if either .aspx
    ''' file is renamed.
    ''' </summary>
    Dim StrOpenPageName As String = "UL_QuerySelPage_View.aspx"
    Dim StrAddPageName As String = "UL_QuerySelPage_Add.aspx"
    ''' <summary>
    ''' In VB.NET one As clause applies to every name in the list, so all three are String and start
    ''' as Nothing.
    ''' </summary>
    Dim str, strqry, strPurpose As String
    ''' <summary>
    ''' Created empty for each request, so it never holds rows left over from an earlier postback.
    ''' </summary>
    Dim ds As New Data.DataSet
    Dim StrUniqueID As String
End Class
