' Runs a business-operation entry screen as a web user control. On first load it resets the hidden
' state fields, builds the dynamic controls and loads the grid. On postbacks it refreshes the
' branch and the transaction combo. Choosing an option (typed or via the hidden select button)
' sets which controls are editable, then refills controls, settlement, grid properties, narration
' and charges in a fixed order. Server calls share the key "BOPT_" plus the session ID. Handled
' errors are published, stored in Session("TTErrMsg"), and the user is redirected to the error
' page.
Imports System
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTErrorHandler
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports TTControls
Imports TTDateWeb.TTDateHelper
Imports TTDataAccess.DAConn.TTDataAccess
Imports WELNONOFRW.BsObjects


Partial Class TTBusnOptions

    Inherits System.Web.UI.UserControl

#Region "DR Controls"
#End Region

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Not Page.IsPostBack Then
                ' The amount caption changes only when this control's client ID is exactly
                ' "TTBDisbBusnsOprtn".
                If Me.ClientID = "TTBDisbBusnsOprtn" Then
                    LTXTTxnAmount.Text = "Disb. Amount"
                End If

                Page.RegisterClientScriptBlock("serviceJKS", "<script type='text/javascript' src='/Scripts/jquery.js'></script><script type='text/javascript' src='/Scripts/InstCreation.js'></script>")
                ' An empty Operation becomes "0", so the later server calls always receive a
                ' value.
                If Operation = "" Then Operation = "0"
                ' The combo is emptied on first load and refilled by FillCBONewTxn on postbacks.
                CBONewTxn.ClearSelection()
                CBONewTxn.Items.Clear()
                ' These hidden fields keep their values across postbacks, so they are only reset
                ' here.
                hdnGenUnqID.Value = "1"
                hdnInitSlNo.Value = 0
                HDNIsIDH.Value = "N"
                hdnTmpVch.Value = "N"
                ' Controls are created before the grid properties are built and the grid is
                ' loaded.
                FnCreateCtrls()
                FnBuildGrdProp()
                FnGridLoad()
                btnAddToGrdTrans.Disabled = True
            Else
                ' The branch is set again on every postback, replacing any value posted back from
                ' the client.
                TXTTrnBranch.Text = GetOprBrID
                If OprtnTag = "M" Then CBONewTxn.Enabled = True
                FnEnableCtrl()
                FillCBONewTxn()
                ' Message P015 is shown only when the server call returns "Y".
                If objBusnOptn.Fn_SAM_sSelWOAcct("BOPT_" & Session.SessionID, Operation, GetMnuID) = "Y" Then
                    LTXTMsg.Text = objXMLMsg.FnGetMsg("P015", Global_asax.language, "", "", "")
                End If
            End If
            ' The business date is filled in on first load only, so a date the user typed
            ' survives postbacks.
            If Not Page.IsPostBack AndAlso GetBusnsDt <> "" Then
                TTDValueDt.Text = GetBusnsDt
                TTDAvailDt.Text = GetBusnsDt
            End If
            ' FnHideGrid runs on every request, first load and postback alike.
            FnHideGrid()
            If HideSetlmnt = TTYesNo.Yes Then
                ' The control's client ID is passed into the script so FnHideSetlmnt targets this
                ' instance's elements.
                Dim str1 As String = "<SCRIPT language='javascript'>function OnLoad(){strCtrlName='" & Me.ClientID & "'; FnHideSetlmnt('" & Me.ClientID & "');} OnLoad() </SCRIPT>"
                Me.Page.RegisterStartupScript("HideSetlmnt", str1)
            End If
        Catch ex As TTException
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, _Language)

            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    ''' <summary>
    ''' Each ColnEntVar entry whose "NAME" matches has its "INNERTEXT" replaced; with Append, "Cash"
    ''' plus " A/c" becomes "Cash A/c". Every matching entry is updated, not just the first.
    ''' </summary>
    Public Function FnChangeColValues(ByVal ItemName As String, ByVal ItemValue As String, Optional ByVal Append As Boolean = False)
        Try
            Dim i As Integer, strVal2
            For i = 0 To UBound(ColnEntVar)
                If ColnEntVar(i)("NAME") = ItemName Then
                    strVal2 = ColnEntVar(i)("INNERTEXT")
                    ' The old value is removed before the new one is added under the same
                    ' "INNERTEXT" key.
                    ColnEntVar(i).Remove("INNERTEXT")
                    If Append Then
                        ColnEntVar(i).Add(strVal2 + ItemValue, "INNERTEXT")
                    Else
                        ColnEntVar(i).Add(ItemValue, "INNERTEXT")
                    End If
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Sub TXTOption_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXTOption.TextChanged
        Try
            If TXTOption.Text <> "" Then
                Dim strEntryAllowed = objBusnOptn.Fn_SAM_sSelEntryAllowed("BOPT_" & Session.SessionID, Operation, GetMnuID, TXTOption.Text.Trim)
                ' With "N", the whole control is disabled, then only the option picker, both dates
                ' and the narration are re-enabled.
                If strEntryAllowed = "N" Then
                    Enabled = False
                    TXTOption.Enabled = True
                    BTXTOption.Disabled = False
                    TTDValueDt.Enabled = True
                    TTDAvailDt.Enabled = True
                    TXTNarration.Enabled = True
                Else
                    Enabled = True
                End If
                ' Controls are filled before the settlement choice is applied and before the grid,
                ' narration and charges are rebuilt.
                FnFillCtrls()
                FnOnSetlmntOptnSelect()
                FnBuildGrdProp()
                FnDefaultNarration()
                Call Fn_SAM_sFrameChrgs("BOPT_" & Session.SessionID)
            End If
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, _Language)

            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try


    End Sub

    Private Sub btnHdnTTSel_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnTTSel.ServerClick
        Try
            ' Unlike the text-change handler, the fill steps below run even when no option is
            ' entered.
            If TXTOption.Text <> "" Then
                Dim strEntryAllowed = objBusnOptn.Fn_SAM_sSelEntryAllowed("BOPT_" & Session.SessionID, Operation, GetMnuID, TXTOption.Text.Trim)
                If strEntryAllowed = "N" Then
                    Enabled = False
                    TXTOption.Enabled = True
                    BTXTOption.Disabled = False
                    TTDValueDt.Enabled = True
                    TTDAvailDt.Enabled = True
                    TXTNarration.Enabled = True
                Else
                    Enabled = True
                End If
            End If
            FnFillCtrls()
            FnOnSetlmntOptnSelect()
            FnBuildGrdProp()
            FnDefaultNarration()
            Call Fn_SAM_sFrameChrgs("BOPT_" & Session.SessionID)
            ' A non-empty HDNIDHPK loads that record and locks the control; otherwise HDNIsIDH is
            ' reset to "N".
            If HDNIDHPK.Value <> "" Then
                FnIDHFetch()
                Enabled = False
            Else
                HDNIsIDH.Value = "N"
            End If
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, _Language)

            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the posted HDNIDHPK value changes; an empty value does nothing.
    ''' </summary>
    Private Sub HDNIDHPK_ServerChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles HDNIDHPK.ServerChange
        Try
            If HDNIDHPK.Value <> "" Then
                FnIDHFetch()
                Enabled = False
            End If
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, _Language)

            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub TXTTxnAmount_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXTTxnAmount.TextChanged
        Try
            ' Every change to the amount runs FnAppropriate.
            FnAppropriate()
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, _Language)

            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

End Class
