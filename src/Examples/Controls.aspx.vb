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
        Protected WithEvents Grid1 As Global.WELNONO.Grid
        Protected WithEvents LblGridXml As Label
        Protected WithEvents LblGridDeleted As Label
        Protected WithEvents AssignValue1 As Global.WELNONO.TTAssignValue
        Protected WithEvents LblApplicable As Label
        Protected WithEvents LblAvailable As Label
        Protected WithEvents MultiCtrl1 As Global.WELNONO.TTMultiControl
        Protected WithEvents LblMultiValues As Label
        Protected WithEvents Tree1 As Global.WELNONO.TTTreeView
        Protected WithEvents LblTreeSelected As Label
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
        ''' GRID: three accounts from the page's data island xmlGrid; after a post back, the grid's
        ''' XML and the rows deleted from it.
        ''' </summary>
        Private Sub Grid1_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Grid1.Init
            Grid1.Columns = "Account:120px:left:ACCTID,Name:200px:left:NAME,Balance:100px:right:BAL"
            Grid1.TotalColumns = "BAL"
            Grid1.DataSrc = "#xmlGrid"
        End Sub

        Private Sub Grid1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Grid1.Load
            If IsPostBack Then
                LblGridXml.Text = Server.HtmlEncode(Grid1.GetGridXml)
                LblGridDeleted.Text = Server.HtmlEncode(Grid1.GetDelRows)
            End If
        End Sub

        ''' <summary>
        ''' TTAssignValue: two applicable and two available options; after a post back, both lists.
        ''' </summary>
        Private Sub AssignValue1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles AssignValue1.Load
            If Not IsPostBack Then
                AssignValue1.ApplicableOptions = "<Options><Option Value='CSH' Text='Cash' /><Option Value='TFR' Text='Transfer' /></Options>"
                AssignValue1.AvailableOptions = "<Options><Option Value='CHQ' Text='Cheque' /><Option Value='DD' Text='Demand draft' /></Options>"
                AssignValue1.CtrlWidth = "400"
            Else
                LblApplicable.Text = Server.HtmlEncode(AssignValue1.ApplicableOptions)
                LblAvailable.Text = Server.HtmlEncode(AssignValue1.AvailableOptions)
            End If
        End Sub

        ''' <summary>
        ''' TTMultiControl: a name (mandatory) and an amount; after a post back, the XML of the
        ''' values typed.
        ''' </summary>
        Private Sub MultiCtrl1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MultiCtrl1.Load
            If Not IsPostBack Then
                MultiCtrl1.XMLData = "<Controls><Item><Id>1</Id><Caption>Customer name</Caption><Value></Value><Type>A</Type><Mandatory>Y</Mandatory></Item>" &
                    "<Item><Id>2</Id><Caption>Amount</Caption><Value>100</Value><Type>C</Type><Mandatory>N</Mandatory></Item></Controls>"
            Else
                LblMultiValues.Text = Server.HtmlEncode(MultiCtrl1.XMLData)
            End If
        End Sub

        ''' <summary>
        ''' TTTreeView: account heads under two top heads (first table: the top heads, each its own
        ''' parent; second: the others); after a post back, the node selected.
        ''' </summary>
        Private Sub Tree1_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Tree1.Init
            Tree1.RelationFields = "HeadID#ParentID"
            Tree1.IdField = "HeadID"
            Tree1.CaptionField = "HeadName"
            Tree1.ValueFields = "HeadID#HeadName"
            Tree1.XSLPath = "~/TTTreeView.xsl"
            Tree1.TreeViewHeight = "160px"
            If Not IsPostBack Then
                Tree1.XMLData = "<Heads><Table><HeadID>1</HeadID><ParentID>1</ParentID><HeadName>Assets</HeadName></Table>" &
                    "<Table><HeadID>2</HeadID><ParentID>2</ParentID><HeadName>Liabilities</HeadName></Table>" &
                    "<Table1><HeadID>11</HeadID><ParentID>1</ParentID><HeadName>Cash</HeadName></Table1>" &
                    "<Table1><HeadID>12</HeadID><ParentID>1</ParentID><HeadName>Loans</HeadName></Table1>" &
                    "<Table1><HeadID>121</HeadID><ParentID>12</ParentID><HeadName>Home loans</HeadName></Table1>" &
                    "<Table1><HeadID>21</HeadID><ParentID>2</ParentID><HeadName>Deposits</HeadName></Table1></Heads>"
            End If
        End Sub

        Private Sub Tree1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Tree1.Load
            If IsPostBack Then LblTreeSelected.Text = Server.HtmlEncode(Tree1.SelectedNode)
        End Sub

        ''' <summary>
        ''' TTBusnOptions: a loan repayment (the operation of ?BOOprtn=, LNREC by default) on the loan
        ''' receipt menu at the head office, for loan account LN0001 with its overdue interest and
        ''' principal; each leg carries the host's reference (HdnBOHostRef). The cursor starts in the
        ''' settlement option box. The heads' amount boxes are built again on each post back.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            TTBusnOptions1.GrdHdnCtrlList = "HdnBOHostRef.HostRef"
            If Not IsPostBack Then
                TTBusnOptions1.Focus()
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

        ''' <summary>
        ''' On each post back, after the control's own events (an option chosen, an amount typed), the
        ''' legs grid is bound to its data again and Add wired with this request's control list.
        ''' </summary>
        Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.PreRender
            If IsPostBack Then
                TTBusnOptions1.FnBuildGrdProp()
                TTBusnOptions1.FnGridLoad()
            End If
        End Sub
    End Class
End Namespace
