' Renders an HTML grid bound on the client from a comma-separated column list, and carries the
' grid's data and settings across postbacks in hidden inputs. Init attaches the Update, Delete and
' Cancel buttons to client functions that are given this control's ClientID. Load restores the
' table and button states from hdnBtnStatus, and PreRender turns the column list into table markup
' inside GridDiv. Most public properties read and write hidden inputs directly, so their values
' round-trip with the form, while a few keep values only in instance fields for the current
' request. Column, hidden-column and total settings must be set before PreRender to affect the
' markup.
Imports System.Web.HttpContext
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Public MustInherit Class Grid
    Inherits System.Web.UI.UserControl

    ' --- Variables for Grid ---
    Dim _HiddenColumns As String
    ''' <summary>
    ''' These layout and style values live only in instance fields, so they are gone on the next
    ''' postback unless the host page sets them again, and only their own getters read them back.
    ''' </summary>
    Dim _GridWidth As String
    Dim _GridHeight As Integer
    Dim _HeaderStyle As String
    Dim _DataSrc As String
    Dim _UniqueKey As String
    Dim _CompositeKey As String
    Dim _GridStyle As String
    Dim _TotalColumns As String
    Dim _TotalStyle As String
    Dim _DisplayValue As String

    Protected WithEvents ColTable As Global.System.Web.UI.HtmlControls.HtmlTable = New Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents TotTable As Global.System.Web.UI.HtmlControls.HtmlTable = New Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents FooterTable As Global.System.Web.UI.HtmlControls.HtmlTable = New Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblRecordCount As Global.System.Web.UI.WebControls.Label = New Global.System.Web.UI.WebControls.Label
    Protected ColRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected GridRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected ColCell As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected GridCell As Global.System.Web.UI.HtmlControls.HtmlTableCell
    ''' <summary>
    ''' BuildGrid replaces this div's whole InnerHtml during PreRender, so anything placed inside it
    ''' in markup is overwritten whenever a column list is present.
    ''' </summary>
    Protected WithEvents GridDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents GridTable As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents hdnXmlString As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnSelected As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnUniqueKey As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnHiddenCols As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnXmlId As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents btnUpdate As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnDelete As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCancel As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdnRecNo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTotalColumns As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents trTotal As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents hdnDisplayFld As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnTotXML As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnBtnStatus As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnDelRec As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnIsStatReq As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnKeyFlds As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Hidden1 As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnUniClmn As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnRecordCount As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents BtnPrevious As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents BtnNext As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents hdnNavCnt As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnCompositeKey As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdnColumns As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    'Webform Designer Generated Code

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'Grid Control Page Events & Function Section
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
        ' Each client handler receives this control's ClientID, so one script can serve several
        ' grids on a page; the ids BuildGrid generates, such as ClientID_GridDiv and
        ' ClientID_GridTable, use the same prefix.
        btnUpdate.Attributes.Add("OnClick", "updateGridRow('" & Me.ClientID & "')")
        btnDelete.Attributes.Add("OnClick", "deleteGridRow('" & Me.ClientID & "')")
        btnCancel.Attributes.Add("OnClick", "cancelGridRow('" & Me.ClientID & "')")
    End Sub
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' hdnBtnStatus is a two-state switch kept across postbacks: "true" makes the table usable
        ' and turns the Update, Delete and Cancel buttons off, "false" does the reverse. Any other
        ' value, such as an empty field on the first request, leaves the controls as declared.
        ' ClearGrid sets it back to "true".
        If hdnBtnStatus.Value = "true" Then
            GridTable.Disabled = False
            btnUpdate.Disabled = True
            btnDelete.Disabled = True
            btnCancel.Disabled = True
        ElseIf hdnBtnStatus.Value = "false" Then
            GridTable.Disabled = True
            btnUpdate.Disabled = False
            btnDelete.Disabled = False
            btnCancel.Disabled = False
        End If
        SetGridStyle()
    End Sub
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Building here rather than in Load means properties the host page sets during its own
        ' Load or in event handlers are already in the hidden fields when the markup is produced.
        BuildGrid()
    End Sub
    Private Sub SetGridStyle()

    End Sub
    Private Function FnEnableCtrl(ByVal strEnable As String)
        Try
            ' strEnable is placed into the script as a bare literal, so it must be "true" or
            ' "false". The key includes ClientID, so each grid instance registers its own script.
            Dim strScript As String = "<SCRIPT language='javascript'>function OnLoad(){FnEnableGridTbl('" & Me.ClientID & "' , " & strEnable & " );} OnLoad() </SCRIPT>"
            Page.RegisterStartupScript("EnGrd" & Me.ClientID, strScript)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the grid from hdnColumns, a comma-separated list whose entries split on ':' into
    ''' header text, width, alignment and data field. For example
    ''' "Name:120px:left:CUST_NAME,Qty:60px:right:QTY" gives two columns; the first has the header
    ''' Name, is 120px wide, is left aligned and is bound to CUST_NAME. Each entry needs all four
    ''' parts because indexes 1 to 3 are read without a check; a short entry raises an exception,
    ''' the empty Catch absorbs it, and GridDiv is not updated.
    ''' </summary>
    Private Sub BuildGrid()
        Try
            Dim arr(), arx(), ary() As String
            ' An empty column list skips building, so GridDiv keeps whatever markup it already
            ' has.
            If hdnColumns.Value <> "" Then
                arr = Split(hdnColumns.Value, ",")
                ary = Split(_HiddenColumns, ",")
                arx = Split(_TotalColumns, ",")
                ' The table's dataSrc and the spans' dataFld attributes use Internet Explorer data
                ' binding. The expression() values are IE CSS expressions that follow GridDiv's
                ' scroll offsets, pinning the corner cell both ways and the other header cells
                ' vertically.
                Dim strscript As String
                ''Building Header Table
                strscript = "<TABLE id='" & Me.ClientID & "_GridTable' class='FGTABLE'  dataSrc='" & DataSrc & "' > " & _
                                        "<thead > <TR> <th class='FGTHlocked' style='WIDTH:20px; TOP: expression(document.getElementById(""" & Me.ClientID & "_GridDiv"").scrollTop-2); LEFT: expression(document.getElementById(""" & Me.ClientID & "_GridDiv"").scrollLeft);' > <input type=""hidden"" value=""" & Me.ClientID & "_GridDiv"" id=""hdnCurGrd"" NAME=""hdnCurGrd"">   </th> "
                Dim count As Integer
                ' UBound gives the last index, so a list of n entries produces n header cells
                ' after the 20px selector column.
                For count = 0 To UBound(arr)
                    Dim dd() As String
                    dd = Split(arr(count), ":")
                    strscript = strscript & "<th  class='FGTH' style='Width:" & HttpUtility.HtmlEncode(dd(1)) & "; TOP: expression(document.getElementById(""" & Me.ClientID & "_GridDiv"").scrollTop-2)';>  " & HttpUtility.HtmlEncode(dd(0)) & "</th>"
                Next
                ' The body holds a single row, which data binding repeats for each record of the
                ' source. Its first cell is a '.' button that calls selectGridRow with this grid's
                ' ClientID.
                strscript = strscript & "</TR> </thead> <TBODY> <tr> <td class='FGTD' style='WIDTH:20px'><Input Type = button Value='.' onclick = selectGridRow('" & Me.ClientID & "'); style='height: 18Px;font-size=5Pt' >  </td>"
                Dim count1 As Integer
                For count1 = 0 To UBound(arr)
                    Dim dd1() As String
                    dd1 = Split(arr(count1), ":")
                    ' The header, body and footer loops all read the same entry parts, so the
                    ' width in part 1 keeps the columns lined up across them. Every value is
                    ' HTML-encoded before it goes into an attribute or cell.
                    strscript = strscript & "<td class='FGTD' align='" & HttpUtility.HtmlEncode(dd1(2)) & "' style='Width:" & HttpUtility.HtmlEncode(dd1(1)) & "';><span dataFld='" & HttpUtility.HtmlEncode(dd1(3)) & "'></span></td> "
                Next
                strscript = strscript & "</tr> </TBODY>"

                ''building footer table
                If hdnTotalColumns.Value <> "" Then
                    strscript = strscript & "<tfoot>"
                    strscript = strscript & "<tr class='FGTRTOT'>"
                    strscript = strscript & "<td width='20px' class='FGBTMlocked' > </td>"
                    Dim count0 As Integer
                    For count0 = 0 To UBound(arr)
                        Dim dd() As String
                        dd = Split(arr(count0), ":")
                        strscript = strscript & "<td align='" & HttpUtility.HtmlEncode(dd(2)) & "' style ='Width:" & HttpUtility.HtmlEncode(dd(1)) & "; PADDING-RIGHT: 5px; PADDING-LEFT: 2px; FONT-SIZE: 12px; PADDING-BOTTOM: 2px; BORDER-LEFT: silver 1px solid; PADDING-TOP: 2px; BORDER-BOTTOM: silver 1px solid; TEXT-ALIGN: right'><span id='" & Me.ClientID & "_" & HttpUtility.HtmlEncode(dd(3)) & "'>  </span></td> "
                    Next
                    strscript = strscript & "</tr></tfoot></TABLE> "
                Else
                    strscript = strscript & "</TABLE>"
                End If

                Me.GridDiv.InnerHtml = strscript
            End If
        Catch
        End Try
    End Sub
    ' --- Grid Control Property Section ---

    Public Property Columns() As String
        Get
            ' Columns has no backing field; the hidden input is its only store, which is why
            ' BuildGrid can still read it after a postback.
            Return hdnColumns.Value
        End Get
        Set(ByVal Value As String)
            hdnColumns.Value = Value
        End Set
    End Property

    Public Property GridWidth() As String
        Get
            Return _GridWidth
        End Get
        Set(ByVal Value As String)
            _GridWidth = Value
        End Set
    End Property

    Public Property HeaderStyle() As String
        Get
            Return _HeaderStyle
        End Get
        Set(ByVal Value As String)
            _HeaderStyle = Value
        End Set
    End Property
    Public Property GridStyle() As String
        Get
            Return _GridStyle
        End Get
        Set(ByVal Value As String)
            _GridStyle = Value
        End Set
    End Property
    Public Property GridHeight() As Integer
        Get
            Return _GridHeight
        End Get
        Set(ByVal Value As Integer)
            _GridHeight = Value
        End Set
    End Property
    Public Property DataSrc() As String
        Get
            Return _DataSrc
        End Get
        Set(ByVal Value As String)
            _DataSrc = Value
            ' Mid is 1-based, so this drops the first character: "#xmlData" becomes "xmlData". A
            ' Nothing value throws on Value.Length.
            hdnXmlId.Value = Mid(Value, 2, Value.Length)
        End Set
    End Property
    Public Property HiddenColumns() As String
        Get
            ' The getter reads the hidden input, which survives postback, but _HiddenColumns,
            ' which BuildGrid splits, is set only by this setter during the current request.
            Return hdnHiddenCols.Value
        End Get
        Set(ByVal Value As String)
            _HiddenColumns = Value
            hdnHiddenCols.Value = Value
        End Set
    End Property
    Public Property GetGridXml() As String
        Get
            Return hdnXmlString.Value
        End Get
        Set(ByVal Value As String)
            hdnXmlString.Value = Value
        End Set
    End Property
    Public Property GetTotXml() As String
        Get
            Return hdnTotXML.Value
        End Get
        Set(ByVal Value As String)
            hdnTotXML.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the field, not hdnUniqueKey, so after a postback it gives Nothing unless
    ''' set again, even though the hidden value still reaches the client. CompositeKey behaves the
    ''' same way.
    ''' </summary>
    Public Property UniqueKey() As String
        Get
            Return _UniqueKey
        End Get
        Set(ByVal Value As String)
            _UniqueKey = Value
            hdnUniqueKey.Value = Value
        End Set
    End Property
    Public Property CompositeKey() As String
        Get
            Return _CompositeKey
        End Get
        Set(ByVal Value As String)
            _CompositeKey = Value
            hdnCompositeKey.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' Resets the grid to an empty, editable state: it clears the XML, deleted-record list and
    ''' current record number, and applies the same switch value and control states as the "true"
    ''' branch in Page_Load, so the next Load keeps them.
    ''' </summary>
    Public Sub ClearGrid()
        hdnXmlString.Value = ""
        hdnDelRec.Value = ""
        hdnRecNo.Value = ""
        hdnBtnStatus.Value = "true"
        GridTable.Disabled = False
        btnUpdate.Disabled = True
        btnDelete.Disabled = True
        btnCancel.Disabled = True
    End Sub
    ''' <summary>
    ''' The setter passes the opposite string to FnEnableCtrl, so Enabled = True sends "false" and
    ''' Enabled = False sends "true".
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
            If Value Then FnEnableCtrl("false") Else FnEnableCtrl("true")
        End Set
    End Property
    ''' <summary>
    ''' Like Columns, the setter fills both the field and the hidden input; BuildGrid tests the
    ''' hidden input for the footer but splits only the field.
    ''' </summary>
    Public Property TotalColumns() As String
        Get
            ' This also reads the hidden field, which survives postback, as BuildGrid does.
            Return hdnTotalColumns.Value
        End Get
        Set(ByVal Value As String)
            _TotalColumns = Value
            hdnTotalColumns.Value = Value
        End Set
    End Property
    Public Property TotalStyle() As String
        Get
            Return _TotalStyle
        End Get
        Set(ByVal Value As String)
            _TotalStyle = Value
        End Set
    End Property
    Public Property DisplayValueFld() As String
        Get
            Return hdnDisplayFld.Value
        End Get
        Set(ByVal value As String)
            _DisplayValue = value
            hdnDisplayFld.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Write-only; it shows or hides the four containers together. A hidden GridDiv is not
    ''' rendered, so the markup BuildGrid writes into it is not sent.
    ''' </summary>
    Public WriteOnly Property GrdVisible() As Boolean
        Set(ByVal Value As Boolean)
            Me.ColTable.Visible = Value
            Me.GridDiv.Visible = Value
            Me.TotTable.Visible = Value
            Me.FooterTable.Visible = Value
        End Set
    End Property
    ''' <summary>
    ''' This and the other Get… properties pass straight through to hidden inputs, so the server
    ''' reads whatever value the input posted.
    ''' </summary>
    Public Property GetDelRows() As String
        Get
            Return hdnDelRec.Value
        End Get
        Set(ByVal Value As String)
            hdnDelRec.Value = Value
        End Set
    End Property
    Public Property GetRecStatus() As String
        Get
            Return hdnIsStatReq.Value
        End Get
        Set(ByVal Value As String)
            hdnIsStatReq.Value = Value
        End Set
    End Property
    Public Property GetKeyFields() As String
        Get
            Return hdnKeyFlds.Value
        End Get
        Set(ByVal Value As String)
            hdnKeyFlds.Value = Value
        End Set
    End Property
    Public Property GetUniClmn() As String
        Get
            Return hdnUniClmn.Value
        End Get
        Set(ByVal Value As String)
            hdnUniClmn.Value = Value
        End Set
    End Property
    Public Property GetRecNo() As String
        Get
            Return hdnRecNo.Value
        End Get
        Set(ByVal Value As String)
            hdnRecNo.Value = Value
        End Set
    End Property


    ''' <summary>
    ''' An empty field reads as 0; otherwise CInt converts the text, so "25" gives 25, and
    ''' non-numeric text throws InvalidCastException. The setter stores the number as a decimal
    ''' string.
    ''' </summary>
    Public Property GetRecCnt() As Integer
        Get

            If hdnRecordCount.Value <> "" Then
                Return CInt(hdnRecordCount.Value)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            hdnRecordCount.Value = CStr(Value)
        End Set
    End Property

End Class
