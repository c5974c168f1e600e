Imports System.Web
Imports System.Web.Services
Imports System
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Diagnostics
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Security.Principal


Imports System.Globalization
Imports WELNONO.SAM
''' <summary>
''' Builds an Excel workbook from XML passed in the fileName request value, one sheet per section,
''' streams it to the client as an .xls attachment, then deletes the temporary file and ends any
''' Excel process started after the request began.
''' </summary>
Public Class PrdConfigExcel
    Implements System.Web.IHttpHandler

    ''' <summary>
    ''' Holds the IDs of Excel processes that were already running when the request began;
    ''' CheckExcellProcesses fills it and KillExcel reads it, and because IsReusable is False each
    ''' request gets its own handler and its own table.
    ''' </summary>
    Dim myHashtable As New Hashtable

    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest

        Dim objSec As New ClsSecurity()
        Dim oldCulture As CultureInfo
        Dim currentThread As Thread = Thread.CurrentThread
        oldCulture = currentThread.CurrentCulture

        Dim xlRange As Excel.Range
        Dim wbsheet As Excel._Worksheet
        Dim workbook As Excel._Workbook
        Dim App As Excel.Application
        Dim strpath As String
        Dim elem As XmlElement
        Dim doc As XmlDocument
        Dim checkNodes As XmlNodeList
        Dim nodeAttr As XmlAttribute
        Dim tempnodeAttr As XmlAttribute
        Dim tempnodeAttr2 As XmlAttribute
        Dim tempnodeAttr3 As XmlAttribute
        Dim tempnodeAttr4 As XmlAttribute
        Dim tempnodeAttr5 As XmlAttribute
        Dim xNode As XmlNode
        Dim curAttr As XmlAttribute
        Dim nCtr As Integer

        Dim tempnodeAttr6 As XmlAttribute
        Dim nCtr2 As Integer
        Dim xNode2 As XmlNode
        Dim curAttr2 As XmlAttribute

        Dim tempnodeAttr7 As XmlAttribute
        Dim nCtr3 As Integer
        Dim xNode3 As XmlNode
        Dim curAttr3 As XmlAttribute


        Try
            ' The process snapshot has to be taken before Excel.Application is created below,
            ' otherwise the new Excel process would be recorded as pre-existing and KillExcel
            ' would leave it running.
            System.GC.Collect()
            CheckExcellProcesses()

            ' Logon here is matched by the same IsImpersonation check and Logoff in Finally, so
            ' the identity change is undone even when building the workbook fails.
            If objSec.IsImpersonation(WindowsIdentity.GetCurrent().Name) = True Then
                objSec.Logon(Global_asax.MachineName)
            End If

            ' Excel calls run under en-US, and the culture saved in oldCulture is put back in
            ' Finally whatever happens.
            currentThread.CurrentCulture = New CultureInfo("en-US")



            Dim fName As String

            ' The URL-decoded value is the XML text itself, not a path; it is parsed with LoadXml
            ' further down.
            fName = System.Web.HttpUtility.UrlDecode(context.Request.Params("fileName").ToString)
            Dim clsid As System.Guid = New System.Guid("00024500-0000-0000-C000-000000000046")

            App = New Excel.Application
            App.Visible = False

            ' Add a new workbook.
            workbook = App.Workbooks.Add()
            workbook = App.Workbooks.Add
            ' Get the table.

            wbsheet = workbook.ActiveSheet
            ' The third argument is a count, so eight worksheets are added and Sheets(1) through
            ' Sheets(8) all exist for the eight sections filled below.
            workbook.Sheets.Add(, , 8)

            doc = New XmlDocument
            ' With no resolver, DTDs or entities that point at external resources are not fetched
            ' while the XML is parsed.
            doc.XmlResolver = Nothing
            doc.LoadXml(fName)
            ' Get the root element.
            elem = doc.DocumentElement

            '===============================================================================
            '=Start Fill Values in sheets=================================================
            '===============================================================================
            '-------------------------------------------------------------------------------
            '-------------------------------------------------------------------------------

            wbsheet = CType(workbook.Sheets(1), Excel._Worksheet)
            ' Each section expects at least one element with its tag; with none, checkNodes(0) is
            ' Nothing, reading its Attributes throws, and the exception is rethrown after Finally
            ' has cleaned up.
            checkNodes = elem.GetElementsByTagName("General")
            wbsheet.Name = "General"
            ' Key/value layout: row 1 holds the two headings, and each attribute of the first
            ' General element gets its own row below, name in column A and value in column B; any
            ' further General elements are ignored.
            wbsheet.Cells(1, 1) = "Columns"
            wbsheet.Cells(1, 2) = "values"
            Dim intSL As Integer
            intSL = 2
            Dim TOName As String
            TOName = checkNodes(0).Attributes("PrdShrtDesc").Value
            ' Characters not allowed in file names become underscores, so a PrdShrtDesc of A/B
            ' turns into A_B before the day-month-year date and .xls are appended.
            For Each invalidChar As Char In IO.Path.GetInvalidFileNameChars()
                TOName = TOName.Replace(invalidChar, "_"c)
            Next
            Dim sFileName As String
            sFileName = TOName & System.DateTime.Now.ToString("dd-MM-yyyy") & ".xls"

            ' The workbook is saved under the Internet cache folder with the same name as the
            ' download; an existing file at that path is deleted first so SaveAs does not run into
            ' it.
            strpath = System.Environment.GetFolderPath(Environment.SpecialFolder.InternetCache) & "\" & TOName & System.DateTime.Now.ToString("dd-MM-yyyy") & ".xls"

            If (IO.File.Exists(strpath)) Then
                IO.File.Delete(strpath)
            End If

            For Each nodeAttr In checkNodes(0).Attributes
                ' Process the entries.
                wbsheet.Cells(intSL, 1) = nodeAttr.Name
                ' A leading apostrophe makes Excel store the value as text, so a value such as
                ' 00125 keeps its leading zeros and does not become the number 125.
                wbsheet.Cells(intSL, 2) = "'" & nodeAttr.Value
                intSL = intSL + 1
            Next

            '-------------------------------------------------------------------------------
            '-FILL INTEREST RATE PARAMETERS-------------------------------------------------
            '-------------------------------------------------------------------------------
            wbsheet = CType(workbook.Sheets(2), Excel._Worksheet)
            ' Same key/value layout as General; InterestParameter, TenureInformation and
            ' SpecialFeatures each read only their first element onto sheets 2, 3 and 4.
            checkNodes = elem.GetElementsByTagName("InterestParameter")
            wbsheet.Name = "InterestParameter"
            wbsheet.Cells(1, 1) = "Columns"
            wbsheet.Cells(1, 2) = "values"
            intSL = 2
            For Each tempnodeAttr In checkNodes(0).Attributes
                ' Process the entries.

                wbsheet.Cells(intSL, 1) = tempnodeAttr.Name
                wbsheet.Cells(intSL, 2) = "'" & tempnodeAttr.Value
                intSL = intSL + 1
            Next

            '-------------------------------------------------------------------------------
            '-FILL TENURE INFORMATION-------------------------------------------------------
            '-------------------------------------------------------------------------------
            wbsheet = CType(workbook.Sheets(3), Excel._Worksheet)
            checkNodes = elem.GetElementsByTagName("TenureInformation")
            wbsheet.Name = "TenureInformation"
            wbsheet.Cells(1, 1) = "Columns"
            wbsheet.Cells(1, 2) = "values"
            intSL = 2
            For Each tempnodeAttr2 In checkNodes(0).Attributes
                ' Process the entries.

                wbsheet.Cells(intSL, 1) = tempnodeAttr2.Name
                wbsheet.Cells(intSL, 2) = "'" & tempnodeAttr2.Value
                intSL = intSL + 1
            Next

            '-------------------------------------------------------------------------------
            '-FILL SPECIAL FEATURES---------------------------------------------------------
            '-------------------------------------------------------------------------------
            wbsheet = CType(workbook.Sheets(4), Excel._Worksheet)
            checkNodes = elem.GetElementsByTagName("SpecialFeatures")
            wbsheet.Name = "SpecialFeatures"
            wbsheet.Cells(1, 1) = "Columns"
            wbsheet.Cells(1, 2) = "values"
            intSL = 2
            For Each tempnodeAttr3 In checkNodes(0).Attributes
                ' Process the entries.

                wbsheet.Cells(intSL, 1) = tempnodeAttr3.Name
                wbsheet.Cells(intSL, 2) = "'" & tempnodeAttr3.Value
                intSL = intSL + 1
            Next

            '-------------------------------------------------------------------------------
            '-FILL GENERAL LEDGER LINK------------------------------------------------------
            '-------------------------------------------------------------------------------
            wbsheet = CType(workbook.Sheets(5), Excel._Worksheet)
            checkNodes = elem.GetElementsByTagName("GeneralLedgerLink")
            wbsheet.Name = "GeneralLedgerLink"

            '---FILL COLUMN HEADING-------------------------------
            intSL = 1

            ' Tabular layout: the row 1 headings are the attribute names of the first
            ' GeneralLedgerLink element, one per column in document order.
            For Each tempnodeAttr4 In checkNodes(0).Attributes
                wbsheet.Cells(1, intSL) = tempnodeAttr4.Name
                intSL = intSL + 1
            Next

            '---FILL VALUES--------------------------------------
            intSL = 2

            ' Each matching element becomes one row from row 2 down, and its values are placed by
            ' attribute position, not by name, so columns line up only when all elements list
            ' their attributes in the same order; two elements with attributes Code and Acct give
            ' headings in row 1 and data in rows 2 and 3.
            For Each xNode3 In checkNodes

                nCtr3 = 1
                For Each curAttr3 In xNode3.Attributes
                    wbsheet.Cells(intSL, nCtr3) = "'" & curAttr3.Value
                    nCtr3 = nCtr3 + 1
                Next
                intSL = intSL + 1
            Next

            '-------------------------------------------------------------------------------
            '-FILL Interest Rate Details----------------------------------------------------
            '-------------------------------------------------------------------------------

            wbsheet = CType(workbook.Sheets(6), Excel._Worksheet)
            ' InterestRateDetails, ChargeDetails and SpecialRate repeat the heading-then-rows
            ' layout on sheets 6, 7 and 8.
            checkNodes = elem.GetElementsByTagName("InterestRateDetails")
            wbsheet.Name = "InterestRateDetails"

            '---FILL COLUMN HEADING-------------------------------
            intSL = 1

            For Each tempnodeAttr6 In checkNodes(0).Attributes
                wbsheet.Cells(1, intSL) = tempnodeAttr6.Name
                intSL = intSL + 1
            Next

            '---FILL VALUES--------------------------------------
            intSL = 2

            For Each xNode In checkNodes

                nCtr = 1
                For Each curAttr In xNode.Attributes
                    wbsheet.Cells(intSL, nCtr) = "'" & curAttr.Value
                    nCtr = nCtr + 1
                Next
                intSL = intSL + 1
            Next

            '-------------------------------------------------------------------------------'-
            '-FILL Charge Details----------------------------------------------------
            '-------------------------------------------------------------------------------

            wbsheet = CType(workbook.Sheets(7), Excel._Worksheet)
            checkNodes = elem.GetElementsByTagName("ChargeDetails")
            wbsheet.Name = "ChargeDetails"

            '---FILL COLUMN HEADING-------------------------------
            intSL = 1

            For Each tempnodeAttr5 In checkNodes(0).Attributes
                wbsheet.Cells(1, intSL) = tempnodeAttr5.Name
                intSL = intSL + 1
            Next

            '---FILL VALUES--------------------------------------
            intSL = 2

            For Each xNode2 In checkNodes

                nCtr2 = 1
                For Each curAttr2 In xNode2.Attributes
                    wbsheet.Cells(intSL, nCtr2) = "'" & curAttr2.Value
                    nCtr2 = nCtr2 + 1
                Next
                intSL = intSL + 1
            Next


            '-------------------------------------------------------------------------------
            '-FILL SPECIAL RATE-------------------------------------------------
            '-------------------------------------------------------------------------------

            wbsheet = CType(workbook.Sheets(8), Excel._Worksheet)
            checkNodes = elem.GetElementsByTagName("SpecialRate")
            wbsheet.Name = "SpecialRate"

            '---FILL COLUMN HEADING-------------------------------
            intSL = 1

            For Each tempnodeAttr7 In checkNodes(0).Attributes
                wbsheet.Cells(1, intSL) = tempnodeAttr7.Name
                intSL = intSL + 1
            Next

            '---FILL VALUES--------------------------------------
            intSL = 2

            ' xNode3 and nCtr3 are reused from the GeneralLedgerLink loop; the counter is reset
            ' before each element, so nothing carries over between sections.
            For Each xNode3 In checkNodes

                nCtr3 = 1
                For Each curAttr3 In xNode3.Attributes
                    wbsheet.Cells(intSL, nCtr3) = "'" & curAttr3.Value
                    nCtr3 = nCtr3 + 1
                Next
                intSL = intSL + 1
            Next


            '=========================================================================
            '=END Fill Values in sheets===============================================
            '=========================================================================

            App.Visible = False

            ' Saved in the binary workbook format that matches the .xls extension, with shared
            ' access; the workbook is closed and Excel told to quit before the response reads the
            ' file back from strpath.
            workbook.SaveAs(strpath, Excel.XlFileFormat.xlWorkbookNormal, , , False, False, Excel.XlSaveAsAccessMode.xlShared, False, False)
            workbook.Close()
            App.Workbooks.Close()
            App.Application.Quit()

            context.Response.ContentType = "Application/vnd.ms-excel"
            ' The client sees sFileName, the same name as the temporary file but without its
            ' folder.
            context.Response.AddHeader("Content-Disposition", "attachment; filename=" & sFileName)
            context.Response.WriteFile(strpath)
            context.Response.Flush()
            context.Response.End()

            Marshal.ReleaseComObject(xlRange)
            Marshal.ReleaseComObject(App)
            Marshal.ReleaseComObject(wbsheet)
            Marshal.ReleaseComObject(workbook)
            wbsheet = Nothing
            workbook = Nothing
            App = Nothing

            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
            Return

        Catch ex As Exception
            Throw ex
        Finally
            ' The temporary workbook is removed whether streaming succeeded or not; if the failure
            ' came before strpath was built it is still Nothing, and File.Exists then returns
            ' False.
            If (IO.File.Exists(strpath)) Then
                IO.File.Delete(strpath)
            End If

            ' The impersonation check runs again here so Logoff pairs with the Logon made at the
            ' start.
            If objSec.IsImpersonation(WindowsIdentity.GetCurrent().Name) = True Then
                objSec.Logoff()
            End If
            currentThread.CurrentCulture = oldCulture
            ' Runs last, so an Excel process started during this request is ended even if Quit did
            ' not close it.
            KillExcel()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces myHashtable with a new table keyed by the ID of every Excel process running at this
    ''' moment; if none are running the table is empty, and KillExcel will then treat every later
    ''' Excel process as new.
    ''' </summary>
    Private Function CheckExcellProcesses()
        Dim proc As Process() = Process.GetProcessesByName("excel")
        Dim p As Process
        myHashtable = New Hashtable()
        Dim ctrSlNo As Integer = 0
        For Each p In proc
            myHashtable.Add(p.Id, ctrSlNo)
            ctrSlNo = ctrSlNo + 1
        Next
    End Function

    ''' <summary>
    ''' Ends each Excel process whose ID is not in the snapshot, that is, every one started after
    ''' CheckExcellProcesses ran.
    ''' </summary>
    Private Function KillExcel()
        Dim proc As Process() = Process.GetProcessesByName("excel")
        Dim p As Process
        For Each p In proc
            If Not myHashtable.ContainsKey(p.Id) Then
                p.Kill()
            End If
        Next
        proc = Nothing
    End Function

End Class
