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
        Protected WithEvents TTBusnOptions1 As Global.WELNONO.TTBusnOptions
        Protected WithEvents HdnBOHostRef As System.Web.UI.HtmlControls.HtmlInputHidden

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

        ''' <summary>
        ''' TTBusnOptions: a loan repayment (the operation of ?BOOprtn=, LNREC by default) on the loan
        ''' receipt menu at the head office, for loan account LN0001 with its overdue interest and
        ''' principal; each leg carries the host's reference (HdnBOHostRef). The heads' amount boxes are
        ''' built again on each post back.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            TTBusnOptions1.GrdHdnCtrlList = "HdnBOHostRef.HostRef"
            If Not IsPostBack Then
                TTBusnOptions1.Operation = If(Request.QueryString("BOOprtn"), "LNREC")
                TTBusnOptions1.GetMnuID = "LNRCPT"
                TTBusnOptions1.BrID = "1"
                TTBusnOptions1.GetAcctID = "LN0001"
                TTBusnOptions1.GetPendingApp = "<Apprptn><ITEMDET AcctID='LN0001' OptnType='Interest' GLHeadName='Interest' OverDueAmt='100' PendAmt='0' OptnAmt='0' />" &
                    "<ITEMDET AcctID='LN0001' OptnType='Principal' GLHeadName='Principal' OverDueAmt='80' PendAmt='0' OptnAmt='0' /></Apprptn>"
            Else
                TTBusnOptions1.FnCreateCtrls()
            End If
        End Sub
    End Class
End Namespace
