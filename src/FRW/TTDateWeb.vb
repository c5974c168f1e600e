Imports System.Web.UI.WebControls

Namespace Global.TTDateWeb.TTControl
    ''' <summary>
    ''' The program's date box: the date is entered and read as text (dd/MM/yyyy).
    ''' </summary>
    Public Class TTDateWeb
        Inherits TextBox
    End Class
End Namespace
