' Handles the page's PreRender and its hidden-button postbacks, passing each one to the class's
' toolbar, message and navigation helpers. Every handler catches exceptions the same way: it
' publishes the exception, stores a localized message in Session("TTErrMsg") and redirects to the
' shared error page. Handlers pass state to one another through ViewState entries such as
' IsFromEvent, IsFromPostBack, PreTBAction and StrRtnErrMsg. btnHdnErrMsg reads these entries to
' decide whether to resume, override or roll back the toolbar action that raised a message.
#Region "Imports"

Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Configuration.ConfigurationManager
Imports System
Imports System.Data.SqlClient
Imports System.Security.Principal
Imports System.Web
Imports System.DirectoryServices
Imports System.Web.Services.Protocols
Imports Microsoft.VisualBasic
Imports System.Web.UI.WebControls.WebControl
Imports System.Data
Imports System.Resources.ResourceManager
Imports System.Resources
Imports TTDataAccess
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.SqlDbType
Imports WELNONOFRW.FRW
Imports TTDateWeb
Imports System.Data.OleDb
Imports Microsoft.Reporting.WebForms
Imports TTSelector
Imports System.Web.Mail


#End Region

Partial Public Class UL_QuerySelPage_View
Inherits System.Web.UI.Page

#Region "Controls"

#End Region

#Region "Global Variable Declaration"

#End Region

#Region "Page PreRender"

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim StrJscript As String
        Dim Strkey As String
        Try
            ' Session entries below are named with this prefix, so only this page's PrntTlBarAXN
            ' and CALLED entries are cleared, and only on the first load.
            Strkey = FnRetPageHdnVal(HdnPageQryStrVal.Value, 2)
            If Not IsPostBack Then
                If Not Session(Strkey & "PrntTlBarAXN") Is Nothing Then
                    Session.Remove(Strkey & "PrntTlBarAXN")
                End If
                If Not Session(Strkey & "CALLED") Is Nothing Then
                    Session.Remove(Strkey & "CALLED")
                End If
            End If
            ' FnExecuteTask is skipped when a startup script under the key ExecuteTask is already
            ' registered in this request.
            If IsStartupScriptRegistered("ExecuteTask") = False Then
                FnExecuteTask(True)
            End If
            ' The pieces join to "<script language=JavaScript>fnOnProcessEnd();</script>", which
            ' runs after every round trip, postback or not, so the client page must define
            ' fnOnProcessEnd.
            StrJscript = "<script language=JavaScript>"
            StrJscript = StrJscript & "fnOnProcessEnd();<"
            StrJscript = StrJscript & "/script>"
            RegisterStartupScript("OnProcessEnd", StrJscript)
        Catch Ex As Exception
            TTErrorHandler.ExceptionManager.Publish(Ex)
            ' Err.Number and Err.Description still hold the caught exception here, and strlang
            ' selects the language of the message shown on the error page.
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region


