Imports System.DirectoryServices
Imports System.Data
Imports System.Data.OleDb
Imports TTDataAccess.FRW.TTDataAccess
Imports System.Configuration
Imports TTDateWeb.FRW.TTDateWebUI
Imports WELNONOFRW.FRW.TTErrorHandler
Imports WELNONO.DAL_WELNONO
Imports WELNONOFRW.FRW.TTDirectoryServices

Partial Class UI_DsTTSelector
    Inherits System.Web.UI.Page
    Dim LgIn As New TTDirectoryServicesComponent
    Dim ObjIMP As New WELNONO.SAM.ClsSecurity
    Private ADSResult As Collection
    Private ADSUserName As String
    Private ADSPassword As String
    Dim objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim objBnkSys As New clsWELNONO
    Private ds As DataSet
    Private SPName As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Query-string values are copied into hidden fields and selector settings on every request. A
    ''' postback that finds a cached dataset with tables rebinds it and returns early. Otherwise the
    ''' page queries the directory, caches the result in Session("GrdValue") and assigns it as the
    ''' selector's data source without calling DataBind here.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Dim objDaoObj As New DataAccess
            Dim ServerName As String
            Dim Script As String
            ds = New DataSet()
            SPName = Request.QueryString("VN")
            HdnScrName.Value = Request.QueryString("CT")
            ' Only the heading is HTML-encoded, because it is written as label text; the other
            ' values are stored in hidden fields exactly as received.
            lblHeading.Text = Server.HtmlEncode(Request.QueryString("HD"))
            HdnPstBck.Value = Request.QueryString("PB")
            HdnHide.Value = Request.QueryString("HDN")
            HdnBtnName.Value = Request.QueryString("BTN")
            TTSelector1.IsSeletion = 1



            ' On postback the cached dataset skips the directory query. If the session entry is
            ' missing or holds no tables, control falls through to a fresh query.
            If Page.IsPostBack Then
                If Not Session("GrdValue") Is Nothing Then
                    ds = CType(Session("GrdValue"), DataSet)
                    TTSelector1.Hidden = Request.QueryString("HDN")
                    If ds.Tables.Count > 0 Then
                        TTSelector1.DataSource = ds
                        TTSelector1.DataBind()
                        Exit Sub
                    End If
                End If
            End If
            ServerName = Global_asax.strserver

            ' When IsImpersonation is true for the current Windows identity name, the query runs
            ' between Logon and Logoff. The Finally block makes Logoff run even if UsersList
            ' throws.
            If ObjIMP.IsImpersonation(System.Security.Principal.WindowsIdentity.GetCurrent.Name) Then
                ObjIMP.Logon(Global_asax.MachineName)
                Try
                    ds = UsersList(ServerName)
                Finally
                    ObjIMP.Logoff()
                End Try
            Else
                ds = UsersList(ServerName)
            End If

            ' The result is cached before its tables are checked, so a later postback reuses it
            ' through the early-return path above.
            Session("GrdValue") = ds
            If ds.Tables.Count > 0 Then
                ' With exactly one row, HdnSelRow is set to "-1" and a startup script calls
                ' Grid_SelText with the grid's client ID, so client code can act on that single
                ' row.
                If ds.Tables(0).Rows.Count = 1 Then
                    TTSelector1.Hidden = Request.QueryString("HDN")
                    TTSelector1.DataSource = ds
                    HdnSelRow.Value = "-1"
                    Script = "<SCRIPT language='javascript'>Grid_SelText('" & TTSelector1.ClientID & "',event)</SCRIPT>"
                    RegisterStartupScript("TTWindowReturn", Script)
                Else
                    TTSelector1.Hidden = Request.QueryString("HDN")
                    TTSelector1.DataSource = ds
                End If

                ' HdnErrMsgvalue is "-1" when data is available and "1" when there are no tables
                ' or an exception was caught.
                HdnErrMsgvalue.Value = "-1"
            Else
                HdnErrMsgvalue.Value = "1"
                Exit Sub
            End If

        Catch ex As Exception
            ' The exception is published and the error flag is set, but the page still renders
            ' instead of redirecting.
            ExceptionManager.Publish(ex)
            HdnErrMsgvalue.Value = "1"
        End Try

    End Sub

    ''' <summary>
    ''' The script that calls fnOnOpenerProcessEnd is registered on every request, including
    ''' postbacks and the early-return path in Page_Load.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            Dim ScriptLit As String
            ScriptLit = "<script language=JavaScript>"
            ScriptLit = ScriptLit & "fnOnOpenerProcessEnd();<"
            ScriptLit = ScriptLit & "/script>"
            RegisterStartupScript("OnProcessEnd", ScriptLit)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        Finally
        End Try
    End Sub

    Private Sub TTSelector1_Reload(ByVal sender As Object, ByVal e As System.EventArgs) Handles TTSelector1.Reload
        Try
            Dim strArray(2) As String

            ' SPName comes from the "VN" query value. Page_Load sets it on every request and runs
            ' before this event handler, so it is filled here. The key is "UADM_" joined with the
            ' session UNQID.
            strArray = objBnkSys.FnRtnXMLForTTSel("UADM_" & Session("UNQID"), SPName)
            ' The first two array elements are passed to FnXMLToDS to build the dataset.
            ds = objTdll.FnXMLToDS(strArray(0), strArray(1))

            ' Replacing the session cache means later postbacks show these reloaded rows instead
            ' of the directory list.
            Session("GrdValue") = ds
            TTSelector1.IsSeletion = 1

            If ds.Tables.Count > 0 Then
                TTSelector1.Hidden = Request.QueryString("HDN")
                TTSelector1.DataSource = ds
                TTSelector1.DataBind()
                HdnErrMsgvalue.Value = "-1"
            Else
                HdnErrMsgvalue.Value = "1"
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Response.Redirect("/Includes/TTErrPage.aspx")
        Finally
        End Try
    End Sub

    Private Function GetDataset(ByVal SourceCollection As Collection) As DataSet
        Try
        Catch Ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' UsersList searches the whole subtree under ServerName for objectClass=user. It returns a
    ''' dataset named "Dataset" with one table, "Table", holding three string columns: FullName,
    ''' UserID and BrID.
    ''' </summary>
    Public Function UsersList(ByVal ServerName As String) As DataSet
        Try
            Dim De As DirectoryEntry
            De = New DirectoryEntry(ServerName)

            Dim ADSResColl As New Collection

            'Setting up user caching and refreshing Cache
            De.RefreshCache()

            Dim ClientUser As DirectorySearcher
            ClientUser = New System.DirectoryServices.DirectorySearcher(De)
            ClientUser.Filter = "(&(objectClass=user))"
            ClientUser.SearchScope = DirectoryServices.SearchScope.Subtree
            'search all subordinates

            Dim ColResult As SearchResultCollection
            ColResult = ClientUser.FindAll()

            Dim ADSDaSet As New DataSet
            ADSDaSet.DataSetName = "Dataset"
            ADSDaSet.Tables.Add("Table")
            Dim dc As DataColumnCollection = ADSDaSet.Tables(0).Columns

            Dim Dr As DataRow
            dc.Add("FullName", System.Type.GetType("System.String"))
            dc.Add("UserID", System.Type.GetType("System.String"))
            dc.Add("BrID", System.Type.GetType("System.String"))
            ' Count is the index of the next row to fill, so Rows(Count) is always the row just
            ' added.
            Dim Count As Integer = 0


            If Not ColResult.Count = 0 Then
                For Each UserResult As SearchResult In ColResult
                    Dim UserEntry As DirectoryEntry
                    UserEntry = UserResult.GetDirectoryEntry()

                    ' The body runs once per value of the entry's "name" property, and each pass
                    ' that meets the condition below adds a row.
                    For Each User As Object In UserEntry.Properties("name")

                        ' Only entries whose primarygroupid equals 513 get a row.
                        If UserEntry.Properties("primarygroupid").Value = 513 Then
                            Dr = ADSDaSet.Tables(0).NewRow()
                            ADSDaSet.Tables(0).Rows.Add(Dr)
                            ' For example, the first matching entry fills row 0 and then Count
                            ' becomes 1, so the second match fills row 1.
                            ADSDaSet.Tables(0).Rows(Count).Item(0) = UserEntry.Properties("name").Value
                            ADSDaSet.Tables(0).Rows(Count).Item(1) = UserEntry.Properties("samaccountname").Value
                            ' BrID is element 1 of the array returned by FnSAM_sGetBrIDForADSUsr.
                            ' The call takes "ADS_" plus the session UNQID and the samaccountname
                            ' just stored in column 1.
                            ADSDaSet.Tables(0).Rows(Count).Item(2) = objBnkSys.FnSAM_sGetBrIDForADSUsr("ADS_" & Session("UNQID"), ADSDaSet.Tables(0).Rows(Count).Item(1))(1)
                            Count = Count + 1
                        End If

                    Next
                    ' Each entry is disposed as soon as its properties have been read.
                    UserEntry.Dispose()
                Next
            End If
            ColResult.Dispose()
            ClientUser.Dispose()
            De.Dispose()

            Return ADSDaSet
        Catch Ex As Exception
            ' The exception is rethrown to the caller, where Page_Load's handler publishes it and
            ' sets the error flag.
            Throw
        End Try

    End Function
    Public Function IsValidUser(ByVal UserName As String) As Boolean

    End Function
End Class
