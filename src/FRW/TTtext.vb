Imports System.Web.UI.WebControls

Namespace Global.TTtext.FRW
    ''' <summary>
    ''' The program's text box.
    ''' </summary>
    Public Class TTtext
        Inherits TextBox
    End Class
End Namespace
