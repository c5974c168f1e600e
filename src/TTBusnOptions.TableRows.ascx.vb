' Shows or hides this control's table rows according to the GL head group, read from ViewState
' when present, then stores the hidden-column list, control list and hidden control fields back
' into ViewState. It reads and writes the class fields strGLGrp, _HiddenColumns, strCtrlList and
' strHdnCtrlFlds.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TTBusnOptions
    Inherits System.Web.UI.UserControl


    Public Function FnEnableTableRows()

        Try

            ' Without a stored "GLHeadGrp", strGLGrp keeps whatever value the class already held.
            If Me.ViewState("GLHeadGrp") IsNot Nothing Then

                strGLGrp = Me.ViewState("GLHeadGrp")

            End If

            If strGLGrp = "CSHINFO" Then

                ' The token number row appears only for CSHINFO with hdnVchType "CVP".
                If hdnVchType.Value = "CVP" Then

                    trTokenNo.Visible = True

                Else

                    trTokenNo.Visible = False

                End If

                trDate.Visible = True
                trBrn.Visible = True
                trCash.Visible = True
                trACTRN.Visible = False
                trCQEDRF.Visible = False

            ElseIf strGLGrp = "TFRINFO" Then

                trDate.Visible = True
                trBrn.Visible = True
                trACTRN.Visible = True
                trCash.Visible = False
                trCQEDRF.Visible = False
                trTokenNo.Visible = False


            ElseIf strGLGrp = "INSTRUINFO" Then

                trDate.Visible = True
                trBrn.Visible = False
                trACTRN.Visible = False
                trCash.Visible = False
                trCQEDRF.Visible = True
                trTokenNo.Visible = False


            ElseIf strGLGrp = "" Then


                ' An empty group hides every row and clears both hidden lists, so only HeadName
                ' ends up hidden; an unmatched group leaves rows unchanged.
                trDate.Visible = False
                trBrn.Visible = False
                trACTRN.Visible = False
                trCash.Visible = False
                trCQEDRF.Visible = False
                trCQEDRF.Visible = False
                trTokenNo.Visible = False
                _HiddenColumns = ""
                strHdnCtrlFlds = ""

            End If

            ' HeadName is always put first, e.g. "A,B" becomes "HeadName,A,B".
            If _HiddenColumns = "" Then
                _HiddenColumns = "HeadName"
            Else
                _HiddenColumns = "HeadName," & _HiddenColumns
            End If

            Me.ViewState("HdnColumns") = _HiddenColumns
            Me.ViewState("CtrlList") = strCtrlList
            Me.ViewState("HdnCtrlFlds") = strHdnCtrlFlds


        Catch
            Throw
        End Try

    End Function

End Class
