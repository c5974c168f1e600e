' Holds the per-instance state of the TTBusnOptions user control: a culture, three yes/no flags
' with defaults, two "0" status strings, two datasets and helper objects built eagerly with each
' instance. ASP.NET creates the control anew on each request, so these fields restart at their
' declared values and keep nothing across postbacks by themselves.
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Web.UI

Imports TTDataAccess.FRW
Imports WELNONOFRW.FRW
Imports WELNONO.DAL_WELNONO

Imports System.Web.HttpContext
Imports System.Globalization

Partial Class TTBusnOptions
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' The True argument lets the machine user's own regional settings override the culture's
    ''' defaults.
    ''' </summary>
    Dim cul As New CultureInfo("hi-IN", True)
    ''' <summary>
    ''' Unlike the helper objects below, this starts as Nothing and must be assigned before use.
    ''' </summary>
    Dim _objBusn As clsTTBusnsOptions
    Dim _HideSetlmnt As TTYesNo = TTYesNo.No
    Dim _AllowMultiAC As TTYesNo = TTYesNo.Yes
    Dim _HideGrid As TTYesNo = TTYesNo.No
    Dim strStat As String = "0"
    Dim strStatus As String = "0"
    Dim dsCharge As New DataSet
    Dim dsHdrDet As New DataSet

    Dim FlgSetlmntCnt As Boolean = False
    Dim objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler

    Dim objDB As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config

    Dim objTDll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objSeq As New TTSeqCreator.DAComCon_SeqCreator
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config

    Dim objApprop As New DALAppropriation.clsDALAppropriation
    Dim objBSyGen As New WELNONOGEN.clsWELNONOGEN

    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBusnOptn As New clsTTBusnsOptions
    Dim objTTDepr As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objDALBSy As New WELNONO.DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Starts as an empty ERRMSG element rather than an empty string.
    ''' </summary>
    Dim StrErrMsg As String = "<ERRMSG></ERRMSG>"

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

End Class
