Imports System.Web.UI

Partial Public Class UI_TTMultiSelector
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Converts the two strings returned by the data layer into a DataSet, in both Page_Load and
    ''' the Reload handler.
    ''' </summary>
    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Data-layer object; FuncInitComp is called on it before every FnRtnXMLForTTSel fetch.
    ''' </summary>
    Private objBnkSys As New WELNONO.DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' Grid data for the current request, either freshly fetched or restored from the "GrdValue"
    ''' session entry; FnAssignToDS and ProcViewSingleTbl read this field directly.
    ''' </summary>
    Dim ds As DataSet
    ''' <summary>
    ''' Name passed to FnRtnXMLForTTSel, taken from the "VN" query-string value on every load so the
    ''' Reload handler can reuse it.
    ''' </summary>
    Dim SPName As String

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ds = New DataSet
            SPName = Request.QueryString("VN")
            ' Query-string values are copied into hidden fields on every request, postbacks
            ' included.
            HdnScrName.Value = Request.QueryString("CT")
            lblHeading.Text = Server.HtmlEncode(Request.QueryString("HD"))
            HdnPstBck.Value = Request.QueryString("PB")
            HdnHide.Value = Request.QueryString("HDN")
            HdnBtnName.Value = Request.QueryString("BTN")
            ' On postback the DataSet cached in session is rebound instead of being fetched again;
            ' if the cache is missing or has no tables, control falls through to a fresh fetch
            ' below.
            If Me.Page.IsPostBack Then
                If Not Session.Item("GrdValue") Is Nothing Then
                    ds = CType(Session.Item("GrdValue"), DataSet)
                    TTMultiSelector1.RtnControl = Request.QueryString("RTN")
                    TTMultiSelector1.Hidden = Request.QueryString("HDN")
                    If ds.Tables.Count > 0 Then
                        HdnErrMsgvalue.Value = "-1"
                        TTMultiSelector1.DataSource = ds
                        TTMultiSelector1.DataBind()
                        Exit Sub
                    End If
                End If
            End If
            ' The fetch key joins "MULS_" with the session's "UNQID", so UNQID 42 gives "MULS_42";
            ' only elements 0 and 1 of the returned array are passed on.
            objBnkSys.FuncInitComp()
            Dim strTTMulSel(2) As String
            strTTMulSel = objBnkSys.FnRtnXMLForTTSel("MULS_" & Session("UNQID"), SPName)
            ds = objTdll.FnXMLToDS(strTTMulSel(0), strTTMulSel(1))
            ' The DataSet object is cached before FnAssignToDS runs, but because it is the same
            ' object, the Checked/Auto/status columns added next become part of the cached set.
            Session.Item("GrdValue") = ds
            ' HdnErrMsgvalue "-1" marks success; "1" marks a result with no tables or any
            ' exception.
            If ds.Tables.Count > 0 Then
                TTMultiSelector1.Multiselect = True
                TTMultiSelector1.RtnControl = Request.QueryString("RTN")
                ' If adding the columns throws, the Catch below sets the error flag.
                FnAssignToDS(ds)
                TTMultiSelector1.Hidden = Request.QueryString("HDN")
                ' DataBind is not called on this first-load path, unlike the postback and Reload
                ' paths.
                TTMultiSelector1.DataSource = ds
                HdnErrMsgvalue.Value = "-1"
            Else
                HdnErrMsgvalue.Value = "1"
            End If
        Catch ex As Exception
            ' Any failure during load is reduced to the error flag, and the exception itself is
            ' discarded.
            HdnErrMsgvalue.Value = "1"
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' Runs on every request, postback or not, and registers a call to
            ' fnOnOpenerProcessEnd; the fixed key "OnProcessEnd" keeps it to one registration per
            ' page.
            Dim strScript As String = "<script language=JavaScript>"
            strScript += "fnOnOpenerProcessEnd();<"
            strScript += "/script>"
            RegisterStartupScript("OnProcessEnd", strScript)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the selector control. It re-fetches with the same "MULS_" key and SPName, replaces
    ''' the session cache, resets every row to unchecked via FnAssignToDS and rebinds at once.
    ''' </summary>
    Private Sub TTMultiSelector1_Reload(sender As Object, e As System.EventArgs) Handles TTMultiSelector1.Reload
        Try
            objBnkSys.FuncInitComp()
            Dim strTTSel(2) As String
            strTTSel = objBnkSys.FnRtnXMLForTTSel("MULS_" & Session("UNQID"), SPName)
            ds = objTdll.FnXMLToDS(strTTSel(0), strTTSel(1))
            Session.Item("GrdValue") = ds
            If ds.Tables.Count > 0 Then
                TTMultiSelector1.RtnControl = Request.QueryString("RTN")
                TTMultiSelector1.Multiselect = True
                FnAssignToDS(ds)
                TTMultiSelector1.Hidden = Request.QueryString("HDN")
                TTMultiSelector1.DataSource = ds
                TTMultiSelector1.DataBind()
                HdnErrMsgvalue.Value = "-1"
            Else
                HdnErrMsgvalue.Value = "1"
            End If
        Catch ex As Exception
            HdnErrMsgvalue.Value = "1"
        End Try
    End Sub

    ''' <summary>
    ''' Works on the ds field rather than on DSet; both callers pass ds, so they are the same set.
    ''' It adds three columns and initialises every row to Checked "N", Auto equal to the zero-based
    ''' row index, and status False, so three rows get Auto 0, 1 and 2. Running it twice on one set
    ''' fails because the columns already exist, and the exception is rethrown.
    ''' </summary>
    Private Function FnAssignToDS(ByRef DSet As DataSet)
        Try
            Dim intcount As Integer
            ds.Tables(0).Columns.Add("Checked", System.Type.GetType("System.String"))
            ds.Tables(0).Columns.Add("Auto", System.Type.GetType("System.Int64"))
            ds.Tables(0).Columns.Add("status", System.Type.GetType("System.Boolean"))
            For intcount = 0 To ds.Tables(0).Rows.Count - 1
                ds.Tables(0).Rows(intcount)("Checked") = "N"
                ds.Tables(0).Rows(intcount)("Auto") = intcount
                ds.Tables(0).Rows(intcount)("status") = False
            Next
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds a pipe-joined list of column captions with the matching first-row values and passes
    ''' both to the client function FnViewTbl. HdnHide holds a one-based column number to skip: with
    ''' columns A, B, C and HdnHide "2", the captions become "A|C". Row 0 of the first table is
    ''' read, so at least one row must exist.
    ''' </summary>
    Private Sub ProcViewSingleTbl()
        Try
            Dim Clmn As Integer
            Dim strSQL As String
            Dim ColumnName As String
            Dim ColumnArg As String
            Me.TTMultiSelector1.Visible = False
            For Clmn = 0 To ds.Tables(0).Columns.Count - 1
                If HdnHide.Value <> "" Then
                    If CInt(HdnHide.Value) = Clmn + 1 Then
                    Else
                        ' ColumnName starts as Nothing, which equals "" in VB comparison, so the
                        ' first included column starts the list without a leading pipe.
                        If ColumnName = "" Then
                            ColumnArg = ds.Tables(0).Rows(0)(Clmn)
                            ColumnName = ds.Tables(0).Columns(Clmn).Caption
                        Else
                            ColumnArg = ColumnArg & "|" & ds.Tables(0).Rows(0)(Clmn)
                            ColumnName = ColumnName & "|" & ds.Tables(0).Columns(Clmn).Caption
                        End If
                    End If
                Else
                    If ColumnName = "" Then
                        ColumnArg = ds.Tables(0).Rows(0)(Clmn)
                        ColumnName = ds.Tables(0).Columns(Clmn).Caption
                    Else
                        ColumnArg = ColumnArg & "|" & ds.Tables(0).Rows(0)(Clmn)
                        ColumnName = ColumnName & "|" & ds.Tables(0).Columns(Clmn).Caption
                    End If
                End If
            Next
            ' An empty HdnHide means no column was skipped in the loop; it is set to "-1"
            ' afterwards.
            If HdnHide.Value = "" Then
                HdnHide.Value = "-1"
            End If
            strSQL = "<SCRIPT language='javascript'>FnViewTbl('" & ColumnName & "','" & ColumnArg & "')</SCRIPT>"
            RegisterStartupScript("TTWindow", strSQL)
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
