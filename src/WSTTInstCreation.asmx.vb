Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System

<System.Web.Services.WebService(Namespace:="http://tempuri.org/THEMEPROCBS/WSTTInstCreation")> _
    Public Class WSTTInstCreation
    Inherits System.Web.Services.WebService

    Dim objCmnCls As New clsUIFunctions
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        'Add your own initialization code after the InitializeComponent() call
    End Sub

    'Required by the Web Services Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Web Services Designer
    'It can be modified using the Web Services Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Every input is passed on to FnGetInterestPayment as a string, unchanged and in the same
    ''' order.
    ''' </summary>
    <WebMethod()> Public Function FnAutoGetInterestValues(ByVal ProductId As String, ByVal AccOpDate As String, ByVal AccEffDate As String, ByVal DeptAmt As String, ByVal PerInMonths As String, ByVal PerInDays As String, ByVal InterestDevPer As String, ByVal IntRepayFreq As String, ByVal IntCalType As String, ByVal IntProdDays As String, ByVal IntDeviation As String, ByVal SplRates As String) As String
        Dim strArray(2) As String
        Dim strInterestvalue As String
        Try
            strArray(0) = objCmnCls.FnGetInterestPayment(ProductId, AccOpDate, AccEffDate, DeptAmt, PerInMonths, PerInDays, InterestDevPer, IntRepayFreq, IntCalType, IntProdDays, IntDeviation, SplRates)
            ' A result of "0" leaves strInterestvalue unset, so the caller gets Nothing instead of
            ' "0".
            If strArray(0) <> "0" Then
                strInterestvalue = strArray(0).ToString()
            End If
            Return strInterestvalue
        Catch ex As Exception
            ' Rethrows with the original stack trace, and ASMX returns it to the client as a SOAP
            ' fault.
            Throw
        End Try
    End Function

End Class
