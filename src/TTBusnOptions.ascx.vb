' Declares the server controls and per-request state of an ASP.NET user control, as one part of a
' partial class that inherits UserControl. The Protected fields are bound to the controls in the
' control's markup by matching field name to control ID, and WithEvents lets their events be
' handled with Handles clauses. Controls come in groups sharing a suffix: an L-prefixed Label, the
' input itself, a V-prefixed Label, sometimes a DL-prefixed TextBox and a B-prefixed
' HtmlInputButton, often inside a tr-prefixed row. Values that must survive a postback travel in
' the HtmlInputHidden fields, while the Private fields live only for the one request that created
' the control instance.
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Data
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.TTSeqCreator
Imports WELNONOFRW.FRW.TTXMLMessage

Partial Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' The two HtmlTable fields give server-side access to the layout tables, so rows and cells can
    ''' be added, shown or hidden from code.
    ''' </summary>
    Protected WithEvents MainTable As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents GrdTable As Global.System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' The field name must equal the ID of a control in the markup; if either is renamed alone, the
    ''' field stays Nothing and touching it throws a NullReferenceException.
    ''' </summary>
    Protected WithEvents LTXTCHQNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTCHQNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTCHQNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTTDChqDt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTDraweeBnk As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTDraweeBnk As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTDraweeBnk As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTInFavour As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTInFavour As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TXTNarration As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTInFavour As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTDraweeBrn As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTDraweeBrn As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTDraweeBrn As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each HtmlTableRow field lets code switch a whole block of inputs on or off at once through
    ''' its Visible property; an invisible row is not rendered at all, so its inputs post nothing
    ''' back.
    ''' </summary>
    Protected WithEvents trBrn As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents trCash As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents trACTRN As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents trCQEDRF As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents CtrlTable As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents LTXTOption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTOption As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTOption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents BTXTOption As Global.System.Web.UI.HtmlControls.HtmlInputButton
    ''' <summary>
    ''' An HtmlInputHidden posts its Value back with the form as a string, so it carries data
    ''' between requests and is also visible to, and changeable by, client script.
    ''' </summary>
    Protected WithEvents hdnOperation As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnBrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTotalColumns As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGrdColumns As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnComposite As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Unlike their neighbours these two fields lack WithEvents, so a Handles clause cannot name
    ''' them; code must set them before use.
    ''' </summary>
    Protected ctrlRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected ctrlCell As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents hdnXMLString As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Declared with WithEvents like the ASP.NET controls, so events raised by a Grid can be
    ''' handled with a Handles clause on this field.
    ''' </summary>
    Protected WithEvents GrdTrans As Grid
    Protected WithEvents hdnHidden As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGLHead As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTXTValueDt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTAvailDt As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTDetail As Global.System.Web.UI.WebControls.Label
    Protected WithEvents trDate As Global.System.Web.UI.HtmlControls.HtmlTableRow
    ''' <summary>
    ''' The two TTDateWeb fields are bound by ID like the other controls.
    ''' </summary>
    Protected WithEvents TTDValueDt As Global.TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTDAvailDt As Global.TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TXTJVNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTJVNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTJVNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents hdnGLHeadGrp As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGLFXML As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGLType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TXTOptionName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents hdnScreenID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAutoCr As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents TXTTrnBranch As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TXTTrnACNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LTXTTrnBranch As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The DL-prefixed TextBoxes sit beside an input with the same suffix and a B-prefixed button
    ''' in the same group.
    ''' </summary>
    Protected WithEvents DLTXTTrnBranchName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents BTXTTrnBranch As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents VTXTTrnACNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DLTXTTrnACNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TXTLSASRefNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents BTXTTrnACNo As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdnPKID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnIDHID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTXTTrnAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTTrnAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents trAutoCr As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents LTXTTxnAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTXTTxnAmount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents hdnblnOpt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTotCtrls As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnVchType As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LBLValidate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents hdnChargeID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDenomID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnPurpose As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnAutoPost As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTXTBRSID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTBRSID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTBRSID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTTDCHQDt_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTTDValueDt_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents VTTDAvailDt_TEXT As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTTrnProduct As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTTrnProduct As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTTrnProduct As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DLTXTTrnProduct As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents BTXTTrnProduct As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents trBRSID As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents BTXTBrsId As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents trDraweeBnk As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents trDraweeBrn As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents trPrdID As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents hdnOprBrID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnBusnDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DivPend As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hdnFLG As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNFLGAcct As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnHdrVal As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnBusnColumns As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnBusnHdnColumns As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnGrdHdnCtrlList As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnHideGrid As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDynColumns As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCyProp As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents BusnsOprtn As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents HDNIsCheqDetReq As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents HDNIsDDNoReq As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Tr1 As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents Div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents BTXTCHQSlNo As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdnUniqueKey As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCompositeKey As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTXTCHQSlNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTCHQSlNo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTCHQSlNo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents trOpr As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents LCBOChequeType As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' A DropDownList keeps its selected value across postbacks only while its items are rebuilt or
    ''' kept in view state before the posted value is applied.
    ''' </summary>
    Protected WithEvents CBOChequeType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents VCBOChequeType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LTXTMICRNO As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TXTMICRNO As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents VTXTMICRNO As Global.System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Private fields such as this one start as Nothing on every request, because a new control
    ''' instance is created for each request.
    ''' </summary>
    Private _Language As String

    ''' <summary>
    ''' In VB.NET every name in a list without its own As clause takes the type after the last name,
    ''' so all eight of these are String and start as Nothing.
    ''' </summary>
    Private _GetBusnsDt, _DynColumns, _GridColumns, _UserID, _HiddenColumns, _TotalColumns, _CompositeKey, _UniqueKey As String
    Private _Operation, _BrID, _AutoPostBack, _GridCtrlList, _BusnColumns, _DisplayFlds As String
    Private _DataSrc, _BusnHdnColumns, _GrdHdnCtrlList As String
    Private _GetKeyFields, _OprtnTag As String
    ''' <summary>
    ''' An Integer field starts at 0 on each request until code assigns it.
    ''' </summary>
    Private _GetHdrCnt As Integer
    Private _GetPrdID, _ShowPending As String
    Private _Currency As String
    ''' <summary>
    ''' Held only for the current request; a DataSet kept here is gone on the next postback unless
    ''' it is saved somewhere else.
    ''' </summary>
    Private dsResult As DataSet
    Private p_Result As String
    ''' <summary>
    ''' Starts as False on each request.
    ''' </summary>
    Private blnDisable As Boolean

    ''' <summary>
    ''' An array declared without bounds is Nothing until it is assigned or given a size with ReDim,
    ''' so its Length cannot be read before then.
    ''' </summary>
    Private strFxdCtrl() As TextBox
    Private strHdnCtrlFlds As String
    Private strKeyFlds As String
    Private strConn As String

    ''' <summary>
    ''' Starts as Nothing, like the other unsized arrays.
    ''' </summary>
    Private strColumnList() As String
    Private CtrlBusnArr() As String
    Private strColmnList As String, strGLGrp As String
    ''' <summary>
    ''' Both connection fields start as Nothing; a connection opened through either should be closed
    ''' in the same request, because the field is lost when the instance is discarded.
    ''' </summary>
    Private cnObjSQL As SqlClient.SqlConnection
    Private cnObjOLE As OleDb.OleDbConnection
    Private dsBusn As DataSet
    Private dsWaiver As DataSet
    ''' <summary>
    ''' Both names are Microsoft.VisualBasic.Collection, whose indexes start at 1, not 0, and whose
    ''' keys are compared without regard to case.
    ''' </summary>
    Private colParam, colParamName As Collection

    ''' <summary>
    ''' Both are String, by the same rule that makes a name list share the last As clause.
    ''' </summary>
    Private p_strType, p_CnStr As String

    Private strOptID As String
    Private strCtrl, strCtrlList As String
    ''' <summary>
    ''' intCnt and intcntch are both Integer and start at 0.
    ''' </summary>
    Private intCnt, intcntch As Integer
    Private i As Integer
    Private strLang As String

    ''' <summary>
    ''' All four names in this list are String.
    ''' </summary>
    Private strScrID, strUsrID, OprBrID, strOprBrID As String
    Private strOPRTN As String
    Private strMnuID, strLogDt As String
    Private strUnqID, strTName As String
    Private XMLSchema As String

    Private dsOM As DataSet
    ''' <summary>
    ''' An array of Collection objects; even after it is sized, each element is Nothing until a New
    ''' Collection is stored in it.
    ''' </summary>
    Private ColnEntVar() As Collection
    Private dsFlds As DataSet
End Class
