Imports System.Web.UI
Imports WELNONOFRW.FRW.TTDenomination
''' <summary>
''' User control that keeps all its state in hidden fields and renders the denomination rows as an
''' HTML string into divCSH. Client script fnCallDenom gets the IDs of those hidden fields, built
''' from the control's ClientID, so the client and the server exchange values through them.
''' </summary>
Public Class CyDenom_can
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Dim strDenomDet As String
    ''' <summary>
    ''' Holds the DataSet parsed from HdnAmtDen by FnGetResult.
    ''' </summary>
    Dim dsRes As DataSet
    Dim intI As Integer
    Dim intDen As Integer
    ''' <summary>
    ''' Markup built by FnLaodCyCtrl and FnLaodCyCtrlAJAX. Because it is a field, a table from an
    ''' earlier call on the same instance survives when a later parse yields no rows.
    ''' </summary>
    Dim lsTable As String

    ''' <summary>
    ''' Flag written by FnGetResult as "Y" or "N". The GetResult setter also writes it, but the next
    ''' GetResult read overwrites it.
    ''' </summary>
    Dim strFlg As String
    Dim strParam As String

    Dim strProcNm() As String
    Dim strCtlID As String
    Dim intHgt As Int32
    Dim intWdth As Int32
    Dim dsDen As DataSet
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon()
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip()
    ''' <summary>
    ''' These helpers are created with each control instance; objTdll.FnXMLToDS turns the XML
    ''' strings into DataSets for both table builders and for FnGetResult.
    ''' </summary>
    Dim objTTCy As New clsDenomination()


    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub


