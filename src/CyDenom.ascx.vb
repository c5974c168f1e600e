Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class CyDenom
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' Only used to turn the DenomDet XML into a DataSet through FnXMLToDS.
    ''' </summary>
    Dim objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strDenomDet As String
    Dim dsRes As DataSet
    Dim intI As Integer
    Dim intDen As Integer
    ''' <summary>
    ''' Holds the most recently built table markup, shared by FnLaodCyCtrl and FnLaodCyCtrlAJAX;
    ''' FnLaodCyCtrl writes it into the div only when it is non-empty.
    ''' </summary>
    Dim lsTable As String
    Dim objTTCy As New WELNONOFRW.FRW.TTDenomination.clsDenomination
    Dim strFlg As String
    Dim strParam As String
    Dim strProcNm() As String
    Dim strCtlID As String
    Dim intHgt As Integer
    Dim intWdth As Integer
    Dim dsDen As DataSet
#Region " Web Form Designer Generated Code "
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub
#End Region
#Region "Property Definition"
    ''' <summary>
    ''' The currency code is kept in a hidden field so that it survives postbacks; if that field is
    ''' blank, "INR" is returned, and this is the CyID written into the placeholder row.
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
    ''' <summary>
    ''' Setting this property redraws the table right away from the new XML, so callers don't need
    ''' to call any other method to refresh it.
    ''' </summary>
    Public Property DenomDet() As String
        Get
            Return HdnDenomDet.Value
        End Get
        Set(ByVal value As String)
            HdnDenomDet.Value = value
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
    Public Property Width() As Integer
        Get
            Return intWdth
        End Get
        Set(ByVal Value As Integer)
            intWdth = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return intHgt
        End Get
        Set(ByVal Value As Integer)
            intHgt = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps to the hidden mode field, which the client script receives. "V" reads as disabled; any
    ''' other value, including blank, reads as enabled.
    ''' </summary>
    Public Property Enabled() As Boolean
        Get
            If HdnGetDenMode.Value = "V" Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                HdnGetDenMode.Value = "E"
            Else
                HdnGetDenMode.Value = "V"
            End If
        End Set
    End Property
    Public Property GetDenomXml() As String
        Get
            Return hdnGetDenomXML.Value
        End Get
        Set(ByVal Value As String)
            hdnGetDenomXML.Value = Value
        End Set
    End Property
    Public Property GetDenomTot() As String
        Get
            Return HdnGetDenTot.Value
        End Get
        Set(ByVal Value As String)
            HdnGetDenTot.Value = Value
        End Set
    End Property
    Public Property SetDenomXml() As String
        Get
            Return HdnDenXml.Value
        End Get
        Set(ByVal Value As String)
            HdnDenXml.Value = Value
        End Set
    End Property
    Public Property SetDenomTot() As String
        Get
            Return HdnDenTot.Value
        End Get
        Set(ByVal Value As String)
            HdnDenTot.Value = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter works out the flag again on every read and also stores it in HdnGetResult. The
    ''' setter only writes strFlg, and FnGetResult overwrites strFlg before it is used, so a value
    ''' set here has no effect on what the getter returns.
    ''' </summary>
    Public Property GetResult() As String
        Get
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
        Set(ByVal Value As String)
            HdnGetDenMode.Value = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Redraws the table on every request from whatever DenomDet the hidden field holds, including
    ''' a value the client script changed before the postback.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '***Page Load Begin
        Try
            FnLaodCyCtrl()

        Catch
            Throw
        End Try
        '***Page Load End
    End Sub
    ''' <summary>
    ''' Blanks every hidden field and then redraws. Because HdnCyID is now blank, the table comes
    ''' back as one zero-amount row for "INR".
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
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns "Y" only when HdnAmtDen parses to at least one row and each row's Amount equals its
    ''' DenAmt. For example, rows (100,100) and (50,40) give "N", and an empty HdnAmtDen also gives
    ''' "N".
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
                            ' Once a mismatch sets the flag to "N", later matching rows cannot set
                            ' it back to "Y", because only the line before the loop sets "Y".
                            If dsRes.Tables(0).Rows(intI)("Amount") <> dsRes.Tables(0).Rows(intI)("DenAmt") Then
                                strFlg = "N"
                            End If
                        Next
                    End If
                End If
            End If
            Return strFlg
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Turns the DenomDet XML into one HTML table row per ITEMDET record and puts the result into
    ''' divCSH. The hidden fields are the only state shared with the browser.
    ''' </summary>
    Private Function FnLaodCyCtrl()
        Try
            dsDen = New DataSet
            ' Assigning through the property, not the hidden field, starts a nested call of this
            ' method on the placeholder XML. After that call returns, this one goes on and draws
            ' the same single row again.
            If DenomDet = "" Then
                DenomDet = "<DenomDet><ITEMDET CyID='" & CyID & "' Amount='0' DenAmt='0' /></DenomDet>"
            End If
            dsDen = New DataSet
            dsDen = objTdll.FnXMLToDS(DenomDet, "")
            If dsDen.Tables.Count > 0 Then
                If dsDen.Tables(0).Rows.Count > 0 Then
                    lsTable = "<Table border=1 cellspacing = 0 Width = '100%' id='CurrencyTable'>"
                    For intDen = 0 To dsDen.Tables(0).Rows.Count - 1
                        ' A blank Amount is stored as 0 before rendering, so the text box shows 0
                        ' and not an empty value.
                        If dsDen.Tables(0).Rows(intDen)("Amount") = "" Then
                            dsDen.Tables(0).Rows(intDen)("Amount") = 0
                        End If
                        ' Each row gets ids ending in its index (txtAmt0, txtDenAmt0, txtCy0 and
                        ' so on). The Denomination button passes these row inputs, together with
                        ' this control's hidden fields, to fnCallDenom by client id. Renaming any
                        ' hidden field therefore means changing the matching "_Hdn..." text here
                        ' as well.
                        lsTable = lsTable & "<TR Width='100%' class='DenCaption' id='TR" & CStr(intDen) & "'>" &
                                        "<TD Width='67%' id='TD" & CStr(intDen) & "' align='left'>&nbspTxn. Amt : <INPUT type='label' value = " & FnAttr(dsDen.Tables(0).Rows(intDen)("Amount")) &
                 " id='txtAmt" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' style='WIDTH: 110px; HEIGHT: 20px; TEXT-ALIGN: right'>&nbsp&nbspDen. Amt : <INPUT type='label' value = " & FnAttr(dsDen.Tables(0).Rows(intDen)("DenAmt")) & " id='txtDenAmt" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' style='WIDTH: 110px; HEIGHT: 20px; TEXT-ALIGN: right'></TD>" &
                                "<TD Width='33%' align='left' value = " & FnAttr(dsDen.Tables(0).Rows(intDen)("CyID")) & " id='TDD" & intDen & "'>&nbspCy : <INPUT type='label' id='txtCy" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' value=" & FnAttr(dsDen.Tables(0).Rows(intDen)("CyID")) & " style='WIDTH: 50px; HEIGHT: 20px'>&nbsp" &
                                "<INPUT type='button' id='BtnDenom" & intDen & "'  Value='Denomination' Class='DenBtn' OnClick='fnCallDenom(txtCy" & intDen & ", txtAmt" & intDen & ", txtDenAmt" & intDen & ", " & Me.ClientID & "_HdnGetDenMode, " & Me.ClientID & "_HdnGetDenTot, " & Me.ClientID & "_hdnGetDenomXML, " & Me.ClientID & "_HdnDenXml, " & Me.ClientID & "_HdnDenTot, " & Me.ClientID & "_HdnDenomDet, " & Me.ClientID & "_HdnAmtDen, " & Me.ClientID & "_HdnCshEx);' style='WIDTH: 90px; HEIGHT: 20px'></TD></TR>"
                    Next
                    ' These three hidden inputs are added once per table, after all the rows, not
                    ' once for each row.
                    lsTable = lsTable & "<input id='HDNCashTotal' type='hidden' runat='server'><input id='HDNAdjxmlstr' type='hidden' runat='server'><input id='HDNCashDenom' type='hidden' runat='server'>"
                    lsTable = lsTable & "</Table>"
                End If
            End If
            If lsTable <> "" Then
                divCSH.InnerHtml = lsTable
                ' The div height allows 32 pixels per row; for example, three currency rows give
                ' "HEIGHT: 96px".
                divCSH.Attributes.Add("Style", "HEIGHT: " & 32 * dsDen.Tables(0).Rows.Count & "px")
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Builds the same markup as FnLaodCyCtrl, but from its arguments and not from the hidden
    ''' fields, and returns the string without touching divCSH. strDenomID takes the place of this
    ''' control's ClientID in the hidden-field ids, so it must be the client id of the control
    ''' instance whose hidden fields the script should update.
    ''' </summary>
    Public Function FnLaodCyCtrlAJAX(ByVal strDenomDet As String, ByVal strCyID As String, ByVal strDenomID As String) As String
        Try
            dsDen = New DataSet
            If strDenomDet = "" Then
                strDenomDet = "<DenomDet><ITEMDET CyID='" & strCyID & "' Amount='0' DenAmt='0' /></DenomDet>"
            End If
            dsDen = New DataSet
            dsDen = objTdll.FnXMLToDS(strDenomDet, "")
            If dsDen.Tables.Count > 0 Then
                If dsDen.Tables(0).Rows.Count > 0 Then
                    lsTable = "<Table border=1 cellspacing = 0 Width = '100%' id='CurrencyTable'>"
                    For intDen = 0 To dsDen.Tables(0).Rows.Count - 1
                        If dsDen.Tables(0).Rows(intDen)("Amount") = "" Then
                            dsDen.Tables(0).Rows(intDen)("Amount") = 0
                        End If
                        lsTable = lsTable & "<TR Width='100%' class='DenCaption' id='TR" & CStr(intDen) & "'>" &
                                        "<TD Width='67%' id='TD" & CStr(intDen) & "' align='left'>&nbspTxn. Amt : <INPUT type='label' value = " & FnAttr(dsDen.Tables(0).Rows(intDen)("Amount")) &
                 " id='txtAmt" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' style='WIDTH: 110px; HEIGHT: 20px; TEXT-ALIGN: right'>&nbsp&nbspDen. Amt : <INPUT type='label' value = " & FnAttr(dsDen.Tables(0).Rows(intDen)("DenAmt")) & " id='txtDenAmt" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' style='WIDTH: 110px; HEIGHT: 20px; TEXT-ALIGN: right'></TD>" &
                                "<TD Width='33%' align='left' value = " & FnAttr(dsDen.Tables(0).Rows(intDen)("CyID")) & " id='TDD" & intDen & "'>&nbspCy : <INPUT type='label' id='txtCy" & intDen & "' readOnly class='DentxtPyaWip' tabindex='-1' value=" & FnAttr(dsDen.Tables(0).Rows(intDen)("CyID")) & " style='WIDTH: 50px; HEIGHT: 20px'>&nbsp" &
                                "<INPUT type='button' id='BtnDenom" & intDen & "'  Value='Denomination' Class='DenBtn' OnClick='fnCallDenom(txtCy" & intDen & ", txtAmt" & intDen & ", txtDenAmt" & intDen & ", " & strDenomID & "_HdnGetDenMode, " & strDenomID & "_HdnGetDenTot, " & strDenomID & "_hdnGetDenomXML, " & strDenomID & "_HdnDenXml, " & strDenomID & "_HdnDenTot, " & strDenomID & "_HdnDenomDet, " & strDenomID & "_HdnAmtDen, " & strDenomID & "_HdnCshEx);' style='WIDTH: 90px; HEIGHT: 20px'></TD></TR>"
                    Next
                    lsTable = lsTable & "<input id='HDNCashTotal' type='hidden' runat='server'><input id='HDNAdjxmlstr' type='hidden' runat='server'><input id='HDNCashDenom' type='hidden' runat='server'>"
                    lsTable = lsTable & "</Table>"
                End If
            End If
            ' If the XML yields no table or no rows, this returns whatever lsTable already held
            ' from an earlier build on this instance, or Nothing if none was built.
            Return lsTable
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Data values are HTML-encoded and then wrapped in single quotes, because the markup above
    ''' puts them straight into value attributes with no quotes of its own.
    ''' </summary>
    Private Function FnAttr(ByVal objVal As Object) As String
        Return "'" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(objVal)) & "'"
    End Function
End Class
