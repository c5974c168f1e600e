Imports System.Data
Imports System.Xml
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class TTTreeView
	Inherits System.Web.UI.UserControl

	''' <summary>
	''' Raw XML the tree is built from. Page_Load refills it from the posted hidden field on
	''' postback, and LoadTreeView replaces it with the generated tree markup before parsing.
	''' </summary>
	Private XmlString As String
	Private TreeHeight As String
	Private RelatedFields As String
	Private RelationField As String
	Private NodeId As String
	Private NodeCaption As String
	Private NodeValues As String
	Private StyleSheetPath As String
	''' <summary>
	''' Defaults to True, so the tree div stays enabled unless a caller sets Enabled to False.
	''' </summary>
	Private EnableValue As Boolean = True
	Private VisibleState As Boolean
	''' <summary>
	''' Zero selects the recursive build in LoadTreeView. Any other value hands the stored XML to
	''' the transform as it is.
	''' </summary>
	Private XMLGenerationMethod As Integer
	Protected WithEvents SelectedMenuID As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents scriptDiv As System.Web.UI.HtmlControls.HtmlGenericControl
	'Commom selected node response
	Private HdnMenuCodePath As String
	Private NodeSelectedId As String
	Private NodeSelectedValue As String
	Private NodeSelectedCaption As String
	Private NodeSelValue As String
	Protected WithEvents TreeXMLData As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents TreeViewDiv As System.Web.UI.HtmlControls.HtmlGenericControl

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Protected WithEvents Xml1 As System.Web.UI.WebControls.Xml

	Private designerPlaceholderDeclaration As System.Object

	''' <summary>
	''' Filled by FnBuildXMLWithRecursive and then read by FuncAppendChildNodes. The data set must
	''' be loaded before any child lookup runs.
	''' </summary>
	Dim dsHeadCode As New Data.DataSet
	Dim drTopLwl() As Data.DataRow
	Dim drAllHdCd() As Data.DataRow
	Dim drLeafChild() As Data.DataRow
	'Xml document
	Dim xmlDoc As New XmlDocument
	''' <summary>
	''' Relations(0) names the row's own key column and Relations(1) its parent column. Both come
	''' from splitting RelationFields on '#'.
	''' </summary>
	Dim Relations() As String
	Dim Captions() As String
	Dim Values() As String
	Private CurrentId As String

	Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
		InitializeComponent()
	End Sub

	Public Property XMLData() As String
		Get
			Return XmlString
		End Get
		Set(value As String)
			XmlString = value
		End Set
	End Property
	Public Property RelationFields() As String
		Get
			Return RelationField
		End Get
		Set(value As String)
			RelationField = value
		End Set
	End Property
	Public Property IdField() As String
		Get
			Return NodeId
		End Get
		Set(value As String)
			NodeId = value
		End Set
	End Property

	Public Property CaptionField() As String
		Get
			Return NodeCaption
		End Get
		Set(value As String)
			NodeCaption = value
		End Set
	End Property
	Public Property ValueFields() As String
		Get
			Return NodeValues
		End Get
		Set(value As String)
			NodeValues = value
		End Set
	End Property
	Public Property LinkedFields() As String
		Get
			Return RelatedFields
		End Get
		Set(value As String)
			RelatedFields = value
		End Set
	End Property

	Public Property XSLPath() As String
		Get
			Return StyleSheetPath
		End Get
		Set(value As String)
			StyleSheetPath = value
		End Set
	End Property

	Public Property TreeViewHeight() As String
		Get
			Return TreeHeight
		End Get
		Set(value As String)
			' An empty value falls back to 200, which is converted to the string "200" for the div
			' height.
			If Len(value) > 0 Then
				TreeHeight = value
			Else
				TreeHeight = 200
			End If
		End Set
	End Property
	Public Property XMLGenerationType() As String
		Get
			' Returns the integer method code converted to a string. The setter converts the
			' incoming string back to an integer.
			Return XMLGenerationMethod
		End Get
		Set(value As String)
			XMLGenerationMethod = value
		End Set
	End Property
	Public Property SelectedNode() As String
		Get
			Return GenerateSelectedNodeXML()
		End Get
		Set(value As String)
			NodeSelValue = value
		End Set
	End Property

	Public Property Enabled() As Boolean
		Get
			Return EnableValue
		End Get
		Set(value As Boolean)
			EnableValue = value
		End Set
	End Property

	Private Function GenerateSelectedNodeXML() As String
		' Built from the hidden inputs that LoadTreeView writes out, so it reflects the selection
		' the client posted back.
		Dim xmlStr As String = "<SelectedNode>"
		xmlStr &= "<id>" & Request.Form("TXTXMLSelectedID") & "</id>"
		xmlStr &= "<caption>" & Request.Form("TXTXMLSelectedCaption") & "</caption>"
		xmlStr &= "<value>" & Request.Form("TXTXMLSelectedValue") & "</value>"
		xmlStr &= "</SelectedNode>"

		Return xmlStr
	End Function

	Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
		' On the first request the caller's XML goes into the hidden field. On postback the posted
		' field value becomes the source again, so the tree data travels with the page.
		If Not IsPostBack Then
			TreeXMLData.Value = XMLData
		Else
			XMLData = Request.Form(TreeXMLData.UniqueID)
			TreeXMLData.Value = XMLData
		End If

	End Sub

	Function LoadTreeView()
		Dim XmlString2 As String
		' This local document shadows the class-level one. The parsed tree lives only for this
		' call and is handed to Xml1.
		Dim xmlDoc As New XmlDocument
		xmlDoc.XmlResolver = Nothing
		TreeViewDiv.Style("Height") = TreeViewHeight
		TreeViewDiv.Style("OVERFLOW") = "auto"
		TreeViewDiv.Disabled() = Not Enabled
		' Input shorter than three characters, including Nothing, is treated as absent, and the
		' value from the hidden field is used instead.
		If Len(XmlString) < 3 Then
			XmlString = TreeXMLData.Value
		End If
		If XMLGenerationMethod = 0 Then
			XmlString = FnBuildXMLWithRecursive(XmlString, RelationFields, IdField, CaptionField, ValueFields)
		Else
			XmlString = FnBuildXMLWithoutRecursive(XmlString, RelationFields, IdField, CaptionField, ValueFields)
		End If
		Xml1.TransformSource = XSLPath


		' VB treats Nothing as equal to an empty string here. The recursive builder returns
		' Nothing for short input, and in that case nothing is loaded into Xml1.
		If XmlString <> Nothing Then
			xmlDoc.LoadXml(XmlString)
			Xml1.Document = xmlDoc
		End If
		TreeViewDiv.Controls.Add(Xml1)
		' Each posted hidden value is written back out, attribute-encoded, so the client-side path
		' and selection survive the round trip.
		XmlString2 = XmlString2 & "<Input Type=Hidden Id=TXTXMLTreeViewLinkedCtrls Name=TXTXMLTreeViewLinkedCtrls value=""" & HttpUtility.HtmlAttributeEncode(LinkedFields) & """ >"
		If Request.Form("TXTXMLTreePath") <> Nothing Then
			XmlString2 = XmlString2 & "<Input Type=Hidden Id=TXTXMLTreePath Name=TXTXMLTreePath value=""" & HttpUtility.HtmlAttributeEncode(Request.Form("TXTXMLTreePath")) & """ >"
		Else
			XmlString2 = XmlString2 & "<Input Type=Hidden Id=TXTXMLTreePath Name=TXTXMLTreePath >"
		End If

		If Request.Form("TXTXMLSelectedValue") <> Nothing Then
			XmlString2 = XmlString2 & "<Input Type=Hidden Id=TXTXMLSelectedValue Name=TXTXMLSelectedValue value=""" & HttpUtility.HtmlAttributeEncode(Request.Form("TXTXMLSelectedValue")) & """ >"
		Else
			XmlString2 = XmlString2 & "<Input Type=Hidden Id=TXTXMLSelectedValue Name=TXTXMLSelectedValue >"
		End If

		If Request.Form("TXTXMLSelectedID") <> Nothing Then
			XmlString2 = XmlString2 & "<Input Type=Hidden Id=TXTXMLSelectedID Name=TXTXMLSelectedID value=""" & HttpUtility.HtmlAttributeEncode(Request.Form("TXTXMLSelectedID")) & """ >"
			SelectedMenuID.Value = Request.Form("TXTXMLSelectedID")
		Else
			XmlString2 = XmlString2 & "<Input Type=Hidden Id=TXTXMLSelectedID Name=TXTXMLSelectedID>"
		End If

		If Request.Form("TXTXMLSelectedCaption") <> Nothing Then
			XmlString2 = XmlString2 & "<Input Type=Hidden Id=TXTXMLSelectedCaption Name=TXTXMLSelectedCaption value=""" & HttpUtility.HtmlAttributeEncode(Request.Form("TXTXMLSelectedCaption")) & """ >"
		Else
			XmlString2 = XmlString2 & "<Input Type=Hidden Id=TXTXMLSelectedCaption Name=TXTXMLSelectedCaption >"
		End If
		HdnMenuCodePath = Request.Form("TXTXMLTreePath")
		' The posted tree path is JavaScript-string-encoded because it is placed inside a quoted
		' literal in the restoreStructure call.
		scriptDiv.InnerHtml = XmlString2 & "<script>restoreStructure('" & HttpUtility.JavaScriptStringEncode(HdnMenuCodePath) & "')</script>"

		' The selected id, value and caption are captured only when both the id and
		' HdnMenuScreenName were posted with more than one character.
		If Len(SelectedMenuID.Value) > 1 Then
			If Len(Request.Form("HdnMenuScreenName")) > 1 Then
				NodeSelectedId = Request.Form("TXTXMLSelectedID")
				NodeSelectedValue = Request.Form("TXTXMLSelectedValue")
				NodeSelectedCaption = Request.Form("TXTXMLSelectedCaption")
			End If

		End If


	End Function

	Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender

		' Runs in PreRender, after Page_Load has restored XMLData and after callers have had a
		' chance to set properties during the request.
		LoadTreeView()


	End Sub

	Private Function FnBuildXMLWithRecursive(M_StrXML As String, M_RelationFields As String, M_IdField As String, M_CaptionField As String, M_ValueFields As String) As String
		Dim i, j, pos As Integer

		Try
			i = 0
			pos = 0
			' Example: "Code#Parent" splits into Relations(0)="Code" and Relations(1)="Parent".
			' Captions(0) supplies the caption column, and every entry of Values is emitted for
			' each node.
			Relations = Split(M_RelationFields, "#")
			CurrentId = M_IdField
			Captions = Split(M_CaptionField, "#")
			Values = Split(M_ValueFields, "#")


			' Input of three or fewer characters skips the whole build. The function then returns
			' Nothing, which is VB's default for a String function.
			If Len(M_StrXML) > 3 Then
				Dim readerSettings As New XmlReaderSettings()
				' Setting the resolver to Nothing means no external resources are fetched while
				' the XML is parsed. ReadXml in Auto mode infers the tables from the element
				' structure.
				readerSettings.XmlResolver = Nothing
				dsHeadCode.ReadXml(XmlReader.Create(New StringReader(M_StrXML), readerSettings), XmlReadMode.Auto)
				If dsHeadCode.Tables.Count > 0 Then
					If dsHeadCode.Tables(0).Rows.Count > 0 Then
						M_StrXML = "<tree>"

						' The select expression compares two columns. Rows whose key equals their
						' own parent value are treated as top-level roots.
						drTopLwl = dsHeadCode.Tables(0).Select(Relations(0) & "=" & Relations(1))
						drAllHdCd = dsHeadCode.Tables(1).Select(Relations(0) & "<>" & Relations(1))

						For i = 0 To drTopLwl.Length - 1
							M_StrXML = M_StrXML & "<root>"
							M_StrXML = M_StrXML & "<rootId>" & XmlText(drTopLwl(i)(CurrentId)) & "</rootId>"
							M_StrXML = M_StrXML & "<rootCaption>" & XmlText(drTopLwl(i)(Captions(0))) & "</rootCaption>"
							M_StrXML = M_StrXML & "<rootValue>"
							For j = 0 To Values.Length - 1
								' Each value is followed by '#', so columns A and B produce
								' "a#b#", including the trailing separator.
								M_StrXML = M_StrXML & XmlText(drTopLwl(i)(Values(j))) & "#"
							Next
							M_StrXML = M_StrXML & "</rootValue>"
							M_StrXML = M_StrXML & FuncAppendChildNodes(drTopLwl(i)(Relations(0)))
							M_StrXML = M_StrXML & "</root>"
						Next
						M_StrXML = M_StrXML & "</tree>"
					End If
				End If
				Return M_StrXML
			End If


		Catch ex As Exception
			' Throw with no operand rethrows the caught exception with its original stack trace.
			Throw
		End Try
	End Function

	''' <summary>
	''' Recursive step that returns the markup for every row whose parent column equals strParentId.
	''' Descendants are nested inside their parent's root element.
	''' </summary>
	Private Function FuncAppendChildNodes(ByVal strParentId As String) As String
		Try
			Dim drChilds() As Data.DataRow
			Dim i, j As Integer
			Dim strNodes As String
			i = 0
			j = 0
			drChilds = dsHeadCode.Tables(1).Select(Relations(1) & "='" & strParentId & "'")
			If drChilds.Length > 0 Then
				For j = 0 To drChilds.Length - 1
					' A child that has rows of its own becomes a root and recurses on its key. A
					' childless row becomes a leaf node element with nodeId, nodeCaption and
					' nodeValue.
					drLeafChild = dsHeadCode.Tables(1).Select(Relations(1) & "='" & drChilds(j)(Relations(0)) & "'")
					If drLeafChild.Length > 0 Then
						strNodes = strNodes & "<root>"
						strNodes = strNodes & "<rootId>" & XmlText(drChilds(j)(CurrentId)) & "</rootId>"
						strNodes = strNodes & "<rootCaption>" & XmlText(drChilds(j)(Captions(0))) & "</rootCaption>"
						strNodes = strNodes & "<rootValue>"
						For i = 0 To Values.Length - 1
							strNodes = strNodes & XmlText(drChilds(j)(Values(i))) & "#"
						Next
						strNodes = strNodes & "</rootValue>"
						strNodes = strNodes & FuncAppendChildNodes(drChilds(j)(Relations(0)))
						strNodes = strNodes & "</root>"
					Else
						strNodes = strNodes & "<node>"
						strNodes = strNodes & "<nodeId>" & XmlText(drChilds(j)(CurrentId)) & "</nodeId>"
						strNodes = strNodes & "<nodeCaption>" & XmlText(drChilds(j)(Captions(0))) & "</nodeCaption>"
						strNodes = strNodes & "<nodeValue>"
						For i = 0 To Values.Length - 1
							strNodes = strNodes & XmlText(drChilds(j)(Values(i))) & "#"
						Next
						strNodes = strNodes & "</nodeValue>"
						strNodes = strNodes & "</node>"
					End If
				Next
			End If
			' When no rows match, strNodes is still Nothing. Concatenating it adds nothing, so the
			' parent root simply has no children.
			Return strNodes
		Catch ex As Exception
			Throw
		End Try
	End Function

	Private Function XmlText(ByVal value As Object) As String
		' Convert.ToString turns Nothing and DBNull into an empty string. Escape then replaces &,
		' <, >, quotes and apostrophes with entities so cell text cannot break the markup.
		Return System.Security.SecurityElement.Escape(Convert.ToString(value))
	End Function

	Private Function FnBuildXMLWithoutRecursive(M_StrXML As String, M_RelationFields As String, M_IdField As String, M_CaptionField As String, M_ValueFields As String) As String
		Try
			' Returns its input unchanged, so this generation type passes the stored XML straight
			' to the transform.
			Return M_StrXML
		Catch
		End Try
	End Function
End Class
