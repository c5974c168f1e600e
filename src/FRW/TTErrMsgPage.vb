Imports System.Web.UI

Namespace Global
    ''' <summary>
    ''' The error page (/Includes/TTErrPage.aspx): shows the message that the failing page left in
    ''' Session("TTErrMsg").
    ''' </summary>
    Public Class TTErrMsgPage
        Inherits Page
        Protected WithEvents lblErrMsg As Global.System.Web.UI.WebControls.Label

        Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            lblErrMsg.Text = Session("TTErrMsg")
        End Sub
    End Class
End Namespace