#Region "Server Events"
    Private Sub btnToolHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToolHidden.ServerClick
        Try
            ' The toolbar code in ToolTxt is passed with False; btnHdnErrMsg passes True when the
            ' user accepts an override.
            FnToolbarActions(ToolTxt.Value.Trim, False)
        Catch Ex As Exception
            TTErrorHandler.ExceptionManager.Publish(Ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    ''' <summary>
    ''' This handler has no Handles clause, so it runs only if it is attached to an event
    ''' explicitly.
    ''' </summary>
    Private Sub btnHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim EventOut As Object
        Dim OMSplVal As String
        Try
            EventOut = FnUIEventRtnFuncs("btnHidden", "ServerClick")
            ' EventOut is an Object, so this is a late-bound comparison with the string "-1". Any
            ' other result marks the postback as coming from btnHidden; btnHdnErrMsg later splits
            ' that mark to restore focus to btnHidden.
            If EventOut <> "-1" Then
                ViewState("IsFromEvent") = "True#btnHidden"
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                FnGetOMTaskGroup(dsFlds)
            Else
                FnRetriveFromDs()
                FnAssgnSessValFrmOM()
                ' The evOMSplValue column is registered as a raw startup script, so it must
                ' already contain complete script markup.
                If FnRtnColValue("evOMSplValue") <> "" Then
                    OMSplVal = FnRtnColValue("evOMSplValue")
                    RegisterStartupScript("btnHidden", OMSplVal)
                End If

            End If
        Catch Ex As Exception
            TTErrorHandler.ExceptionManager.Publish(Ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnGHUHidden_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGHUHidden.ServerClick
        Try
            ' A value of "1" sets both toolbar fields to "Z" and rolls back to the previous
            ' toolbar action instead of running the GHU action.
            If HdnErrMsgvalue.Value = "1" Then
                ToolTxt.Value = "Z"
                PrevToolTxt.Value = "Z"
                FnChangeToPreTBAction()
            Else
                FnGHUToolBarAction(ToolTxt.Value.Trim, False)
            End If
        Catch Ex As Exception
            TTErrorHandler.ExceptionManager.Publish(Ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub BtnParent_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnParent.ServerClick
        Try
            ProcBtnUp()
            ' BtnTriggered is recorded only after ProcBtnUp succeeds; if ProcBtnUp throws, the
            ' catch redirects before this line runs.
            Session("BtnTriggered") = "BtnParent"
        Catch Ex As Exception
            TTErrorHandler.ExceptionManager.Publish(Ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub BtnClose_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.ServerClick
        Try
            ProcBtnUp()
        Catch Ex As Exception
            TTErrorHandler.ExceptionManager.Publish(Ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnGetIt_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetIt.ServerClick
        Try
            FnGetItUnauthorizeApprove()
            Session("BtnTriggered") = "btnGetIt"
        Catch ex As Exception
            TTErrorHandler.ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
    Private Sub btnHdnErrMsg_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHdnErrMsg.ServerClick
        Dim strHdnErrMsgValue As String
        Dim StrIsFrmPostBck() As String
        Try
            strHdnErrMsgValue = HdnErrMsgvalue.Value
            ' "Y" means the user chose to override the message. The operation tag is reset to the
            ' saved PreTBAction and the same toolbar action is run again with the override flag
            ' set.
            If strHdnErrMsgValue = "Y" Then
                blnAllowOverride = True
                FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                FnToolbarActions(ToolTxt.Value.Trim, True)
                HdnErrMsgvalue.Value = ""
            Else
                HdnErrCnt.Value = ""
                'IF chk the value from the viewstate to continue the next process
                If ViewState("IsFromPostBack") = "True" Then
                    ' On this path the event and toolbar restore below is skipped, and the flag is
                    ' cleared so that the next message postback does not repeat ProcBtnUp.
                    ProcBtnUp()
                    If IsChildPage Then
                        Session("BtnTriggered") = "BtnUp"
                    End If
                    ViewState("IsFromPostBack") = "False"
                    Exit Sub
                End If

                'Chk if it is from Event???
                If Not IsNothing(ViewState("IsFromEvent")) Then
                    ' Example: "True#btnHidden" splits into two parts, so IsFromEvent becomes
                    ' "True" and focus goes to btnHidden. A plain "True" has one part and stays
                    ' unchanged. Values with more than two parts match no case and are left as
                    ' they are.
                    StrIsFrmPostBck = ViewState("IsFromEvent").Split("#")
                    Select Case StrIsFrmPostBck.Length
                        Case 0 'no values passed
                            ViewState("IsFromEvent") = "False"
                        Case 1 'true passed
                            ViewState("IsFromEvent") = StrIsFrmPostBck(0)
                        Case 2 'name of control passed along with TRUE
                            ViewState("IsFromEvent") = StrIsFrmPostBck(0)
                            SetFocus(StrIsFrmPostBck(1))
                    End Select
                End If
                'Condition to chk from where the msg is thrown and accordingly stmt will in/excuted
                'Since btn hdn triggered is executed only if Err No. is -3 ...the old value is replaced Thus
                'IF msg occures in UP or Parent then reset the Pretoolbar value to this and accordingly process flow is executed
                If FnIsMsgTypeExist(UCase(ViewState("StrRtnErrMsg")), UCase("Process")) Then
                    HdnErrCnt.Value = "-5" 'UP/Parent Msg exist
                End If

                'IF Any msg had Occured in the event then the PreToolBar is updated
                'and accordingly Toolbaraction is fired
                If ViewState("IsFromEvent") <> "True" Then
                    If ToolTxt.Value = "C" Then
                        'In some cases parent or up processes gets disabled when the child
                        'is opened in edit mode. Hence if after child modify some process fails,
                        'then the processes are still disabled, hence we need to call ChangeToPreTBAction.
                        'Now there is no option to reset processes for child page in Modify mode,
                        'hence only when HasChildOnPage=F, we change processes state.
                        If FnIsMsgTypeExist(UCase(ViewState("StrRtnErrMsg")), UCase("Process")) Then
                            ' The current evOprtnTag is saved to OprtnTagTemp, and PreTBAction is
                            ' forced to "M", so the restore below puts the page back into modify
                            ' mode.
                            If blnHasChildPage Then
                                ViewState("OprtnTagTemp") = FnRtnColValue("evOprtnTag")
                                ViewState("PreTBAction") = "M"
                            End If
                        End If
                    End If
                    'Regen the ds with the session vals
                    FnRetriveFromDs()
                    ' The tag and ToolTxt are set to PreTBAction after the data is regenerated and
                    ' before FnChangeToPreTBAction runs, so that method works on the restored
                    ' action.
                    FnChangeColValues("evOprtnTag", ViewState("PreTBAction"), False)
                    ToolTxt.Value = ViewState("PreTBAction")
                    FnChangeToPreTBAction()
                Else
                    ViewState("IsFromEvent") = "False"
                End If
            End If

        Catch Ex As Exception
            TTErrorHandler.ExceptionManager.Publish(Ex)
            Session("TTErrMsg") = TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

#End Region

End Class
