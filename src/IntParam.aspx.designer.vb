Option Strict On
Option Explicit On


Partial Public Class IntParam

    '''<summary>
    '''CBOIRT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOIRT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOPDCT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOPDCT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''CBOICOMPF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOICOMPF As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOIRF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOIRF As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOICT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOICT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOCOMPFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOCOMPFT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOICF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOICF As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOICFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOICFT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBORFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBORFT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOIRPT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOIRPT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOICAPF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOICAPF As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOCAPFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOCAPFT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOIAF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOIAF As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOAFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOAFT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBOIDF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOIDF As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''CBODFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBODFT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''LAllowOverride control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LAllowOverride As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''msgvalue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents msgvalue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOIRT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOIRT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOICT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOICT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOICOMPF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOICOMPF As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOCOMPFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOCOMPFT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOICF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOICF As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOICFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOICFT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOPDCT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOPDCT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOIRF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOIRF As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBORFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBORFT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOIRPT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOIRPT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOICAPF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOICAPF As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOCAPFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOCAPFT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOIAF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOIAF As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOAFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOAFT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOIDF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOIDF As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBODFT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBODFT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LCBOIUT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LCBOIUT As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''CBOIUT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CBOIUT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''LTXTPRDDAYS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LTXTPRDDAYS As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TXTPRDDAYS control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TXTPRDDAYS As Global.TTtext.FRW.TTtext
End Class
