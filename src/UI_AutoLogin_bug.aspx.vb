Public Class UI_AutoLogin_bug
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Only the user identifier and company code are passed; branch, menu and requested
            ' address are left out.
            f_fendetec_User_Id.Value = Session("evUsrId")
            ' Fixed value, the same as the other page, not read from the session.
            company.Value = "1112"

        Catch ex As Exception

        End Try
    End Sub

End Class
