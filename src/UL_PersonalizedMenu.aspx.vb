' Lets the signed-in user keep their own text for the menu whose ID is in session, shown beside
' that menu's ID and name. On first load the page asks the SAM OM object for the menu name and any
' saved user text; each call returns XML that StrManip turns into a DataSet. OK packs user, menu,
' trimmed text and creation details into one row, then updates or inserts depending on whether a
' saved entry exists, and Delete removes that entry. Both buttons close the browser window on
' success. Any exception is published, turned into a message in session and redirected to the
' shared error page.
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW.CBS_Config.CBS_Config
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONOFRW.FRW.TTErrorHandler.ExceptionManager
Imports WELNONOFRW.FRW.TTErrorHandler.TTException
Public Class UL_PersonalizedMenu
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only during the first load; each request gets a new page instance, so on a button
    ''' postback this holds Nothing when the error handler passes it on.
    ''' </summary>
    Dim strlang As String
    Dim objBbkConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim strconn As String
    Dim tranmode1 As Boolean
    Dim objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim strUniqueid As String
    Dim Dsreturn As New DataSet
    Dim dsdet As New DataSet
    Dim objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim strreturn As String
    Dim objOM As New SAM.OM.OM_PersonalMenu()

    Protected WithEvents txtDet As System.Web.UI.WebControls.TextBox
    Dim strMnuId, strCrtdt, strCrtBy As String
    Dim dsflds As New DataSet
    Dim drFlds As DataRow
    Dim dcFlds As DataColumnCollection
    Dim dsCheck As New DataSet
    Protected WithEvents BtnDelete As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents lblMenuNameCaption As System.Web.UI.WebControls.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblMenuID As System.Web.UI.WebControls.Label
    Protected WithEvents lblUserMenu As System.Web.UI.WebControls.Label
    Protected WithEvents lblMenu As System.Web.UI.WebControls.Label
    Protected WithEvents lblMenuName As System.Web.UI.WebControls.Label
    Protected WithEvents BtnOk As System.Web.UI.HtmlControls.HtmlInputButton

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try


            ' Runs only on the first request, because view state carries the text box across
            ' postbacks and refilling it here would overwrite what the user typed before the click
            ' handler reads it.
            If Not IsPostBack Then
                strlang = CStr(Session("evUsrBrwLang"))


                strMnuId = CStr(Session("evMnuId"))
                lblMenuID.Text = strMnuId
                Dsreturn = objtdll.FnXMLToDS(FnGetMenuName(strMnuId), "")
                ' Expects at least one table with one row; an empty result throws and ends on the
                ' error page.
                lblMenuName.Text = CStr(Dsreturn.Tables(0).Rows(0)("MnuName"))

                dsdet = objtdll.FnXMLToDS(FnGetMenuDet(strMnuId, CStr(Session("evUsrId"))), "")
                ' A DataSet with no tables means no saved entry, so the box stays empty.
                If Not dsdet.Tables.Count = 0 Then
                    txtDet.Text = CStr(dsdet.Tables(0).Rows(0)("UserDefnMenuName"))
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Sub BtnOk_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.ServerClick
        Try
            strUniqueid = "PMNU_" & Session.SessionID
            strCrtdt = CStr(Session("evLogDt"))
            strCrtBy = CStr(Session("evUsrId"))

            'Insert Code

            dsflds.Tables.Add("Table1")
            ' The row is added before its columns exist; columns added afterwards still appear in
            ' it and are filled below.
            drFlds = dsflds.Tables("Table1").NewRow()

            dsflds.Tables("Table1").Rows.Add(drFlds)
            dcFlds = dsflds.Tables("Table1").Columns
            With dcFlds
                .Add("UserID", Type.GetType("System.String"))
                .Add("MenuID", Type.GetType("System.String"))
                .Add("Det", Type.GetType("System.String"))
                .Add("CrtdDt", Type.GetType("System.String"))
                .Add("CrtdBy", Type.GetType("System.String"))
            End With
            dsflds.Tables("Table1").Rows(0)("UserID") = strCrtBy
            dsflds.Tables("Table1").Rows(0)("MenuID") = Session("evMnuId")
            dsflds.Tables("Table1").Rows(0)("Det") = txtDet.Text.Trim()
            dsflds.Tables("Table1").Rows(0)("CrtdDt") = strCrtdt
            dsflds.Tables("Table1").Rows(0)("CrtdBy") = strCrtBy


            ' Uses the same lookup as the first load; whether it returns any table decides update
            ' versus insert, so it must run before either call.
            dsCheck = objtdll.FnXMLToDS(objOM.FnGetMenuDet(strUniqueid, CStr(Session("evMnuId")), CStr(Session("evUsrId"))), "")

            If Not dsCheck.Tables.Count = 0 Then
                objOM.FnUpdateDet(strUniqueid, objtdll.FnDSToXML(dsflds))
            Else
                objOM.FnInsertDet(strUniqueid, objtdll.FnDSToXML(dsflds))
            End If


            Dim strScript As String
            strScript = "<script language='javascript'>window.close();</script>"
            ' Adds a script that closes the window on the next render, so the window closes only
            ' when the save did not throw.
            RegisterStartupScript("", strScript)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    Private Function FnGetMenuName(ByVal MenuId As String) As String
        Try
            ' Every OM call is keyed by "PMNU_" plus the session ID, the same form built in the
            ' click handlers.
            strUniqueid = "PMNU_" & Session.SessionID
            strreturn = objOM.FnGetMenuName(strUniqueid, MenuId)
            Return strreturn
        Catch
            ' Rethrowing leaves the caller's handler to publish the error and redirect.
            Throw
        End Try

    End Function

    Private Function FnGetMenuDet(ByVal MenuId As String, ByVal UserId As String) As String
        Try
            strUniqueid = "PMNU_" & Session.SessionID
            strreturn = objOM.FnGetMenuDet(strUniqueid, MenuId, UserId)
            Return strreturn
        Catch
            Throw
        End Try

    End Function

    Private Sub BtnDelete_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDelete.ServerClick
        Try
            strUniqueid = "PMNU_" & Session.SessionID
            ' Passes user then menu, the reverse of the order FnGetMenuDet takes them.
            objOM.FnDeleteDet(strUniqueid, CStr(Session("evUsrId")), CStr(Session("evMnuId")))


            Dim strScript As String
            strScript = "<script language='javascript'>window.close();</script>"
            ' Reached only if the delete did not throw; otherwise the catch redirects instead.
            RegisterStartupScript("", strScript)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang, ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub
End Class
