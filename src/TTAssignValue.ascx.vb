' Renders a two-list assignment widget as raw HTML into the SourceString element: a left
' multi-select labelled ApplicableOptions is filled from the source XML, a right one labelled
' AvailableOptions is filled from the destination XML, and add and remove buttons sit between
' them. Hidden fields named groupCode, sourcegroupCode and CtrlWidth are posted back. On postback,
' Page_Load copies those fields into the control's fields, so the lists are rebuilt from the
' posted values. Any property setter called between Load and PreRender overrides them, because
' Page_PreRender builds the markup last.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports System.Xml
Imports System.Data
Imports System.IO

Public Class TTAssignValue
    Inherits System.Web.UI.UserControl

    Dim LoadSourceXML As String
    Dim LoadDestXML As String
    Dim DefaultShow As Integer
    Dim ControlWidth As Integer
    Private EnableValue As Boolean = True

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
        'Put user code to initialize the page here
        If IsPostBack = True Then
            ' Posted values replace the XML and width fields, so the lists show what the browser
            ' last sent rather than the values the page first set.
            LoadSourceXML = Request.Form("sourcegroupCode")
            LoadDestXML = Request.Form("groupCode")
            ControlWidth = CInt(Request.Form("CtrlWidth"))
        End If
    End Sub

#Region "property"

    Protected WithEvents SourceString As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Public Property Enabled() As Boolean
        Get
            Return EnableValue
        End Get
        Set(ByVal value As Boolean)
            EnableValue = value
        End Set
    End Property
#End Region

    Public Sub LoadCtrl()
        Dim strCrtl As New StringBuilder
        Dim strCrtl1 As New StringBuilder
        Dim strFirst As New StringBuilder
        Dim strSecound As New StringBuilder
        Dim strSourceString As New StringBuilder
        Dim strDestString As New StringBuilder
        Dim strOptions As New StringBuilder
        Dim strEndJavscript As New StringBuilder
        Dim intControlWidth As Integer
        Dim intAccRecWidth As Integer

        ' Widths below 50 fall back to 400. The lists then get 45% of the width (180px) and each
        ' button gets 10% (40).
        If ControlWidth < 50 Then
            ControlWidth = 400
        End If
        intControlWidth = CInt(ControlWidth * 45 / 100)
        intAccRecWidth = CInt(ControlWidth * 10 / 100)

        strCrtl1.Append("<body onload=updateGroupCodeValue();><form name=frm method=post>" & _
       "<table>" & vbTab & "<tr> <td rowSpan='2' class='OptionText' >ApplicableOptions<br><select multiple size='10' name='source' class=ListBox style='WIDTH:" & (intControlWidth) & "px' id='source'>")

        strSourceString.Append(FillOptions(LoadSourceXML))

        strFirst.Append("</select><td><input type='button' id='add' name='add' onclick='addGroup()' value=' ==> ' class=AssignButton style=' WIDTH:" & intAccRecWidth & "'>" & vbTab & "</td><td rowspan='2' class='OptionText'>AvailableOptions <br> <select name='destination' class=ListBox size='10' multiple style='WIDTH:" & (intControlWidth) & "px' id='destination'>")

        strDestString.Append(FillOptions(LoadDestXML))

        strSecound.Append("</select></td></tr>" & vbTab & "<tr><td><input type='button' id='remove' name='remove' onclick='removeGroup()' value=' <== ' class=AssignButton style=' WIDTH:" & intAccRecWidth & "'></td></tr></table><INPUT type='hidden' name='groupCode'><INPUT type='hidden' name='sourcegroupCode'><INPUT type='hidden' name='CtrlWidth' value=" & ControlWidth & ">")

        strOptions.Append("</select>")

        strEndJavscript.Append("<script language=""javascript""> ")
        ' Negating Enabled and lowercasing it yields the JavaScript literal true or false, so both
        ' buttons are disabled when Enabled is False.
        strEndJavscript.Append("document.getElementById('add').disabled=" & LCase(CStr(Not Enabled)) & "; ")
        strEndJavscript.Append("document.getElementById('remove').disabled=" & LCase(CStr(Not Enabled)) & "; ")
        strEndJavscript.Append(" </script>")
        strCrtl.Append(strCrtl1.ToString & strSourceString.ToString & strFirst.ToString & strDestString.ToString & strSecound.ToString & strEndJavscript.ToString)
        SourceString.InnerHtml = strCrtl.ToString
    End Sub

    ''' <summary>
    ''' The getter reads the posted sourcegroupCode field, not the value given to the setter. The
    ''' setter only feeds the next render.
    ''' </summary>
    Public Property ApplicableOptions() As String
        Get
            Return Request.Form("sourcegroupCode")
        End Get
        Set(ByVal Value As String)
            LoadSourceXML = Value
        End Set
    End Property

    ''' <summary>
    ''' Like ApplicableOptions, the getter reads the posted groupCode field, and the setter only
    ''' changes what LoadCtrl renders.
    ''' </summary>
    Public Property AvailableOptions() As String
        Get
            Return Request.Form("groupCode")
        End Get
        Set(ByVal Value As String)
            LoadDestXML = Value
        End Set
    End Property

    ''' <summary>
    ''' CInt throws on a non-numeric value.
    ''' </summary>
    Public Property DefaultVisiable() As String
        Get
            Return CStr(DefaultShow)
        End Get
        Set(ByVal Value As String)
            DefaultShow = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Setting this before PreRender overrides the posted CtrlWidth. A non-numeric value makes CInt
    ''' throw.
    ''' </summary>
    Public Property CtrlWidth() As String
        Get
            Return CStr(ControlWidth)
        End Get
        Set(ByVal Value As String)
            ControlWidth = CInt(Value)
        End Set
    End Property


    ''' <summary>
    ''' Loads the XML into a DataSet and emits one option per row of its first table. Column 0
    ''' becomes the HTML-encoded value and column 1 the encoded text, so every row needs at least
    ''' two columns.
    ''' </summary>
    Public Function FillOptions(ByVal StrXML As String) As String
        Dim ds As New DataSet
        Dim i As Integer
        Dim strOption As String

        ' Input of five characters or fewer is not parsed, and strOption is then returned as
        ' Nothing, which the string concatenation in LoadCtrl treats as empty.
        If Len(StrXML) > 5 Then
            Dim sr = New StringReader(StrXML)
            Dim xmlSettings As New XmlReaderSettings
            ' DTDs are ignored and no resolver is set, so external references in the XML are not
            ' fetched.
            xmlSettings.DtdProcessing = DtdProcessing.Ignore
            xmlSettings.XmlResolver = Nothing
            Using xr As XmlReader = XmlReader.Create(sr, xmlSettings)
                ds.ReadXml(xr, XmlReadMode.Auto)
            End Using
            strOption = ""
            If ds.Tables.Count > 0 Then
                For i = 0 To ds.Tables(0).Rows.Count - 1
                    strOption = strOption & "<option value=""" & System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(ds.Tables(0).Rows(i).Item(0))) & """>" & System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(ds.Tables(0).Rows(i).Item(1))) & "</option>"
                Next
            End If
        End If
        Return strOption

    End Function

    ''' <summary>
    ''' PreRender runs after Load and after postback event handlers, so property changes made in
    ''' those handlers appear in the output.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        LoadCtrl()
    End Sub
End Class
