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

    ''' <summary>
    ''' The screen XML: the entity variables of user, branch and language, and one row of each table
    ''' given as its name followed by column/value pairs.
    ''' </summary>
    Private Shared Function ScreenXml(ByVal user As String, ByVal ParamArray tables()() As String) As String
        Dim vars As New List(Of Collection)
        For Each pair As String() In {({"evUsrId", user}), ({"evMnuId", "CUSIMG"}), ({"evScrId", "CUSIMG"}), ({"evBrId", "1"}),
                                      ({"evUsrBrwLang", "en-US"}), ({"evLogDt", Format(Today, "dd/MM/yyyy")}),
                                      ({"evBusnsDt", Format(Today, "yyyy-MM-dd")}), ({"evDateTime", Guid.NewGuid().ToString()})}
            Dim var As New Collection
            var.Add(pair(1), "INNERTEXT")
            var.Add(pair(0), "NAME")
            vars.Add(var)
        Next
        Dim ds As New DataSet
        For Each table As String() In tables
            Dim dt As DataTable = ds.Tables.Add(table(0))
            Dim values As New List(Of Object)
            For i As Integer = 1 To table.Length - 1 Step 2
                dt.Columns.Add(table(i), GetType(String))
                values.Add(table(i + 1))
            Next
            dt.Rows.Add(values.ToArray())
        Next
        Return New clsXMLMessage().FuncSetXMLString(vars.ToArray(), ds, "<ERRMSG></ERRMSG>")
    End Function

    ''' <summary>The tables of a screen XML, with its entity variables and messages.</summary>
    Private Shared Function Read(ByVal screen As String, Optional ByRef vars() As Collection = Nothing, Optional ByRef messages As String = Nothing) As DataSet
        Dim ds As DataSet = Nothing
        Call New clsXMLMessage().FuncGetXMLString(screen, vars, ds, messages, "")
        Return ds
    End Function

    <Fact>
    Public Sub ExportWritesThePurposeRowsToASpreadsheetUnderTheExportFolder()
        Dim folder As String = "/tmp/welnono-export"
        Directory.CreateDirectory(folder)
        Dim export As New WELNONO.SAM.OM.OM_ExportData
        Dim screen As String = ScreenXml("expuser", {"TBLCONTROL", "BrID", "", "BusnsDT", "", "OperDT", "", "Purpose", "", "ExpFormat", "XLS", "ExpPath", "", "FileName", ""},
                                         {"TBLCONTROLDEF", "URL", ""})
        Dim vars() As Collection = Nothing, messages As String = Nothing
        Dim ds As DataSet = Read(export.FnInitPage(screen, False)(1), vars, messages)
        Assert.Equal(folder, ds.Tables("TBLCONTROL").Rows(0)("ExpPath"))
        Assert.Equal("1", ds.Tables("TBLCONTROL").Rows(0)("BrID"))
        ds.Tables("TBLCONTROL").Rows(0)("Purpose") = "EXPBRANCH"
        ds.Tables("TBLCONTROL").Rows(0)("FileName") = "I16Branches"
        Dim result As String() = export.FnSetToDB(New clsXMLMessage().FuncSetXMLString(vars, ds, messages), False)
        Assert.Equal("-1", result(0))
        Dim url As String = Read(result(1)).Tables("TBLCONTROLDEF").Rows(0)("URL")
        Assert.Equal(folder & "\I16Branches.xls", url)
        Using file As New FileStream(Path.Combine(folder, "I16Branches.xls"), FileMode.Open, FileAccess.Read)
            Dim sheet = New HSSFWorkbook(file).GetSheetAt(0)
            Assert.Equal("Export to Excel", sheet.GetRow(0).GetCell(0).StringCellValue)
            Assert.Equal({"BrID", "BrName", "BussDt"}, {0, 1, 2}.Select(Function(c) sheet.GetRow(1).GetCell(c).StringCellValue))
            Assert.Equal({"1", "Head Office"}, {0, 1}.Select(Function(c) sheet.GetRow(2).GetCell(c).StringCellValue))
        End Using
    End Sub

    <Fact>
    Public Sub ExportToAFileOutsideTheExportFolderIsRefused()
        Dim screen As String = ScreenXml("expuser", {"TBLCONTROL", "BrID", "1", "BusnsDT", "", "OperDT", "", "Purpose", "EXPBRANCH", "ExpFormat", "XLS",
                                                     "ExpPath", "/tmp/welnono-export", "FileName", "..\I16Outside"}, {"TBLCONTROLDEF", "URL", ""})
        Assert.Throws(Of ArgumentException)(Function() New WELNONO.SAM.OM.OM_ExportData().FnSetToDB(screen, False))
        Assert.False(File.Exists("/tmp/I16Outside.xls"))
    End Sub

    <Fact>
    Public Sub BusinessDateIsReadFromTheNamedProcedure()
        Dim expected As String = CStr(Browser.Scalar("SELECT DATE_FORMAT(MIN(BussDt), '%Y-%m-%d') FROM SAM_tBranch"))
        Assert.Equal(expected, New WELNONO.DAL_ExportData().FnGetBusnsDt("I16" & Guid.NewGuid().ToString(), "SAM_sGetBussDt"))
    End Sub
End Class
