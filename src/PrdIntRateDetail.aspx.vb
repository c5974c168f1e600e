' Builds a grid of rate rows (ROI, PenalROI, Penalty, ExpiryROI, PreClsROI), each optionally split
' into duration, amount and percentage slabs. On every load the page takes the rows XML posted by
' the calling screen and keeps it in session. It then lays out the grid columns from the slab
' checkboxes when there are no rows, or from the slab types stored in the first row. On the first
' load four dropdowns are filled from lookups. Each lookup's purpose code is resolved by a stored
' procedure into either a query or another procedure, run over a SQL Server or OLE DB connection
' chosen by the configured database type.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Public Class PrdIntRateDetail
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Converts between XML strings and DataSets, both for the grid rows in Page_Load and for the
    ''' lookup results in FnFillCombo.
    ''' </summary>
    Dim objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objXmlMsg As New WELNONOFRW.FRW.TTXMLMessage.clsXMLMessage
    ''' <summary>
    ''' Supplies the connection string and database type that FuncInitComp copies into P_CnStr and
    ''' P_strType.
    ''' </summary>
    Dim ObjWELNONO As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess

    Dim CnobjSQL As SqlConnection
    Dim CnobjOLE As OleDbConnection
    ''' <summary>
    ''' Rebuilt for each lookup to hold the single purpose code, which is passed as the parameter
    ''' list to both stored procedure calls in FunRtnListItem.
    ''' </summary>
    Dim colPurpose As Collection
    Dim colParam As Collection
    Dim DSObj As DataSet
    Dim DRSQL As SqlDataReader
    Dim DROLE As OleDbDataReader
    ''' <summary>
    ''' Set by FuncInitComp together with P_strType, where "0" selects a SqlConnection and "1" an
    ''' OleDbConnection in FunRtnListItem.
    ''' </summary>
    Dim P_CnStr As String

