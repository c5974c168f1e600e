' Builds a two-column input form from an XML list of records and keeps the form's data in a hidden
' field between requests. CreateControl reads the XML into a DataSet and adds one table row per
' record, holding a caption label and a text box wired to client-side scripts. It also writes a
' normalized Control/Item XML copy into the hidden field. Page_PreRender runs it on every request
' with XMLData. On postback, Page_Load first replaces that value with the posted hidden field, so
' the form is rebuilt from the browser's copy.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports System.Data
Imports System.Xml

Partial Class TTMultiControl
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' Backing field for XMLData; it is public, so it can also be set directly.
    ''' </summary>
    Public XMLString As String
    ''' <summary>
    ''' Loop counter for CreateControl, also used to number the generated control IDs.
    ''' </summary>
    Private LoopI As Integer
    ''' <summary>
    ''' Reused on every call; CreateControl clears its rows before each read.
    ''' </summary>
    Dim ds As New DataSet
    ''' <summary>
    ''' InitializeComponent
    ''' Initialize Compunent..
    ''' </summary>
    ''' <remarks>
    ''' 
    ''' </remarks>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Page_Init
    ''' init olduğunda çalışır
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Get dan gelen veriyi String e çevirir.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property XMLData() As String
        Get
            Return XMLString
        End Get
        Set(value As String)
            XMLString = value
        End Set
    End Property
    ''' <summary>
    ''' Load edildiğinde çalışır
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Page.IsPostBack Then
            ' On postback the hidden field is read by its posted name. This replaces any value set
            ' before Load, so the form is rebuilt from what the browser sent back.
            XMLString = Request.Form(HdnMultiCtrlXmlString.UniqueID)
        End If
    End Sub
    ''' <summary>
    ''' Dinamik control oluşturur. parametre olarak selector controlün return value xml stringini jeçtirairz.
    ''' XML yapısını source xml e göre işlerjemektedir.
    ''' </summary>
    ''' <param name="SourceXML"></param>
    ''' <remarks></remarks>
    Public Function CreateControl(SourceXML As String) As Object
        Dim strCtrlXmlData As String = Nothing
        ' Any exception jumps to the empty Catch, which leaves the hidden field's earlier value
        ' and returns Nothing. This includes StringReader throwing on a Nothing source.
        Try
            Dim strReader As New StringReader(SourceXML)
            ' Sources of three characters or fewer skip parsing, so no rows are built.
            If Len(SourceXML) > 3 Then
                Dim strCtrlHdnObj As String = HdnMultiCtrlXmlString.UniqueID
                strCtrlXmlData = "<Control>"
                ' Clear removes all rows but keeps the tables, so a second call does not append to
                ' the first call's rows.
                ds.Clear()
                ' Auto mode infers the tables from the XML. Table 0 holds the repeated record
                ' element, and its columns are then read by position: 0 Id, 1 Caption, 2 Value, 3
                ' control type, 4 mandatory flag.
                ds.ReadXml(XmlReader.Create(strReader, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing}), XmlReadMode.Auto)
                If ds.Tables.Count > 0 Then

                    ' One pass per record in table 0.
                    For LoopI = 0 To ds.Tables(0).Rows.Count - 1
                        strCtrlXmlData = strCtrlXmlData & "<Item>"
                        ' HtmlEncode escapes markup characters, so each value stays text inside
                        ' the generated XML.
                        strCtrlXmlData = strCtrlXmlData & "<Id>" & HttpUtility.HtmlEncode(ds.Tables(0).Rows(LoopI).Item(0)) & "</Id>"
                        strCtrlXmlData = strCtrlXmlData & "<Caption>" & HttpUtility.HtmlEncode(ds.Tables(0).Rows(LoopI).Item(1)) & "</Caption>"
                        ' This matches the Caption element plus the opening Value tag as written
                        ' into the hidden XML. For example, caption Age gives
                        ' "<Caption>Age</Caption><Value>". It is passed to the blur script
                        ' together with the hidden field's name.
                        Dim strControlCaption As String = "<Caption>" & HttpUtility.HtmlEncode(ds.Tables(0).Rows(LoopI).Item(1)) & "</Caption><Value>"
                        Dim strCaption As String
                        Dim strLableTableRowObj As New HtmlTableRow
                        Dim strLableTableCellObj As New HtmlTableCell
                        Dim strControlTableCellObj As New HtmlTableCell
                        TXT = New TTtext.FRW.TTtext
                        Dim strlblid As New Label
                        Dim strErrLabel As New HtmlGenericControl
                        strCaption = ds.Tables(0).Rows(LoopI).Item(1)
                        strlblid.Text = HttpUtility.HtmlEncode(strCaption)
                        strlblid.CssClass = "TDNameAdd"
                        strLableTableCellObj.Controls.Add(strlblid)
                        strLableTableCellObj.Attributes.Add("WRAPTEXT", "True")
                        strLableTableCellObj.Width = "20%"
                        strLableTableCellObj.BgColor = "#ffefd5"
                        ' The value column is optional. Without it the text box stays empty and
                        ' the item still gets an empty Value element.
                        If ds.Tables(0).Columns.Count > 2 Then
                            TXT.Text = ds.Tables(0).Rows(LoopI).Item(2)
                            strCtrlXmlData = strCtrlXmlData & "<Value>" & HttpUtility.HtmlEncode(ds.Tables(0).Rows(LoopI).Item(2)) & "</Value>"
                        Else
                            strCtrlXmlData += "<Value></Value>"
                        End If
                        ' Handlers are appended with +=, so the later date and required checks run
                        ' after the lost-focus call within the same onBlur attribute.
                        TXT.Attributes("onfocus") += "fnOnFocusTTDynCtrl(this);"
                        ' JavaScriptStringEncode escapes quotes, so the name and fragment stay
                        ' inside their single-quoted arguments.
                        TXT.Attributes("onBlur") += "fnOnLostFocusTTDynCtrl(this,'" & HttpUtility.JavaScriptStringEncode(strCtrlHdnObj) & "','" & HttpUtility.JavaScriptStringEncode(strControlCaption) & "'); "
                        TXT.CssClass = "textfocusout"
                        ' Codes A, N, T, C and P set a TTTxtType number. D keeps the type but adds
                        ' a date check on blur. Any other code is only recorded in the XML.
                        If ds.Tables(0).Columns.Count > 3 Then
                            Dim strControlType As String
                            strControlType = ds.Tables(0).Rows(LoopI).Item(3)
                            If strControlType = "A" Then
                                TXT.TTTxtType = 4
                            ElseIf strControlType = "N" Then
                                TXT.TTTxtType = 0
                            ElseIf strControlType = "T" Then
                                TXT.TTTxtType = 3
                            ElseIf strControlType = "C" Then
                                TXT.TTTxtType = 1
                            ElseIf strControlType = "P" Then
                                TXT.TTTxtType = 2
                            ElseIf strControlType = "T" Then
                                TXT.TTTxtType = 5
                            ElseIf strControlType = "D" Then
                                TXT.Attributes("onBlur") += "fnDateValidation(this); "
                            End If
                            strCtrlXmlData = strCtrlXmlData & "<ControlType>" & strControlType & "</ControlType>"
                        End If
                        Dim strErrLabelID As String
                        strErrLabelID = "ErrLbl" & LoopI
                        strControlTableCellObj.Controls.Add(TXT)
                        ' Controls(0) is the text box just added. With control ID Multi and LoopI
                        ' 2 it becomes Multi_Ctrl2.
                        strControlTableCellObj.Controls(0).ID = Me.ID & "_Ctrl" & LoopI
                        strControlTableCellObj.Controls.Add(strErrLabel)
                        ' Controls(1) is the error label, for example ErrLbl2.
                        strControlTableCellObj.Controls(1).ID = strErrLabelID
                        strControlTableCellObj.BgColor = "#ffefd5"
                        strControlTableCellObj.Width = "80%"
                        If ds.Tables(0).Columns.Count > 4 Then
                            Dim strMandatory As String
                            strMandatory = ds.Tables(0).Rows(LoopI).Item(4)
                            ' Only "Y" adds the required check. Its second argument is emitted
                            ' unquoted, for example Multi_ErrLbl2.
                            If strMandatory = "Y" Then
                                TXT.Attributes("onBlur") += "fnRequiredField(this," & Me.ID & "_" & strErrLabelID & ",'" & HttpUtility.JavaScriptStringEncode(strCaption) & "'); "
                            End If
                            ' The flag is copied into the XML as read, whatever its value.
                            strCtrlXmlData = strCtrlXmlData & "<Mandatory>" & ds.Tables(0).Rows(LoopI).Item(4) & "</Mandatory>"
                        End If
                        strLableTableRowObj.Cells.Add(strLableTableCellObj)
                        strLableTableRowObj.Cells.Add(strControlTableCellObj)
                        CtrlTable.Rows.Add(strLableTableRowObj)
                        strCtrlXmlData = strCtrlXmlData & "</Item>"
                    Next
                End If
            End If
            strCtrlXmlData = strCtrlXmlData & "</Control>"
            ' The browser posts this value back, and Page_Load reads it on the next request.
            HdnMultiCtrlXmlString.Value = strCtrlXmlData
        Catch ex As Exception
        End Try
        ' Always returns Nothing; the results live in CtrlTable and the hidden field.
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs after Load, so on postback the rows are rebuilt from the posted hidden XML. Dynamically
    ''' added rows are not kept between requests, so they are recreated every time.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
        CreateControl(XMLData)
    End Sub
End Class
