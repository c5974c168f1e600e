' Resolves a typed "Get It" key into another screen and opens it, and handles postbacks from the
' query-view controls. FnGetItUnauthorizeApprove asks objUIFunctions for the target screen's
' details and stores its call context in Session under that screen's id. It then either redirects
' to the screen or registers a script that opens it in a new window. The Reload handler refills
' the query view, and the hidden View button checks that the branch and selection fields are
' filled.
Imports System.Web.UI

Partial Public Class UL_QuerySelPage_View
    Inherits System.Web.UI.Page

    Private Function FnGetItUnauthorizeApprove()
        Try
            Dim GetItKeyVal As String = CStr(Request.Form("txtGetIt")).ToUpper
            Dim objMvdoColl As New Collection
            Dim hdnPageQryStrValtemp As String
            ' The key is sent uppercased, along with the second field of the hidden page query
            ' string and the session's user id and job role; a Nothing result means no screen was
            ' resolved, so focus goes back to the key box.
            objMvdoColl = objUIFunctions.FnGetItCommonUnauthorizeApprove(GetItKeyVal, FnRetPageHdnVal(HdnPageQryStrVal.Value, 2), Session("evUsrId"), Session("evJobRole"))
            If IsNothing(objMvdoColl) Then
                SetFocus("txtGetIt")
                Exit Function
            End If
            Session("BtnTriggered") = "btnGetIt"
            ' -1 is the Visual Basic value of True, so this branch runs only when the lookup found
            ' a screen.
            If objMvdoColl("HasValues") = -1 Then
                ' The hidden value is briefly rewritten as menu id|screen id|path|rights and is
                ' put back at the end, so this page keeps its own value afterwards.
                hdnPageQryStrValtemp = HdnPageQryStrVal.Value
                HdnPageQryStrVal.Value = objMvdoColl("MnuId") + "|"
                HdnPageQryStrVal.Value += objMvdoColl("ScreenId") + "|"
                HdnPageQryStrVal.Value += objMvdoColl("MenuPath") + "|"
                HdnPageQryStrVal.Value += objMvdoColl("AccessRights")
                ' The target screen reads its call context from this key: acronym, type, mode and
                ' key fields joined by StrSeperator.
                Session.Item(objMvdoColl("ScreenId") & "CALLED") = objMvdoColl("ScrAcronym") + StrSeperator
                Session.Item(objMvdoColl("ScreenId") & "CALLED") += objMvdoColl("ScrType") + StrSeperator
                Session.Item(objMvdoColl("ScreenId") & "CALLED") += objMvdoColl("Mode") + StrSeperator
                Session.Item(objMvdoColl("ScreenId") & "CALLED") += objMvdoColl("KeyFields")
                Session.Item(objMvdoColl("ScreenId") & "PrntTlBarAXN") = objMvdoColl("Mode")
                ' With SplitLength above 1, types EV and N open in a new window through a startup
                ' script and any other type redirects; EV also records evScrType in Session.
                If objMvdoColl("SplitLength") > 1 Then
                    Select Case UCase(objMvdoColl("ScrType"))
                        Case "EV"
                            Session("evScrType") = "EV"
                            Me.RegisterStartupScript("OpenNewWindow", objMvdoColl("PageType"))
                        Case "N"
                            Me.RegisterStartupScript("OpenNewWindow", objMvdoColl("PageType"))
                        Case Else
                            ' Passing False lets the request go on, so the hidden value is still
                            ' restored below.
                            Response.Redirect(objMvdoColl("PageType"), False)

                    End Select
                Else
                    Response.Redirect(objMvdoColl("PageType"), False)
                End If
                HdnPageQryStrVal.Value = hdnPageQryStrValtemp
            End If
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each Reload from TTSFieldDtls rebuilds the query view through FnFillQryVw.
    ''' </summary>
    Private Sub TTSFieldDtls_Reload(ByVal sender As Object, ByVal e As System.EventArgs) Handles TTSFieldDtls.Reload
        FnFillQryVw()
    End Sub


   
    Private Sub TXTCboSel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXTCboSel.TextChanged
    End Sub

    Private Sub TTFTXTCboSel_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TTFTXTCboSel.ServerClick

    End Sub

    Private Sub btnHdnErrMsg_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.Init

    End Sub

   
    Private Sub TXTCboBr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXTCboBr.Load

    End Sub

  
    Private Sub btnHdnView_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHdnView.ServerClick
        Dim strBr As String
        Dim strQryVal As String
        Dim inpTyp As String
        Dim Qry As String
        Try
            strBr = Trim(Request.Form("TxtCboBr"))
            inpTyp = Trim(Request.Form("HdnInpTyp"))
            Qry = Trim(Request.Form("HdnQry"))
            strQryVal = Trim(Request.Form("TXTCboSel"))

            ' Visual Basic Trim turns a missing form field into an empty string, so an absent
            ' branch or selection counts as blank here.
            If strBr = "" Or strQryVal = "" Then
                Exit Sub
            End If
            Exit Sub
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Sub
    
End Class
