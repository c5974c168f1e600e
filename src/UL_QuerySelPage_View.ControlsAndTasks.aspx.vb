Imports System.IO
Imports Microsoft.Reporting.WebForms
Imports System.Web.UI
Imports System.Web.UI.Page
Imports TTProcService
Imports TableStruct
Imports System.Web.Services
Imports System.Data
Imports TTSelector
Imports System.Web.UI.WebControls
Imports System
Imports TTtext

Partial Public Class UL_QuerySelPage_View
    Inherits System.Web.UI.Page
    'for handling the response from the server

    Public Function FnRetriveFromDs()
        ' Copies the first TBLCONTROLDEF row into the hidden fields, the branch text box and
        ' label, and the query selector. Every value is passed through FnChkDBNull, so a DBNull
        ' column does not reach the controls as DBNull. It then makes sure TBLOMTASK has a row and
        ' hands the dataset to FnGetOMTaskGroup. FnClearDataset blanks exactly the TBLCONTROLDEF
        ' columns read here.
        Try
            Dim dtrFlds As DataRow
            Dim dtrtsk As DataRow
            ' An empty table gets one new row, so the Rows(0) access below cannot fail. That row's
            ' columns start as DBNull.
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dtrFlds = dsFlds.Tables("TBLCONTROLDEF").NewRow

                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtrFlds)
            End If


            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                Me.HDNOprBrID.Value = CType(FnChkDBNull(.Item("OprBrID"), "String"), String)
            End With
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                Me.HDN_HDU_PK_ID.Value = CType(FnChkDBNull(.Item("HDU_PK_ID"), "String"), String)
                'TXTCboBr Attribute Assign
                CType(TXTCboBr, TextBox).Text = CType(FnChkDBNull(.Item("BrId"), "String"), String)
                DTXTCboBr.Text = CType(FnChkDBNull(.Item("DBrId"), "String"), String)
                'TXTCboSel Attribute Assign
                CType(TXTCboSel, TextBox).Text = CType(FnChkDBNull(.Item("Purp"), "String"), String)
                ' Input type, query, result and result schema go only to hidden fields.
                ' FnFillQryVw later reads HdnInpTyp and HdnQry back from the posted form.
                Me.HdnInpTyp.Value = CType(FnChkDBNull(.Item("InputType"), "String"), String)
                Me.HdnQry.Value = CType(FnChkDBNull(.Item("Query"), "String"), String)
                Me.HdnRslt.Value = CType(FnChkDBNull(.Item("Result"), "String"), String)
                Me.HdnRsltSchma.Value = CType(FnChkDBNull(.Item("RsltSchma"), "String"), String)

            End With
            ' TBLOMTASK gets the same one-row guarantee before FnGetOMTaskGroup reads it.
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dtrtsk = dsFlds.Tables("TBLOMTASK").NewRow

                dsFlds.Tables("TBLOMTASK").Rows.Add(dtrtsk)
            End If
            FnGetOMTaskGroup(dsFlds)

        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function FnClearParentFrmCtls()
        Try

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Clears only the hidden primary key. The key selector TXTCboSel is cleared separately by
    ''' FnClearKeyCtls.
    ''' </summary>
    Public Function FnClearCtls()
        Try
            Me.HDN_HDU_PK_ID.Value = ""


        Catch
            Throw
        End Try
    End Function
    Public Function FnClearParentFrmKeyCtls()
        Try

        Catch
            Throw
        End Try
    End Function
    Public Function FnClearKeyCtls()
        Try
            'TXTCboSel Attribute Assign
            CType(TXTCboSel, TextBox).Text = ""

        Catch
            Throw
        End Try
    End Function

    Public Function FnFocusToFirstCtl()
        Try
            If IsChildPage Then


            Else

            End If
        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmBtnCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
    Public Function FnEnableBtnCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' TXTCboSel is the only key control. The find element that goes with it is switched by
    ''' FnEnableSubKeyCtls, so FnShowNonKeyFlds calls both with the same value.
    ''' </summary>
    Public Function FnEnableKeyCtls(ByVal Enabled As Boolean)
        Try
            'TXTCboSel Attribute Assign
            CType(TXTCboSel, WebControls.WebControl).Enabled = Enabled

        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Function FnEnableParentFrmSubKeyCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Disables or enables the find element and swaps its CSS class between "find" and
    ''' "finddisabled". The existing Class attribute is removed first, so exactly one class value
    ''' remains after each call.
    ''' </summary>
    Public Function FnEnableSubKeyCtls(ByVal Enabled As Boolean)
        Try
            'TTFTXTCboSel Attribute Assign
            TTFTXTCboSel.Disabled = Not Enabled

            TTFTXTCboSel.Attributes.Remove("Class")
            If Enabled = True Then
                TTFTXTCboSel.Attributes.Add("Class", "find")
            Else
                TTFTXTCboSel.Attributes.Add("Class", "finddisabled")
            End If
        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableParentFrmSubCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function

    Public Function FnEnableSubCtls(ByVal Enabled As Boolean)
        Try

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' When SetXml is True, copies the CtlName column of the first row of TableName into Hdnxml.
    ''' When it is False, nothing happens. An empty table or unknown column throws, and the
    ''' exception is rethrown.
    ''' </summary>
    Public Function FnGetOrSetAddDet(ByVal CtlName As String, ByVal TableName As String, ByVal SetXml As Boolean)
        Try
            If SetXml = True Then
                Hdnxml.Value = dsFlds.Tables(TableName).Rows(0).Item(CtlName)

            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Resets the dataset that FnRetriveFromDs reads. It guarantees one row in each table and sets
    ''' every TBLCONTROLDEF column that FnRetriveFromDs uses to "" rather than DBNull. The task
    ''' columns are then blanked through ProcClearOMTaskDS, which requires a TBLOMTASK row to exist.
    ''' </summary>
    Public Function FnClearDataset()
        Try
            Dim dtrFlds As DataRow
            Dim dtrtsk As DataRow
            If dsFlds.Tables("TBLCONTROLDEF").Rows.Count <= 0 Then
                dtrFlds = dsFlds.Tables("TBLCONTROLDEF").NewRow

                dsFlds.Tables("TBLCONTROLDEF").Rows.Add(dtrFlds)
            End If

            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("OprBrID") = ""
            End With
            With dsFlds.Tables("TBLCONTROLDEF").Rows(0)
                .Item("HDU_PK_ID") = ""
                .Item("BrId") = ""
                .Item("DBrId") = ""
                .Item("Purp") = ""
                .Item("InputType") = ""
                .Item("Query") = ""
                .Item("Result") = ""
                .Item("RsltSchma") = ""
            End With
            If dsFlds.Tables("TBLOMTASK").Rows.Count <= 0 Then
                dtrtsk = dsFlds.Tables("TBLOMTASK").NewRow

                dsFlds.Tables("TBLOMTASK").Rows.Add(dtrtsk)
            End If
            ProcClearOMTaskDS(dsFlds)
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Switches the page between key entry and detail entry. True enables the non-key controls and
    ''' disables the key ones, and False reverses both. On a child page, the parent-form controls
    ''' are always disabled, whatever the argument. When IsSetFocus is True, focus goes to the first
    ''' control of the side just enabled.
    ''' </summary>
    Public Function FnShowNonKeyFlds(ByVal ShwNonKeyflds As Boolean, Optional ByVal IsSetFocus As Boolean = True)
        Try
            If IsChildPage = True Then
                FnEnableParentFrmCtls(False)
                FnEnableParentFrmSubCtls(False)
                FnEnableParentFrmKeyCtls(False)
                FnEnableParentFrmSubKeyCtls(False)
            Else
                FnEnableParentFrmCtls(ShwNonKeyflds)
                FnEnableParentFrmSubCtls(ShwNonKeyflds)
                FnEnableParentFrmKeyCtls(Not (ShwNonKeyflds))
                FnEnableParentFrmSubKeyCtls(Not (ShwNonKeyflds))
            End If
            FnEnableCtls(ShwNonKeyflds)
            FnEnableSubCtls(ShwNonKeyflds)
            FnEnableKeyCtls(Not (ShwNonKeyflds))
            FnEnableSubKeyCtls(Not (ShwNonKeyflds))
            If IsSetFocus = True Then
                If ShwNonKeyflds Then
                    FnFocusToFirstCtl()
                Else
                    FnFocusToFirstKCtl()
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' On both child and standalone pages, focus moves to TXTCboSel only when it is enabled. A
    ''' disabled selector is never focused.
    ''' </summary>
    Public Function FnFocusToFirstKCtl()
        Try
            If IsChildPage Then


                If CType(TXTCboSel, WebControls.WebControl).Enabled = True Then
                    Me.SetFocus("TXTCboSel")
                End If
            Else

                If CType(TXTCboSel, WebControls.WebControl).Enabled = True Then
                    Me.SetFocus("TXTCboSel")
                End If
            End If
        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Runs one server round trip. FnAssignToDataset copies the controls into the dataset,
    ''' evDateTime is stamped, and ColnEntVar and dsFlds are serialised and sent to
    ''' objOMan.FnInitPage. Element 1 of the reply is parsed back into ColnEntVar, dsFlds,
    ''' StrRtnErrMsg and StrDetXmlSchema, and element 0 is returned. FnExecuteTask runs last, so it
    ''' sees the evTaskName that came back in the reply.
    ''' </summary>
    Public Function FnExecuteValues()
        Dim SAM_31 As String()
        Try
            FnAssignToDataset()
            ' The stamp is the date in Global_asax.DateFormat, two spaces, then the time of day as
            ' TimeSpan text, such as 14:05:09.1234567.
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            SAM_31 = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            objXmlMsg.FuncGetXMLString(SAM_31(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnExecuteValues = SAM_31(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the same round trip as FnExecuteValues: copy controls, stamp time, call FnInitPage,
    ''' parse the reply, then run the returned tasks. Its result is element 0 of the reply.
    ''' </summary>
    Public Function FnUIEventRtnFuncs(ByVal CtlName As String, ByVal EventName As String) As String
        Dim SAM_31 As String()
        Try
            FnAssignToDataset()
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)

            SAM_31 = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            objXmlMsg.FuncGetXMLString(SAM_31(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnUIEventRtnFuncs = SAM_31(0)
            FnExecuteTask()

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Runs the same round trip without FnAssignToDataset, so the request carries the dataset as it
    ''' already stands rather than the current control values.
    ''' </summary>
    Public Function FnPageInitFuncs() As String
        Try
            FnChangeColValues("evDateTime", Format(Now.Date, Global_asax.DateFormat) & "  " & Now.TimeOfDay.ToString, False)
            Dim SAM_31 As String() = objOMan.FnInitPage(objXmlMsg.FuncSetXMLString(ColnEntVar, dsFlds, StrErrMsg))
            objXmlMsg.FuncGetXMLString(SAM_31(1), ColnEntVar, dsFlds, StrRtnErrMsg, StrDetXmlSchema)
            FnPageInitFuncs = SAM_31(0)
            FnExecuteTask()
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Splits a "|" task list. When FnName is given, it returns one JavaScript call per task: "A|B"
    ''' with "FnExecuteTasks" gives "FnExecuteTasks('A');FnExecuteTasks('B');". When FnName is "",
    ''' it calls FnExeCuteServerTasks for each task instead and returns Nothing.
    ''' </summary>
    Private Function FnSplitTaskGrp(ByVal Value As String, ByVal FnName As String) As String
        Try
            Dim Str() As String = Split(Value, "|")

            For i As Integer = 0 To Str.Length - 1
                If FnName <> "" Then
                    FnSplitTaskGrp = FnSplitTaskGrp & FnName & "('" & Str(i) & "');"
                Else
                    FnExeCuteServerTasks(Str(i))
                End If
            Next

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Copies evTaskName into ViewState. When it is non-empty, registers one script that calls
    ''' FnExecuteTasks for each task, then runs the server-side pass over the same list. The
    ''' IsFromPB flag chooses the script key, "ExecuteTask" or "DefaultExecuteTask", so both can be
    ''' registered in one request without the second being dropped.
    ''' </summary>
    Public Function FnExecuteTask(Optional ByVal IsFromPB As Boolean = False) As String
        Try

            ViewState("ScrTaskName") = FnRtnColValue("evTaskName")

            If ViewState("ScrTaskName") <> "" Then
                Dim scrTaskName As String
                scrTaskName = "<SCRIPT language='javascript'>" & FnSplitTaskGrp(ViewState("ScrTaskName"), "FnExecuteTasks") & "</SCRIPT>"
                If IsFromPB = False Then
                    RegisterStartupScript("ExecuteTask", scrTaskName)
                Else
                    RegisterStartupScript("DefaultExecuteTask", scrTaskName)
                End If
                FnSplitTaskGrp(ViewState("ScrTaskName"), "")
            End If

        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns default caption XML in the DETAIL/Table/PageCtlName/PageCtlCaption shape that
    ''' ProcAsgnCaptn searches and rewrites. BtnView has an empty caption element, so an assigned
    ''' value can still be written into it.
    ''' </summary>
    Public Function FnXMLforCaption() As String
        Try
            Return "<DETAIL>  " & _
                    "<Table>    " & _
                    "<PageCtlName>BtnView</PageCtlName>    " & _
                    "<PageCtlCaption />  " & _
                 "</Table>  " & _
                 "<Table>    " & _
                    "<PageCtlName>CboSel</PageCtlName>    " & _
                    "<PageCtlCaption>Select Query</PageCtlCaption>  " & _
                 "</Table>  " & _
                 "<Table>    " & _
                    "<PageCtlName>PGCaption</PageCtlName>    " & _
                    "<PageCtlCaption>Query List</PageCtlCaption>  " & _
                 "</Table>" & _
                 "</DETAIL>"
        Catch
            Throw
        End Try
    End Function

    Private Function FnExeCuteServerTasks(ByVal TaskName As String)
    End Function

    ''' <summary>
    ''' Fills the results grid for the selected branch and query. Posted values are used when both
    ''' the branch and the selector are non-empty, and they are saved to Session. Otherwise the last
    ''' saved Session values are reused. If either value is still empty, or ToolTxt is "Z" after
    ''' FnInitDataset, the method stops. A reply of "-1" from FnRetValues binds the Result XML. Any
    ''' other reply shows the message and binds the RsltSchma XML instead.
    ''' </summary>
    Private Function FnFillQryVw()
        Dim cnt As Integer
        Dim vBrId As String
        Dim vinType As String
        Dim vQry As String
        Dim Purp As String
        Try
            If Not (Trim(Request.Form("TxtCboBr")) = "") And Not (Trim(Request.Form("TXTCboSel")) = "") Then
                hdnLstDets.Value = Request.Form("TXTCboSel")
                vBrId = Trim(Request.Form("TxtCboBr"))
                vinType = Trim(Request.Form("HdnInpTyp"))
                vQry = Trim(Request.Form("HdnQry"))
                Purp = Trim(Request.Form("TXTCboSel"))
                Session("cbosel") = Request.Form("TXTCboSel")
                Session("BrId") = Trim(Request.Form("TxtCboBr"))
                Session("InpType") = Trim(Request.Form("HdnInpTyp"))
                Session("Qry") = Trim(Request.Form("HdnQry"))
                Session("Purp") = Trim(Request.Form("TXTCboSel"))
            Else
                hdnLstDets.Value = Session("cbosel")
                vBrId = Session("BrId")
                vinType = Session("InpType")
                vQry = Session("Qry")
                Purp = Session("Purp")
            End If

            ' Session values that were never set come back as Nothing, and VB treats Nothing = ""
            ' as True, so a first visit without posted values also exits here.
            If vBrId = "" Or Purp = "" Then Exit Function

            FnInitDataset()
            If ToolTxt.Value = "Z" Then
                Exit Function
            End If
            Dim RsltSchma As String
            Dim rarr As Object = FnRetValues()
            ' Any value other than "-1" is treated as a message case: the message box is
            ' registered, HdnErrCnt is set to "1", and the grid source comes from the RsltSchma
            ' column rather than Result.
            If rarr <> "-1" Then
                FnShowMsgPage(ToolTxt.Value.Trim, False)
                HdnErrCnt.Value = "1"

                RsltSchma = dsFlds.GetXmlSchema().ToString
                Dim sreader As StringReader = New StringReader(RsltSchma)
                ds.ReadXmlSchema(sreader)
                ds = objTdll.FnXMLToDS(dsFlds.Tables(0).Rows(0).Item("RsltSchma"), "")
            Else
                Dim RsltSchma1 As String
                RsltSchma1 = dsFlds.GetXmlSchema().ToString
                Dim sreader1 As StringReader = New StringReader(RsltSchma1)
                ds.ReadXmlSchema(sreader1)
                ds = objTdll.FnXMLToDS(dsFlds.Tables(0).Rows(0).Item("Result"), "")
            End If
            Dim Dsfldchk As DataSet = New DataSet

            ' When the converted XML has a table, HdnDesc receives the whole dataset XML. A single
            ' row sets HdnSelRow to -1. With more rows, the dataset is also kept in
            ' Session("GrdValue") with flg set to 3. HdnErrMsgvalue becomes -1 in both cases. With
            ' no table, the hidden columns come from the HDN query-string value.
            If ds.Tables.Count > 0 Then
                cnt = ds.Tables(0).Columns.Count - 1
                HdnDesc.Value = ds.GetXml()
                If ds.Tables(0).Rows.Count = 1 Then
                    FnAssignHdnColumns()
                    TTSFieldDtls.DataSource = ds
                    TTSFieldDtls.DataBind()
                    HdnSelRow.Value = -1

                Else
                    Session("flg") = 3
                    Session("GrdValue") = ds
                    FnAssignHdnColumns()
                    TTSFieldDtls.DataSource = ds
                    TTSFieldDtls.DataBind()

                End If
                HdnErrMsgvalue.Value = -1
            Else
                TTSFieldDtls.Hidden = Request.QueryString("HDN")
                TTSFieldDtls.DataSource = ds
                TTSFieldDtls.DataBind()
            End If
            ' After binding, the selector becomes read-only and its find element is disabled, so
            ' the query shown in the grid cannot be changed from this view.
            CType(TXTCboSel, TextBox).ReadOnly = True
            TTFTXTCboSel.Disabled = True

        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Turns the comma-separated column names in HDNCommon into the 1-based positions of those
    ''' columns in the first table, and writes them as TTSFieldDtls.Hidden. For example, "ID,Code"
    ''' with ID at ordinal 0 and Code missing gives "1". Missing names are skipped, because the
    ''' column indexer returns Nothing for them. When no name matches, the HDN query-string value is
    ''' used instead.
    ''' </summary>
    Private Function FnAssignHdnColumns()
        Try
            Dim strhide As String
            Dim ColPos As Integer
            Dim arrcommonvar() As String
            Dim blnAssign As Boolean = False

            arrcommonvar = FnSplit(HDNCommon.Value, ",")
            For VarCount As Integer = 0 To arrcommonvar.Length - 1 Step 1
                If IsNothing(ds.Tables(0).Columns.Item(arrcommonvar(VarCount))) = False Then
                    ColPos = ds.Tables(0).Columns(arrcommonvar(VarCount)).Ordinal + 1

                    ' strhide starts as Nothing, which VB compares equal to "", so the first
                    ' position is written without a leading comma.
                    If strhide = "" Then
                        strhide = ColPos
                    Else
                        strhide = strhide & "," & ColPos
                    End If
                    blnAssign = True
                End If
            Next
            If blnAssign = True Then
                TTSFieldDtls.Hidden = strhide
            Else
                TTSFieldDtls.Hidden = Request.QueryString("HDN")
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
