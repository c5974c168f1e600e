Imports Xunit

''' <summary>
''' The generic user controls on the example page: GRID, TTAssignValue, TTMultiControl and
''' TTTreeView.
''' </summary>
Public Class ControlsTests
    ''' <summary>
    ''' One request checks what each of the four controls renders from its own data. One postback
    ''' then sends a value for every control, and the checks after it expect each control to have
    ''' read its value back and rendered it again.
    ''' </summary>
    <Fact>
    Public Sub EachControlShowsItsDataAndReadsItsPostBack()
        Dim web As New Browser
        web.Open("/Examples/Controls.aspx")
        Assert.Contains("Balance</th>", web.Page)
        Assert.Contains("<span dataFld='ACCTID'></span>", web.Page)
        Assert.Equal("xmlGrid", web.Text("Grid1_hdnXmlId"))
        Assert.Contains("id='source'><option value=""CSH"">Cash</option><option value=""TFR"">Transfer</option></select>", web.Page)
        Assert.Contains("<span class=""TDNameAdd"">Customer name</span>", web.Page)
        Assert.Equal("100", web.Text("MultiCtrl1_MultiCtrl1_Ctrl1"))
        Assert.Contains("data-id=""121"" data-caption=""Home loans"" data-value=""121#Home loans#""", web.Page)

        ' The arguments run as name/value pairs. The multi-control's hidden XML is copied from the
        ' page and every empty Value element is filled with the same text, so the posted rows keep
        ' the ids and captions the control rendered. The test then expects that text in the Ctrl0
        ' box.
        web.Submit("Grid1$hdnXmlString", "<Rows><Row><ACCTID>SB0001</ACCTID></Row></Rows>",
                   "sourcegroupCode", "<Options><Option Value='CSH' Text='Cash' /></Options>",
                   "groupCode", "<Options><Option Value='TFR' Text='Transfer' /></Options>", "CtrlWidth", "400",
                   "MultiCtrl1$HdnMultiCtrlXmlString", web.Text("MultiCtrl1_HdnMultiCtrlXmlString").Replace("<Value></Value>", "<Value>Asha Rao</Value>"),
                   "TXTXMLSelectedID", "121", "TXTXMLSelectedCaption", "Home loans", "TXTXMLSelectedValue", "121#Home loans#", "TXTXMLTreePath", "1/12")
        Assert.Equal("<Rows><Row><ACCTID>SB0001</ACCTID></Row></Rows>", web.Text("LblGridXml"))
        ' The list posted as groupCode is expected back as the destination list, separate from the
        ' source list posted as sourcegroupCode.
        Assert.Contains("id='destination'><option value=""TFR"">Transfer</option></select>", web.Page)
        Assert.Equal("Asha Rao", web.Text("MultiCtrl1_MultiCtrl1_Ctrl0"))
        Assert.Equal("<SelectedNode><id>121</id><caption>Home loans</caption><value>121#Home loans#</value></SelectedNode>", web.Text("LblTreeSelected"))
        Assert.Contains("data-id=""121""", web.Page)
        Assert.Contains("restoreStructure('1/12')", web.Page)
    End Sub

    <Fact>
    Public Sub MultiControlTakesRowsWithoutTypeOrMandatoryAndTextWithMarkup()
        Dim web As New Browser
        web.Open("/Examples/Controls.aspx")
        ' Each row shape goes on its own request, and the Value must reach Ctrl0 whether or not
        ' the row carries a Type element.
        For Each item As String In {"<Value>x</Value>", "<Value>x</Value><Type>A</Type>"}
            web.Submit("MultiCtrl1$HdnMultiCtrlXmlString", "<Control><Item><Id>1</Id><Caption>Name</Caption>" & item & "</Item></Control>", "CtrlWidth", "400")
            Assert.Equal("x", web.Text("MultiCtrl1_MultiCtrl1_Ctrl0"))
        Next
        web.Submit("MultiCtrl1$HdnMultiCtrlXmlString", "<Control><Item><Id>1</Id><Caption>R&amp;D</Caption><Value>A &lt; B</Value></Item></Control>", "CtrlWidth", "400")
        ' Posting the control's own re-rendered hidden XML back checks that escaped text survives
        ' a round trip. The box shows the plain characters, and the caption stays escaped exactly
        ' once in the HTML.
        web.Submit("MultiCtrl1$HdnMultiCtrlXmlString", web.Text("MultiCtrl1_HdnMultiCtrlXmlString"), "CtrlWidth", "400")
        Assert.Equal("A < B", web.Text("MultiCtrl1_MultiCtrl1_Ctrl0"))
        Assert.Contains("<span class=""TDNameAdd"">R&amp;D</span>", web.Page)
    End Sub
End Class
