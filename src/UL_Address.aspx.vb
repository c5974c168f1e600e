' Loads the list of address types into hidden fields of an address-entry page when the page is
' first requested. Page_Load opens a connection keyed to the session and fetches the address-type
' rows through DAL_Address. It closes the connection, turns the DataSet into XML with StrManip,
' and reads each Table element. The second child of each row is joined with commas into
' Hdnaddtype, and the whole XML text goes into Hdnadddesc. Page_Load and OnPreRender both send a
' TTException to the shared error page, with its message held in session.
Imports WELNONOFRW.FRW.TypeConversion
Imports TTtext.FRW
Imports TTFC.FRW.TTMultiSelector
Imports WELNONOFRW.FRW.TTErrorHandler
Imports TTDataAccess.FRW
Imports TTFC.FRW
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WELNONOFRW.Global_asax
Imports System.Drawing
Imports TThelper
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Serialization
Public Class UL_Address
	Inherits System.Web.UI.Page
    Protected WithEvents Hdnpp As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnbradd As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents LTxtarea As System.Web.UI.WebControls.Label
    Protected WithEvents LTxtcity As System.Web.UI.WebControls.Label
    Protected WithEvents LTxtstate As System.Web.UI.WebControls.Label
    Protected WithEvents LTxtpincode As System.Web.UI.WebControls.Label
    Protected WithEvents LTxtcellno As System.Web.UI.WebControls.Label
    Protected WithEvents LTxtphno As System.Web.UI.WebControls.Label
    Protected WithEvents LTxtfaxno As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTPGNO As System.Web.UI.WebControls.Label
    Protected WithEvents LTxtweb As System.Web.UI.WebControls.Label
    Protected WithEvents Txtaddress As TTtext.FRW.TTtext
    Protected WithEvents LTxtaddress As System.Web.UI.WebControls.Label
    Protected WithEvents TxtStreet As TTtext.FRW.TTtext
    Protected WithEvents LTxtStreet As System.Web.UI.WebControls.Label
    Protected WithEvents LTxtcountry As System.Web.UI.WebControls.Label
    Protected WithEvents Txtcountry As TTtext.FRW.TTtext
    Protected WithEvents LTxtEmailid As System.Web.UI.WebControls.Label
    Protected WithEvents TTFTXTPincode As System.Web.UI.HtmlControls.HtmlInputButton
    Private objErr As New WELNONOFRW.FRW.TTErrorHandler.ErrorHandler
    ''' <summary>
    ''' The handle passed to FuncCreateConnection is also passed to the fetch and close calls, so
    ''' all three refer to the same connection.
    ''' </summary>
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim ObjTheDLL As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objADD As New DAL_Address
    Protected WithEvents LTXTAddType As System.Web.UI.WebControls.Label
    Protected WithEvents ChkAddrForCommn As System.Web.UI.WebControls.CheckBox
    Protected WithEvents LCHKADdrForCOmmn As System.Web.UI.WebControls.Label
  Protected WithEvents TxtEmailid1 As TTtext.FRW.TTtext
  Protected WithEvents TxtEmailid As TTtext.FRW.TTtext
  ''' <summary>
  ''' This is filled only on the first request; on a postback nothing reloads it, so it stays the
  ''' empty DataSet created here.
  ''' </summary>
  Dim ds As New DataSet

 
#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Txtarea As TTtext.FRW.TTtext
    Protected WithEvents Txtcity As TTtext.FRW.TTtext
    Protected WithEvents Txtstate As TTtext.FRW.TTtext
    Protected WithEvents Txtpincode As TTtext.FRW.TTtext
    Protected WithEvents Txtcellno As TTtext.FRW.TTtext
    Protected WithEvents Txtphno As TTtext.FRW.TTtext
    Protected WithEvents Txtfaxno As TTtext.FRW.TTtext
    Protected WithEvents TXTPGNO As TTtext.FRW.TTtext
    Protected WithEvents Txtweb As System.Web.UI.WebControls.TextBox
    Protected WithEvents TblAdd As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents Hdnaddtype As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hdnadddesc As System.Web.UI.HtmlControls.HtmlInputHidden

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Prefixing the session ID keeps each user's connection handle distinct, so concurrent
            ' sessions do not share or close each other's connection.
            Dim CurrentHandle As String = "ADDR_" & Session.SessionID
            ' Address types are read only on the first request; on a postback the hidden inputs
            ' keep their values because the browser posts them back with the form.
            If Not IsPostBack Then
                objTxn.FuncCreateConnection(CurrentHandle, objBConfg.GetCnStr)
                ' The Finally closes the connection even when the fetch throws, so the error path
                ' below does not leave it open.
                Try
                    ds = objADD.FuncFetchAddtype(CurrentHandle, "AddressType")
                Finally
                    objTxn.FuncCloseConnection(CurrentHandle)
                End Try
                Dim strdata As String = ObjTheDLL.FnDSToXML(ds)
                Dim objXml As XmlDocument = New XmlDocument
                Dim objNode As XmlNode
                Dim objnodelst As XmlNodeList
                Dim objEleList As XmlElement
                objXml.LoadXml(strdata)
                objEleList = objXml.DocumentElement
                ' Each Table element is one row of the fetched DataSet, and its child elements are
                ' that row's columns in order.
                objnodelst = objEleList.GetElementsByTagName("Table")
                Dim i As Integer
                Dim strtext As String
                strtext = ""
                ' The comma goes between items, never after the last one; if the second columns
                ' read Home and Office, the result is Home,Office. No rows leaves the value empty.
                ' Every row needs at least two child nodes, or Item(1) returns Nothing and reading
                ' InnerText throws.
                For i = 0 To objnodelst.Count - 1
                    strtext = (strtext + objnodelst.Item(i).ChildNodes.Item(1).InnerText)
                    If i = objnodelst.Count - 1 Then
                    Else
                        strtext = strtext + ","
                    End If
                Next
                Hdnaddtype.Value = strtext
                Dim j As Integer
                Dim struom As String
                struom = ""
                ' Builds a comma list from the first child of each row, using the same separator
                ' rule as the loop above.
                For j = 0 To objnodelst.Count - 1
                    struom = (struom + objnodelst.Item(j).ChildNodes.Item(0).InnerText)
                    If j = objnodelst.Count - 1 Then
                    Else
                        struom = struom + ","
                    End If
                Next
                ' Hdnadddesc holds the full XML text rather than a single column, so the page
                ' carries every column of every row.
                Hdnadddesc.Value = strdata
            End If

        Catch TTex As WELNONOFRW.FRW.TTErrorHandler.TTException
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(TTex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, Global_asax.language)
            Response.Redirect("TTErrPage.aspx")
        End Try
    End Sub
    ''' <summary>
    ''' Calls the base pre-render inside the same TTException handling as Page_Load, so an error
    ''' raised at that stage also ends on the error page.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        Try
            MyBase.OnPreRender(e)

        Catch TTex As WELNONOFRW.FRW.TTErrorHandler.TTException
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(TTex)
            Session("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, Global_asax.language)
            Response.Redirect("TTErrPage.aspx")
        End Try
    End Sub
	 End Class
