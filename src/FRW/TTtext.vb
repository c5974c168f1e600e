Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Global.TTtext.FRW
    ''' <summary>
    ''' The program's text box.
    ''' </summary>
    Public Class TTtext
        Inherits TextBox

        ''' <summary>
        ''' What the box takes: 0 digits, 1 an amount and 2 a rate (digits and a point), 3, 4 and 5
        ''' any text. The browser refuses other keys.
        ''' </summary>
        Public Property TTTxtType As Integer
            Get
                Return If(ViewState("TTTxtType"), 3)
            End Get
            Set(ByVal value As Integer)
                ViewState("TTTxtType") = value
            End Set
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            MyBase.AddAttributesToRender(writer)
            If TTTxtType <= 2 Then
                writer.AddAttribute("onkeypress", "return /[0-9" & If(TTTxtType = 0, "", ".") & "]/.test(String.fromCharCode(event.which || event.keyCode));")
            End If
        End Sub

        ''' <summary>
        ''' The number in the box (an amount or a rate); 0 when it holds none.
        ''' </summary>
        Public ReadOnly Property NumericValue As Double
            Get
                Return Val(Text)
            End Get
        End Property
    End Class
End Namespace
