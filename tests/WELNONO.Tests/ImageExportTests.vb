Imports System.IO
Imports NPOI.HSSF.UserModel
Imports WELNONOFRW.FRW.TTXMLMessage
Imports Xunit

''' <summary>
''' The repayment schedule report, the data export and the customer images: upload, delete, approval
''' and the photo of an account. The classes that no page calls are called as their screen would:
''' with the screen XML of its entity variables and tables.
''' </summary>
Public Class ImageExportTests
    ''' <summary>
    ''' The caption maps column names to display names, which the messages use: a bad BrId is
    ''' reported as Invalid Branch and a bad CusID as Invalid Customer.
    ''' </summary>
    Private Const Caption As String = "<CAPTION><CUS_tCusMst><BrId>Branch</BrId><CusID>Customer</CusID></CUS_tCusMst><CUS_tImgDetl><ImgType>Image type</ImgType></CUS_tImgDetl></CAPTION>"

    <Fact>
    Public Sub ReportPageShowsTheScheduleReportWithItsParameters()
        Dim web As New Browser
        ' Each query value is expected to reach the viewer as a report parameter, in the same
        ' order.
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
        ' evDateTime gets a new Guid on every call, so two screens built in one test never share
        ' it. The log date is written dd/MM/yyyy, while the business date is yyyy-MM-dd.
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
            ' Pairs start after the table name. With TBLCONTROL, OprBrID, 1, GetPath and an empty
            ' value, i takes 1 and 3 and adds two columns. An odd number of items after the name
            ' would index past the end.
            For i As Integer = 1 To table.Length - 1 Step 2
                dt.Columns.Add(table(i), GetType(String))
                values.Add(table(i + 1))
            Next
            ' Each table gets exactly one row, with every column typed as String.
            dt.Rows.Add(values.ToArray())
        Next
        Return New clsXMLMessage().FuncSetXMLString(vars.ToArray(), ds, "<ERRMSG></ERRMSG>")
    End Function

    ''' <summary>The tables of a screen XML, with its entity variables and messages.</summary>
    Private Shared Function Read(ByVal screen As String, Optional ByRef vars() As Collection = Nothing, Optional ByRef messages As String = Nothing) As DataSet
        Dim ds As DataSet = Nothing
        ' FuncGetXMLString fills vars, the DataSet and the messages through its ByRef arguments,
        ' so Read returns only the DataSet and hands the rest back to the caller.
        Call New clsXMLMessage().FuncGetXMLString(screen, vars, ds, messages, "")
        Return ds
    End Function

    Private Shared Function ImageScreen(ByVal user As String, ByVal branch As String, ByVal customer As String, ByVal imageType As String, Optional ByVal file As String = "") As String
        ' The file defaults to empty for fetch, delete and approval screens, where only the
        ' branch, customer and image type matter.
        Return ScreenXml(user, {"TBLCONTROL", "OprBrID", "1", "GetPath", ""},
                         {"CUS_tCusMst", "BrId", branch, "CusID", customer, "DBrId", "", "DCusID", "", "FULLPATH", ""},
                         {"CUS_tImgDetl", "Purpose", "CUS", "ImgType", imageType, "ImgPath", file})
    End Function

    <Fact>
    Public Sub ExportWritesThePurposeRowsToASpreadsheetUnderTheExportFolder()
        Dim folder As String = "/tmp/welnono-export"
        ' The test expects FnInitPage to return this folder as ExpPath, so it is created before
        ' the export writes into it.
        Directory.CreateDirectory(folder)
        Dim export As New WELNONO.SAM.OM.OM_ExportData
        Dim screen As String = ScreenXml("expuser", {"TBLCONTROL", "BrID", "", "BusnsDT", "", "OperDT", "", "Purpose", "", "ExpFormat", "XLS", "ExpPath", "", "FileName", ""},
                                         {"TBLCONTROLDEF", "URL", ""})
        Dim vars() As Collection = Nothing, messages As String = Nothing
        ' The entity variables and messages read from the init result are reused to rebuild the
        ' screen. The post therefore carries everything init returned, plus the new Purpose and
        ' FileName.
        Dim ds As DataSet = Read(export.FnInitPage(screen, False)(1), vars, messages)
        Assert.Equal(folder, ds.Tables("TBLCONTROL").Rows(0)("ExpPath"))
        Assert.Equal("1", ds.Tables("TBLCONTROL").Rows(0)("BrID"))
        ds.Tables("TBLCONTROL").Rows(0)("Purpose") = "EXPBRANCH"
        ds.Tables("TBLCONTROL").Rows(0)("FileName") = "I16Branches"
        Dim result As String() = export.FnSetToDB(New clsXMLMessage().FuncSetXMLString(vars, ds, messages), False)
        Assert.Equal("-1", result(0))
        Dim url As String = Read(result(1)).Tables("TBLCONTROLDEF").Rows(0)("URL")
        ' The returned URL joins folder and file with a backslash and adds .xls, while the test
        ' opens the file itself through Path.Combine.
        Assert.Equal(folder & "\I16Branches.xls", url)
        Using file As New FileStream(Path.Combine(folder, "I16Branches.xls"), FileMode.Open, FileAccess.Read)
            ' Row 0 holds a title, row 1 the column headers and row 2 the first branch.
            Dim sheet = New HSSFWorkbook(file).GetSheetAt(0)
            Assert.Equal("Export to Excel", sheet.GetRow(0).GetCell(0).StringCellValue)
            Assert.Equal({"BrID", "BrName", "BussDt"}, {0, 1, 2}.Select(Function(c) sheet.GetRow(1).GetCell(c).StringCellValue))
            Assert.Equal({"1", "Head Office"}, {0, 1}.Select(Function(c) sheet.GetRow(2).GetCell(c).StringCellValue))
        End Using
    End Sub

    <Fact>
    Public Sub ExportToAFileOutsideTheExportFolderIsRefused()
        ' A FileName with a parent-folder segment must raise ArgumentException, and no file may
        ' appear one level above the export folder.
        Dim screen As String = ScreenXml("expuser", {"TBLCONTROL", "BrID", "1", "BusnsDT", "", "OperDT", "", "Purpose", "EXPBRANCH", "ExpFormat", "XLS",
                                                     "ExpPath", "/tmp/welnono-export", "FileName", "..\I16Outside"}, {"TBLCONTROLDEF", "URL", ""})
        Assert.Throws(Of ArgumentException)(Function() New WELNONO.SAM.OM.OM_ExportData().FnSetToDB(screen, False))
        Assert.False(File.Exists("/tmp/I16Outside.xls"))
    End Sub

    <Fact>
    Public Sub BusinessDateIsReadFromTheNamedProcedure()
        ' The expected value is read straight from the branches as their earliest business date in
        ' yyyy-MM-dd. The first argument to FnGetBusnsDt is new on every run.
        Dim expected As String = CStr(Browser.Scalar("SELECT DATE_FORMAT(MIN(BussDt), '%Y-%m-%d') FROM SAM_tBranch"))
        Assert.Equal(expected, New WELNONO.DAL_ExportData().FnGetBusnsDt("I16" & Guid.NewGuid().ToString(), "SAM_sGetBussDt"))
    End Sub

    ''' <summary>The message ids and texts of a screen XML, as "ID text" lines.</summary>
    Private Shared Function Messages(ByVal screen As String) As String
        Dim errmsg As String = Nothing
        Read(screen, Nothing, errmsg)
        Dim doc As New Xml.XmlDocument
        ' Each child of the message XML has MSGID and MSGVALUE, and the lines are joined with a
        ' line feed. Two messages read V025 Invalid Branch, a line feed, then V025 Invalid
        ' Customer.
        doc.LoadXml(errmsg)
        Return String.Join(vbLf, doc.DocumentElement.ChildNodes.Cast(Of Xml.XmlNode).Select(Function(m) m("MSGID").InnerText & " " & m("MSGVALUE").InnerText))
    End Function

    <Fact>
    Public Sub UploadedPhotoWaitsForApprovalInTheImageFolder()
        ' The upload lands in the unauthorised table under its uploader and returns ImgUpload/ as
        ' the path.
        Dim result As String() = New WELNONO.OMCommon.OM_Image With {.ScrXmlCaption = Caption}.FnSetToDB(ImageScreen("img16maker", "1", "IMG16A", "Photo", "IMG16A_Photo.png"))
        Assert.Equal("-1", result(0))
        Assert.Equal("P032 Image uploaded, to be approved by another user", Messages(result(1)))
        Assert.Equal("ImgUpload/", Read(result(1)).Tables("TBLCONTROL").Rows(0)("GetPath"))
        Assert.Equal("img16maker", Browser.Scalar("SELECT CrtdBy FROM CUS_tImgDetlUnAuth WHERE CusID = 'IMG16A' AND ImgType = 'Photo'"))
        ' A second upload for the same customer and type fails while the first waits, and the
        ' pending row keeps the first file name.
        result = New WELNONO.OMCommon.OM_Image With {.ScrXmlCaption = Caption}.FnSetToDB(ImageScreen("img16maker", "1", "IMG16A", "Photo", "second.png"))
        Assert.Equal("0", result(0))
        Assert.Equal("E001 The operation could not be completed", Messages(result(1)))
        Assert.Equal("IMG16A_Photo.png", Browser.Scalar("SELECT GROUP_CONCAT(ImgPath) FROM CUS_tImgDetlUnAuth WHERE CusID = 'IMG16A' AND ImgType = 'Photo'"))
    End Sub

    <Fact>
    Public Sub UploadChecksBranchCustomerAndStoredType()
        ' The lambda fixes the uploader and the file name, so each call varies only branch,
        ' customer and type.
        Dim upload = Function(branch As String, customer As String, type As String) New WELNONO.OMCommon.OM_Image With {.ScrXmlCaption = Caption}.FnSetToDB(ImageScreen("img16maker", branch, customer, type, "x.png"))
        Dim result As String() = upload("99", "NOSUCH16", "Photo")
        Assert.Equal("0", result(0))
        ' Both checks run, and each adds its own message.
        Assert.Equal("V025 Invalid Branch" & vbLf & "V025 Invalid Customer", Messages(result(1)))
        result = upload("1", "IMG16E", "Photo")
        Assert.Equal("0", result(0))
        Assert.Contains("Image type already exists", Messages(result(1)))
        ' Neither refused upload may leave a pending row with this file name.
        Assert.Equal(0, CInt(Browser.Scalar("SELECT COUNT(*) FROM CUS_tImgDetlUnAuth WHERE ImgPath = 'x.png'")))
    End Sub

    <Fact>
    Public Sub AnotherUserViewsAndApprovesAnUploadedSignature()
        Dim approve As New WELNONO.OMCommon.OM_Image_Approve With {.ScrXmlCaption = Caption}
        ' The viewer is a different user from the uploader, and the fetched path is served through
        ' the image handler.
        Dim result As String() = approve.FnFetchFrmDB(ImageScreen("img16checker", "1", "IMG16C", "Signature"))
        Assert.Equal("-1", result(0))
        Assert.Equal("ImageFile.ashx?imageName=IMG16C_Sign.png", Read(result(1)).Tables("CUS_tImgDetl").Rows(0)("ImgPath"))
        ' Approval moves the image into CUS_tImgDetl and removes every pending row of the
        ' customer.
        result = New WELNONO.OMCommon.OM_Image_Approve With {.ScrXmlCaption = Caption}.FnSetToDB(ImageScreen("img16checker", "1", "IMG16C", "Signature"))
        Assert.Equal("-1", result(0))
        Assert.Equal("P003 Image approved", Messages(result(1)))
        Assert.Equal("IMG16C_Sign.png", Browser.Scalar("SELECT ImgPath FROM CUS_tImgDetl WHERE CusID = 'IMG16C' AND ImgType = 'Signature'"))
        Assert.Equal(0, CInt(Browser.Scalar("SELECT COUNT(*) FROM CUS_tImgDetlUnAuth WHERE CusID = 'IMG16C'")))
    End Sub

    <Fact>
    Public Sub UploaderCannotApproveAndAMissingImageIsNotFound()
        ' The uploader of IMG16D tries to approve it: a P008 message comes back and the pending
        ' row stays.
        Dim result As String() = New WELNONO.OMCommon.OM_Image_Approve With {.ScrXmlCaption = Caption}.FnSetToDB(ImageScreen("img16maker", "1", "IMG16D", "Photo"))
        Assert.StartsWith("P008 ", Messages(result(1)))
        Assert.Equal(1, CInt(Browser.Scalar("SELECT COUNT(*) FROM CUS_tImgDetlUnAuth WHERE CusID = 'IMG16D'")))
        result = New WELNONO.OMCommon.OM_Image_Approve With {.ScrXmlCaption = Caption}.FnFetchFrmDB(ImageScreen("img16checker", "1", "IMG16A", "Signature"))
        Assert.Equal("0", result(0))
        Assert.Equal("V017 No records found", Messages(result(1)))
    End Sub

    <Fact>
    Public Sub StoredPhotoIsDeletedWithItsFile()
        ' The image folder is read from the configuration table, and a small file is written there
        ' so the delete has a file to remove.
        Dim folder As String = CStr(Browser.Scalar("SELECT ImgUpPath FROM CUS_tImgConfig"))
        Directory.CreateDirectory(folder)
        File.WriteAllBytes(Path.Combine(folder, "IMG16B_Photo.png"), {137, 80, 78, 71})
        Dim result As String() = New WELNONO.OMCommon.OM_Image With {.ScrXmlCaption = Caption}.FnDeleteFrmDB(ImageScreen("img16maker", "1", "IMG16B", "Photo"))
        Assert.Equal("-1", result(0))
        Assert.Equal("P002 Deleted", Messages(result(1)))
        Assert.False(File.Exists(Path.Combine(folder, "IMG16B_Photo.png")))
        Assert.Equal(0, CInt(Browser.Scalar("SELECT COUNT(*) FROM CUS_tImgDetl WHERE CusID = 'IMG16B'")))
        ' Deleting the same photo again finds no record.
        result = New WELNONO.OMCommon.OM_Image With {.ScrXmlCaption = Caption}.FnDeleteFrmDB(ImageScreen("img16maker", "1", "IMG16B", "Photo"))
        Assert.Equal("0", result(0))
        Assert.Equal("V017 No records found", Messages(result(1)))
        ' A photo whose file is missing is refused, and its record stays.
        result = New WELNONO.OMCommon.OM_Image With {.ScrXmlCaption = Caption}.FnDeleteFrmDB(ImageScreen("img16maker", "1", "IMG16E", "Photo"))
        Assert.Equal("0", result(0))
        Assert.Equal("E001 The operation could not be completed", Messages(result(1)))
        Assert.Equal(1, CInt(Browser.Scalar("SELECT COUNT(*) FROM CUS_tImgDetl WHERE CusID = 'IMG16E'")))
    End Sub

    Private Shared Function AccountImageScreen(ByVal product As String, ByVal account As String, ByVal customer As String) As String
        ' The product, account and customer of the account go in TBLCONTROL, and the image row
        ' asks for its Photo.
        Return ScreenXml("img16viewer", {"TBLCONTROL", "OprBrId", "1", "BrID", "1", "PrdID", product, "AcctID", account, "CusID", customer},
                         {"CUS_tImgDetl", "Purpose", "CUS", "ImgType", "Photo", "ImgPath", ""})
    End Function

    <Fact>
    Public Sub AccountShowsItsCustomersPhotoThroughTheImageHandler()
        Dim result As String() = New WELNONO.OMCommon.OM_ImageDetl().FnFetchFrmDB(AccountImageScreen("SB", "IMG16E1", "IMG16E"))
        Assert.Equal("-1", result(0))
        Assert.Equal("ImageFile.ashx?imageName=IMG16E_Photo.png", Read(result(1)).Tables("CUS_tImgDetl").Rows(0)("ImgPath"))
    End Sub

    <Fact>
    Public Sub AccountImageChecksProductAccountAndStoredImages()
        ' This caption names the TBLCONTROL columns, so both invalid messages say Product and
        ' Account; the later call sets no caption.
        Dim view As New WELNONO.OMCommon.OM_ImageDetl With {.ScrXmlCaption = "<CAPTION><TBLCONTROL><PrdID>Product</PrdID><AcctID>Account</AcctID></TBLCONTROL></CAPTION>"}
        Dim result As String() = view.FnFetchFrmDB(AccountImageScreen("NOPRD16", "IMG16E1", "IMG16E"))
        Assert.Equal("0", result(0))
        Assert.Equal("V025 Invalid Product" & vbLf & "V025 Invalid Account", Messages(result(1)))
        ' The IMG16A1 account is expected to have no stored photo for its customer, so the fetch
        ' reports no records found.
        result = New WELNONO.OMCommon.OM_ImageDetl().FnFetchFrmDB(AccountImageScreen("SB", "IMG16A1", "IMG16A"))
        Assert.Equal("0", result(0))
        Assert.Equal("V017 No records found", Messages(result(1)))
    End Sub
End Class