#Region "Properties"

    ''' <summary>
    ''' An empty hidden field falls back to "INR", so the default row built by FnLaodCyCtrl always
    ''' carries a CyID, even after Clear.
    ''' </summary>
    Public Property CyID() As String
        Get
            If HdnCyID.Value = "" Then
                Return "INR"
            Else
                Return HdnCyID.Value
            End If
        End Get
        Set(ByVal value As String)
            HdnCyID.Value = value
        End Set
    End Property


    Public Property DenomDet() As String
        Get
            Return HdnDenomDet.Value
        End Get
        Set(ByVal value As String)
            HdnDenomDet.Value = value
            ' Setting DenomDet rebuilds the table at once. CyID should therefore be set first if
            ' DenomDet may be empty, since the default row reads CyID.
            FnLaodCyCtrl()
        End Set
    End Property

    Public Property CshXchg() As String
        Get
            Return HdnCshEx.Value
        End Get
        Set(ByVal value As String)
            HdnCshEx.Value = value
        End Set
    End Property


    Public Property Width() As Int32
        Get
            Return intWdth
        End Get
        Set(value As Int32)
            intWdth = value
        End Set
    End Property


    Public Property Height() As Int32
        Get
            Return intHgt
        End Get
        Set(value As Int32)
            intHgt = value
        End Set
    End Property


    ''' <summary>
    ''' Only "V" in HdnGetDenMode counts as disabled; "E", an empty value or any other value reads
    ''' as enabled.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            If HdnGetDenMode.Value = "V" Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(value As Boolean)

            If value = True Then
                HdnGetDenMode.Value = "E"
            Else
                HdnGetDenMode.Value = "V"

            End If

        End Set
    End Property

    ''' <summary>
    ''' This property and the three Get/Set pairs after it pass values straight through to hidden
    ''' fields that fnCallDenom receives by ID.
    ''' </summary>
    Public Property GetDenomXml() As String
        Get
            Return hdnGetDenomXML.Value
        End Get
        Set(ByVal value As String)
            hdnGetDenomXML.Value = value
        End Set
    End Property

    Public Property GetDenomTot() As String
        Get
            Return HdnGetDenTot.Value
        End Get
        Set(ByVal value As String)
            HdnGetDenTot.Value = value
        End Set
    End Property

    Public Property SetDenomXml() As String
        Get
            Return HdnDenXml.Value
        End Get
        Set(ByVal value As String)
            HdnDenXml.Value = value
        End Set
    End Property
    Public Property SetDenomTot() As String
        Get
            Return HdnDenTot.Value
        End Get
        Set(ByVal value As String)
            HdnDenTot.Value = value
        End Set
    End Property

    Public Property GetResult() As String
        Get
            ' The result is recomputed from HdnAmtDen on every read and copied into HdnGetResult
            ' before it is returned.
            HdnGetResult.Value = FnGetResult()
            Return HdnGetResult.Value
        End Get
        Set(ByVal value As String)
            strFlg = value
        End Set
    End Property

    Public Property GetDenMode() As String
        Get
            Return HdnGetDenMode.Value
        End Get
        Set(ByVal value As String)
            HdnGetDenMode.Value = value
        End Set
    End Property
#End Region

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' The table is rebuilt on every request, postbacks included, from whatever the hidden
            ' fields hold at load time. The Catch only rethrows.
            FnLaodCyCtrl()
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Empties every hidden field and then rebuilds. With CyID empty it falls back to "INR", so the
    ''' rebuilt table has one row with Amount 0 and DenAmt 0.
    ''' </summary>
    Public Function Clear()
        Try
            HdnCyID.Value = ""
            HdnDenomDet.Value = ""
            hdnGetDenomXML.Value = ""
            HdnGetDenTot.Value = ""
            HdnDenXml.Value = ""
            HdnDenTot.Value = ""
            HdnAmtDen.Value = ""
            HdnCshEx.Value = ""
            HdnGetResult.Value = ""
            FnLaodCyCtrl()
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Returns "Y" only when HdnAmtDen parses to at least one row and every row's Amount equals its
    ''' DenAmt. An empty field, no tables or no rows all give "N". For example, rows (500, 500) and
    ''' (200, 150) give "N".
    ''' </summary>
    Private Function FnGetResult() As String
        Try
            strFlg = "N"

            If HdnAmtDen.Value <> "" Then
                dsRes = objTdll.FnXMLToDS(HdnAmtDen.Value, "")

                If dsRes.Tables.Count > 0 Then
                    If dsRes.Tables(0).Rows.Count > 0 Then
                        strFlg = "Y"
                        For intI = 0 To dsRes.Tables(0).Rows.Count - 1
                            ' The loop does not stop at the first mismatch, but once any row sets
                            ' "N" nothing sets "Y" again.
                            If dsRes.Tables(0).Rows(intI).Item("Amount") <> dsRes.Tables(0).Rows(intI).Item("DenAmt") Then strFlg = "N"
                        Next
                    End If
                End If
            End If

            Return strFlg

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Function FnLaodCyCtrl()
        Try
            dsDen = New DataSet
            ' With no detail XML, a single row is synthesised for the current CyID with zero
            ' amounts.
            If DenomDet = "" Then
                ' Assigning through the property calls FnLaodCyCtrl again. That inner call finds
                ' DenomDet non-empty and builds the table, and then this call goes on and builds
                ' it a second time.
                DenomDet = "<DenomDet><ITEMDET CyID='" & CyID & "' Amount='0' DenAmt='0' /></DenomDet>"
            End If
            dsDen = New DataSet
            dsDen = objTdll.FnXMLToDS(DenomDet, "")

            ' Only the first table of the parsed DataSet is rendered. Row columns Amount, DenAmt
            ' and CyID are read by name.
            If dsDen.Tables.Count > 0 Then
                If dsDen.Tables(0).Rows.Count > 0 Then
                    lsTable = "<Table border=1 cellspacing = 0 Width = '100%' id='CurrencyTable'>"

                    For intDen = 0 To dsDen.Tables(0).Rows.Count - 1

                        ' A blank Amount is written back as 0 in the DataSet before rendering.
                        If dsDen.Tables(0).Rows(intDen).Item("Amount") = "" Then dsDen.Tables(0).Rows(intDen).Item("Amount") = 0

                        ' Each row's element IDs carry the row index (txtAmt0, txtDenAmt0, txtCy0,
                        ' BtnDenom0 for the first row). The button's onclick passes those inputs
                        ' plus the hidden fields named ClientID & "_" & field name, so it relies
                        ' on the hidden fields rendering with those client IDs. In this version
                        ' the button is emitted disabled and the CyID input is hidden.
                        lsTable = lsTable + "<TR Width='25%' class='DenCaption' id='TR" & intDen & "'>" & _
                        "<TD Width='8%' id='TD" & intDen & "' align='left'>&nbsp" & _
                        "<INPUT type='label' value = " & FnAttrVal(dsDen.Tables(0).Rows(intDen).Item("Amount")) & " id='txtAmt" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' style='DISPLAY: none'; HEIGHT: 20px; TEXT-ALIGN: right'>" & _
                        "&nbsp&nbspDen. Amt : " & _
                        "<INPUT type='label' value = " & FnAttrVal(dsDen.Tables(0).Rows(intDen).Item("DenAmt")) & " id='txtDenAmt" & intDen & "' tabindex='-1' style='WIDTH: 110px; HEIGHT: 20px; TEXT-ALIGN: right'></TD>" & _
                        "<TD Width='33%' align='left' value = " & FnAttrVal(dsDen.Tables(0).Rows(intDen).Item("CyID")) & " id='TDD" & intDen & "'>" & _
                        "&nbspDenomination: <INPUT type='label' id='txtCy" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' value=" & FnAttrVal(dsDen.Tables(0).Rows(intDen).Item("CyID")) & " style='DISPLAY: none'; HEIGHT: 20px'>" & _
                        "&nbsp<INPUT type='button' id='BtnDenom" & intDen & "'  Value='Denomination' Class='DenBtn' OnClick='fnCallDenom(txtCy" & intDen & ", txtAmt" & intDen & ", txtDenAmt" & intDen & ", " & Me.ClientID & "_HdnGetDenMode, " & Me.ClientID & "_HdnGetDenTot, " & Me.ClientID & "_hdnGetDenomXML, " & Me.ClientID & "_HdnDenXml, " & Me.ClientID & "_HdnDenTot, " & Me.ClientID & "_HdnDenomDet, " & Me.ClientID & "_HdnAmtDen, " & Me.ClientID & "_HdnCshEx);'" & _
                        "disabled='disabled' style='WIDTH: 90px; HEIGHT: 20px'></TD></TR>"

                    Next
                    ' Three hidden inputs with fixed IDs follow the rows, once per table.
                    lsTable = lsTable + "<input id='HDNCashTotal' type='hidden' runat='server'><input id='HDNAdjxmlstr' type='hidden' runat='server'><input id='HDNCashDenom' type='hidden' runat='server'>"
                    lsTable = lsTable + "</Table>"
                End If
            End If

            If lsTable <> "" Then
                divCSH.InnerHtml = lsTable
                ' Height is 32px per row; for example, 3 rows give 96px.
                divCSH.Attributes.Add("Style", "HEIGHT: " & ((32) * (dsDen.Tables(0).Rows.Count)) & "px")

            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds the same table for a caller that inserts the markup itself instead of assigning it to
    ''' divCSH. strDenomID takes the place of ClientID in the onclick, so it must be this control's
    ''' rendered ID. Unlike FnLaodCyCtrl, the button is enabled, the CyID input is shown at 50px and
    ''' the DenAmt input is readOnly. It reads no hidden fields and does not touch DenomDet.
    ''' </summary>
    Public Function FnLaodCyCtrlAJAX(ByVal strDenomDet As String, ByVal strCyID As String, ByVal strDenomID As String) As String

        Try

            dsDen = New DataSet
            ' An empty detail string becomes one zero row for strCyID, so the caller must supply
            ' the currency.
            If strDenomDet = "" Then
                strDenomDet = "<DenomDet><ITEMDET CyID='" & strCyID & "' Amount='0' DenAmt='0' /></DenomDet>"
            End If
            dsDen = New DataSet
            dsDen = objTdll.FnXMLToDS(strDenomDet, "")

            If dsDen.Tables.Count > 0 Then
                If dsDen.Tables(0).Rows.Count > 0 Then
                    lsTable = "<Table border=1 cellspacing = 0 Width = '100%' id='CurrencyTable'>"

                    For intDen = 0 To dsDen.Tables(0).Rows.Count - 1

                        If dsDen.Tables(0).Rows(intDen).Item("Amount") = "" Then dsDen.Tables(0).Rows(intDen).Item("Amount") = 0

                        lsTable = lsTable + "<TR Width='25%' class='DenCaption' id='TR" & intDen & "'>" & _
                        "<TD Width='8%' id='TD" & intDen & "' align='left'>&nbsp " & _
                        "<INPUT type='label' value = " & FnAttrVal(dsDen.Tables(0).Rows(intDen).Item("Amount")) & " id='txtAmt" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1'  style='DISPLAY: none' HEIGHT: 20px; TEXT-ALIGN: right'>" & _
                        "&nbsp&nbspDen. Amt : " & _
                        "<INPUT type='label' value = " & FnAttrVal(dsDen.Tables(0).Rows(intDen).Item("DenAmt")) & " id='txtDenAmt" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' style='WIDTH: 110px; HEIGHT: 20px; TEXT-ALIGN: right'></TD>" & _
                        "<TD Width='33%' align='left' value = " & FnAttrVal(dsDen.Tables(0).Rows(intDen).Item("CyID")) & " id='TDD" & intDen & "'>" & _
                        "&nbspCy : <INPUT type='label' id='txtCy" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' value=" & FnAttrVal(dsDen.Tables(0).Rows(intDen).Item("CyID")) & " style='WIDTH: 50px; HEIGHT: 20px'>" & _
                        "&nbsp<INPUT type='button' id='BtnDenom" & intDen & "'  Value='Denomination' Class='DenBtn' OnClick='fnCallDenom(txtCy" & intDen & ", txtAmt" & intDen & ", txtDenAmt" & intDen & ", " & strDenomID & "_HdnGetDenMode, " & strDenomID & "_HdnGetDenTot, " & strDenomID & "_hdnGetDenomXML, " & strDenomID & "_HdnDenXml, " & strDenomID & "_HdnDenTot, " & strDenomID & "_HdnDenomDet, " & strDenomID & "_HdnAmtDen, " & strDenomID & "_HdnCshEx);' style='WIDTH: 90px; HEIGHT: 20px'></TD></TR>"
                    Next
                    lsTable = lsTable + "<input id='HDNCashTotal' type='hidden' runat='server'><input id='HDNAdjxmlstr' type='hidden' runat='server'><input id='HDNCashDenom' type='hidden' runat='server'>"

                    lsTable = lsTable + "</Table>"

                End If
            End If
            ' If the parse yields no rows, this returns whatever lsTable already held, which is
            ' Nothing on a fresh instance.
            Return lsTable

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Converts the value to text, HTML-encodes it and wraps it in single quotes for use as an
    ''' attribute value; for example, 500 becomes '500'.
    ''' </summary>
    Private Function FnAttrVal(ByVal objVal As Object) As String
        Return "'" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(objVal)) & "'"
    End Function


End Class
