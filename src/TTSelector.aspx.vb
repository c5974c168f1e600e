Imports TTSelector.TTSelector


Partial Public Class UI_TTSelector
    Inherits System.Web.UI.Page

    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Private objBnkSys As New WELNONO.DAL_WELNONO.clsWELNONO
    Dim ds As DataSet
    Dim SPName As String

    ''' <summary>
    ''' Language used for localised error messages. It is the user's browser language from session
    ''' when present, otherwise the default language id.
    ''' </summary>
    Dim strlang As String

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by Web Form Designer
        'Do not modify it using code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Resolved first so that the Catch block can build a localised message even when a
            ' later step fails.
            If Not IsNothing(Session.Item("evUsrBrwLang")) Then
                strlang = Session.Item("evUsrBrwLang")
            Else
                strlang = Session.Item("evBrDefLangId")
            End If

            ds = New DataSet
            SPName = Request.QueryString("VN")
            HdnScrName.Value = Request.QueryString("CT")
            lblHeading.Text = Server.HtmlEncode(Request.QueryString("HD"))
            HdnPstBck.Value = Request.QueryString("PB")
            HdnHide.Value = Request.QueryString("HDN")
            HdnBtnName.Value = Request.QueryString("BTN")
            HdnRtnCtrl.Value = Request.QueryString("RTN")
            ' Multi-selection mode is set on every request, before any early exit.
            TTSelector1.IsSeletion = IsSelect.Is_Multi
            ' On postback the cached session DataSet is rebound without a new fetch; "GrdValue" is
            ' the same session key the multi-selector page writes.
            If Me.Page.IsPostBack Then
                If Not Session.Item("GrdValue") Is Nothing Then
                    ds = CType(Session.Item("GrdValue"), DataSet)
                    TTSelector1.Hidden = Request.QueryString("HDN")
                    If ds.Tables.Count > 0 Then
                        TTSelector1.DataSource = ds
                        TTSelector1.DataBind()
                        Exit Sub
                    End If
                End If
            End If
            objBnkSys.FuncInitComp()
            Dim strTTSel(2) As String
            ' The key prefix here is "TTSL_" plus "UNQID"; only elements 0 and 1 of the returned
            ' array are used.
            strTTSel = objBnkSys.FnRtnXMLForTTSel("TTSL_" & Session("UNQID"), SPName)
            ds = objTdll.FnXMLToDS(strTTSel(0), strTTSel(1))
            Session.Item("GrdValue") = ds
            If ds.Tables.Count > 0 Then
                ' The row count picks the path. Zero rows sets the error flag and returns without
                ' a data source. One row binds and registers script that calls Grid_SelText at
                ' once. More rows just bind.
                If ds.Tables(0).Rows.Count = 0 Then
                    HdnErrMsgvalue.Value = "1"

                    Exit Sub
                ElseIf ds.Tables(0).Rows.Count = 1 Then
                    TTSelector1.Hidden = Request.QueryString("HDN")
                    TTSelector1.DataSource = ds

                    HdnSelRow.Value = "-1"
                    ' The key "TTWindowReturn" differs from PreRender's "OnProcessEnd", so in the
                    ' one-row case both scripts are emitted and fnOnOpenerProcessEnd is called
                    ' twice.
                    Dim strSQL As String = "<SCRIPT language='javascript'>fnOnOpenerProcessEnd();Grid_SelText('" & Me.TTSelector1.ClientID & "',event)</SCRIPT>"
                    RegisterStartupScript("TTWindowReturn", strSQL)
                Else
                    TTSelector1.Hidden = Request.QueryString("HDN")
                    TTSelector1.DataSource = ds
                End If
                HdnErrMsgvalue.Value = "-1"
            Else
                HdnErrMsgvalue.Value = "1"
            End If
        Catch ex As Exception
            ' The exception is published, its localised message is stored in session under
            ' "TTErrMsg", and the browser is redirected to the shared error page.
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")

        End Try
    End Sub

    ''' <summary>
    ''' Registers fnOnOpenerProcessEnd on every request; any error follows the same publish, store
    ''' and redirect path as Page_Load.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim strScript As String = "<script language=JavaScript>"
            strScript += "fnOnOpenerProcessEnd();<"
            strScript += "/script>"

            RegisterStartupScript("OnProcessEnd", strScript)

        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")

        End Try
    End Sub

    ''' <summary>
    ''' Re-fetches with the "TTSL_" key, refreshes the session cache and rebinds immediately. Unlike
    ''' Page_Load it does not check the row count, so an empty first table still binds and sets the
    ''' flag to "-1".
    ''' </summary>
    Private Sub TTSelector1_Reload(sender As Object, e As System.EventArgs) Handles TTSelector1.Reload

        Try
            objBnkSys.FuncInitComp()
            Dim strTTSel(2) As String
            strTTSel = objBnkSys.FnRtnXMLForTTSel("TTSL_" & Session("UNQID"), SPName)
            ds = objTdll.FnXMLToDS(strTTSel(0), strTTSel(1))
            Session.Item("GrdValue") = ds
            TTSelector1.IsSeletion = TTSelector.TTSelector.IsSelect.Is_Multi
            If ds.Tables.Count > 0 Then
                TTSelector1.Hidden = Request.QueryString("HDN")
                TTSelector1.DataSource = ds

                TTSelector1.DataBind()

                HdnErrMsgvalue.Value = "-1"
            Else
                HdnErrMsgvalue.Value = "1"
            End If
        Catch ex As Exception
            WELNONOFRW.FRW.TTErrorHandler.ExceptionManager.Publish(ex)
            Session.Item("TTErrMsg") = WELNONOFRW.FRW.TTErrorHandler.TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")

        End Try
    End Sub

End Class
