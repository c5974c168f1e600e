Public Class UI_AutoLogin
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
            Dim lsUrl As String = Request.Url.ToString
            ' Stored before the hidden fields are filled, so the address is kept even if a later
            ' step throws and the remaining fields are skipped.
            Session("URL") = lsUrl
            ' Session values come back as Object and are converted to String implicitly.
            brid.Value = Session("evBrId")
            HdnMenuId.Value = Session("evMnuId")
            f_fendetec_User_Id.Value = Session("evUsrId")
            company.Value = "1112"

        Catch ex As Exception

        End Try
    End Sub

End Class
