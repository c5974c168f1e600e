' Handles a data-export screen. FnInitPage fills the TBLCONTROL row with the branch, the business
' date and the configured export folder. FnSetToDB reads that row back, checks that the target
' .xls path resolves inside the DataExportPath folder, and stores the path in TBLCONTROLDEF. It
' then writes the purpose's list rows to that file through an OWC spreadsheet. Each handler parses
' its message into the shared instance fields ColnEntVar, ds and strerrmsg before reading them, so
' those fields hold the state of the last call on the instance. Handlers return a three-element
' string array: status "-1", the message XML, and an empty third slot.
Imports Microsoft.VisualBasic
Imports WELNONO.BLCommon
Imports WELNONO.DALCommon
Imports WELNONOFRW.FRW.TTXMLMessage
Imports System.Data
Imports System.IO
Imports WELNONOFRW.FRW.CBS_Config
Imports WELNONOFRW.FRW.TTDeveloper
Imports TTDataAccess.FRW.TTDataAccess
Namespace SAM.OM
Partial Public Class OM_ExportData

    Dim StrBrId, StrBusnsDT, StrExpPath, StrFileName, StrExpFormat, StrPurpose, DexptFilePath As String
    Dim ObjWELNONO As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim objTDll As New StrManip
    Dim objWELNONOGEN As New WELNONO.WELNONOGEN.clsWELNONOGEN
    Dim objXMLMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    Dim objBL As New WELNONO.BLCommon.BL_Image
    Dim objdal As New WELNONO.DALCommon.DAL_Image
    ''' <summary>
    ''' Every handler reads ds right after FuncGetXMLString, so ds holds the dataset parsed from the
    ''' most recent message on this instance.
    ''' </summary>
    Dim ds As DataSet, strerrmsg As String
    Private _ScrXmlSchema As String
    Dim strCrtdBy As String
    Dim strCrtdDt As String
    Dim strScrMnVal As String
    Dim strconn As String
    ''' <summary>
    ''' Set by the caller before any handler runs, because every FuncGetXMLString call in this class
    ''' is given _ScrXmlSchema to parse against.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property
    Private _ScrXmlCaption As String
    ''' <summary>
    ''' Shared by FnInitPage, which returns this same array object, so each call overwrites slots 0
    ''' and 1 of the array that earlier callers already hold; slot 2 is never assigned.
    ''' </summary>
    Dim StrRet() As String = New String(2) {}
    Dim strScreen As String
    Dim colparam As Collection
    ''' <summary>
    ''' Filled by FuncGetXMLString from the message, then searched by FnRtnEntColValue for entries
    ''' such as evMnuId, evUsrId and evBusnsDt.
    ''' </summary>
    Dim ColnEntVar() As Collection
    Public Property ScrXmlCaption() As String
        Get
            Return _ScrXmlCaption
        End Get
        Set(ByVal Value As String)
            _ScrXmlCaption = Value
        End Set
    End Property
    '****************************************************************
    'Case                 {Fetch function}
    '****************************************************************
    Public Function FnFetchFrmDB(ByVal strXmlMsg As String, ByVal blnAllowOverride As Boolean) As String()
        Try
            ' The integer -1 is converted to the string "-1", and the incoming message is echoed
            ' back unchanged.
            FnFetchFrmDB = New String(2) {-1, strXmlMsg, Nothing}
        Catch ex As Exception
            Throw
        End Try
    End Function

    '****************************************************************
    'Case                 {Delete function}
    '****************************************************************
    Public Function FnDeleteFrmDB(ByVal strXmlMsg As String, ByVal blnAllowOverride As Boolean) As String()
        Try
            ' Same echo pattern as the fetch handler: nothing is deleted.
            FnDeleteFrmDB = New String(2) {-1, strXmlMsg, Nothing}
        Catch ex As Exception
            Throw
        End Try
    End Function

    '****************************************************************
    'Case                 {Set function}
    '****************************************************************
    Dim strUnqID As String
    Dim StrMnuId As String
    Dim strCrtdDtTime As String
    Dim strlang As String
    Dim strScrID As String
    Dim tranmode1 As Boolean
    Dim StrLclRet() As String = New String(2) {}
    Dim tranmode2 As String
    Dim strtxnflag As String
    Dim objCS As System.Configuration.ConfigurationSettings
    Dim StrChkRet() As String
    Dim Result As Boolean
    ''' <summary>
    ''' Runs the export: parse the message, read the control row, validate the path, export, then
    ''' serialise the updated dataset back to XML.
    ''' </summary>
    Public Function FnSetToDB(ByVal strXmlMsg As String, ByVal blnAllowOverride As Boolean) As String()
        Try
            FnSetToDB = New String(2) {}

            objXMLMsg.FuncGetXMLString(strXmlMsg, Me.ColnEntVar, Me.ds, Me.strerrmsg, _ScrXmlSchema)
            StrMnuId = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strScrID = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evScrId")
            strlang = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrBrwLang")
            StrBrId = ds.Tables("TBLCONTROL").Rows(0)("OperDT")
            ' TBLCONTROL must contain at least one row, or the row index throws before any export
            ' starts.
            With ds.Tables("TBLCONTROL").Rows(0)
                StrBrId = .Item("BrID")
                StrBusnsDT = .Item("BusnsDT")
                StrPurpose = .Item("Purpose")
                StrExpFormat = .Item("ExpFormat")
                StrExpPath = .Item("ExpPath")
                StrFileName = .Item("FileName")
            End With
            ' Rejects any ExpPath or FileName that resolves outside the configured folder. For
            ' example, with DataExportPath D:\Exp, ExpPath D:\Exp\Daily and FileName rep pass, but
            ' ExpPath D:\Exp\..\Other resolves to D:\Other\rep.xls and is refused before a file is
            ' written.
            If Not FnIsInExportFolder(StrExpPath & "\" & StrFileName & ".xls") Then
                Throw New ArgumentException("Export file must be inside the data export folder.")
            End If
            ' TBLCONTROLDEF also needs a row 0; the returned message carries the same path that
            ' the export writes to.
            With ds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("URL") = StrExpPath & "\" & StrFileName & ".xls"
            End With
            ' The export runs before the response is built, so if it fails the exception
            ' propagates and no XML is returned.
            Call Automation_ADODataset(StrBrId, StrBusnsDT, StrPurpose, StrFileName, StrExpPath, StrExpFormat)
            FnSetToDB = New String(2) {-1, objXMLMsg.FuncSetXMLString(Me.ColnEntVar, ds, strerrmsg), Nothing}
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the fully resolved target path begins with the resolved export folder
    ''' followed by a separator.
    ''' </summary>
    Private Function FnIsInExportFolder(ByVal strTarget As String) As Boolean
        Dim strBase As String = System.Configuration.ConfigurationSettings.AppSettings("DataExportPath")
        ' A missing or empty setting falls back to ".", which GetFullPath resolves against the
        ' process's current directory.
        If String.IsNullOrEmpty(strBase) Then strBase = "."
        ' Trimming and then appending exactly one separator makes D:\Exp and D:\Exp\ give the same
        ' base, and stops a sibling such as D:\Export2 from matching the prefix D:\Exp.
        Dim strBaseFull As String = Path.GetFullPath(strBase).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim strTargetFull As String = Path.GetFullPath(strTarget)
        ' Ordinal and case-insensitive, so D:\EXP\a.xls matches a base of d:\exp\.
        Return strTargetFull.StartsWith(strBaseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    '****************************************************************
    'Case                 {Init Page}
    'Purpose          : To initiate the form with default values from the screen specific control defaults
    '****************************************************************
    Public Function FnInitPage(ByVal strXmlMsg As String, ByVal blnAllowOverride As Boolean) As String()
        ' Seeds the screen defaults from the session entries; the returned message is the same
        ' dataset with these fields filled.
        Try
            objXMLMsg.FuncGetXMLString(strXmlMsg, Me.ColnEntVar, Me.ds, Me.strerrmsg, _ScrXmlSchema)
            ' Assumes the incoming TBLCONTROL already has a row 0 to write into.
            ds.Tables("TBLCONTROL").Rows(0)("BrID") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBrId")
            ds.Tables("TBLCONTROL").Rows(0)("BusnsDT") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' OperDT takes the business date as well, not a separate operation date.
            ds.Tables("TBLCONTROL").Rows(0)("OperDT") = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evBusnsDt")
            ' The default ExpPath is the same setting that FnIsInExportFolder uses as its base, so
            ' the untouched default passes that check.
            ds.Tables("TBLCONTROL").Rows(0)("ExpPath") = System.Configuration.ConfigurationSettings.AppSettings("DataExportPath")
            StrRet(0) = -1
            StrRet(1) = objXMLMsg.FuncSetXMLString(Me.ColnEntVar, ds, strerrmsg)
            FnInitPage = StrRet
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes only the first table of myDS to FileAndPath through the OWC spreadsheet.
    ''' </summary>
    Private Function FnExpToXLFrmDTable(ByVal myDS As DataSet, ByVal FileName As String, ByVal FileAndPath As String)
        Try
            Dim myDC As DataColumn
            Dim myDR As DataRow
            Dim tmpCol As Object, tmpRow As Object
            Dim mydt As DataTable
            Dim CLSID As System.Guid
            CLSID = New System.Guid("0002E510-0000-0000-C000-000000000046")

            Dim oSheet As OWC.Spreadsheet
            ' The OWC spreadsheet is a COM component created in memory; the sheet is filled cell
            ' by cell and then exported.
            oSheet = New OWC.Spreadsheet

            myDC = New DataColumn
            mydt = myDS.Tables(0)
            For Each myDC In mydt.Columns
                ' tmpCol starts as Nothing, and Nothing + 1 gives 1, so the headers land in row 1,
                ' columns 1 to n.
                tmpCol = tmpCol + 1
                oSheet.ActiveSheet.Cells(1, tmpCol) = myDC.ColumnName
            Next

            oSheet.ActiveSheet.Rows(1).Font.Bold = True
            tmpCol = 0
            tmpRow = 0
            ' Fills the sheet column by column from row 2; with 3 columns and 2 rows, the data
            ' occupies A2:C3 below headers in A1:C1.
            For Each myDC In mydt.Columns
                tmpCol = tmpCol + 1
                tmpRow = 1
                For Each myDR In mydt.Rows
                    tmpRow = tmpRow + 1
                    ' DBNull values become empty cells, because a DBNull cannot be assigned to a
                    ' cell directly.
                    If myDR(myDC) Is DBNull.Value Then
                        oSheet.ActiveSheet.Cells(tmpRow, tmpCol) = ""
                    Else
                        oSheet.ActiveSheet.Cells(tmpRow, tmpCol) = myDR(myDC)
                    End If
                Next
            Next
            tmpCol = 0
            For Each myDC In mydt.Columns
                tmpCol = tmpCol + 1
                oSheet.ActiveSheet.Columns(tmpCol).EntireColumn.AutoFitColumns()
            Next

            ' Inserting a row shifts the headers to row 2 and the data to row 3 onward, leaving A1
            ' free for the bold title.
            oSheet.ActiveSheet.Rows.InsertRows(1)
            oSheet.ActiveSheet.Cells(1, 1) = "Export to Excel"
            oSheet.ActiveSheet.Rows(1).Font.Bold = True
            ' Writes the whole active sheet to FileAndPath.
            oSheet.ActiveSheet.Export(FileAndPath, OWC.SheetExportActionEnum.ssExportActionNone)
        Catch ex As Exception

            Throw
        End Try
    End Function
    ''' <summary>
    ''' Writes the rows of every table in DS to FileName, overwriting it. Each row's values are
    ''' joined with no separator, and the last column ends the line, so a row A, B, C becomes the
    ''' line ABC.
    ''' </summary>
    Private Function FnExportToRTF(ByVal DS As DataSet, ByVal FileName As String)
        Dim streamwriter As System.IO.StreamWriter
        Dim ctR As Integer = 1, ctC As Integer = 1
        Dim NumberOfColumns As Integer = 0, NumberOfRows As Integer = 0
        Try
            streamwriter = New System.IO.StreamWriter(FileName, False)
            Dim table As DataTable
            Dim ROW As DataRow
            Dim Col As DataColumn
            For Each table In DS.Tables
                NumberOfColumns = table.Columns.Count
                NumberOfRows = table.Rows.Count

                '***recorrer filas del datatable
                For Each ROW In table.Rows
                    For Each Col In table.Columns
                        ' ctC counts columns within the current row and is reset to 1 after each
                        ' row, so only the final column triggers WriteLine.
                        If NumberOfColumns = ctC Then
                            'cuando se termina la fila se crea nueva linea
                            streamwriter.WriteLine(ROW(Col).ToString)
                        Else
                            streamwriter.Write(ROW(Col).ToString)
                        End If
                        ctC = ctC + 1
                    Next
                    ctR = ctR + 1
                    ctC = 1
                    'con esto vaciamos buffer y lo llevamos al archivo fisico o de red
                    streamwriter.Flush()
                Next
            Next
            'este cierro inmediatamente el archivo
            streamwriter.Close()
        Catch ex As Exception
            Throw

        Finally
            ' streamwriter stays Nothing if the constructor threw, so the guard prevents a second
            ' exception while the first one propagates.
            If Not (streamwriter Is Nothing) Then
                streamwriter.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns list data as XML for any purpose: every value of strPurpose reaches the Case Else
    ''' branch, which queries with empty parameter collections.
    ''' </summary>
    Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strXml As String) As String
        Try
            Dim hshParam = New Collection
            Dim lstValues = New Collection
            ' ds is reset to a fresh DataSet before parsing, so no tables from an earlier call
            ' leak into this one.
            Me.ds = New DataSet
            ObjWELNONO.FuncInitComp()
            objXMLMsg.FuncGetXMLString(strXml, Me.ColnEntVar, Me.ds, Me.strerrmsg, _ScrXmlSchema)
            strScreen = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evMnuId")
            strCrtdBy = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evUsrId")
            strCrtdDt = objWELNONOGEN.FnRtnEntColValue(ColnEntVar, "evDateTime")
            ' The id is a plain concatenation: MNU1, USR1 and T1 give MNU1USR1T1, so different
            ' parts that join to the same text produce the same id.
            strUnqID = strScreen & strCrtdBy & strCrtdDt
            Select Case UCase(strPurpose)

                Case Else
                    ds = ObjWELNONO.FnRtnListItem(strUnqID, strPurpose, lstValues, hshParam)
            End Select
            ' Whatever dataset the list query returns is serialised by FnDSToXML.
            Return objTDll.FnDSToXML(ds)
        Catch
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Accepts every UI event without acting on it and echoes the message with status "-1".
    ''' </summary>
    Public Function FnCallFrmUIEvent(ByVal strXmlMsg As String, ByVal CtlID As String, ByVal EventName As String, Optional ByVal CtrlSpecValue As String = "") As String()

        Try
            FnCallFrmUIEvent = New String(2) {-1, strXmlMsg, Nothing}
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The result is returned through the ByRef StrXML, not the return value. An empty StrBtnType
    ''' leaves the message untouched.
    ''' </summary>
    Public Function FnAppenMsgSet(ByRef StrXML As String, ByVal StrBtnType As String, ByVal StrDefFocus As String, ByVal StrDefEvent As String)
        Try
            If StrBtnType <> "" Then
                ' Every </ERRMSG> is removed and a single one is appended after MSGBOXSET, which
                ' puts the block inside the error element when the message ended with that tag.
                StrXML = Replace(StrXML, "</ERRMSG>", "")
                StrXML = StrXML & "<MSGBOXSET><BTNTYPE>" & StrBtnType & "</BTNTYPE><DEFFOCUS>" & _
                         StrDefFocus & "</DEFFOCUS><DEFEVENT>" & StrDefEvent & "</DEFEVENT></MSGBOXSET></ERRMSG>"
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes one control-state row into TBLOMTASK. By default it overwrites the last row. With
    ''' IsNewDataRow it appends a row and fills that one instead.
    ''' </summary>
    Public Function FnTaskGroup(ByRef dsTask As DataSet, _
                                ByVal CtlID As String, _
                                Optional ByVal yRnEnable As Char = Nothing, _
                                Optional ByVal yRnVisible As Char = Nothing, _
                                Optional ByVal yRnReadOnly As Char = Nothing, _
                                Optional ByVal yRnRowHide As Char = Nothing, _
                                Optional ByVal yRnClearCtl As Char = Nothing, _
                                Optional ByVal FocusToCtlID As String = Nothing, _
                                Optional ByVal IsNewDataRow As Boolean = False)
        Dim dtSetRow As Integer
        Try
            ' If the table is empty and IsNewDataRow is False, the index is -1 and the row access
            ' throws.
            dtSetRow = dsTask.Tables("TBLOMTASK").Rows.Count - 1
            If IsNewDataRow Then
                ' With 3 rows, dtSetRow goes from 2 to 3, and 3 <= 3 adds a row, so index 3 now
                ' exists.
                dtSetRow = dtSetRow + 1
                If dsTask.Tables("TBLOMTASK").Rows.Count <= dtSetRow Then
                    Dim NewRow As DataRow = dsTask.Tables("TBLOMTASK").NewRow()
                    dsTask.Tables("TBLOMTASK").Rows.Add(NewRow)
                End If
            End If
            dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("CTLID") = CtlID
            ' An omitted Char defaults to Chr(0), so any flag left out is stored as an empty
            ' string rather than a character.
            If yRnEnable <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("ENABLE") = yRnEnable
            Else
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("ENABLE") = ""
            End If

            If yRnVisible <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("VISIBLE") = yRnVisible
            Else
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("VISIBLE") = ""
            End If

            If yRnReadOnly <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("READONLY") = yRnReadOnly
            Else
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("READONLY") = ""
            End If

            If yRnRowHide <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("ROWHIDE") = yRnRowHide
            Else
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("ROWHIDE") = ""
            End If

            If yRnClearCtl <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("CLEARCTL") = yRnClearCtl
            Else
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("CLEARCTL") = ""
            End If

            ' In a string comparison VB treats Nothing as "", so both an omitted value and an
            ' empty FocusToCtlID store "".
            If FocusToCtlID <> Nothing Then
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("FOCUSTOCTRL") = FocusToCtlID
            Else
                dsTask.Tables("TBLOMTASK").Rows(dtSetRow)("FOCUSTOCTRL") = ""
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes the rows of the purpose (its list, FRW_tSelQuery) to the spreadsheet file
    ''' StrExpPath\StrFileName.xls.
    ''' </summary>
    Private Sub Automation_ADODataset(ByVal StrBrId As String, ByVal StrBusnsDT As String, ByVal StrPurpose As String, ByVal StrFileName As String, ByVal StrExpPath As String, ByVal StrExpFormat As String)
        ' A new GUID gives each export its own query id, so repeated exports never share one. Only
        ' the purpose selects the rows.
        Dim dsExp As DataSet = ObjWELNONO.FnRtnListItem("EXP_" & Guid.NewGuid().ToString(), StrPurpose, New Collection, New Collection)
        ' The path is built exactly as in FnSetToDB, so this is the file that passed
        ' FnIsInExportFolder.
        FnExpToXLFrmDTable(dsExp, StrFileName, StrExpPath & "\" & StrFileName & ".xls")
    End Sub

End Class
End Namespace
