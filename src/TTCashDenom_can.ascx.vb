' Builds a cash-denomination entry grid for one currency and writes it as raw HTML straight into
' the response, but only on the first request. The currency code is read from a hidden field, a
' connection is opened under a session-based name, and the denominations are fetched as XML and
' turned into a DataSet. The same name is used to create the connection, fetch the data and close
' it. Browser scripts named in the markup handle the counts, totals and the Ok and Cancel buttons.
Partial Class TTCashDenom_can
    Inherits System.Web.UI.UserControl

    Dim objTTDenom As New WELNONOFRW.FRW.TTDenomination.clsDenomination
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Holds the fetch result: element 0 is the status, and only "-1" causes element 1 to be parsed
    ''' as XML.
    ''' </summary>
    Dim StrRet(2) As String
    Dim i As Integer
    Dim j As Integer
    Dim p As String
    ''' <summary>
    ''' Running row number across all tables, starting at 0; it gives the ids DR0, R0, DR1, R1 and
    ''' so on, and the row index passed to the key handlers.
    ''' </summary>
    Dim liI As Integer = 0
    Dim Denom As String
    Dim CurrID As Integer
    ''' <summary>
    ''' Starts at 1, so the first entry box gets tabindex 1 and each later box the next number.
    ''' </summary>
    Dim tabIdx As Integer = 1
    Dim tabIdxC As Integer = 0
    ''' <summary>
    ''' Total number of denomination rows across every table, counted before any row markup is
    ''' written.
    ''' </summary>
    Dim totNC As Integer = 0
    Dim RNTotCnt As Integer = 0
    Dim RCTotCnt As Integer = 0
    Dim lsTable As String
    Dim DenomVal As String
    Dim lsDenomPk As String
    Dim Currency As String
    Dim loDataSet As New DataSet
    Dim ObjColln As New Collection

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Kept in the hidden field HdnCyID so that it survives postbacks; it must be set before the
    ''' first Load, which reads it.
    ''' </summary>
    Public Property CyID() As String
        Get
            Return HdnCyID.Value
        End Get
        Set(ByVal Value As String)
            HdnCyID.Value = Value
        End Set
    End Property
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            'Put user code to initialize the page here
            Dim lsSession As String = "DENM_" & Session.SessionID

            ' Postbacks write nothing, so the grid exists only in the first response.
            If Not IsPostBack Then
                Currency = CyID
                ObjColln.Add(Currency)
                ' The connection is named "DENM_" plus the session ID, and the fetch and the close
                ' below use the same name.
                objTxn.FuncCreateConnection(lsSession, objBConfg.GetCnStr)
                Try
                    StrRet = objTTDenom.FnGetDenomValues(lsSession, ObjColln)
                    ' For any other status loDataSet stays empty, so both loops run zero times and
                    ' only the headers, total row and buttons are written, with a row count of 0.
                    If StrRet(0) = "-1" Then
                        loDataSet = objTdll.FnXMLToDS(StrRet(1), "")
                    End If
                Finally
                    objTxn.FuncCloseConnection(lsSession)
                End Try

                ' A separate counting pass is needed because every row's handlers receive the
                ' total row count.
                For i = 0 To loDataSet.Tables.Count - 1
                    For j = 0 To loDataSet.Tables(i).Rows.Count - 1
                        totNC += 1
                    Next
                Next
                lsTable += "<Table border=1 cellspacing = 0 Width = '100%' id='DenominationTable'><TR class='DenCaption'><TD Width='100%' align='center'>&nbspAmount : <INPUT type='label' id='txtIPDenom'  tabindex='-1' style='WIDTH: 152px; HEIGHT: 22px; TEXT-ALIGN: right'>&nbsp&nbspCy : <INPUT type='label' id='LBLCyID' readOnly class='DentxtPyaWip' tabindex='-1' style='WIDTH: 50px; HEIGHT: 22px'></TD></TR></Table>"
                lsTable += "<Table border=1 cellspacing = 0 Width = '100%' id='DenomHeaderTable'><TR class='TTDenHead'><TD align = 'center' Width='100%'>Cash Denomination</TD></TR></Table>"
                lsTable += "<Table border=1 cellspacing = 0 id='NotesDenom' width='100%'><TR class='DenCaption' align='right' width='100%'><TD align='center' width='18.5%'>Denom</TD><TD align='center' Width='21.5%'>Received</TD><TD align='center' Width='17.5%'>Amount</TD></TR></Table>"
                lsTable += "<Div id = divCashDenom style = 'Height:300px; Width: 340px; Overflow: auto; BACKGROUND-COLOR: #ffefd5'>"
                lsTable += "<Table border=1 cellspacing = 0 id='DenomTableN' Width ='100%' DataSrc = '#Denomination'>"
                For i = 0 To loDataSet.Tables.Count - 1
                    For j = 0 To loDataSet.Tables(i).Rows.Count - 1
                        ' Columns are read by position: 0 becomes the cell id, 1 the visible label
                        ' and 2 the cell's value attribute.
                        lsDenomPk = loDataSet.Tables(i).Rows(j).Item(0)
                        Denom = loDataSet.Tables(i).Rows(j).Item(1).ToString()
                        DenomVal = loDataSet.Tables(i).Rows(j).Item(2).ToString()
                        tabIdxC = totNC + tabIdx
                        lsTable += "<TR class='DenCaption' Width='100%'><TD Width = '20%' value='" & DenomVal & "' id='" & lsDenomPk & "'>" & Denom & "</TD>"
                        p = "'DR'," & liI & "," & totNC
                        ' For example, with 5 rows in all, the third row gets liI 2, box DR2,
                        ' tabIndex 3 and handler arguments (2,5,event), and its amount cell R2
                        ' starts at 0.
                        lsTable += "<TD align = right Width = '20%'><INPUT type='text' style='HEIGHT: 18px' value=0 runat='Server' class='Dentxtfocusout' Size = '7' id='DR" & liI & "' onfocus='fnDnOnFocus(this,event); fnIfoClear(DR" & liI & ",event);' tabIndex='" & tabIdx & "' onkeypress='funcDnkeypress(" & liI & "," & totNC & ",event);' onkeydown='funcDnkeydown(DR" & liI & "," & totNC & ",event);' Onblur='fnDnOnLostFocus(this,event); CalcDnTotal(event);'></TD>" & _
                        "<TD align = right Width = '20%' id='R" & liI & "'>0</TD>"
                        tabIdx += 1
                        liI += 1
                    Next
                Next
                lsTable += "</Table></Div>"
                lsTable += "<Table Width='100%' border=1 cellspacing = 1 >"
                ' The total cells start empty and are filled in by the browser scripts.
                lsTable += "<TR class='DenCaption'><TD align = Left Width = '20%'>Total</TD><TD Width = '20%' align = right id = 'txtTotRCnt'></TD><TD Width = '20%' align=right id='txtTotRAmt'></TD>"
                lsTable += "<TD  Width = '20%' align = right id = 'txtTotICnt'></TD><TD Width = '20%' align=right id='txtTotIAmt'></TD></TR></Table>"
                lsTable += "<Table border=1 cellspacing = 1 id='TableAction' Width = '100%'><TR class='DenCaption' Width='100%'><TD  Align = 'center' Width='50%'>"
                ' Ok recalculates the total before building the XML string; txtTotAmt is read-only
                ' and only displays the amount.
                lsTable += "<Input Type='button' id='btnOK' Value='Ok' Class='DenBtn' OnClick='CalcDnTotal(event); BuildDnXMLString();' style='WIDTH: 60px; HEIGHT: 22px'><Input Type = button id = btnCancel Value = 'Cancel' Class = 'DenBtn' OnClick='fnDnClose(event);' style='WIDTH: 60px; HEIGHT: 22px'>&nbspDen. Amt : <INPUT type='text' value='0' style='TEXT-ALIGN: right' runat='server' size='20' id='txtTotAmt' readOnly class='DentxtPyaWip' tabindex='-1' NAME='txtTotAmt' style='WIDTH: 125px; HEIGHT: 22px'></TD></TR></Table>"
                Response.Write(lsTable)
            End If
        Catch ex As Exception
            ' A bare Throw rethrows the exception with its original stack trace.
            Throw
        End Try
    End Sub

End Class
