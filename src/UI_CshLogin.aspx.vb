Imports TTtext.FRW
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class UI_CshLogin
    Inherits System.Web.UI.Page

    Dim ObjIMP As New WELNONO.SAM.ClsSecurity
    Dim ObjAudit As New WELNONOFRW.FRW.TTAuditTrail.DAL_AuditTrial

    Private ReadOnly ServerName = "WinNT://" & System.Environment.MachineName & ",computer"

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs on the first request only, so the box is set to the CSHID query value
        ' once; when CSHID is absent the box is left empty.
        If Not IsPostBack Then
            txtUsrName.Text = Request.QueryString("CSHID")
        End If
    End Sub

End Class
