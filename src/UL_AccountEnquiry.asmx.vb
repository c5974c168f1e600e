Imports System
Imports System.Configuration
Imports System.Data
Imports System.Diagnostics
Imports System.IO
Imports System.Math
Imports System.Web
Imports System.Web.Services
Imports System.ComponentModel
Imports Microsoft.VisualBasic
Imports System.Web.Security
Imports WELNONOFRW
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Exposes account-enquiry web methods. Each one fetches one kind of account data through objUIDAl,
''' turns the returned XML into a DataSet with objTdll, and hands back an HTML fragment for a client
''' page to insert. Every data call returns a string array whose first element is a status and whose
''' second is an XML payload; a status of "0" sends the method down its no-data branch.
''' Single-record results are laid out as a label/value table by FuncCreateTabFromDS, while list
''' results are bound to a DataGrid and rendered straight into a StringWriter. Several enquiries
''' come in pairs that share a .NET name but are split by MessageName: the shorter form returns date
''' inputs, a Go button and a span holding the first grid, while the longer form takes explicit
''' dates and returns only grid markup. FnImageDetl opens its own connection under a random key and
''' closes it in a Finally block.
''' </summary>
<System.Web.Services.WebService(Namespace := "http://tempuri.org/THEMEPROCBS/UL_AccountEnquiry")> _
Public Class UL_AccountEnquiry
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Data-access helper whose methods all return the status/XML string array read throughout this
    ''' class; one is created per service instance.
    ''' </summary>
    Dim objUIDAl As New clsUIFunctions
    ''' <summary>
    ''' Converts the XML payload in element 1 of each result into a DataSet through FnXMLToDS; every
    ''' call passes an empty second argument.
    ''' </summary>
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Image lookup, called only by FnImageDetl between the open and the close of the connection
    ''' keyed by its random id.
    ''' </summary>
    Dim objImg As New DALCommon.DAL_ImageDetl
    ''' <summary>
    ''' Runs the designer setup so that components exists before any Dispose call.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Services Designer.
        InitializeComponent()

    End Sub

    'Required by the Web Services Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Releases the designer container only on an explicit dispose (disposing True), then always
    ''' lets the base WebService clean up.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN: This procedure is required by the Web Services Designer
        'Do not modify it using the code editor.
        If disposing Then
            ' The guard keeps Dispose from failing if the container was never created.
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Returns one account's details as a vertical label/value table built from the first row of
    ''' the first table in the result. A "0" status yields the shared tab message instead.
    ''' </summary>
    <WebMethod()> Public Function FnAccDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String
        ' Sized for three elements, but the array is replaced wholesale by whatever objUIDAl
        ' returns, so its length follows that call.
        Dim arrstring(2) As String
        Try
            arrstring = objUIDAl.FnAccountDetails(strUniqueId, BranchId, ProductId, AccountId, BussDate, calling)
            Dim oDS As New DataSet
            ' The status is compared as a string, so only the exact text "0" means no data; any
            ' other value counts as success and element 1 is parsed.
            If arrstring(0) <> "0" Then
                oDS = objTdll.FnXMLToDS(arrstring(1), "")
                ' FuncCreateTabFromDS reads Rows(0), so a success status with an empty table
                ' throws here instead of falling back to the no-data message.
                Return Me.FuncCreateTabFromDS(oDS)
            Else
                Return Me.FuncEmptyTab()
            End If

        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace. This Catch
            ' therefore only passes the error on to the web service runtime, which reports it to
            ' the caller as a SOAP fault.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Renders the rows from FnPF_RCDetails as a grid of width 500. When the status is "0" it
    ''' returns a plain sentence, not the FuncEmptyTab message.
    ''' </summary>
    <WebMethod()> Public Function FnPF_RCDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        ' The writer collects the rendered grid markup; it is created up front but written to only
        ' on the success branch.
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnPF_RCDetails(strUniqueId, BranchId, ProductId, AccountId, BussDate, calling)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.Width = "500"
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                ' With a DataSet as source and no DataMember, binding builds the grid items from
                ' the first table. Style classes set after DataBind still take effect because
                ' styles are applied when the grid renders.
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                ' RenderControl writes the grid as an HTML table directly into the StringWriter,
                ' with no hosting Page involved.
                oDG.RenderControl(oHTML)
                ' Flush pushes any text still buffered in the HtmlTextWriter into the StringWriter
                ' before its content is read.
                oHTML.Flush()
                strstring = oStringWriter.ToString

            Else
                ' A bare sentence with no paragraph tags, unlike the markup FuncEmptyTab returns.
                strstring = "Currently No Data Is Available"
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same grid pipeline, keyed by RefinanceId instead of branch, product and account. No width is
    ''' set, so the grid sizes to its content.
    ''' </summary>
    <WebMethod()> Public Function FnRefiAccDetails(ByVal strUniqueId As String, ByVal RefinanceId As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnRefiAccountDetails(strUniqueId, RefinanceId, BussDate, calling)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString

            Else
                strstring = "Currently No Data Is Available"
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Mirrors FnRefiAccDetails but reads rows through FnRefiEligiDetails. Like it, it returns the
    ''' plain "Currently No Data Is Available" sentence on a "0" status.
    ''' </summary>
    <WebMethod()> Public Function FnRefiEligibleDetl(ByVal strUniqueId As String, ByVal RefinanceId As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnRefiEligiDetails(strUniqueId, RefinanceId, BussDate, calling)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString

            Else
                strstring = "Currently No Data Is Available"
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Renders FnROIDetails rows in a grid of width 500, the same layout as FnPF_RCDetails.
    ''' </summary>
    <WebMethod()> Public Function FnROIDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnROIDetails(strUniqueId, BranchId, ProductId, AccountId, BussDate, calling)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.Width = "500"
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString

            Else
                strstring = "Currently No Data Is Available"
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function
    
    ''' <summary>
    ''' Same grid pattern as FnROIDetails, with a narrower width of 300.
    ''' </summary>
    <WebMethod()> Public Function FnRiskDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnRiskDetails(strUniqueId, BranchId, ProductId, AccountId, BussDate, calling)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.Width = "300"
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString

            Else
                strstring = "Currently No Data Is Available"
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses the single-record table layout of FnAccDetails; its data call takes no calling
    ''' argument.
    ''' </summary>
    <WebMethod()> Public Function FnAccBalanceDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String) As String
        Dim arrstring(2) As String
        Try
            arrstring = objUIDAl.FnAccountBalanceDetails(strUniqueId, BranchId, ProductId, AccountId, BussDate)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                oDS = objTdll.FnXMLToDS(arrstring(1), "")

                ' Only the first data row is shown; FuncCreateTabFromDS ignores any further rows
                ' in the result.
                Return Me.FuncCreateTabFromDS(oDS)
            Else
                Return Me.FuncEmptyTab()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Renders schedule rows in a grid of width 800. The data call is keyed by unique id, branch,
    ''' product and account only.
    ''' </summary>
    <WebMethod()> Public Function FnSchdlDetls(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnAccountSchdlDetails(strUniqueId, BranchId, ProductId, AccountId)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.Width = "800"
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString

            Else
                strstring = "Currently No Data Is Available"
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Arrear rows, in the same 800-wide grid with the same four-argument data call as
    ''' FnSchdlDetls.
    ''' </summary>
    <WebMethod()> Public Function FnArrearDetls(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnAccountArrearDetails(strUniqueId, BranchId, ProductId, AccountId)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.Width = "800"
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString

            Else
                strstring = "Currently No Data Is Available"
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the initial transaction view: a from/to date filter with a Go button, plus the first
    ''' grid inside span TxnGrid. The WithoutTodate message name lets this overload sit beside the
    ''' seven-argument one in the service description.
    ''' </summary>
    <WebMethod(MessageName:="WithoutTodate")> Public Function FnAccTxnDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            Dim dtFrDate As New Date
            ' Converting BussDate here throws FormatException for a string that is not a date,
            ' before any data is fetched.
            dtFrDate = Convert.ToDateTime(BussDate)
            ' The converted value is replaced by a fixed date literal through implicit
            ' String-to-Date conversion, read with the current culture's date order. The from date
            ' sent to the query and shown in FrDate is therefore that literal, not BussDate.
            dtFrDate = "01-04-2011"
            arrstring = objUIDAl.FnAccountTransactionDetails(strUniqueId, BranchId, ProductId, AccountId, dtFrDate, BussDate, calling)
            Dim oDS As New DataSet
            Dim oDG As New DataGrid
            If arrstring(0) <> "0" Then
                oDS = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataSource = oDS
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"

                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString


            Else
                ' On no data the tab message goes inside the span, so the date inputs are still
                ' returned and the range can be changed.
                strstring = Me.FuncEmptyTab
            End If

            ' Date values are written without quotes; the dd-MM-yyyy text has no spaces, so each
            ' stays one attribute value. The To field shows BussDate re-parsed and reformatted: a
            ' BussDate read as 15 March 2012 appears as 15-03-2012.
            Return "<p>From Date:<INPUT type=text value=" & dtFrDate.ToString("dd-MM-yyyy") & " id='FrDate' onmousedown='FnDatePicker();' " + _
                                                "onkeypress='FnDisableDP();' onfocus='FnDatePickersamp();'>" + _
                                                "To Date:<INPUT type=text value=" & Convert.ToDateTime(BussDate).ToString("dd-MM-yyyy") & " id='ToDate' onmousedown='FnDatePickerTo();' " + _
                                                "onkeypress='FnDisableDPTo();' onfocus='FnDatePickersampTo();'>" + _
                                                "<INPUT type=button value='Go' onclick='FnTXNFilter();'> <br\>" + _
                                                "<span id='TxnGrid'>" & strstring & "</span></p>"

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Filtered transaction query. It takes BussDate and ToDate as an explicit range and returns
    ''' only the grid markup, or an empty string on a "0" status, without the date inputs that the
    ''' WithoutTodate form adds.
    ''' </summary>
    <WebMethod(MessageName:="WithTodate")> Public Function FnAccTxnDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal ToDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            ' BussDate sits in the from-date position here, so in this overload it marks the start
            ' of the range.
            arrstring = objUIDAl.FnAccountTransactionDetails(strUniqueId, BranchId, ProductId, AccountId, BussDate, ToDate, calling)
            Dim oDS As New DataSet
            Dim oDG As New DataGrid
            If arrstring(0) <> "0" Then
                oDS = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataSource = oDS
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                ' Turns off wrapping only for the second and third cells of the first data row.
                ' Items(0) throws if the bound table has no rows even though the status was not
                ' "0".
                oDG.Items(0).Cells(1).Wrap = False
                oDG.Items(0).Cells(2).Wrap = False
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString


            Else
                ' An empty string, not FuncEmptyTab, so the caller receives no text when the range
                ' has no rows.
                strstring = ""
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the initial schedule view from a range taken from FnScheduleBeginDetails rather than
    ''' from the caller. It checks that range with FnChkScheduleDetails and wraps the grid with EMI
    ''' date inputs and a Go button.
    ''' </summary>
    <WebMethod(MessageName:="WithoutScheduledate")> Public Function FnSchedldate(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strFrDate(2) As String
        Dim strstring As String
        Dim strChkScheduleDetl(2) As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            Dim dtFrDate As New Date
            ' Element 1 of the result is read as the from date and element 2 as the to date; a
            ' non-date string in either throws FormatException.
            strFrDate = objUIDAl.FnScheduleBeginDetails(strUniqueId, BranchId, ProductId, AccountId)
            dtFrDate = Convert.ToDateTime(strFrDate(1))
            ' Overwrites the BussDate argument, so the caller's value is not used. The Date is
            ' stored back into a String through implicit conversion, then re-parsed for the query
            ' and for the To field.
            BussDate = Convert.ToDateTime(strFrDate(2))
            strChkScheduleDetl = objUIDAl.FnChkScheduleDetails(strUniqueId, BranchId, ProductId, AccountId, dtFrDate, BussDate, calling)
            ' Only a check result of "-1" goes on to fetch the schedule. Any other value puts the
            ' tab message in the span but still returns the date inputs.
            If strChkScheduleDetl(0) = "-1" Then
                arrstring = objUIDAl.FnAccountScheduleDetails(strUniqueId, BranchId, ProductId, AccountId, dtFrDate, BussDate, calling)
                Dim oDS As New DataSet
                Dim oDG As New DataGrid
                If arrstring(0) <> "0" Then
                    oDS = objTdll.FnXMLToDS(arrstring(1), "")
                    oDG.DataSource = oDS
                    oDG.DataBind()
                    oDG.ItemStyle.CssClass = "TDNameAdd"
                    oDG.HeaderStyle.CssClass = "THeading"

                    Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                    oDG.RenderControl(oHTML)
                    oHTML.Flush()
                    strstring = oStringWriter.ToString


                Else
                    ' The range passed the check but the schedule query reported no rows.
                    strstring = Me.FuncEmptyTab
                End If
            Else
                strstring = Me.FuncEmptyTab
            End If

            ' Same wrapper as the transaction view, but the label reads EMI Start Date and the
            ' button runs FnScheduleFilter; the grid still sits in span TxnGrid.
            Return "<p>EMI Start Date:<INPUT type=text value=" & dtFrDate.ToString("dd-MM-yyyy") & " id='FrDate' onmousedown='FnDatePicker();' " + _
                                               "onkeypress='FnDisableDP();' onfocus='FnDatePickersamp();'>" + _
                                               "To Date:<INPUT type=text value=" & Convert.ToDateTime(BussDate).ToString("dd-MM-yyyy") & " id='ToDate' onmousedown='FnDatePickerTo();' " + _
                                               "onkeypress='FnDisableDPTo();' onfocus='FnDatePickersampTo();'>" + _
                                               "<INPUT type=button value='Go' onclick='FnScheduleFilter();'> <br\>" + _
                                               "<span id='TxnGrid'>" & strstring & "</span></p>"
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Filtered schedule query over a caller-given range. It returns only grid markup, an empty
    ''' string on a "0" status, or a plain message when the range check does not return "-1".
    ''' </summary>
    <WebMethod(MessageName:="WithScheduledate")> Public Function FnSchedldate(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal ToDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strChkScheduleDetl(2) As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            ' The range check runs first, so a range it rejects never reaches
            ' FnAccountScheduleDetails.
            strChkScheduleDetl = objUIDAl.FnChkScheduleDetails(strUniqueId, BranchId, ProductId, AccountId, BussDate, ToDate, calling)
            If strChkScheduleDetl(0) = "-1" Then
                arrstring = objUIDAl.FnAccountScheduleDetails(strUniqueId, BranchId, ProductId, AccountId, BussDate, ToDate, calling)
                Dim oDS As New DataSet
                Dim oDG As New DataGrid
                If arrstring(0) <> "0" Then
                    oDS = objTdll.FnXMLToDS(arrstring(1), "")
                    oDG.DataSource = oDS
                    oDG.DataBind()
                    oDG.ItemStyle.CssClass = "TDNameAdd"
                    oDG.HeaderStyle.CssClass = "THeading"
                    ' Same first-row wrap setting as the filtered transaction query; it throws if
                    ' the grid has no items.
                    oDG.Items(0).Cells(1).Wrap = False
                    oDG.Items(0).Cells(2).Wrap = False

                    Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                    oDG.RenderControl(oHTML)
                    oHTML.Flush()
                    Return oStringWriter.ToString
                Else
                    Return ""
                End If
            Else
                ' Returned as bare text with no markup around it.
                Return "Date Should be Between Account Opening Date And Schedule date"
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Cheque details grid wrapped in a paragraph by FuncCreateTabFromDG; the data call takes no
    ''' date and no calling argument.
    ''' </summary>
    <WebMethod()> Public Function FnCheqDetl(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String
        Dim arrstring(2) As String
        Try
            arrstring = objUIDAl.FnChequeDetails(strUniqueId, BranchId, ProductId, AccountId)
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                ' FuncCreateTabFromDG renders the grid as it stands, so binding and style classes
                ' have to be applied before this call.
                Return FuncCreateTabFromDG(oDG)
            Else
                Return Me.FuncEmptyTab()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Stop-cheque rows, rendered the same way as FnCheqDetl.
    ''' </summary>
    <WebMethod()> Public Function FnStopCheqDetl(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String
        Dim arrstring(2) As String
        Try
            arrstring = objUIDAl.FnStopChequeDetails(strUniqueId, BranchId, ProductId, AccountId)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Return FuncCreateTabFromDG(oDG)
            Else
                Return Me.FuncEmptyTab()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the used-cheque grid for a cheque-number range. Both numbers are passed on as
    ''' strings without conversion or checking here.
    ''' </summary>
    <WebMethod()> Public Function FnUsedCheqDetlFilter(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal FrChequeNo As String, ByVal ToChequeNo As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnUsedChequeDetails(strUniqueId, BranchId, ProductId, AccountId, FrChequeNo, ToChequeNo)
            Dim oDS As New DataSet
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString

            Else
                ' An empty string on no data, unlike the tab methods that return FuncEmptyTab.
                strstring = ""
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns only a filter form for used cheques: two inputs defaulting to 'All', a Go button and
    ''' an empty span UsedChqGrid. It fetches no data itself; grid markup comes separately from
    ''' FnUsedCheqDetlFilter.
    ''' </summary>
    <WebMethod()> Public Function FnUsedCheqDetl() As String
        Return "<p>From Cheque No.:<INPUT type=text value='All' id='FrChqNo' onblur='FnFillTo();'>" + _
                                                " To Cheque No.:<INPUT type=text value='All' id='ToChqNo'>" + _
                                                "<INPUT type=button value='Go' onclick='FnUsedChequeFilter();'> <br\>" + _
                                                "<span id='UsedChqGrid'></span></p>"
    End Function

    ''' <summary>
    ''' Collects up to three images for the account's customer and returns them as IMG tags pointing
    ''' at ImageFile.ashx. If none are found it returns a no-images paragraph.
    ''' </summary>
    <WebMethod()> Public Function FnImageDetl(ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String
        Dim CustomerID As String
        Dim oCBS_Config As WELNONOFRW.FRW.CBS_Config.CBS_Config
        Dim oDAComCon As TTDataAccess.FRW.TTDataAccess.DAComCon
        Dim objRandom As New System.Random
        ' This number, as text, is the unique id for every data call here and the key of the
        ' connection opened below. The open, the image selects and the close all use the same key.
        Dim strrandom As String = objRandom.Next.ToString
        Dim strImgPath As String
        Dim ImgPath As String
        ImgPath = ConfigurationSettings.AppSettings.Get("ImgUpPath")
        oDAComCon = New TTDataAccess.FRW.TTDataAccess.DAComCon
        oCBS_Config = New WELNONOFRW.FRW.CBS_Config.CBS_Config
        Dim arrstring(2) As String
        Dim strHTML As String = ""
        ' The customer lookup runs before the connection below is opened and outside the Try, so
        ' an error here leaves nothing to close.
        arrstring = objUIDAl.FnSelCustID(strrandom, BranchId, ProductId, AccountId)
        ' The string status is compared with the number 0, so it goes through numeric conversion.
        ' On a "0" status CustomerID stays Nothing and the image selects receive Nothing as the
        ' customer id.
        If arrstring(0) <> 0 Then
            ' Takes the first column of the first row of the first table as the customer id; it
            ' throws if that table has no rows.
            CustomerID = objTdll.FnXMLToDS(arrstring(1), "").Tables(0).Rows(0).Item(0)
        End If
        ' Opens a connection registered under strrandom, using the connection string from
        ' CBS_Config.GetCnStr. Every path after this point reaches the Finally that closes it.
        oDAComCon.FuncCreateConnection(strrandom, oCBS_Config.GetCnStr)
        Try
            ' The three selects differ only in the image type text, and each reuses arrstring.
            ' Each image found appends a label, an IMG tag and a line break, in the fixed order
            ' photo, signature, "Thump impression".
            arrstring = objImg.FunImgSel(strrandom, CustomerID, "CUS", "Photo")
            If arrstring(0) <> 0 Then
                ' Only the ImgPath column of the first row is used as the handler's imageName; the
                ' alt text shows if no image loads.
                strHTML = strHTML & "Photo:<br/><IMG alt='No Image' src='ImageFile.ashx?imageName=" & objTdll.FnXMLToDS(arrstring(1), "").Tables(0).Rows(0).Item("ImgPath") & "'><br/>"
            End If

            arrstring = objImg.FunImgSel(strrandom, CustomerID, "CUS", "signature")
            If arrstring(0) <> 0 Then
                strHTML = strHTML & "Signature:<br/><IMG alt='No Image' src='ImageFile.ashx?imageName=" & objTdll.FnXMLToDS(arrstring(1), "").Tables(0).Rows(0).Item("ImgPath") & "'><br/>"
            End If

            arrstring = objImg.FunImgSel(strrandom, CustomerID, "CUS", "Thump impression")
            If arrstring(0) <> 0 Then
                strHTML = strHTML & "Thump Impression:<br/><IMG alt='No Image' src='ImageFile.ashx?imageName=" & objTdll.FnXMLToDS(arrstring(1), "").Tables(0).Rows(0).Item("ImgPath") & "'><br/>"
            End If
        Finally
            ' Closes the connection keyed by strrandom even when a select or an XML conversion
            ' throws; the exception then goes on to the caller.
            oDAComCon.FuncCloseConnection(strrandom)
        End Try
        ' strHTML starts empty and grows only when a select returns a non-zero status. An empty
        ' string here means no image type was found.
        If strHTML = "" Then
            Return "<p>No Images Found</p>"
        Else
            Return "<p>" & strHTML & "</p>"
        End If
    End Function

    ''' <summary>
    ''' Lien rows for the account, rendered through FuncCreateTabFromDG; this data call takes no
    ''' unique id.
    ''' </summary>
    <WebMethod()> Public Function FnLienDetl(ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String
        Dim arrstring(2) As String
        Try
            ' CType needs the returned value to be a String array; anything else raises
            ' InvalidCastException, which the Catch rethrows.
            arrstring = CType(objUIDAl.FnLienDetl(BranchId, ProductId, AccountId), String())
            If arrstring(0) <> "0" Then
                Dim oDG As New DataGrid
                oDG.DataSource = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                Return FuncCreateTabFromDG(oDG)
            Else
                Return Me.FuncEmptyTab()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Initial PDC view. It follows the same fixed-from-date pattern as the WithoutTodate
    ''' transaction view, with PDC-specific input ids, the FnTXNPDCFilter button and no-data text
    ''' from FuncEmptyTab.
    ''' </summary>
    <WebMethod(MessageName:="WithoutDate")> Public Function FnPDCDetl(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            Dim dtFrDate As New Date
            dtFrDate = Convert.ToDateTime(BussDate)
            ' As in FnAccTxnDetails, the fixed literal replaces the value converted from BussDate;
            ' that conversion only serves to reject a non-date BussDate.
            dtFrDate = "01-04-2011"
            arrstring = objUIDAl.FnPDCDetails(strUniqueId, BranchId, ProductId, AccountId, dtFrDate, BussDate, calling)
            Dim oDS As New DataSet
            Dim oDG As New DataGrid
            If arrstring(0) <> "0" Then
                oDS = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataSource = oDS
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"

                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString

            Else
                strstring = Me.FuncEmptyTab
            End If


            ' The ids FrDatePDC and PDCToDate differ from the transaction view's FrDate and
            ' ToDate, while the grid still goes into a span with id TxnGrid.
            Return "<p>From Date:<INPUT type=text value=" & dtFrDate.ToString("dd-MM-yyyy") & " id='FrDatePDC' onmousedown='FnDatePickerPDC();' " + _
                                                "onkeypress='FnDisableDPPDC();' onfocus='FnDatePickersampPDC();'>" + _
                                                " To Date:<INPUT type=text value=" & Convert.ToDateTime(BussDate).ToString("dd-MM-yyyy") & " id='PDCToDate' onmousedown='FnDatePickerToPDC();' " + _
                                                "onkeypress='FnDisableDPToPDC();' onfocus='FnDatePickersampToPDC();'>" + _
                                                "<INPUT type=button value='Go' onclick='FnTXNPDCFilter();'> <br\>" + _
                                                "<span id='TxnGrid'>" & strstring & "</span></p>"

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Filtered PDC query. FrDate and BussDate are passed straight to FnPDCDetails as the range,
    ''' and it returns bare grid markup or an empty string.
    ''' </summary>
    <WebMethod(MessageName:="Withdate")> Public Function FnPDCDetl(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal FrDate As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnPDCDetails(strUniqueId, BranchId, ProductId, AccountId, FrDate, BussDate, calling)
            Dim oDS As New DataSet
            Dim oDG As New DataGrid
            If arrstring(0) <> "0" Then
                oDS = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataSource = oDS
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                ' Items(0) needs at least one bound row, otherwise this line throws.
                oDG.Items(0).Cells(1).Wrap = False
                oDG.Items(0).Cells(2).Wrap = False

                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString


            Else
                strstring = ""
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Initial TDS view with the same pattern: a fixed from date, inputs FromDate and TDSToDate,
    ''' the FnTDSFilter button and span TDSGrid.
    ''' </summary>
    <WebMethod(MessageName:="WithoutTDSTodate")> Public Function FnTDSDetl(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            Dim dtFrDate As New Date
            dtFrDate = Convert.ToDateTime(BussDate)
            ' The literal replaces the converted BussDate, so only the To field reflects the
            ' caller's date.
            dtFrDate = "01-04-2011"
            arrstring = objUIDAl.FnAccountTDSDetails(strUniqueId, BranchId, ProductId, AccountId, dtFrDate, BussDate, calling)
            Dim oDS As New DataSet
            Dim oDG As New DataGrid
            If arrstring(0) <> "0" Then
                oDS = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataSource = oDS
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"

                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString


            Else
                strstring = Me.FuncEmptyTab
            End If

            Return "<p>From Date:<INPUT type=text value=" & dtFrDate.ToString("dd-MM-yyyy") & " id='FromDate' onmousedown='FnDatePickerTDS();' " + _
                                                "onkeypress='FnDisableDPTDS();' onfocus='FnDatePickersampTDS();'>" + _
                                                " To Date:<INPUT type=text value=" & Convert.ToDateTime(BussDate).ToString("dd-MM-yyyy") & " id='TDSToDate' onmousedown='FnDatePickerToTDS();' " + _
                                                "onkeypress='FnDisableDPToTDS();' onfocus='FnDatePickersampToTDS();'>" + _
                                                "<INPUT type=button value='Go' onclick='FnTDSFilter();'> <br\>" + _
                                                "<span id='TDSGrid'>" & strstring & "</span></p>"

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Filtered TDS query with an explicit FrDate to BussDate range. It returns bare grid markup or
    ''' an empty string.
    ''' </summary>
    <WebMethod(MessageName:="WithTDSTodate")> Public Function FnTDSDetl(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal FrDate As String, ByVal BussDate As String, ByVal calling As String) As String
        Dim arrstring(2) As String
        Dim strstring As String
        Dim oStringWriter As New System.IO.StringWriter
        Try
            arrstring = objUIDAl.FnAccountTDSDetails(strUniqueId, BranchId, ProductId, AccountId, FrDate, BussDate, calling)
            Dim oDS As New DataSet
            Dim oDG As New DataGrid
            If arrstring(0) <> "0" Then
                oDS = objTdll.FnXMLToDS(arrstring(1), "")
                oDG.DataSource = oDS
                oDG.DataBind()
                oDG.ItemStyle.CssClass = "TDNameAdd"
                oDG.HeaderStyle.CssClass = "THeading"
                ' Like the other filtered queries, this throws if the result has no rows despite a
                ' non-"0" status.
                oDG.Items(0).Cells(1).Wrap = False
                oDG.Items(0).Cells(2).Wrap = False
                Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
                oDG.RenderControl(oHTML)
                oHTML.Flush()
                strstring = oStringWriter.ToString


            Else
                strstring = ""
            End If

            Return strstring
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Lays out a single record vertically: one table row per column of the first table, with the
    ''' label taken from the column name and the value from Rows(0). For columns Name, Empty,
    ''' Balance it emits three rows with cell ids Col0/Colm0 to Col2/Colm2, and the second row's
    ''' label is a line break instead of the word Empty.
    ''' </summary>
    Private Function FuncCreateTabFromDS(ByVal oDS As DataSet) As String
        Dim strTabHTML As String
        strTabHTML = "<p><Table class='THeading'>"
        ' A table with no columns yields just the opening and closing tags, because Rows(0) is
        ' read only inside the loop.
        For intCnt As Integer = 0 To oDS.Tables(0).Columns.Count - 1
            ' A column named exactly "Empty" acts as a spacer: its label cell is blank, but its
            ' value is still written.
            If oDS.Tables(0).Columns(intCnt).ToString = "Empty" Then
                strTabHTML = strTabHTML + "<TR Width=100%><TD Width=35% id=Col" & intCnt & " class=TDNameAdd><br/> </TD>"
            Else
                strTabHTML = strTabHTML + "<TR Width=100%><TD Width=35% id=Col" & intCnt & " class=TDNameAdd>" & oDS.Tables(0).Columns(intCnt).ToString & "</TD>"
            End If
            ' The value is taken by the same column index as the label, so each row pairs a column
            ' name with its own value.
            strTabHTML = strTabHTML + "<TD align=left  id=Colm" & intCnt & " class=TDNameAdd>" & oDS.Tables(0).Rows(0).Item(intCnt) & "</TD>"
            strTabHTML = strTabHTML & "</TR>"
        Next
        strTabHTML = strTabHTML + "</Table></p>"
        Return strTabHTML
    End Function
    ''' <summary>
    ''' Renders a grid to a string and wraps it in a paragraph; the caller is responsible for
    ''' binding and styling it first.
    ''' </summary>
    Private Function FuncCreateTabFromDG(ByVal oDG As DataGrid) As String
        Dim oStringWriter As New System.IO.StringWriter
        Dim oHTML As New System.Web.UI.HtmlTextWriter(oStringWriter)
        oDG.RenderControl(oHTML)
        oHTML.Flush()
        Return "<p>" & oStringWriter.ToString & "</p>"
    End Function
    ''' <summary>
    ''' Shared no-data message for the tab methods. Several grid methods instead return the sentence
    ''' "Currently No Data Is Available" or an empty string.
    ''' </summary>
    Private Function FuncEmptyTab() As String
        Return "<p>Currently No Data Available for this Tab </p>"
    End Function
End Class
