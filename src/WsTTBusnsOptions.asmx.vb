Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Data

<System.Web.Services.WebService(Namespace:="http://tempuri.org/THEMEPROCBS/WsTTBusnsOptions")> _
Public Class WsTTBusnsOptions
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' These helpers are created once per service instance. objBusnOptn and objBOCtrl supply the
    ''' settlement-option XML fragments, and objXMLMsg looks up message text.
    ''' </summary>
    Dim objBusnOptn As New clsTTBusnsOptions
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBOCtrl As New TTBusnOptions

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

        'Add your own initialization code after the InitializeComponent() call

    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' WebMethod(True) turns on session state for this call. The check result is re-serialised and
    ''' wrapped in AUTOSETLMNT only when its first table holds exactly one row. Otherwise the raw
    ''' result string is returned unchanged, including when there are zero rows or several.
    ''' </summary>
    <WebMethod(True)> Public Function FnAutoSetlmntSel(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String, ByVal BrID As String) As String
        Try
            Dim strOpToXml, CheckRes As String
            Dim tmpds As New DataSet
            CheckRes = ""
            CheckRes = objBOCtrl.FnCheckSetlmntOptnCntForAJAX(StrSessionID, Operation, BrID, GetMnuID)
            tmpds = objTdll.FnXMLToDS(CheckRes, "")
            If tmpds.Tables.Count > 0 Then
                ' Because the count is also tested with "= 1", the "> 0" test adds nothing; only a
                ' count of exactly one gets through.
                If tmpds.Tables(0).Rows.Count > 0 And tmpds.Tables(0).Rows.Count = 1 Then
                    strOpToXml = objTdll.FnDSToXML(tmpds)
                    CheckRes = "<AUTOSETLMNT>" + strOpToXml + "</AUTOSETLMNT>"
                End If
            End If
            Return CheckRes

        Catch ex As Exception
            ' Errors are published and sent back as a CatchMsg element instead of being rethrown,
            ' so the client always receives a string.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Return "<CatchMsg>" + ex.Message + "</CatchMsg>"
        End Try
    End Function

    ''' <summary>
    ''' An empty StlOption returns an empty string. Otherwise the output is a run of sibling
    ''' fragments with no single enclosing element, in this order: EntryAllowed, the optional
    ''' message, control fill, option selection, header, GetGridXML, then charges.
    ''' </summary>
    <WebMethod(True)> Public Function FnStlOptionChange(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String, ByVal StlOption As String, ByVal BrID As String, ByVal GetPrdID As String, ByVal GetAcctID As String, ByVal GetBusnsDt As String, ByVal GetXML As String, ByVal AutoCr As String, ByVal GetActualApp As String, ByVal TxnAmount As String) As String
        Try
            Dim CheckRes As String
            Dim ds As DataSet
            Dim strOP As String
            strOP = ""

            If StlOption <> "" Then

                CheckRes = objBusnOptn.Fn_SAM_sSelEntryAllowed(StrSessionID, Operation, GetMnuID, StlOption)
                strOP = "<EntryAllowed>" + CheckRes + "</EntryAllowed>"

                ' The P015 message, in the language set on Global_asax, is added only when
                ' Fn_SAM_sSelWOAcct returns "Y".
                If objBusnOptn.Fn_SAM_sSelWOAcct(StrSessionID, Operation, GetMnuID) = "Y" Then
                    strOP += "<LTXTMsgTag>" + objXMLMsg.FnGetMsg("P015", Global_asax.language, "", "", "") + "</LTXTMsgTag>"
                End If

                strOP += objBOCtrl.FnFillCtrlsForAJAX(StrSessionID, Operation, GetMnuID, StlOption)
                strOP += objBOCtrl.FnOnSetlmntOptnSelectForAJAX(StrSessionID, Operation, GetMnuID, StlOption, AutoCr)
                strOP += objBOCtrl.FuncRtnHeaderForAJAX(StrSessionID, Operation, GetMnuID)

                ds = objBusnOptn.Fn_SAM_sGetGridXML(StrSessionID, Operation, GetMnuID)
                strOP += "<GetGridXML>" + ds.GetXml() + "</GetGridXML>"

                strOP += objBOCtrl.Fn_SAM_sFrameChrgsForAJAX(StrSessionID, Operation, GetMnuID, StlOption, BrID, GetPrdID, GetAcctID, GetBusnsDt, GetXML, AutoCr, GetActualApp, TxnAmount)

            End If

            Return strOP

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Return "<CatchMsg>" + ex.Message + "</CatchMsg>"
        End Try
    End Function

    ''' <summary>
    ''' When Operation is empty, the grid lookup is skipped and the new DataSet stays empty. GetXml
    ''' then returns just an empty NewDataSet element rather than an error.
    ''' </summary>
    <WebMethod(True)> Public Function FnBOIsLand(ByVal StrSessionID As String, ByVal Operation As String, ByVal GetMnuID As String) As String
        Try
            Dim ds As New DataSet
            Dim strOP As String
            strOP = ""

            If Operation <> "" Then
                ds = objBusnOptn.Fn_SAM_sGetGridXML(StrSessionID, Operation, GetMnuID)
            End If

            strOP = ds.GetXml()

            Return strOP

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Return "<CatchMsg>" + ex.Message + "</CatchMsg>"
        End Try
    End Function

End Class
