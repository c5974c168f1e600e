Imports System.Web.UI.WebControls

Namespace Global.TTtext.FRW
    ''' <summary>
    ''' The program's text box.
    ''' </summary>
    Public Class TTtext
        Inherits TextBox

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
