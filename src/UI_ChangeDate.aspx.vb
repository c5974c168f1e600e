Imports TTControl
Imports TTWebFunction
Imports System.Web.UI.Page
Imports WELNONO.SAM.ClsSecurity
Imports System.Globalization

Public Class UI_ChangeDate
    Inherits System.Web.UI.Page
    Private ObjIMP As New SAM.ClsSecurity
    Private ObjAudit As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial

    'Server name
    Private ReadOnly ServerName As Object = "WinNT://" & System.Environment.MachineName & ",computer"

    Protected WithEvents UsrCaption As System.Web.UI.WebControls.Label
    Protected WithEvents UserName As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub
    Private Sub BtnSubmit_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubmit.ServerClick
        Try
            Dim selectedDate As DateTime
            If DateTime.TryParseExact(TTDDate.Text, "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, selectedDate) AndAlso selectedDate > DateTime.Today Then
                lblErrorMsg.Text = "Future Date not Allowed."
                Exit Sub
            End If

            If TTDDate.Text = String.Empty Then
                lblErrorMsg.Text = "Please Select The Date."
                Exit Sub
            End If

            Session("evBusnsDt") = Me.TTDDate.Text
            Dim javascript1 As String = "<script language=javascript>  CloseMe()</script>"
            RegisterStartupScript("SessionExp", javascript1)

        Catch ex As Exception
        End Try

    End Sub

    Public Function ChangePassword(ByVal UserName As String, ByVal NewPassword As String) As Boolean
        Try
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
