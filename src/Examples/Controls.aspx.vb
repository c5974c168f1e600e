Imports System.Web.UI.WebControls

Namespace Examples
    ''' <summary>
    ''' Example page (not part of the program): hosts the user controls that no page of the program
    ''' hosts, each with a little data, and does only the host's part: it gives each control its data
    ''' on the first request and shows what the control gives back after a post back.
    ''' </summary>
    Partial Public Class Controls
        Inherits System.Web.UI.Page

        Protected WithEvents CyDenom1 As Global.WELNONO.CyDenom
        Protected WithEvents LblCyDenomResult As Label

        ''' <summary>
        ''' CyDenom: an amount in two currencies; after a post back, whether each is denominated.
        ''' </summary>
        Private Sub CyDenom1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles CyDenom1.Load
            If Not IsPostBack Then
                CyDenom1.DenomDet = "<DenomDet><ITEMDET CyID='INR' Amount='1500' DenAmt='0' /><ITEMDET CyID='USD' Amount='20' DenAmt='0' /></DenomDet>"
            Else
                LblCyDenomResult.Text = CyDenom1.GetResult
            End If
        End Sub
    End Class
End Namespace
