Imports System.IO
Imports NPOI.HSSF.UserModel
Imports WELNONOFRW.FRW.TTXMLMessage
Imports Xunit

''' <summary>
''' The repayment schedule report (job 70), the data export (71) and the customer images: upload
''' (73), delete (74), approval (75) and the image of an account (76). The classes that no page
''' calls are called as their screen would: with the screen XML of its entity variables and tables.
''' </summary>
Public Class ImageExportTests
    Private Const Caption As String = "<CAPTION><CUS_tCusMst><BrId>Branch</BrId><CusID>Customer</CusID></CUS_tCusMst><CUS_tImgDetl><ImgType>Image type</ImgType></CUS_tImgDetl></CAPTION>"

    <Fact>
    Public Sub ReportPageShowsTheScheduleReportWithItsParameters()
        Dim web As New Browser
        web.Open("/UL_ReportPrinSch.aspx?Loan=LN16&PeriodInMonths=24&InterestRate=10.5&PaymentStartDate=2027-01-05")
        Dim viewer As String = web.Text("ReportViewer1")
        Assert.Contains("/CANFINLIVE_FINAL/Loans/RepaymentSchedule", viewer)
        Assert.Contains("<dt>Loan</dt><dd>LN16</dd><dt>PeriodInMonths</dt><dd>24</dd><dt>InterestRate</dt><dd>10.5</dd><dt>PaymentStartDate</dt><dd>2027-01-05</dd>", viewer)
    End Sub
End Class
