' Displays a loan repayment schedule report rendered on a remote report server, passing it four
' values read from the page's query string.
Imports Microsoft.Reporting.WebForms


Public Class UL_ReportPrinSch
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, but the report is set up and parameters are applied only on the
    ''' first load, not on postbacks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim LoanParam As String
        Dim PaymentStartDateParam As String
        Dim PeriodInMonthsParam As String
        Dim InterestRateParam As String

        ' A missing query key yields Nothing, and every value goes to the report as a raw string
        ' without parsing here.
        LoanParam = Request.QueryString("Loan")
        PeriodInMonthsParam = Request.QueryString("PeriodInMonths")
        InterestRateParam = Request.QueryString("InterestRate")
        PaymentStartDateParam = Request.QueryString("PaymentStartDate")

        If Not IsPostBack Then
            ReportViewer1.Visible = True
            ReportViewer1.Width = 1000
            ReportViewer1.Height = 920
            ' In remote mode the report server renders the report, and the page only supplies its
            ' location and parameters.
            ReportViewer1.ProcessingMode = Microsoft.Reporting.WebForms.ProcessingMode.Remote
            ReportViewer1.ServerReport.ReportServerUrl = New System.Uri("http://reportdb.example/reportserver")
            ReportViewer1.ServerReport.ReportPath = "/CANFINLIVE_FINAL/Loans/RepaymentSchedule"

            ' A VB array bound of 3 gives four slots, indices 0 to 3, one per report parameter.
            Dim reportParameters(3) As ReportParameter
            reportParameters(0) = New ReportParameter("Loan", LoanParam)
            reportParameters(1) = New ReportParameter("PeriodInMonths", PeriodInMonthsParam)
            reportParameters(2) = New ReportParameter("InterestRate", InterestRateParam)
            reportParameters(3) = New ReportParameter("PaymentStartDate", PaymentStartDateParam)

            ' Parameters are set before Refresh so the first render uses them, and each name must
            ' match a parameter the report defines.
            ReportViewer1.ServerReport.SetParameters(reportParameters)

            ReportViewer1.ShowCredentialPrompts = False
            ' With prompts hidden, users cannot edit values in the viewer, so the query string is
            ' the only input.
            ReportViewer1.ShowParameterPrompts = False
            ReportViewer1.ServerReport.Refresh()
        End If

    End Sub

End Class
