Partial Public Class CyDenom_can

    '''<summary>
    '''HdnCtlID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnCtlID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnCyID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnCyID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnGetDenMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnGetDenMode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''divCSH control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCSH As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''HdnDenXml control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnDenXml As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnDenTot control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnDenTot As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnGetDenomXML control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnGetDenomXML As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnDenomDet control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnDenomDet As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnGetDenTot control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnGetDenTot As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HDNCtrlID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HDNCtrlID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnAmtDen control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnAmtDen As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnCshEx control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnCshEx As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''HdnGetResult control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents HdnGetResult As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
