Imports System.Linq
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Cash denominations and the currency-wise denomination summary.
''' </summary>
Public Class DenominationTests
    ' The denomination rows of the popup, as "id=text:value".
    Private Shared Function Denominations(ByVal page As String) As String()
        ' Groups 1, 2 and 3 are the value, the id and the cell text. A cell with value 0.25, id
        ' USD025 and text 25 cents becomes USD025=25 cents:0.25, and rows keep their page order.
        Return Regex.Matches(page, "<TD Width = '20%' value='([^']*)' id='([^']*)'>([^<]*)</TD>").Cast(Of Match)() _
            .Select(Function(m) m.Groups(2).Value & "=" & m.Groups(3).Value & ":" & m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub PopupShowsTheCurrencysDenominationsWithReceivedAndIssuedBoxes()
        Dim web As New Browser
        web.Open("/CashDenn.aspx?Cy=USD")
        ' Seven rows are numbered 0 to 6, so DR6 and DI6 are the received and issued boxes of the
        ' last row. The issued box carries its focus handlers and tab index.
        Assert.Equal({"USD100=100:100.00", "USD50=50:50.00", "USD20=20:20.00", "USD10=10:10.00", "USD5=5:5.00", "USD1=1:1.00", "USD025=25 cents:0.25"}, Denominations(web.Page))
        Assert.Contains("id='DR6'", web.Page)
        Assert.Contains("id='DI6' onfocus='fnDnOnFocus(this,event); fnIfoClear(DI6,event);' tabIndex='14'", web.Page)
        Assert.Contains("OnClick='CalcDnTotal(event); BuildDnXMLString();'", web.Page)
        ' The CashDenn_can page lists eight rows for INR, starting from 500, and renders no issued
        ' box for its first row.
        web.Open("/CashDenn_can.aspx?Cy=INR")
        Assert.Equal(8, Denominations(web.Page).Length)
        Assert.Equal("INR500=500:500.00", Denominations(web.Page)(0))
        Assert.DoesNotContain("id='DI0'", web.Page)
    End Sub

    <Fact>
    Public Sub UnknownCurrencyShowsAnEmptyTable()
        Dim web As New Browser
        ' An unknown currency still renders the table and the total box, just without denomination
        ' rows.
        web.Open("/CashDenn.aspx?Cy=XYZ")
        Assert.Contains("id='DenomTableN'", web.Page)
        Assert.Empty(Denominations(web.Page))
        Assert.Contains("id='txtTotAmt'", web.Page)
    End Sub

    ''' <summary>
    ''' Posts one ITEMDET per currency with fixed amounts of 1500 INR and 20 USD, so only the
    ''' denominated amounts vary between the tests that call it.
    ''' </summary>
    Private Shared Function PostDenominated(ByVal inr As String, ByVal usd As String) As Browser
        Dim web As New Browser
        web.Open("/Examples/Controls.aspx")
        ' CtrlWidth: the page's TTAssignValue writes it unquoted, as a browser posts it.
        web.Submit("CtrlWidth", "400", "CyDenom1$HdnAmtDen", "<DenomDet><ITEMDET CyID='INR' Amount='1500' DenAmt='" & inr & "' /><ITEMDET CyID='USD' Amount='20' DenAmt='" & usd & "' /></DenomDet>")
        Return web
    End Function

    <Fact>
    Public Sub SummaryShowsEachCurrencyAndIsDoneWhenEveryAmountIsDenominated()
        Dim web As New Browser
        web.Open("/Examples/Controls.aspx")
        Assert.Contains("value = '1500' id='txtAmt0'", web.Page)
        Assert.Contains("id='txtCy1' readOnly class='DentxtPyaWip' tabindex='-1' value='USD'", web.Page)
        Assert.Contains("id='BtnDenom1'", web.Page)
        Assert.Equal("Y", PostDenominated("1500", "20").Text("LblCyDenomResult"))
    End Sub

    <Fact>
    Public Sub SummaryIsNotDoneWhileAnAmountIsShort()
        ' USD is denominated 15 of 20, short by 5, and that alone makes the result N although INR
        ' is complete.
        Assert.Equal("N", PostDenominated("1500", "15").Text("LblCyDenomResult"))
    End Sub
End Class