#Region " Web Form Designer Generated Code "

    Protected WithEvents BTNCancel As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents LblDurSlab As System.Web.UI.WebControls.Label
    Protected WithEvents chkDur As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents LblAmtSlab As System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents LblPerSlab As System.Web.UI.WebControls.Label
    Protected WithEvents chkPer As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents LTXTEFDT As System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents chkAmt As System.Web.UI.WebControls.CheckBox
    Protected WithEvents hdnxml As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents CBOTYPE As System.Web.UI.WebControls.DropDownList
    Protected WithEvents CBODurType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents CBOAmtType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents CBOPerType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents TTEffectDt As TTDateWeb.TTControl.TTDateWeb
    Protected WithEvents TTxtDurLower As TTtext.FRW.TTtext
    Protected WithEvents TTxtAmtLower As TTtext.FRW.TTtext
    Protected WithEvents TTxtPerLower As TTtext.FRW.TTtext
    Protected WithEvents TTxtROI As TTtext.FRW.TTtext
    Protected WithEvents TTxtPenalty As TTtext.FRW.TTtext
    Protected WithEvents TTxtPreClsROI As TTtext.FRW.TTtext
    Protected WithEvents TTxtDurUpper As TTtext.FRW.TTtext
    Protected WithEvents TTxtAmtUpper As TTtext.FRW.TTtext
    Protected WithEvents TTxtPerUpper As TTtext.FRW.TTtext
    Protected WithEvents TTxtPenalROI As TTtext.FRW.TTtext
    Protected WithEvents TTxtExpiryROI As TTtext.FRW.TTtext
    Protected WithEvents TTtxtDurLower As TTtext.FRW.TTtext
    Protected WithEvents TTtxtAmtLower As TTtext.FRW.TTtext
    Protected WithEvents TTtxtDurUpper As TTtext.FRW.TTtext
    Protected WithEvents TTtxtAmtUpper As TTtext.FRW.TTtext
    Protected WithEvents TTtxtPerLower As TTtext.FRW.TTtext
    Protected WithEvents TTtxtPerUpper As TTtext.FRW.TTtext
    Protected WithEvents TTtxtROI As TTtext.FRW.TTtext
    Protected WithEvents TTtxtPenalROI As TTtext.FRW.TTtext
    Protected WithEvents TTtxtPenalty As TTtext.FRW.TTtext
    Protected WithEvents TTtxtPreClsROI As TTtext.FRW.TTtext
    Protected WithEvents TTtxtExpiryROI As TTtext.FRW.TTtext

    '**********code merging 02/12/2010 diff branch diff db Transaction module .
    Dim P_strType As String

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents LblLower As System.Web.UI.WebControls.Label
    Protected WithEvents GRD As Grid
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents hdndt As System.Web.UI.HtmlControls.HtmlInputHidden

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Built by Fngridcolumns or FnretGridColumns and handed to GRD in Page_Load, so one of them
    ''' must run before those assignments.
    ''' </summary>
    Dim _grdcolumns As String
    Dim _grdhiddencolumns As String
    Dim strxml As String
    Dim ds As New DataSet
    Dim var As String = "NA"
    Dim i As Integer

    ''' <summary>
    ''' Session("sendxml") holds the grid rows built so far, as the screen that opens the popup posts
    ''' them (sendxml). When it is empty there are no rows yet,
    ''' so the columns follow the slab checkboxes. Otherwise they follow the slab types stored in
    ''' the first row.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Keeping the posted value in session lets later postbacks, which do not carry sendxml,
        ' still show the same rows.
        If Request.Form("sendxml") IsNot Nothing Then Session("sendxml") = Request.Form("sendxml")
        hdnxml.Value = Session("sendxml")
        If hdnxml.Value = "" Then
            Fngridcolumns()
            strxml = "<script language=javascript>fnshow();</script>"
            RegisterStartupScript("", strxml)
            GRD.Columns = _grdcolumns
            GRD.HiddenColumns = _grdhiddencolumns
        Else
            ' FnretGridColumns reads row 0 of table 0, so the posted XML must parse to at least
            ' one row here.
            ds = objtdll.FnXMLToDS(hdnxml.Value, "")
            FnretGridColumns(ds)
            ' The rows go back to the hidden field and the grid in the format FnXMLInAttrFrmt
            ' produces, not necessarily the format that was posted.
            hdnxml.Value = objtdll.FnXMLInAttrFrmt(ds)
            GRD.DataSrc = "#Interest"
            GRD.Columns = _grdcolumns
            GRD.HiddenColumns = _grdhiddencolumns
            GRD.GetGridXml = hdnxml.Value
        End If
        ' Each fill appends items, so refilling on a postback would repeat every entry, including
        ' the "<Select>" item.
        If Not IsPostBack Then
            FnFillCombo()
        End If
    End Sub

    ''' <summary>
    ''' Builds the column layout from the slab checkboxes and enables the type dropdown of each
    ''' checked slab; each column entry reads "Name:width%:Left:Field", and entries are separated by
    ''' commas.
    ''' </summary>
    Public Function Fngridcolumns()
        Dim ColumnCount As Integer = 5
        If chkDur.Checked = True Then
            ColumnCount = ColumnCount + 2
            CBODurType.Enabled = True
        End If
        If chkAmt.Checked = True Then
            ColumnCount = ColumnCount + 2
            CBOAmtType.Enabled = True
        End If
        If chkPer.Checked = True Then
            ColumnCount = ColumnCount + 2
            CBOPerType.Enabled = True
        End If
        ' Five rate columns plus two for each checked slab share 100 percent; with Dur and Amt
        ' checked, 9 columns give 100/9 = 11.11, stored as 11.
        Dim colWidth As Integer = Math.Round(100 / ColumnCount)
        Dim grdcolumns As String
        grdcolumns = grdcolumns & "ROI:" & colWidth & "%:" & "Left" & ":" & "ROI,PenalROI:" & colWidth & "%:" & "Left" & ":" & "PenalROI,Penalty:" & colWidth & "%:" & "Left" & ":" & "Penalty,ExpiryROI:" & colWidth & "%:" & "Left" & ":" & "ExpiryROI,PreClsROI:" & colWidth & "%:" & "Left" & ":" & "PreClsROI"

        _grdcolumns = grdcolumns
        ' The slab type columns and EffDate and Type stay in the row data as hidden columns
        ' whatever is checked.
        _grdhiddencolumns = ("EffDate,Type,DurSlabType,AmtSlabType,AmtPercentSlabType")
        If chkDur.Checked = True Then
            ' Each checked slab is put in front of what is already built, so the final order is
            ' the percentage, amount and duration slab pairs, then the five rate columns.
            _grdcolumns = "DurSlabLower:" & colWidth & "%:" & "Left" & ":" & "DurSlabLower,DurSlabUpper:" & colWidth & "%:" & "Left" & ":" & "DurSlabUpper," & grdcolumns & ""
            grdcolumns = _grdcolumns
        End If
        If chkAmt.Checked = True Then
            _grdcolumns = "AmtSlabLower:" & colWidth & "%:" & "Left" & ":" & "AmtSlabLower,AmtSlabUpper:" & colWidth & "%:" & "Left" & ":" & "AmtSlabUpper," & grdcolumns & ""
            grdcolumns = _grdcolumns
        End If
        If chkPer.Checked = True Then
            _grdcolumns = "AmtPercentSlabLower:" & colWidth & "%:" & "Left" & ":" & "AmtPercentSlabLower,AmtPercentSlabUpper:" & colWidth & "%:" & "Left" & ":" & "AmtPercentSlabUpper," & grdcolumns & ""
            grdcolumns = _grdcolumns
        End If
    End Function

    ''' <summary>
    ''' Builds the same layout as Fngridcolumns, but a slab counts as present when its type in the
    ''' first row is not "NA", the value of the "&lt;Select&gt;" item in the type dropdowns.
    ''' </summary>
    Public Function FnretGridColumns(ByVal ds As DataSet)
        Dim ColumnCount As Integer = 5
        If ds.Tables(0).Rows(0)("DurSlabType") <> "NA" Then
            ColumnCount = ColumnCount + 2
        End If
        If ds.Tables(0).Rows(0)("AmtSlabType") <> "NA" Then
            ColumnCount = ColumnCount + 2
        End If
        If ds.Tables(0).Rows(0)("AmtPercentSlabType") <> "NA" Then
            ColumnCount = ColumnCount + 2
        End If

        Dim colWidth As Integer = Math.Round(100 / ColumnCount)
        Dim grdcolumns As String
        grdcolumns = grdcolumns & "ROI:" & colWidth & "%:" & "Left" & ":" & "ROI,PenalROI:" & colWidth & "%:" & "Left" & ":" & "PenalROI,Penalty:" & colWidth & "%:" & "Left" & ":" & "Penalty,ExpiryROI:" & colWidth & "%:" & "Left" & ":" & "ExpiryROI,PreClsROI:" & colWidth & "%:" & "Left" & ":" & "PreClsROI"

        _grdcolumns = grdcolumns
        _grdhiddencolumns = ("EffDate,Type,DurSlabType,AmtSlabType,AmtPercentSlabType")
        If ds.Tables(0).Rows(0)("DurSlabType") <> "NA" Then
            _grdcolumns = "DurSlabLower:" & colWidth & "%:" & "Left" & ":" & "DurSlabLower,DurSlabUpper:" & colWidth & "%:" & "Left" & ":" & "DurSlabUpper," & grdcolumns & ""
            grdcolumns = _grdcolumns
        End If
        If ds.Tables(0).Rows(0)("AmtSlabType") <> "NA" Then
            _grdcolumns = "AmtSlabLower:" & colWidth & "%:" & "Left" & ":" & "AmtSlabLower,AmtSlabUpper:" & colWidth & "%:" & "Left" & ":" & "AmtSlabUpper," & grdcolumns & ""
            grdcolumns = _grdcolumns
        End If
        If ds.Tables(0).Rows(0)("AmtPercentSlabType") <> "NA" Then
            _grdcolumns = "AmtPercentSlabLower:" & colWidth & "%:" & "Left" & ":" & "AmtPercentSlabLower,AmtPercentSlabUpper:" & colWidth & "%:" & "Left" & ":" & "AmtPercentSlabUpper," & grdcolumns & ""
            grdcolumns = _grdcolumns
        End If
    End Function


    ''' <summary>
    ''' Clears the current selections, then loads the four dropdowns, each from the lookup named by
    ''' its purpose code.
    ''' </summary>
    Public Function FnFillCombo()
        FnClearSelection()

        'Per on purpose 
        FnFillCombo(CBOTYPE, "TYPE")
        FnFillCombo(CBODurType, "DST")
        FnFillCombo(CBOAmtType, "AST")
        FnFillCombo(CBOPerType, "PST")
    End Function

    Public Function FnClearSelection()
        ' The string "-1" is converted to the integer -1, which leaves no item selected.
        CBOTYPE.SelectedIndex = "-1"
        CBODurType.SelectedIndex = "-1"
    End Function

    ''' <summary>
    ''' Fills one dropdown from the lookup for strPurpose, always starting with a "&lt;Select&gt;"
    ''' item whose value "NA" marks "no slab type" for FnretGridColumns.
    ''' </summary>
    Private Function FnFillCombo(ByVal ctrlName As DropDownList, ByVal strPurpose As String)
        Try
            Dim DSWeb As New DataSet
            ' The lookup result comes back as XML from FnRtnListItem and is parsed again into a
            ' DataSet before the items are read.
            Dim dsList As DataSet = objtdll.FnXMLToDS(FnRtnListItem(strPurpose, DSWeb.GetXml), "")
            ctrlName.Items.Add(New ListItem("<Select>", "NA"))
            With dsList.Tables(0)
                If .Rows.Count > 0 Then
                    Dim i As Integer
                    For i = 0 To .Rows.Count - 1
                        ' With two or more columns, column 0 is the shown text and column 1 the
                        ' value; with a single column, column 0 serves as both.
                        If .Columns.Count > 1 Then
                            ctrlName.Items.Add(New ListItem(.Rows(i)(0), .Rows(i)(1)))
                        Else
                            ctrlName.Items.Add(New ListItem(.Rows(i)(0), .Rows(i)(0)))
                        End If
                    Next
                End If
            End With
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Wraps FunRtnListItem and returns its DataSet serialized to XML, letting errors pass to the
    ''' caller unchanged.
    ''' </summary>
    Public Function FnRtnListItem(ByVal strPurpose As String, ByVal strxml As String) As String
        '******************************************************************
        'Purpose    :    This function return the selected field from a table to combo
        'Input      :    string,string
        'Function   :    FnFillCombo
        '************************************************
        Try
            Dim dsResult As New DataSet

            dsResult = FunRtnListItem(strPurpose)
            Return objtdll.FnDSToXML(dsResult)
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Called at the start of each lookup so that the connection string and database type are
    ''' current before FunRtnListItem chooses a connection.
    ''' </summary>
    Public Function FuncInitComp()
        Try
            P_CnStr = ObjWELNONO.GetCnStr
            P_strType = ObjWELNONO.GetDBType
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Runs the lookup in two steps: FRW_SSELQUERY is called with the purpose code, and its first
    ''' row gives column 0 as SQL text or a procedure name and column 2 as a type flag. If opening
    ''' the connection fails, no result is assigned and the function returns Nothing.
    ''' </summary>
    Public Function FunRtnListItem(ByVal strpurpose As String) As DataSet
        '******************************************************************
        'Purpose    :    This function return sql as list
        'Input      :    string
        '************************************************
        Dim strType As String
        Dim Strsql As String
        Dim exp As Exception
        Try
            Dim objDataAccess As TTDataAccess.FRW.TTDataAccess.DataAccess

            DSObj = New DataSet
            colPurpose = New Collection
            colPurpose.Add(strpurpose)
            '**********code merging 02/12/2010 diff branch diff db Transaction module .
            FuncInitComp()
            objDataAccess = objdb
            If P_strType = "0" Then
                CnobjSQL = New SqlConnection
                If objDataAccess.FuncOpenConnection(P_CnStr, CnobjSQL) Then
                    FunRtnListItem = objDataAccess.FuncSPRtnDS(CnobjSQL, "FRW_SSELQUERY", colPurpose)
                    ' The type and SQL are read from row 0 only, so FRW_SSELQUERY must return at
                    ' least one row for every purpose code used.
                    strType = FunRtnListItem.Tables(0).Rows(0).Item(2)
                    Strsql = FunRtnListItem.Tables(0).Rows(0).Item(0)
                    ' "Q" runs column 0 as a query; any other flag runs it as a stored procedure
                    ' with the same purpose collection as its parameter.
                    If strType = "Q" Then
                        FunRtnListItem = objDataAccess.FuncReturnDataset(Strsql, CnobjSQL)
                    Else
                        ' Returning from inside Try still runs Finally, so the connection is
                        ' closed after this result is obtained.
                        Return objDataAccess.FuncSPRtnDS(CnobjSQL, Strsql, colPurpose)
                    End If
                End If
            ElseIf P_strType = "1" Then
                CnobjOLE = New OleDbConnection
                If objDataAccess.FuncOpenConnection(P_CnStr, CnobjOLE) Then
                    FunRtnListItem = objDataAccess.FuncSPRtnDS(CnobjOLE, "FRW_SSELQUERY", colPurpose)
                    strType = FunRtnListItem.Tables(0).Rows(0).Item(2)
                    Strsql = FunRtnListItem.Tables(0).Rows(0).Item(0)
                    If strType = "Q" Then
                        FunRtnListItem = objDataAccess.FuncReturnDataset(Strsql, CnobjOLE)
                    Else
                        Return objDataAccess.FuncSPRtnDS(CnobjOLE, Strsql, colPurpose)
                    End If
                End If
            End If
            objDataAccess = Nothing
        Catch exp
            Throw (exp)
        Finally
            DSObj = Nothing
            ' The connection closed here matches the one opened above, chosen by the same
            ' P_strType test; for any other type value nothing was opened or closed.
            If P_strType = "0" Then
                CnobjSQL.Close()
                CnobjSQL = Nothing
            ElseIf P_strType = "1" Then
                CnobjOLE.Close()
                CnobjOLE = Nothing
            End If
        End Try
    End Function
End Class
