Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TTErrorHandler

Partial Public Class PrdConfig
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs a product configuration form. Every request checks the session login, fills header text
    ''' from session values, rebuilds all dropdown lists from lookup queries and empties the four
    ''' detail grids, then acts on the client postback target. The loaders (saved product, Excel
    ''' workbook, category defaults, interest-rate workbook) mostly end by handing an XML product
    ''' document to FnFillData, which parses it into named tables and copies each value into a
    ''' control. Session keys carry state between round trips: filepath holds an uploaded workbook
    ''' awaiting overwrite confirmation, caller and prdPkid record how the data was loaded, and
    ''' disable marks a read-only view to undo on the next request. Dropdowns must be filled before
    ''' any loader runs, because loaders select items by value and a value not in the list clears
    ''' the selection.
    ''' </summary>
    Private ObjDal As New DAL_WELNONO.clsWELNONO
    ''' <summary>
    ''' String helper whose FnXMLToDS turns each XML document handled in this class into a DataSet;
    ''' every call here passes an empty second argument.
    ''' </summary>
    Private objTdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Source of product data outside the dropdown lookups: workbook reads and product id checks,
    ''' category defaults, saved products from the database, and interest-rate rows from a workbook.
    ''' </summary>
    Private objdalUI As New clsUIFunctions
    ''' <summary>
    ''' Language passed to the error-message lookup in Page_Load's exception handler.
    ''' </summary>
    Dim strlang As String
    ''' <summary>
    ''' Supplies the menu data requested in Page_Load.
    ''' </summary>
    Private ObjOmMgr As New OM_MainPage

#Region " Web Form Designer Generated Code "


    '''<summary>
    '''InitializeComponent control
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    '**************************************************************
    '   Event       : Page_Init()
    '**************************************************************
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    '**************************************************************
    '   Event       : Page_Load()
    '**************************************************************
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Everything below sits in one handler. An exception from here, or from a loader it calls
        ' that rethrows or has no handler (FnFillDdl, ImpExcel, SelectChanged, FnFillData,
        ' FnbtnImportIRDetl), is published and turned into a message stored in
        ' Session("TTErrMsg"), and the browser is sent to the shared error page. FetchDefault
        ' catches its own errors, so they never reach this handler.
        Try
            Dim ObjDAccess As New TTDataAccess.FRW.TTDataAccess.DataAccess
            Dim objDS As New System.Data.DataSet
            Dim xmlDoc As New System.Xml.XmlDocument
            Dim ObjCon As New System.Data.SqlClient.SqlConnection
            Dim objStrManip As New WELNONOFRW.FRW.TTDeveloper.StrManip
            Dim strXMLDat As String

            ' Session.Timeout is in minutes, so it is scaled to milliseconds for setTimeout. A 20
            ' minute timeout gives 20*60*1000 = 1,200,000 ms, after which the client function
            ' FnSessionEnded runs. It is registered before the login check, so it is emitted even
            ' when the redirect script below is used.
            Dim strScript As String = "<script language=javascript> window.setTimeout ('FnSessionEnded()'," & Session.Timeout * 60 * 1000 & ")</script>"
            RegisterStartupScript("SessionExp", strScript)

            ' Under VB string comparison a missing session value equals "", so both an expired
            ' session and an empty user id end up here. Only the client redirect script is
            ' registered, and nothing else on the page is loaded.
            If Session("evUsrId") = "" Then
                Dim strerrscr As String = "<SCRIPT language='javascript'>RedirectToIPM();</SCRIPT>"
                RegisterStartupScript("Login", strerrscr)
                Exit Sub
            End If

            ' A posted role replaces the session role only when it is longer than one character.
            ' An absent or one-character value keeps the role already in session, which is then
            ' shown in the user panel and sent to the menu lookup.
            If Len(Request.Form("CMBRoles")) > 1 Then
                Session("evJobRole") = Request.Form("CMBRoles")
            End If
            HdnMenuID.Value = Session("evMnuId")
            HdnScreenID.Value = Session("evScrId")
            tdMenuPath.InnerText = ""
            tdBankName.InnerText = Session("evBnkName") & " -" & Session("evBrName")
            tdPrdDesc.InnerText = Session("evPrdDesc")

            LBLCmpName.Text = Session("evCmpName")
            tdBusDt.InnerText = Session("evBusnsDt")
            sbUsrPnl.InnerText = Session("evUsrId") & "[" & Session("evJobRole") & "]"
            sbDatePnl.InnerText = Now.Date
            ' Builds the pipe-separated value menu|screen||. For example, menu M10 and screen S20
            ' give "M10|S20||", with the last two fields left empty.
            HdnPageQryStrVal.Value = Session("evMnuId") + "|"
            HdnPageQryStrVal.Value += Session("evScrId") + "|"
            HdnPageQryStrVal.Value += "|"
            HdnPageQryStrVal.Value += ""

            ' The first argument joins the screen id, user id and current time of day, so it
            ' differs on each call. "M", the user, the role and "0" are the remaining lookup
            ' arguments.
            objDS = ObjOmMgr.FnGetMenuDetl(Session("evScrId") + Session("evUsrId") + Now.TimeOfDay.ToString, "M", Session("evUsrId"), Session("evJobRole"), "0")

            ' Renaming the set and its first table makes GetXml emit a menubar root with menu
            ' elements. Both steps are guarded because the lookup may return no tables, in which
            ' case strXMLDat stays Nothing.
            objDS.DataSetName = "menubar"
            If objDS.Tables.Count > 0 Then
                objDS.Tables(0).TableName = "menu"
            End If
            If objDS.Tables.Count > 0 Then
                strXMLDat = objDS.GetXml
            End If

            Session("user") = Session("evUsrId")


            ' Each list is rebuilt on every request, postbacks included, with the "<Select>"
            ' placeholder at index 0. The loaders further down select items by value, so they
            ' depend on these lists already being filled.
            FnFillDdl(DDLPrdCat, "CofigPrCat")
            FnFillDdl(DDLPrdCurn, "CY")
            ' Index 1 is the first currency returned by the lookup, just after the placeholder,
            ' which gives a default before any loader overrides it.
            DDLPrdCurn.SelectedIndex = 1
            FnFillDdl(DDLTxnSeq, "txnEnt")

            FnFillDdl(DDLIntRt, "IRT")
            FnFillDdl(DDLIntCalType, "ICType")
            FnFillDdl(DDLCompFeq, "CMP")
            ' The compounding-frequency type and payment-frequency type lists share the RFT
            ' lookup, just as the payment and accrual frequency lists share RPF.
            FnFillDdl(DDLCompFeqType, "RFT")
            FnFillDdl(DDLIntPayFeq, "RPF")
            FnFillDdl(DDLIntPqyFeqType, "RFT")
            FnFillDdl(DDLIntPrdType, "IntPrdTyp")
            FnFillDdl(DDLIntAppMed, "IUT")
            FnFillDdl(DDLRePayMed, "RPYT")
            FnFillDdl(OpnType, "GLOptType")
            FnFillDdl(DDLIntAccFeq, "RPF")

            FnFillDdl(DDLIntTyp, "TYPE")
            FnFillDdl(DDLSlbTyp, "dst")
            FnFillDdl(DDLAmtSlbTyp, "ast")
            FnFillDdl(DDLDurSlabType, "DST")
            FnFillDdl(DDLAmtSlabType, "AST")
            FnFillDdl(DDLPerSlabType, "PST")
            FnFillDdl(DDLChrgType, "ChrgTyp")
            FnFillDdl(DDLSRDevType, "SPLRATES")

            FnFillDdl(DDLOprName, "PrdOprName")
            FnFillDdl(DDLChrgId, "Chrge")
            FnFillDdl(DDLApplAccts, "ApplAccts")
            FnFillDdl(DDLcalculnField, "SlabFlds")

            FnFillDdl(SRName, "PrdSplRates")
            FnFillDdl(DDLCrgMth, "ChrgMth")
            FnFillDdl(DDLClnMth, "ChrgColMth")

            FnFillDdl(DDlBnkName, "bankname")

            ' Binding to an empty string gives each grid an enumerable with no items, so no rows
            ' render. FnFillData rebinds the grids to real tables when the loaded data has rows.
            DRGLH.DataSource = ""
            DRGLH.DataBind()

            DRIRD.DataSource = ""
            DRIRD.DataBind()

            DRCD.DataSource = ""
            DRCD.DataBind()

            DRSR.DataSource = ""
            DRSR.DataBind()

            ' These keys are cleared at the start of every request, so from here on they hold only
            ' what the handler chosen below sets during this same request.
            Session("caller") = ""
            Session("CrtdBy") = ""
            Session("CrtdDt") = ""
            Session("prdPkid") = ""

            ' FnDisableFields leaves this flag after an Approve view. Enabled state is kept in
            ' view state, so without this step the fields would stay disabled. The next request
            ' re-enables them and clears the flag, so the read-only state lasts one round trip
            ' unless Approve is selected again.
            If Session("disable") = "true" Then
                FnEnableFields()
            End If

            ' Client scripts post back through __doPostBack with a target name and an argument,
            ' and only the first matching target below runs. Radio1 carries
            ' "pkid:caller[:createdBy:createdDate]", excImportOK the product id from the overwrite
            ' prompt, FetchDefault a category value, and btnImportIRDetl the URL-encoded XML of
            ' the form.
            If Request("__EVENTTARGET") = "Radio1" Then
                SelectChanged(Request("__EVENTARGUMENT"))
            Else
                If Request("__EVENTTARGET") = "clearFields" Then
                    ' FnClearFields resets text boxes, check boxes and dropdown selections but
                    ' does not unbind data, so the grids are bound empty again here.
                    FnClearFields(Controls)
                    DRGLH.DataSource = ""
                    DRGLH.DataBind()

                    DRIRD.DataSource = ""
                    DRIRD.DataBind()

                    DRCD.DataSource = ""
                    DRCD.DataBind()

                    DRSR.DataSource = ""
                    DRSR.DataBind()
                Else
                    If Request("__EVENTTARGET") = "excImportOK" Then
                        ImpExcel()
                    Else
                        If Request("__EVENTTARGET") = "FetchDefault" Then
                            FetchDefault()
                        Else
                            If Request("__EVENTTARGET") = "btnImportIRDetl" Then
                                FnbtnImportIRDetl()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Session("TTErrMsg") = TTException.GetErrMsg(Err.Number, Err.Description, strlang)
            Response.Redirect("/Includes/TTErrPage.aspx")
        End Try
    End Sub

    '**************************************************************
    '   Event       : FnFillDdl()
    '**************************************************************
    Private Function FnFillDdl(ByVal ctrlName As Object, ByVal strPurpose As String)
        ' Late binding lets any list control with an Items collection be passed. The list is
        ' emptied and given the "<Select>" placeholder with an empty value, then one item is added
        ' per lookup row, with column 0 as the text and column 1 as the value. The first lookup
        ' argument is a random number from 0 to 999998 as text. Only the first returned table is
        ' read, and an empty table leaves just the placeholder. Errors are rethrown unchanged to
        ' Page_Load's handler.
        Try
            Dim r As New Random
            Dim dr As System.Data.DataRow
            ctrlName.Items.Clear()
            ctrlName.Items.Add(New ListItem("<Select>", ""))
            With ObjDal.FnRtnListItem(r.Next(999999).ToString, strPurpose, Nothing, Nothing).Tables(0)
                If .Rows.Count > 0 Then
                    For Each dr In .Rows
                        ctrlName.Items.Add(New ListItem(CStr(dr(0)), CStr(dr(1))))
                    Next
                End If
            End With
        Catch ex As Exception
            Throw
        End Try
    End Function

    '**************************************************************
    '   Event       : ImpExcel()
    '**************************************************************
    Private Sub ImpExcel()

        ' Second half of the workbook import. It is reached on the excImportOK postback after the
        ' user agreed to overwrite, and reads the file path that excImport_ServerClick left in
        ' session. The event argument is the existing product id from the id check; it is stored
        ' as prdPkid, with caller set to Modify. Element 1 of the workbook read is the product
        ' XML. The Finally block deletes the saved workbook whether or not the fill succeeds; with
        ' no path in session, File.Exists returns False and nothing is deleted.
        Dim strpath As String = Session("filepath")
        Try
            Session("caller") = "Modify"
            Session("prdPkid") = Request("__EVENTARGUMENT")

            FnFillData(objdalUI.FnPrdFetchFromExcel(strpath)(1))

        Catch ex As Exception
            Throw
        Finally
            If File.Exists(strpath) Then
                File.Delete(strpath)
            End If
        End Try
    End Sub

    '**************************************************************
    '   Event       : FetchDefault()
    '**************************************************************
    Private Sub FetchDefault()
        'Fetching the default data corresponding to the product category
        Try
            ' The event argument is the selected category value. Its defaults come back as XML
            ' holding at least four tables, which are renamed by position to the names read below.
            ' Any exception is caught and ignored, so a failure part way leaves the fields already
            ' set in place, skips the grid reset and shows no error page.
            Dim dsdefault As New DataSet
            Dim xmlstr As String = objdalUI.FnPrdGetDefault(Request("__EVENTARGUMENT"))
            dsdefault = objTdll.FnXMLToDS(xmlstr, "")

            ' Records in session that the form now holds category defaults rather than a saved
            ' product.
            Session("GetDefault") = "True"

            dsdefault.Tables(0).TableName = "General"
            dsdefault.Tables(1).TableName = "InterestParameter"
            dsdefault.Tables(2).TableName = "TenureInformation"
            dsdefault.Tables(3).TableName = "SpecialFeatures"

            TTPrdName.Text = dsdefault.Tables("General").Rows(0).Item("prdName")
            TTPrdSDesc.Text = dsdefault.Tables("General").Rows(0).Item("PrdShrtDesc")
            TTPrdDesc.Text = dsdefault.Tables("General").Rows(0).Item("PrdDesc")
            ' The category is selected from the posted argument rather than from the default data.
            ' For every dropdown here, a value not in the list makes FindByValue return Nothing
            ' and IndexOf return -1, which clears the selection so the placeholder shows.
            DDLPrdCat.SelectedIndex = DDLPrdCat.Items.IndexOf(DDLPrdCat.Items.FindByValue(Request("__EVENTARGUMENT")))
            TTPrdId.Text = dsdefault.Tables("General").Rows(0).Item("PrdId")
            DDLPrdCurn.SelectedIndex = DDLPrdCurn.Items.IndexOf(DDLPrdCurn.Items.FindByValue(CStr(dsdefault.Tables("General").Rows(0).Item("PrdCurrency"))))
            DDLTxnSeq.SelectedIndex = DDLTxnSeq.Items.IndexOf(DDLTxnSeq.Items.FindByValue(CStr(dsdefault.Tables("General").Rows(0).Item("TranSeq"))))
            ' When the value arrives as text, conversion to Boolean accepts "True"/"False" and
            ' numeric strings such as "1" or "0"; any other text throws.
            CHKIcr.Checked = CType(dsdefault.Tables("General").Rows(0).Item("IntCalReq"), Boolean)

            DDlBnkName.SelectedIndex = DDlBnkName.Items.IndexOf(DDlBnkName.Items.FindByValue(CStr(dsdefault.Tables("General").Rows(0).Item("BnkName"))))


            CHKIdr.Checked = CType(dsdefault.Tables("InterestParameter").Rows(0).Item("IsIntDev"), Boolean)
            TTMinIntSpread.Text = dsdefault.Tables("InterestParameter").Rows(0).Item("MinIntSpread")
            TTMaxIntSpread.Text = dsdefault.Tables("InterestParameter").Rows(0).Item("MaxIntSpread")
            CHKMinIntReq.Checked = CType(dsdefault.Tables("InterestParameter").Rows(0).Item("IsReqMinIntDue"), Boolean)
            TTMinIntDay.Text = dsdefault.Tables("InterestParameter").Rows(0).Item("MinIntDueDay")
            TTLodid.Text = dsdefault.Tables("InterestParameter").Rows(0).Item("LoanOnDep")
            DDLIntRt.SelectedIndex = DDLIntRt.Items.IndexOf(DDLIntRt.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("IntRateType"))))
            CHKIntRtOvrRide.Checked = CType(dsdefault.Tables("InterestParameter").Rows(0).Item("IntRateTypeOvrRide"), Boolean)
            DDLIntCalType.SelectedIndex = DDLIntCalType.Items.IndexOf(DDLIntCalType.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("IntCalType"))))
            CHKIntCalTypeOvrRide.Checked = CType(dsdefault.Tables("InterestParameter").Rows(0).Item("IntCalTypeOvrRide"), Boolean)
            CHKDisRate.Checked = CType(dsdefault.Tables("InterestParameter").Rows(0).Item("DisRate"), Boolean)
            DDLCompFeq.SelectedIndex = DDLCompFeq.Items.IndexOf(DDLCompFeq.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("CompFreq"))))
            CHKComFeqOvrRide.Checked = CType(dsdefault.Tables("InterestParameter").Rows(0).Item("CompFreqOvrRide"), Boolean)
            DDLCompFeqType.SelectedIndex = DDLCompFeqType.Items.IndexOf(DDLCompFeqType.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("CompFreqType"))))
            CHKCompFeqTypeOvrRide.Checked = CType(dsdefault.Tables("InterestParameter").Rows(0).Item("CompFreqTypeOvrRide"), Boolean)
            DDLIntPayFeq.SelectedIndex = DDLIntPayFeq.Items.IndexOf(DDLIntPayFeq.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("IntPayFreq"))))
            CHKIntPayFeqOvrRide.Checked = CType(dsdefault.Tables("InterestParameter").Rows(0).Item("IntPayFreqOvrRide"), Boolean)
            DDLIntPqyFeqType.SelectedIndex = DDLIntPqyFeqType.Items.IndexOf(DDLIntPqyFeqType.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("IntPayFreqType"))))
            CHKIntPayFeqTypeOvrRide.Checked = CType(dsdefault.Tables("InterestParameter").Rows(0).Item("IntPayFreqTypeOvrRide"), Boolean)
            DDLIntPrdType.SelectedIndex = DDLIntPrdType.Items.IndexOf(DDLIntPrdType.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("IntProdType"))))
            DDLIntAppMed.SelectedIndex = DDLIntAppMed.Items.IndexOf(DDLIntAppMed.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("IntAppMet"))))
            DDLRePayMed.SelectedIndex = DDLRePayMed.Items.IndexOf(DDLRePayMed.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("RepayPay"))))
            DDLIntAccFeq.SelectedIndex = DDLIntAccFeq.Items.IndexOf(DDLIntAccFeq.Items.FindByValue(CStr(dsdefault.Tables("InterestParameter").Rows(0).Item("IntAccFreq"))))

            TTDefTenDays.Text = dsdefault.Tables("TenureInformation").Rows(0).Item("DefTenureDays")
            TTDefTenMon.Text = dsdefault.Tables("TenureInformation").Rows(0).Item("DefTenureMon")
            TTDefTenYear.Text = dsdefault.Tables("TenureInformation").Rows(0).Item("DefTenYear")
            CHKAccLvlChag.Checked = CType(dsdefault.Tables("TenureInformation").Rows(0).Item("Accntlevelchangeable"), Boolean)
            TTMinPerDay.Text = dsdefault.Tables("TenureInformation").Rows(0).Item("MinimumPeriodDays")
            TTMinPerMon.Text = dsdefault.Tables("TenureInformation").Rows(0).Item("MinimumPeriodMonths")
            TTMinPerYear.Text = dsdefault.Tables("TenureInformation").Rows(0).Item("MinimumPeriodYears")
            TTMaxPerDay.Text = dsdefault.Tables("TenureInformation").Rows(0).Item("MaximumPeriodDays")
            TTMaxPerMon.Text = dsdefault.Tables("TenureInformation").Rows(0).Item("MaximumPeriodMonths")
            TTMaxPerYear.Text = dsdefault.Tables("TenureInformation").Rows(0).Item("MaximumPeriodYears")

            CHKOvrDrfAlo.Checked = CType(dsdefault.Tables("SpecialFeatures").Rows(0).Item("IsOverDraftAllowed"), Boolean)
            TTNoOfWithdra.Text = dsdefault.Tables("SpecialFeatures").Rows(0).Item("NoOfWithDrawl")
            CHKMinBalReq.Checked = CType(dsdefault.Tables("SpecialFeatures").Rows(0).Item("IsMinBalMainReq"), Boolean)
            TTMinBalAmt.Text = dsdefault.Tables("SpecialFeatures").Rows(0).Item("MinBalAmt")
            CHKMonBalReq.Checked = CType(dsdefault.Tables("SpecialFeatures").Rows(0).Item("MonBalReq"), Boolean)
            TTStartMonDays.Text = dsdefault.Tables("SpecialFeatures").Rows(0).Item("StartMonDays")
            CHKOvrDGrcPerd.Checked = CType(dsdefault.Tables("SpecialFeatures").Rows(0).Item("OverDueGracePer"), Boolean)
            CHKDepRepReq.Checked = CType(dsdefault.Tables("SpecialFeatures").Rows(0).Item("DepRecReq"), Boolean)
            TTPreCloseDev.Text = dsdefault.Tables("SpecialFeatures").Rows(0).Item("PreClosureDev")
            CHKReNewReq.Checked = CType(dsdefault.Tables("SpecialFeatures").Rows(0).Item("RenewalReq"), Boolean)
            TTNoOfRenew.Text = dsdefault.Tables("SpecialFeatures").Rows(0).Item("NoOfRenewal")
            TTOvrDueIntAlwPerd.Text = dsdefault.Tables("SpecialFeatures").Rows(0).Item("OverDueAllowPer")
            TTDepPrdId.Text = dsdefault.Tables("SpecialFeatures").Rows(0).Item("DepPrdIdforLOD")

            ' Defaults carry no grid tables, so rows left from a previously loaded product are
            ' removed.
            DRGLH.DataSource = ""
            DRGLH.DataBind()

            DRIRD.DataSource = ""
            DRIRD.DataBind()

            DRCD.DataSource = ""
            DRCD.DataBind()

            DRSR.DataSource = ""
            DRSR.DataBind()
        Catch ex As Exception

        End Try

    End Sub

    '**************************************************************
    '   Event       : excImport_ServerClick()
    '**************************************************************
    Private Sub excImport_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles excImport.ServerClick
        ' Runs after Page_Load on the upload postback, so the dropdowns are already rebuilt. An
        ' empty posted file name means no file was chosen, and the click does nothing.
        Try

            If ExcelImport.PostedFile.FileName.Length > 0 Then

                Dim r As New Random
                Dim value As String
                Dim strpath As String
                Dim arrstr(2) As String
                Dim pIntPrDtlRndm As Integer

                ' Picks an unused name by appending a random number from 0 to 99998 to the
                ' configured Excelpath value with no separator. The setting must therefore end
                ' with a folder separator for files to land inside that folder; for example,
                ' "D:\Upload\" and 4521 give "D:\Upload\4521". The loop retries while that file
                ' exists.
                Do
                    pIntPrDtlRndm = r.Next(99999)
                    value = pIntPrDtlRndm.ToString
                    strpath = System.Configuration.ConfigurationSettings.AppSettings.GetValues("Excelpath")(0) + value
                Loop While File.Exists(strpath)

                ExcelImport.PostedFile.SaveAs(strpath)

                ' Element 0 non-zero (compared numerically) means a product with the workbook's id
                ' already exists. Element 1 is that id, which is sent back as the postback
                ' argument.
                arrstr = objdalUI.FnPrdExcelPrdidCheck(strpath)

                If arrstr(0) <> 0 Then
                    Dim script As String
                    ' When the page is ready the user is asked to confirm. On OK a dialog opens
                    ' and the page posts back excImportOK with the encoded id, which ImpExcel
                    ' handles. The workbook stays on disk, and its path stays in session, for that
                    ' request to read and delete.
                    script = "<script language=javascript> $(function() {if(confirm('Record Already Exists With the Same Product Id.Do you Want to Overwrite It?')){$(""#Excel-dialog-form"").dialog(""open"");__doPostBack('excImportOK','" + System.Web.HttpUtility.JavaScriptStringEncode(arrstr(1)) + "')}}); </script>"
                    pIntPrDtlRndm = r.Next(9999)
                    ' RegisterStartupScript ignores a script whose key is already registered, so a
                    ' fresh random key from 0 to 9998 is used.
                    RegisterStartupScript(pIntPrDtlRndm.ToString, script)
                    Session("filepath") = strpath
                    Exit Sub
                End If
                ' New product: caller becomes Excel, element 1 of the workbook read is passed to
                ' FnFillData, and the saved file is deleted straight away.
                Session("caller") = "Excel"
                FnFillData(objdalUI.FnPrdFetchFromExcel(strpath)(1))
                If File.Exists(strpath) Then
                    File.Delete(strpath)
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally

        End Try
    End Sub

    '**************************************************************
    '   Event       : SelectChanged()
    '**************************************************************
    Private Sub SelectChanged(ByVal pars As String)
        ' The argument is colon-separated: arr(0) is the product key and arr(1) the caller mode,
        ' so at least two parts are required, and "Approve" also needs arr(2) and arr(3). For
        ' example, "105:Modify" loads product 105 as editable, while "105:Approve:u1:d1" loads it,
        ' disables the fields and records creator u1 and date d1.
        Dim arr() As String = Split(pars, ":")
        ' Element 1 of the database fetch is XML whose first table's first row holds the product
        ' XML in column xmlstr; that inner document is what FnFillData parses. The fetch runs
        ' before the session keys are set, so a failure leaves them as Page_Load cleared them.
        FnFillData((objTdll.FnXMLToDS(objdalUI.FnPrdConfigFetchFromDB(arr(0))(1), "")).Tables(0).Rows(0).Item("xmlstr"))
        Session("caller") = arr(1)
        Session("prdPkid") = arr(0)

        If arr(1) = "Approve" Then
            FnDisableFields()
            Session("CrtdBy") = arr(2)
            Session("CrtdDt") = arr(3)
        End If
    End Sub

    '**************************************************************
    '   Event       : FnFillData()
    '**************************************************************
    Private Sub FnFillData(ByVal strxmldata As String)
        ' Loads product XML into the controls. The text "0" means there is nothing to load and
        ' leaves every control as it is. Otherwise the document must yield the tables General,
        ' InterestParameter, TenureInformation, SpecialFeatures, GeneralLedgerLink,
        ' InterestRateDetails, ChargeDetails and SpecialRate; a missing table makes Tables(name)
        ' return Nothing and the access fails. Scalar fields read row 0 of the first four tables,
        ' and dropdowns are matched by value, with unknown values clearing the selection.
        Dim lstr, dstr, mstr, aname As String
        Dim larr(), marr(), darr(), lparr() As Object
        Dim gl As String

        If strxmldata <> "0" Then
            Dim ds As New DataSet
            ds = objTdll.FnXMLToDS(strxmldata, "")
            TTPrdName.Text = ds.Tables("General").Rows(0).Item("prdName")
            TTPrdSDesc.Text = ds.Tables("General").Rows(0).Item("PrdShrtDesc")
            TTPrdDesc.Text = ds.Tables("General").Rows(0).Item("PrdDesc")
            DDLPrdCat.SelectedIndex = DDLPrdCat.Items.IndexOf(DDLPrdCat.Items.FindByValue(CStr(ds.Tables("General").Rows(0).Item("PrdCtgy"))))
            TTPrdId.Text = ds.Tables("General").Rows(0).Item("PrdId")
            DDLPrdCurn.SelectedIndex = DDLPrdCurn.Items.IndexOf(DDLPrdCurn.Items.FindByValue(CStr(ds.Tables("General").Rows(0).Item("PrdCurrency"))))
            DDLTxnSeq.SelectedIndex = DDLTxnSeq.Items.IndexOf(DDLTxnSeq.Items.FindByValue(CStr(ds.Tables("General").Rows(0).Item("TranSeq"))))
            CHKIcr.Checked = CType(ds.Tables("General").Rows(0).Item("IntCalReq"), Boolean)

            DDlBnkName.SelectedIndex = DDlBnkName.Items.IndexOf(DDlBnkName.Items.FindByValue(CStr(ds.Tables("General").Rows(0).Item("BnkName"))))


            CHKIdr.Checked = CType(ds.Tables("InterestParameter").Rows(0).Item("IsIntDev"), Boolean)
            TTMinIntSpread.Text = ds.Tables("InterestParameter").Rows(0).Item("MinIntSpread")
            TTMaxIntSpread.Text = ds.Tables("InterestParameter").Rows(0).Item("MaxIntSpread")
            CHKMinIntReq.Checked = CType(ds.Tables("InterestParameter").Rows(0).Item("IsReqMinIntDue"), Boolean)
            TTMinIntDay.Text = ds.Tables("InterestParameter").Rows(0).Item("MinIntDueDay")
            TTLodid.Text = ds.Tables("InterestParameter").Rows(0).Item("LoanOnDep")
            DDLIntRt.SelectedIndex = DDLIntRt.Items.IndexOf(DDLIntRt.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("IntRateType"))))
            CHKIntRtOvrRide.Checked = CType(ds.Tables("InterestParameter").Rows(0).Item("IntRateTypeOvrRide"), Boolean)
            DDLIntCalType.SelectedIndex = DDLIntCalType.Items.IndexOf(DDLIntCalType.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("IntCalType"))))
            CHKIntCalTypeOvrRide.Checked = CType(ds.Tables("InterestParameter").Rows(0).Item("IntCalTypeOvrRide"), Boolean)
            CHKDisRate.Checked = CType(ds.Tables("InterestParameter").Rows(0).Item("DisRate"), Boolean)
            DDLCompFeq.SelectedIndex = DDLCompFeq.Items.IndexOf(DDLCompFeq.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("CompFreq"))))
            CHKComFeqOvrRide.Checked = CType(ds.Tables("InterestParameter").Rows(0).Item("CompFreqOvrRide"), Boolean)
            DDLCompFeqType.SelectedIndex = DDLCompFeqType.Items.IndexOf(DDLCompFeqType.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("CompFreqType"))))
            CHKCompFeqTypeOvrRide.Checked = CType(ds.Tables("InterestParameter").Rows(0).Item("CompFreqTypeOvrRide"), Boolean)
            DDLIntPayFeq.SelectedIndex = DDLIntPayFeq.Items.IndexOf(DDLIntPayFeq.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("IntPayFreq"))))
            CHKIntPayFeqOvrRide.Checked = CType(ds.Tables("InterestParameter").Rows(0).Item("IntPayFreqOvrRide"), Boolean)
            DDLIntPqyFeqType.SelectedIndex = DDLIntPqyFeqType.Items.IndexOf(DDLIntPqyFeqType.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("IntPayFreqType"))))
            CHKIntPayFeqTypeOvrRide.Checked = CType(ds.Tables("InterestParameter").Rows(0).Item("IntPayFreqTypeOvrRide"), Boolean)
            DDLIntPrdType.SelectedIndex = DDLIntPrdType.Items.IndexOf(DDLIntPrdType.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("IntProdType"))))
            DDLIntAppMed.SelectedIndex = DDLIntAppMed.Items.IndexOf(DDLIntAppMed.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("IntAppMet"))))
            DDLRePayMed.SelectedIndex = DDLRePayMed.Items.IndexOf(DDLRePayMed.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("RepayPay"))))
            DDLIntAccFeq.SelectedIndex = DDLIntAccFeq.Items.IndexOf(DDLIntAccFeq.Items.FindByValue(CStr(ds.Tables("InterestParameter").Rows(0).Item("IntAccFreq"))))

            TTDefTenDays.Text = ds.Tables("TenureInformation").Rows(0).Item("DefTenureDays")
            TTDefTenMon.Text = ds.Tables("TenureInformation").Rows(0).Item("DefTenureMon")
            TTDefTenYear.Text = ds.Tables("TenureInformation").Rows(0).Item("DefTenYear")
            CHKAccLvlChag.Checked = CType(ds.Tables("TenureInformation").Rows(0).Item("Accntlevelchangeable"), Boolean)
            TTMinPerDay.Text = ds.Tables("TenureInformation").Rows(0).Item("MinimumPeriodDays")
            TTMinPerMon.Text = ds.Tables("TenureInformation").Rows(0).Item("MinimumPeriodMonths")
            TTMinPerYear.Text = ds.Tables("TenureInformation").Rows(0).Item("MinimumPeriodYears")
            TTMaxPerDay.Text = ds.Tables("TenureInformation").Rows(0).Item("MaximumPeriodDays")
            TTMaxPerMon.Text = ds.Tables("TenureInformation").Rows(0).Item("MaximumPeriodMonths")
            TTMaxPerYear.Text = ds.Tables("TenureInformation").Rows(0).Item("MaximumPeriodYears")

            CHKOvrDrfAlo.Checked = CType(ds.Tables("SpecialFeatures").Rows(0).Item("IsOverDraftAllowed"), Boolean)
            TTNoOfWithdra.Text = ds.Tables("SpecialFeatures").Rows(0).Item("NoOfWithDrawl")
            CHKMinBalReq.Checked = CType(ds.Tables("SpecialFeatures").Rows(0).Item("IsMinBalMainReq"), Boolean)
            TTMinBalAmt.Text = ds.Tables("SpecialFeatures").Rows(0).Item("MinBalAmt")
            CHKMonBalReq.Checked = CType(ds.Tables("SpecialFeatures").Rows(0).Item("MonBalReq"), Boolean)
            TTStartMonDays.Text = ds.Tables("SpecialFeatures").Rows(0).Item("StartMonDays")
            CHKOvrDGrcPerd.Checked = CType(ds.Tables("SpecialFeatures").Rows(0).Item("OverDueGracePer"), Boolean)
            CHKDepRepReq.Checked = CType(ds.Tables("SpecialFeatures").Rows(0).Item("DepRecReq"), Boolean)
            TTPreCloseDev.Text = ds.Tables("SpecialFeatures").Rows(0).Item("PreClosureDev")
            CHKReNewReq.Checked = CType(ds.Tables("SpecialFeatures").Rows(0).Item("RenewalReq"), Boolean)
            TTNoOfRenew.Text = ds.Tables("SpecialFeatures").Rows(0).Item("NoOfRenewal")
            TTOvrDueIntAlwPerd.Text = ds.Tables("SpecialFeatures").Rows(0).Item("OverDueAllowPer")
            TTDepPrdId.Text = ds.Tables("SpecialFeatures").Rows(0).Item("DepPrdIdforLOD")

            ' The four grid blocks share one rule, with gl as a "0"/"-1" flag. No rows gives an
            ' empty grid. A single row is shown only if at least one column is non-empty, so one
            ' all-blank row counts as empty. Two or more rows are always shown. For example, one
            ' row ("", "") leaves gl at "0" and binds nothing, while one row ("", "GL01") sets gl
            ' to "-1" and binds the table.
            gl = "0"
            If ds.Tables("GeneralLedgerLink").Rows.Count <> 0 Then
                If ds.Tables("GeneralLedgerLink").Rows.Count = 1 Then
                    lparr = ds.Tables("GeneralLedgerLink").Rows(0).ItemArray
                    Dim i As Integer
                    For i = 0 To lparr.Length - 1
                        aname = CStr(lparr(i))
                        If (aname <> "") Then
                            gl = "-1"
                            Exit For
                        End If
                    Next
                Else
                    gl = "-1"
                End If

                If gl = "0" Then
                    DRGLH.DataSource = ""
                Else
                    DRGLH.DataSource = ds.Tables("GeneralLedgerLink")
                End If
            Else
                DRGLH.DataSource = ""
            End If
            DRGLH.DataBind()

            ' Same rule as the ledger grid, applied to the interest rate details.
            gl = "0"
            If ds.Tables("InterestRateDetails").Rows.Count <> 0 Then
                If ds.Tables("InterestRateDetails").Rows.Count = 1 Then
                    larr = ds.Tables("InterestRateDetails").Rows(0).ItemArray
                    Dim i As Integer
                    For i = 0 To larr.Length - 1
                        lstr = CStr(larr(i))
                        If (lstr <> "") Then
                            gl = "-1"
                            Exit For
                        End If
                    Next
                Else
                    gl = "-1"
                End If

                If gl = "0" Then
                    DRIRD.DataSource = ""
                Else
                    DRIRD.DataSource = ds.Tables("InterestRateDetails")
                End If
            Else
                DRIRD.DataSource = ""
            End If
            DRIRD.DataBind()

            ' Same rule again, applied to the charge details.
            gl = "0"
            If ds.Tables("ChargeDetails").Rows.Count <> 0 Then
                If ds.Tables("ChargeDetails").Rows.Count = 1 Then
                    darr = ds.Tables("ChargeDetails").Rows(0).ItemArray
                    Dim i As Integer
                    For i = 0 To darr.Length - 1
                        dstr = CStr(darr(i))
                        If (dstr <> "") Then
                            gl = "-1"
                            Exit For
                        End If
                    Next
                Else
                    gl = "-1"
                End If

                If gl = "0" Then
                    DRCD.DataSource = ""
                Else
                    DRCD.DataSource = ds.Tables("ChargeDetails")
                End If
            Else
                DRCD.DataSource = ""
            End If
            DRCD.DataBind()

            ' Same rule again, applied to the special rates.
            gl = "0"
            If ds.Tables("SpecialRate").Rows.Count <> 0 Then
                If ds.Tables("SpecialRate").Rows.Count = 1 Then
                    marr = ds.Tables("SpecialRate").Rows(0).ItemArray
                    Dim i As Integer
                    For i = 0 To marr.Length - 1
                        mstr = CStr(marr(i))
                        If (mstr <> "") Then
                            gl = "-1"
                            Exit For
                        End If
                    Next
                Else
                    gl = "-1"
                End If

                If gl = "0" Then
                    DRSR.DataSource = ""
                Else
                    DRSR.DataSource = ds.Tables("SpecialRate")
                End If
            Else
                DRSR.DataSource = ""
            End If
            DRSR.DataBind()
        End If
    End Sub

    '**************************************************************
    '   Event       : FnDisableFields()
    '**************************************************************
    Private Sub FnDisableFields()

        ' The flag is set first so that the next Page_Load re-enables these fields through
        ' FnEnableFields. Only the listed scalar product fields are disabled; the bank dropdown,
        ' the grids and any control not listed stay usable. A field added here must also be added
        ' to FnEnableFields, or it stays disabled after an Approve view.
        Session("disable") = "true"
        TTPrdName.Enabled = False
        TTPrdSDesc.Enabled = False
        TTPrdDesc.Enabled = False
        DDLPrdCat.Enabled = False
        TTPrdId.Enabled = False
        DDLPrdCurn.Enabled = False
        DDLTxnSeq.Enabled = False
        CHKIcr.Enabled = False

        CHKIdr.Enabled = False
        TTMinIntSpread.Enabled = False
        TTMaxIntSpread.Enabled = False
        CHKMinIntReq.Enabled = False
        TTMinIntDay.Enabled = False
        TTLodid.Enabled = False
        DDLIntRt.Enabled = False
        CHKIntRtOvrRide.Enabled = False
        DDLIntCalType.Enabled = False
        CHKIntCalTypeOvrRide.Enabled = False
        CHKDisRate.Enabled = False
        DDLCompFeq.Enabled = False
        CHKComFeqOvrRide.Enabled = False
        DDLCompFeqType.Enabled = False
        CHKCompFeqTypeOvrRide.Enabled = False
        DDLIntPayFeq.Enabled = False
        CHKIntPayFeqOvrRide.Enabled = False
        DDLIntPqyFeqType.Enabled = False
        CHKIntPayFeqTypeOvrRide.Enabled = False
        DDLIntPrdType.Enabled = False
        DDLIntAppMed.Enabled = False
        DDLRePayMed.Enabled = False
        DDLIntAccFeq.Enabled = False

        TTDefTenDays.Enabled = False
        TTDefTenMon.Enabled = False
        TTDefTenYear.Enabled = False
        CHKAccLvlChag.Enabled = False
        TTMinPerDay.Enabled = False
        TTMinPerMon.Enabled = False
        TTMinPerYear.Enabled = False
        TTMaxPerDay.Enabled = False
        TTMaxPerMon.Enabled = False
        TTMaxPerYear.Enabled = False

        CHKOvrDrfAlo.Enabled = False
        TTNoOfWithdra.Enabled = False
        CHKMinBalReq.Enabled = False
        TTMinBalAmt.Enabled = False
        CHKMonBalReq.Enabled = False
        TTStartMonDays.Enabled = False
        CHKOvrDGrcPerd.Enabled = False
        CHKDepRepReq.Enabled = False
        TTPreCloseDev.Enabled = False
        CHKReNewReq.Enabled = False
        TTNoOfRenew.Enabled = False
        TTOvrDueIntAlwPerd.Enabled = False
        TTDepPrdId.Enabled = False
    End Sub

    '**************************************************************
    '   Event       : FnEnableFields()
    '**************************************************************
    Private Sub FnEnableFields()

        ' Mirror of FnDisableFields, called from Page_Load when the disable flag is set. Clearing
        ' the flag last stops the re-enable from repeating on later requests.
        TTPrdName.Enabled = True
        TTPrdSDesc.Enabled = True
        TTPrdDesc.Enabled = True
        DDLPrdCat.Enabled = True
        TTPrdId.Enabled = True
        DDLPrdCurn.Enabled = True
        DDLTxnSeq.Enabled = True
        CHKIcr.Enabled = True

        CHKIdr.Enabled = True
        TTMinIntSpread.Enabled = True
        TTMaxIntSpread.Enabled = True
        CHKMinIntReq.Enabled = True
        TTMinIntDay.Enabled = True
        TTLodid.Enabled = True
        DDLIntRt.Enabled = True
        CHKIntRtOvrRide.Enabled = True
        DDLIntCalType.Enabled = True
        CHKIntCalTypeOvrRide.Enabled = True
        CHKDisRate.Enabled = True
        DDLCompFeq.Enabled = True
        CHKComFeqOvrRide.Enabled = True
        DDLCompFeqType.Enabled = True
        CHKCompFeqTypeOvrRide.Enabled = True
        DDLIntPayFeq.Enabled = True
        CHKIntPayFeqOvrRide.Enabled = True
        DDLIntPqyFeqType.Enabled = True
        CHKIntPayFeqTypeOvrRide.Enabled = True
        DDLIntPrdType.Enabled = True
        DDLIntAppMed.Enabled = True
        DDLRePayMed.Enabled = True
        DDLIntAccFeq.Enabled = True

        TTDefTenDays.Enabled = True
        TTDefTenMon.Enabled = True
        TTDefTenYear.Enabled = True
        CHKAccLvlChag.Enabled = True
        TTMinPerDay.Enabled = True
        TTMinPerMon.Enabled = True
        TTMinPerYear.Enabled = True
        TTMaxPerDay.Enabled = True
        TTMaxPerMon.Enabled = True
        TTMaxPerYear.Enabled = True

        CHKOvrDrfAlo.Enabled = True
        TTNoOfWithdra.Enabled = True
        CHKMinBalReq.Enabled = True
        TTMinBalAmt.Enabled = True
        CHKMonBalReq.Enabled = True
        TTStartMonDays.Enabled = True
        CHKOvrDGrcPerd.Enabled = True
        CHKDepRepReq.Enabled = True
        TTPreCloseDev.Enabled = True
        CHKReNewReq.Enabled = True
        TTNoOfRenew.Enabled = True
        TTOvrDueIntAlwPerd.Enabled = True
        TTDepPrdId.Enabled = True
        Session("disable") = ""
    End Sub

    '**************************************************************
    '   Event       : FnClearFields()
    '**************************************************************
    Private Sub FnClearFields(ByRef ctrl As ControlCollection)
        ' Depth-first walk: a control with children is only recursed into and is never reset
        ' itself. Leaf text boxes are emptied, leaf check boxes (radio buttons too, as they derive
        ' from CheckBox) are unchecked, and leaf dropdowns lose their selection so the placeholder
        ' at index 0 shows again. List items stay, and hidden fields and other control types keep
        ' their values.
        Try
            Dim cctrl As Control

            For Each cctrl In ctrl   'controls from the Screen or panel
                If cctrl.HasControls Then        'checks the controls ot the controls
                    FnClearFields(cctrl.Controls)
                Else
                    If TypeOf cctrl Is TextBox Then
                        CType(cctrl, TextBox).Text = ""
                    Else
                        If TypeOf cctrl Is CheckBox Then
                            CType(cctrl, CheckBox).Checked = False
                        Else
                            If TypeOf cctrl Is DropDownList Then
                                CType(cctrl, DropDownList).ClearSelection()
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the interest rate detail rows with those from an uploaded workbook while keeping
    ''' the other values the user has on the form. The event argument is the URL-encoded XML of the
    ''' current form, parsed before any file is saved.
    ''' </summary>
    Private Sub FnbtnImportIRDetl()

        ' Declared outside the Try so the Finally block can delete the file. When no file was
        ' chosen it stays Nothing, File.Exists returns False and nothing is deleted.
        Dim strPath As String
        Dim strParamId As String = System.Web.HttpUtility.UrlDecode(Request("__EVENTARGUMENT"))

        Try
            If IrDetExcel.PostedFile.FileName.Length > 0 Then
                Dim r As New Random
                Dim IRDetValue As String
                Dim ArrWeb(2) As String

                Dim pIntPrDtlRndm As Integer
                Dim dsXMLtoDS As New DataSet
                Dim dsWEB As New DataSet

                dsWEB = objTdll.FnXMLToDS(strParamId, "")

                ' Same naming loop as excImport_ServerClick: a random number from 0 to 99998
                ' appended to the Excelpath setting, retried while the file exists.
                Do
                    pIntPrDtlRndm = r.Next(99999)

                    IRDetValue = pIntPrDtlRndm.ToString()
                    strPath = System.Configuration.ConfigurationSettings.AppSettings.GetValues("Excelpath")(0) + IRDetValue
                Loop While File.Exists(strPath)

                IrDetExcel.PostedFile.SaveAs(strPath)
                ' Element 1 equal to "-1" means rows were read, with their XML in element 2. Any
                ' other result leaves the form unchanged, though the file is still deleted.
                ArrWeb = objdalUI.FnPrdGetIRDetl(strPath)

                If ArrWeb(1) = "-1" Then
                    dsXMLtoDS = objTdll.FnXMLToDS(ArrWeb(2), "")
                    ' Existing rate rows are removed before Merge so the workbook rows replace
                    ' them rather than add to them. Merge fills the table with the same name, so
                    ' the posted XML must contain an InterestRateDetails table. The merged set is
                    ' serialized back and run through FnFillData, which refreshes every field from
                    ' the posted form, not only the grid.
                    dsWEB.Tables("InterestRateDetails").Clear()
                    dsWEB.Merge(dsXMLtoDS)
                    FnFillData(dsWEB.GetXml.ToString())
                End If
            End If
        Catch ex As Exception
            Throw
        Finally
            If File.Exists(strPath) Then
                File.Delete(strPath)
            End If
        End Try

    End Sub

End Class
