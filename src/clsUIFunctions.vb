Imports WELNONOFRW.FRW.TTXMLMessage
Imports TTDataAccess.FRW.TTDataAccess
Imports WELNONOFRW.FRW.TTDeveloper
Imports WELNONOFRW.FRW
Imports WELNONOFRW.FRW.TranxDataAccessLayer

Public Class clsUIFunctions
    'TTDataAccess reference holder
    Private objTxn As New DAComCon
    'Placed Here due to Strong Nesting of Structures
    'Structure for XML Message
    Private objXMLMsg As New clsXMLMessage
    'Class TTDeveloper reference holder
    Private objTTDepr As New StrManip
    'One Dimensional Collection variable for each entry/screen
    Private ColnEntVar() As Collection
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'THEMEPROCBSclass Reference for Instance
    Private ObjTHEMEPROCBS As New DAL_WELNONO.clsWELNONO
    'Instance of FRW.CBS_Config
    Private objBConfg As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    'Local Int variable for loop index
    Private intI As Integer

    ''************************************Header Part
    'PURPOSE    -   Returns the value default specified to the variable.
    'EXAMPLE    -   ObjTHEMEPROCBS.FnChkDBNull(objTHEMEPROCBS.ServerName, "String")
    '**************************************Header Part ends
    Public Function FnChkDBNull(ByVal strValue As Object, ByVal StrType As Object) As Object
        'Trailer Portion
        'PURPOSE    -   Takes the value of the property from the variable and returns
        '               to it the default value specified to the variable.
        'EXAMPLE    -   ObjTHEMEPROCBS.FnChkDBNull(objTHEMEPROCBS.ServerName, "String")
        '               'Takes the value of the Property 'ServerName' of a class
        '               'objTHEMEPROCBS and passes to the Function which validates it
        '               'and then returns it to the Property ServerName.
        '            OR
        '               ObjTHEMEPROCBS.FnChkDBNull(objTHEMEPROCBS.CheckIn, "Date")
        '               'Takes the value of the Property 'CheckIn' of a class
        '               'objTHEMEPROCBS and passes to the Function which validates it
        '               'and then returns it to the Property CheckIn.
        'END TRAILER
        Try

            ' Only the type names below get a default, compared after trimming and ignoring case.
            ' Any other type name, such as "Date", returns the value unchanged, DBNull included.
            Select Case UCase(Trim(StrType))
                Case UCase("String")      'If strValue was String And Nothing was passed
                    If IsDBNull(strValue) Then strValue = ""
                Case UCase("Int16"), UCase("Int32"), UCase("Int64"), UCase("Double")    'If strValue was Int And Nothing was passed
                    If IsDBNull(strValue) Then strValue = 0
            End Select

            ' Values that are not DBNull come back as passed, Nothing included.
            Return strValue
        Catch
            Throw
        End Try
    End Function

    'Name of function - FnGetItCommonUnauthorizeApprove
    'Created on 18/08
    'Purpose of the function - Is used to rite the session(variable)for the pages from the Getit.aspx
    Public Function FnGetItCommonUnauthorizeApprove(ByVal GetItVal As String, ByVal ScrId As String, ByVal UsrId As String, ByVal strRoleId As String) As Collection
        Try
            Dim arrPageValues(10) As String
            Dim ColGetItVal As New Collection
            Dim ColPageInfo As New Collection
            Dim strDelimiter As String = FnGetDelimiter("GetIt")
            Dim arrSplit() As String
            If Trim(GetItVal) = "" Then
                Return Nothing
            End If
            arrSplit = GetItVal.Split(CChar(strDelimiter))
            ' The first key joins screen id, user id and the time of day so that each call gets
            ' its own connection key. Only the first part of the request, the screen acronym, is
            ' used for the lookup.
            arrPageValues = ObjTHEMEPROCBS.FnGetMenuPage(ScrId & UsrId & Now.TimeOfDay.ToString, arrSplit(0), UsrId, strRoleId)
            ' "-1" here means the menu page was found and the user holds rights for it. Any other
            ' value makes the method return Nothing instead of a collection, so callers must check
            ' for Nothing.
            If arrPageValues(0) = -1 Then
                'Check if length of Splited array to decide type of Screen...
                ColGetItVal.Add(arrSplit.Length, "SplitLength")
                ' Example: "ACR,N,M,K1,K2" gives ScrAcronym "ACR", ScrType "N", Mode "M" and
                ' KeyFields "K1,K2". Each key is added once per path, because Collection.Add
                ' throws on a duplicate key.
                Select Case arrSplit.Length
                    Case CInt("0")
                        'No Value Passed...
                    Case CInt("1")
                        ColGetItVal.Add(arrSplit(0), "ScrAcronym")
                        ColGetItVal.Add("E", "ScrType")
                        ColGetItVal.Add("Z", "Mode")
                        ColGetItVal.Add("", "KeyFields")
                    Case CInt("2")
                        ColGetItVal.Add(arrSplit(0), "ScrAcronym")
                        ' Screen types other than N, M and EV fall back to "E". The value is
                        ' stored trimmed and in upper case so the pop-up check below can match it.
                        Select Case Trim(UCase(arrSplit(1)))
                            Case "N", "M", "EV"
                                arrSplit(1) = Trim(UCase(arrSplit(1)))
                            Case Else
                                arrSplit(1) = "E"
                        End Select
                        ColGetItVal.Add(arrSplit(1), "ScrType")
                        ColGetItVal.Add("Z", "Mode")
                        ColGetItVal.Add("", "KeyFields")
                    Case CInt("3")
                        Select Case Trim(UCase(arrSplit(1)))
                            Case "N", "M", "EV"
                                arrSplit(1) = Trim(UCase(arrSplit(1)))
                            Case Else
                                arrSplit(1) = "E"
                        End Select
                        ' With exactly three parts the mode "U" is not accepted and becomes "Z".
                        ' It is kept only when key fields follow.
                        Select Case Trim(UCase(arrSplit(2)))
                            Case "N", "M", "V"
                                arrSplit(2) = Trim(UCase(arrSplit(2)))
                            Case Else
                                arrSplit(2) = "Z"
                        End Select
                        ColGetItVal.Add(arrSplit(0), "ScrAcronym")
                        ColGetItVal.Add(arrSplit(1), "ScrType")
                        ColGetItVal.Add(arrSplit(2), "Mode")
                        ColGetItVal.Add("", "KeyFields")
                        'Change for usercontrol ends
                    Case Else
                        'Change for usercontrol
                        Select Case Trim(UCase(arrSplit(1)))
                            Case "N", "M", "EV"
                                arrSplit(1) = Trim(UCase(arrSplit(1)))
                            Case Else
                                arrSplit(1) = "E"
                        End Select
                        Select Case Trim(UCase(arrSplit(2)))
                            Case "N", "M", "V", "U"
                                arrSplit(2) = Trim(UCase(arrSplit(2)))
                            Case Else
                                arrSplit(2) = "Z"
                        End Select
                        ColGetItVal.Add(arrSplit(0), "ScrAcronym")
                        ColGetItVal.Add(arrSplit(1), "ScrType")
                        ColGetItVal.Add(arrSplit(2), "Mode")
                        Dim i As Integer = 0
                        Dim strKeyField As String
                        ' Parts from index 3 onward are joined again with the same delimiter, with
                        ' no delimiter at the end. This returns the key fields exactly as they
                        ' were sent.
                        For i = 0 To arrSplit.Length - 1
                            If i > 2 Then
                                If Not i = arrSplit.Length - 1 Then
                                    strKeyField = strKeyField & arrSplit(i) & strDelimiter
                                Else
                                    strKeyField = strKeyField & arrSplit(i)
                                End If
                            End If
                        Next
                        ColGetItVal.Add(strKeyField, "KeyFields")
                End Select
                ' Indexes of the menu page result used here: 1 page URL, 3 menu id, 4 and 6 extra
                ' pop-up arguments, 7 access rights, 8 screen id, 9 menu path, 10 child flag. The
                ' result must have at least 11 entries.
                ColGetItVal.Add(arrPageValues(0).Trim, "HasValues")
                ColGetItVal.Add(arrPageValues(8).Trim, "ScreenId")
                ColGetItVal.Add(arrPageValues(3).Trim, "MnuId")
                ColGetItVal.Add(arrPageValues(9).Trim, "MenuPath")
                ColGetItVal.Add(arrPageValues(7).Trim, "AccessRights")
                ColGetItVal.Add(arrPageValues(10).Trim, "IsChild")
                Dim strPageName As String
                ' Types EV and N open the page through the client function FnNewWindow. Every
                ' other type, and a request with no type, gets a plain URL carrying ACR, MID, SCR,
                ' MPT and CHILD in the query string.
                If arrSplit.Length > 1 Then
                    Select Case UCase(arrSplit(1))
                        Case "EV", "N"
                            strPageName = "<SCRIPT language='javascript'>FnNewWindow('" & arrPageValues(1) & "','','" & arrPageValues(3) & "','" & arrPageValues(4) & "','" & arrPageValues(7) & "','" & arrPageValues(4) & "','','" & arrPageValues(6) & "','" & arrPageValues(8) & "','" & arrPageValues(9) & "','" & arrSplit(1) & "')</SCRIPT>"
                            ColGetItVal.Add(strPageName, "PageType")
                        Case Else
                            strPageName = arrPageValues(1) & "?ACR=" & arrPageValues(7).Trim & "&MID=" & arrPageValues(3).Trim & "&SCR=" & arrPageValues(8).Trim & "&MPT=" & arrPageValues(9).Trim & "&CHILD=" & arrPageValues(10).Trim
                            ColGetItVal.Add(strPageName, "PageType")
                    End Select
                Else
                    strPageName = arrPageValues(1) & "?ACR=" & arrPageValues(7).Trim & "&MID=" & arrPageValues(3).Trim & "&SCR=" & arrPageValues(8).Trim & "&MPT=" & arrPageValues(9).Trim & "&CHILD=" & arrPageValues(10).Trim
                    ColGetItVal.Add(strPageName, "PageType")
                End If
            Else
                ColGetItVal = Nothing
            End If
            Return ColGetItVal
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as FnGetItCommonUnauthorizeApprove, but it reads only the acronym and screen
    ''' type. Mode is always "Z" and KeyFields always empty, even when more parts are sent.
    ''' </summary>
    Public Function FnGetItCommon(ByVal GetItVal As String, ByVal ScrId As String, ByVal UsrId As String, ByVal strRoleId As String) As Collection
        Try
            Dim arrPageValues(10) As String
            Dim ColGetItVal As New Collection
            Dim ColPageInfo As New Collection
            Dim strDelimiter As String = FnGetDelimiter("GetIt")
            Dim arrSplit() As String
            If Trim(GetItVal) = "" Then
                Return Nothing
            End If
            arrSplit = GetItVal.Split(CChar(strDelimiter))
            arrPageValues = ObjTHEMEPROCBS.FnGetMenuPage(ScrId & UsrId & Now.TimeOfDay.ToString, arrSplit(0), UsrId, strRoleId)
            If arrPageValues(0) = -1 Then
                'Check if length of Splited array to decide type of Screen...
                ColGetItVal.Add(arrSplit.Length, "SplitLength")
                Select Case arrSplit.Length
                    Case CInt("0")
                        'No Value Passed...
                    Case CInt("1")
                        ColGetItVal.Add(arrSplit(0), "ScrAcronym")
                        ColGetItVal.Add("E", "ScrType")
                        ColGetItVal.Add("Z", "Mode")
                        ColGetItVal.Add("", "KeyFields")
                    ' Two or more parts all take this branch. Parts after the second are ignored.
                    Case Else
                        ColGetItVal.Add(arrSplit(0), "ScrAcronym")
                        Select Case Trim(UCase(arrSplit(1)))
                            Case "N", "M", "EV"
                                arrSplit(1) = Trim(UCase(arrSplit(1)))
                            Case Else
                                arrSplit(1) = "E"
                        End Select
                        ColGetItVal.Add(arrSplit(1), "ScrType")
                        ColGetItVal.Add("Z", "Mode")
                        ColGetItVal.Add("", "KeyFields")
                End Select
                ColGetItVal.Add(arrPageValues(0).Trim, "HasValues")
                ColGetItVal.Add(arrPageValues(8).Trim, "ScreenId")
                ColGetItVal.Add(arrPageValues(3).Trim, "MnuId")
                ColGetItVal.Add(arrPageValues(9).Trim, "MenuPath")
                ColGetItVal.Add(arrPageValues(7).Trim, "AccessRights")
                ColGetItVal.Add(arrPageValues(10).Trim, "IsChild")
                Dim strPageName As String
                If arrSplit.Length > 1 Then
                    Select Case UCase(arrSplit(1))
                        Case "EV", "N"
                            strPageName = "<SCRIPT language='javascript'>FnNewWindow('" & arrPageValues(1) & "','','" & arrPageValues(3) & "','" & arrPageValues(4) & "','" & arrPageValues(7) & "','" & arrPageValues(4) & "','','" & arrPageValues(6) & "','" & arrPageValues(8) & "','" & arrPageValues(9) & "','" & arrSplit(1) & "')</SCRIPT>"
                            ColGetItVal.Add(strPageName, "PageType")
                        Case Else
                            strPageName = arrPageValues(1) & "?ACR=" & arrPageValues(7).Trim & "&MID=" & arrPageValues(3).Trim & "&SCR=" & arrPageValues(8).Trim & "&MPT=" & arrPageValues(9).Trim & "&CHILD=" & arrPageValues(10).Trim
                            ColGetItVal.Add(strPageName, "PageType")
                    End Select
                Else
                    strPageName = arrPageValues(1) & "?ACR=" & arrPageValues(7).Trim & "&MID=" & arrPageValues(3).Trim & "&SCR=" & arrPageValues(8).Trim & "&MPT=" & arrPageValues(9).Trim & "&CHILD=" & arrPageValues(10).Trim
                    ColGetItVal.Add(strPageName, "PageType")
                End If
            Else
                ColGetItVal = Nothing
            End If
            Return ColGetItVal
        Catch ex As Exception
            Throw
        End Try
    End Function

    'Name of function - FnGetDelimiter
    'Created on 18/08
    'Purpose of the function - Is used to get the delimiter that needs to be passed to function FnGetItCommon and FnCreateMenuXML
    Public Function FnGetDelimiter(ByVal Purpose As String) As String
        Try
            ' The comparison is case sensitive, so only "GetIt" gets a comma. Any other purpose
            ' gets "|".
            If Purpose = "GetIt" Then
                Return ","
            Else
                Return "|"
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function


    <Obsolete("Member is Obsoleted from External Consumption")> _
    Public Function FnPrdConfigFetchFromDB() As String()
        ' Slot 0 holds the status: "-1" when at least one row came back, otherwise "0". Slot 1
        ' holds the result set as XML, or "" when there are no rows.
        Dim arrGtPrdCon(2) As String
        Dim rndId As String
        Dim ua As New System.Random
        Try
            Dim DSPrdConf As New DataSet
            arrGtPrdCon(0) = "0"
            arrGtPrdCon(1) = ""
            ' The random number from 0 to 999998 is the key that ties the opened connection to the
            ' stored procedure call and to the close in Finally.
            rndId = ua.Next(999999).ToString
            objTxn.FuncCreateConnection(rndId, objBConfg.GetCnStr)
            DSPrdConf = objTxn.FuncSPRtnDS(rndId, "SAM_sGet_PrdConfigXML")
            If Not DSPrdConf.Tables.Count = 0 Then
                If Not DSPrdConf.Tables(0).Rows.Count = 0 Then
                    arrGtPrdCon(0) = "-1"
                    arrGtPrdCon(1) = objTTDepr.FnDSToXML(DSPrdConf)
                End If
            End If
            Return arrGtPrdCon
        Catch
            Throw
        Finally
            ' This runs on every exit, so the connection opened under rndId is closed.
            objTxn.FuncCloseConnection(rndId)
        End Try
    End Function

    <Obsolete("Member is Obsoleted from External Consumption")> _
    Public Function FngetChequTypFromDB() As String()
        ' Same layout as FnPrdConfigFetchFromDB: "-1" and XML when rows exist, otherwise "0" and
        ' "".
        Dim arrGtPrdCon(2) As String
        Dim rndId As String
        Dim ua As New System.Random
        Try
            Dim DSPrdConf As New DataSet
            arrGtPrdCon(0) = "0"
            arrGtPrdCon(1) = ""
            rndId = ua.Next(999999).ToString
            objTxn.FuncCreateConnection(rndId, objBConfg.GetCnStr)
            DSPrdConf = objTxn.FuncSPRtnDS(rndId, "FRW_tGetchequeType")
            If Not DSPrdConf.Tables.Count = 0 Then
                If Not DSPrdConf.Tables(0).Rows.Count = 0 Then
                    arrGtPrdCon(0) = "-1"
                    arrGtPrdCon(1) = objTTDepr.FnDSToXML(DSPrdConf)
                End If
            End If
            Return arrGtPrdCon
        Catch
            Throw
        Finally
            objTxn.FuncCloseConnection(rndId)
        End Try
    End Function
    '************************************************************************************************************************
    '*Function for Creating XML element
    '**********************************************************************
    '*Function name:FnCreateXmlElement
    '*Purpose:Create Property values in XML  
    '*Date of creation: 28Feb03
    '************************************************************************************************************************
    Private Function FnCreateXmlElement(ByRef oDatatable As DataTable) As String
        ' Builds one element for the whole table. Each row becomes one attribute, named by column
        ' 0 and valued by column 1. Example: table "Prd" with rows (Code, 10) and (Name, null)
        ' gives <Prd Code='10' Name='' ></Prd>.
        Dim sXmlString As String = "<" & oDatatable.TableName & " " 'creating the root element
        For Each row As DataRow In oDatatable.Rows    'Constructiong the attributes required for the node
            ' A null value still writes its attribute, with an empty value, so the attribute name
            ' always appears.
            If row.Item(1) Is DBNull.Value Then
                sXmlString += CType(row.Item(0) + "='' ", System.String)
            Else
                sXmlString += row.Item(0) & "='" & row.Item(1) & "' " 'Joining the name of the node
            End If
        Next
        sXmlString += "></" & oDatatable.TableName & ">"     'End the Xml node
        Return sXmlString
    End Function
    '************************************************************************************************************************
    '*Function for Creating XML element
    '**********************************************************************
    '*Function name:FnCreateXmlElementForMulti
    '*Purpose:Create Property values in XML  
    '************************************************************************************************************************
    Private Function FnCreateXmlElementForMulti(ByRef oDatatable As DataTable) As String
        ' Builds one element per row, with one attribute per column, named after the column.
        Dim sXmlString As String = ""
        If oDatatable.Rows.Count > 0 Then
            For Each row As DataRow In oDatatable.Rows
                sXmlString += "<" & oDatatable.TableName & " " 'creating the root element
                ' Count moves in step with the column loop so that row.Item(Count) reads the
                ' column being written.
                Dim Count As Integer = 0
                For Each col As DataColumn In oDatatable.Columns
                    If row.Item(Count) Is DBNull.Value Then
                        sXmlString += col.ToString + "='' "
                    Else
                        sXmlString += col.ToString & "='" & row.Item(Count) & "' " 'Joining the name of the node
                    End If
                    Count += 1
                Next
                sXmlString += "></" & oDatatable.TableName & ">"     'End the Xml node
            Next
        Else        'If there are no records
            ' With no rows, one element is still written with every column as an empty attribute,
            ' so the output still carries the column names.
            sXmlString += "<" & oDatatable.TableName & " " 'creating the root element
            Dim Count As Integer = 0
            For Each col As DataColumn In oDatatable.Columns
                sXmlString += col.ToString + "='' "
                Count += 1
            Next
            sXmlString += "></" & oDatatable.TableName & ">"     'End the Xml node
        End If
        Return sXmlString
    End Function
    '*******************************************************************
    '*Function name:FnGetDDAutoGenFlag
    '*Purpose:To get the Auto Generation of DDs ON or OFF 
    '*Created On:24-Apr-2006
    '********************************************************************

    Public Function FnGetDDAutoGenFlag(ByVal BrID As String) As String
        Dim arrResult(2) As String
        Dim ColMessage As New Collection
        Dim DsEmp As New DataSet
        Dim strConnection As String
        Try
            Dim CreateXMLOnce As New Collection
            ''Added For Brach connection
            strConnection = objBConfg.GetCnStr
            ' The branch id is used as the connection key, so the close in Finally must use the
            ' same BrID.
            objTxn.FuncCreateConnection(BrID, strConnection)
            DsEmp = objTxn.FuncSPRtnDS(BrID, "REM_sGetAutoGenFlag")
            If DsEmp.Tables.Count > 0 Then
                If DsEmp.Tables(0).Rows.Count <> 0 Then
                    arrResult(0) = "-1"
                    arrResult(1) = objTTDepr.FnDSToXML(DsEmp)
                Else
                    arrResult(0) = "0"
                End If
            Else
                arrResult(0) = "0"
            End If
            ' Only the XML is returned, not the status in arrResult(0). It is Nothing when the
            ' procedure returns no table or no rows.
            Return arrResult(1)
        Catch ex As Exception
            Throw
        Finally
            ' The connection is closed even when the exception above is rethrown.
            objTxn.FuncCloseConnection(BrID)
        End Try
    End Function

    ''' <summary>
    ''' The id of the entry of screen ScrId with the key fields KeyFields that waits for approval
    ''' (FRW_sGetUnAuthId), on the connection StrTblName: "-1" and the id, or "0" when none waits.
    ''' </summary>
    Public Function FnGetUnAuthorizedId(ByVal StrTblName As String, ByVal ScrId As String, ByVal KeyFields As String) As String()
        Dim ColParam As New Collection
        ColParam.Add(ScrId)
        ColParam.Add(KeyFields)
        Dim DsUnAuth As DataSet = objTxn.FuncSPRtnDS(StrTblName, "FRW_sGetUnAuthId", ColParam)
        If DsUnAuth.Tables(0).Rows.Count = 0 Then Return New String() {"0", ""}
        Return New String() {"-1", CStr(DsUnAuth.Tables(0).Rows(0)(0))}
    End Function

    '************************************************************************************************************************
    '*Product configuration: the configurations are kept as their XML (SAM_tPrdConfig) until an approver creates the product
    '************************************************************************************************************************
    ''' <summary>
    ''' The default configuration of a product category (SAM_sGetPrdDefault): its XML with the
    ''' General, InterestParameter, TenureInformation and SpecialFeatures elements.
    ''' </summary>
    Public Function FnPrdGetDefault(ByVal strPrdCtgy As String) As String
        Dim colParam As New Collection
        colParam.Add(strPrdCtgy)
        Return CStr(objTxn.FuncSPRtnDS(New System.Random().Next(999999).ToString, "SAM_sGetPrdDefault", colParam).Tables(0).Rows(0).Item("xmlstr"))
    End Function

    ''' <summary>
    ''' One saved configuration (SAM_sGet_PrdConfigXMLID): "-1" and the XML of its row (pkid,
    ''' xmlstr), or "0" and "" when there is none.
    ''' </summary>
    Public Function FnPrdConfigFetchFromDB(ByVal strPkID As String) As String()
        Dim colParam As New Collection
        colParam.Add(strPkID)
        Return FnRtnRows(objTxn.FuncSPRtnDS(New System.Random().Next(999999).ToString, "SAM_sGet_PrdConfigXMLID", colParam))
    End Function

    ''' <summary>
    ''' The configurations whose status is the purpose (SAM_sGet_PrdConfigFor): "Approve" those sent
    ''' for approval, "Approved" those whose product exists. "-1" and their XML, or "0" and "".
    ''' </summary>
    Public Function FnPrdConfigForPur(ByVal Purpose As String) As String()
        Dim colParam As New Collection
        colParam.Add(Purpose)
        Return FnRtnRows(objTxn.FuncSPRtnDS(New System.Random().Next(999999).ToString, "SAM_sGet_PrdConfigFor", colParam))
    End Function

    Private Function FnRtnRows(ByVal ds As DataSet) As String()
        If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return New String() {"0", ""}
        Return New String() {"-1", objTTDepr.FnDSToXML(ds)}
    End Function

    ''' <summary>
    ''' Keeps a new configuration (SAM_sPrdConfigIns); "0" when it is kept, else the error text.
    ''' </summary>
    Public Function FnPrdConFigSave(ByVal strXML As String, ByVal user As String) As String
        Try
            FnPrdConfigCall("SAM_sPrdConfigIns", FnPrdGetPrdID(strXML), strXML, user)
            Return "0"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Replaces the XML of saved configuration id (SAM_sPrdConfigUpd): "-1", or "0" when it fails.
    ''' </summary>
    Public Function FnPrdConfigModSave(ByVal strXML As String, ByVal user As String, ByVal id As String) As String
        Try
            FnPrdConfigCall("SAM_sPrdConfigUpd", FnPrdGetPrdID(strXML), strXML, user, id)
            Return "-1"
        Catch ex As Exception
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' Sends a configuration for approval (SAM_sPrdConfigSndAprov), keeping it first when it has no
    ''' id yet; "0" when it is sent, else the error text.
    ''' </summary>
    Public Function FnSaveFrApprov(ByVal strXML As String, ByVal user As String, ByVal id As String) As String
        Try
            FnPrdConfigCall("SAM_sPrdConfigSndAprov", FnPrdGetPrdID(strXML), strXML, user, id)
            Return "0"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Approves configuration id: creates its product (SAM_sPrdCreate: its description, its category
    ''' as the product type) with its interest rates and marks the configuration approved, in one
    ''' transaction. "0" and the product id, or "1" and
    ''' the error text (a product id already on file, say).
    ''' </summary>
    Public Function FnProdCnfgDetails(ByVal strUnqID As String, ByVal strXML As String, ByVal CrtdBy As String, ByVal CrtdDt As String, ByVal ApprvdBy As String, ByVal ApprvdDt As String, ByVal id As String) As String()
        Try
            Return New String() {"0", FnPrdApprove(strUnqID, "SAM_sPrdCreate", strXML, ApprvdBy, ApprvdDt, id)}
        Catch ex As Exception
            Return New String() {"1", ex.Message}
        End Try
    End Function

    ''' <summary>
    ''' Approves the modification of an existing product (SAM_sPrdUpdate), as FnProdCnfgDetails does
    ''' for a new one: "-1", or "0" when it fails.
    ''' </summary>
    Public Function FnApprvProductMod(ByVal strXML As String, ByVal user As String, ByVal id As String) As String
        Try
            FnPrdApprove(New System.Random().Next(999999).ToString, "SAM_sPrdUpdate", strXML, user, Now.ToString("dd/MM/yyyy"), id)
            Return "-1"
        Catch ex As Exception
            Return "0"
        End Try
    End Function

    Private Function FnPrdApprove(ByVal strUnqID As String, ByVal strSP As String, ByVal strXML As String, ByVal ApprvdBy As String, ByVal ApprvdDt As String, ByVal id As String) As String
        Dim ds As DataSet = objTTDepr.FnXMLToDS(strXML, "")
        Dim drGen As DataRow = ds.Tables("General").Rows(0)
        Dim colParam As New Collection
        Dim strPrdID As String = FnFldValue(drGen, "PrdId")
        objTxn.FuncCreateConnection(strUnqID, objBConfg.GetCnStr)
        Try
            objTxn.FuncBeginTransaction(strUnqID, DAComCon.UdtTransactionLevel.ReadCommitted)
            For Each strFld As String In New String() {"PrdId", "PrdDesc", "PrdCtgy"}
                colParam.Add(FnFldValue(drGen, strFld))
            Next
            objTxn.FuncSPRtnDS(strUnqID, strSP, colParam)
            If ds.Tables.Contains("InterestRateDetails") Then
                For Each dr As DataRow In ds.Tables("InterestRateDetails").Rows
                    If FnFldValue(dr, "ROI") <> "" Then
                        colParam = New Collection
                        colParam.Add(strPrdID)
                        For Each strFld As String In New String() {"EffDate", "Type", "DurSlabType", "DurSlabLower", "DurSlabUpper", "AmtSlabType", "AmtSlabLower", "AmtSlabUpper", _
                                                                   "AmtPercentSlabType", "AmtPercentSlabLower", "AmtPercentSlabUpper", "ROI", "PenalROI", "Penalty", "ExpiryROI", "PreClsROI"}
                            colParam.Add(FnFldValue(dr, strFld))
                        Next
                        objTxn.FuncSPRtnDS(strUnqID, "SAM_sPrdIntRateIns", colParam)
                    End If
                Next
            End If
            colParam = New Collection
            colParam.Add(id)
            colParam.Add(strXML)
            colParam.Add(ApprvdBy)
            colParam.Add(ApprvdDt)
            objTxn.FuncSPRtnDS(strUnqID, "SAM_sPrdConfigAprv", colParam)
            objTxn.FuncCommitTransaction(strUnqID)
            Return strPrdID
        Catch
            objTxn.FuncRollbackTransaction(strUnqID)
            Throw
        Finally
            objTxn.FuncCloseConnection(strUnqID)
        End Try
    End Function

    Private Sub FnPrdConfigCall(ByVal strSP As String, ByVal strPrdID As String, ByVal strXML As String, ByVal user As String, Optional ByVal id As String = Nothing)
        Dim colParam As New Collection
        If id IsNot Nothing Then colParam.Add(id)
        colParam.Add(strPrdID)
        colParam.Add(strXML)
        colParam.Add(user)
        objTxn.FuncSPRtnDS(New System.Random().Next(999999).ToString, strSP, colParam)
    End Sub

    Private Function FnPrdGetPrdID(ByVal strXML As String) As String
        Return FnFldValue(objTTDepr.FnXMLToDS(strXML, "").Tables("General").Rows(0), "PrdId")
    End Function

    Private Function FnFldValue(ByVal dr As DataRow, ByVal strFld As String) As String
        If Not dr.Table.Columns.Contains(strFld) OrElse dr.IsNull(strFld) Then Return ""
        Return CStr(dr(strFld))
    End Function

    '************************************************************************************************************************
    '*Product configuration workbooks (the sheets of PrdConfigExcel.ashx), read through NPOI
    '************************************************************************************************************************
    ''' <summary>
    ''' The configuration of a workbook as its XML: the sheets General, InterestParameter,
    ''' TenureInformation and SpecialFeatures hold one name and value a row; GeneralLedgerLink,
    ''' InterestRateDetails, ChargeDetails and SpecialRate one record a row under their headings.
    ''' "-1" and the XML.
    ''' </summary>
    Public Function FnPrdFetchFromExcel(ByVal strpath As String) As Object()
        Dim strXml As String = "<PrdConfig>"
        Dim book As NPOI.SS.UserModel.IWorkbook = FnOpenWorkbook(strpath)
        For Each strSheet As String In New String() {"General", "InterestParameter", "TenureInformation", "SpecialFeatures"}
            strXml &= FnCreateXmlElement(FnReadSheet(book, strSheet))
        Next
        For Each strSheet As String In New String() {"GeneralLedgerLink", "InterestRateDetails", "ChargeDetails", "SpecialRate"}
            strXml &= FnCreateXmlElementForMulti(FnReadSheet(book, strSheet))
        Next
        Return New Object() {"-1", strXml & "</PrdConfig>"}
    End Function

    ''' <summary>
    ''' Whether the product id of a workbook's General sheet has a configuration on file
    ''' (SAM_sChkPrdConfigPrdID): "-1" and that configuration's id, or "0" and "".
    ''' </summary>
    Public Function FnPrdExcelPrdidCheck(ByVal strpath As String) As String()
        Dim strPrdID As String = ""
        For Each dr As DataRow In FnReadSheet(FnOpenWorkbook(strpath), "General").Rows
            If CStr(dr(0)) = "PrdId" Then strPrdID = CStr(dr(1))
        Next
        Dim colParam As New Collection
        colParam.Add(strPrdID)
        Dim ds As DataSet = objTxn.FuncSPRtnDS(New System.Random().Next(999999).ToString, "SAM_sChkPrdConfigPrdID", colParam)
        If ds.Tables(0).Rows.Count = 0 Then Return New String() {"0", ""}
        Return New String() {"-1", CStr(ds.Tables(0).Rows(0)(0))}
    End Function

    ''' <summary>
    ''' The InterestRateDetails sheet of a workbook: "", then "-1" and its XML, or "0" and "" when
    ''' the sheet has no record.
    ''' </summary>
    Public Function FnPrdGetIRDetl(ByVal strPath As String) As String()
        Dim dt As DataTable = FnReadSheet(FnOpenWorkbook(strPath), "InterestRateDetails")
        If dt.Rows.Count = 0 Then Return New String() {"", "0", ""}
        Return New String() {"", "-1", "<PrdConfig>" & FnCreateXmlElementForMulti(dt) & "</PrdConfig>"}
    End Function

    Private Function FnOpenWorkbook(ByVal strpath As String) As NPOI.SS.UserModel.IWorkbook
        Using file As New System.IO.FileStream(strpath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Return NPOI.SS.UserModel.WorkbookFactory.Create(file)
        End Using
    End Function

    ''' <summary>
    ''' A sheet as a table named after it: the first row gives the columns, each other row a record.
    ''' </summary>
    Private Function FnReadSheet(ByVal book As NPOI.SS.UserModel.IWorkbook, ByVal strSheet As String) As DataTable
        Dim dt As New DataTable(strSheet)
        Dim sheet As NPOI.SS.UserModel.ISheet = book.GetSheet(strSheet)
        Dim fmt As New NPOI.SS.UserModel.DataFormatter()
        If sheet Is Nothing OrElse sheet.GetRow(0) Is Nothing Then Return dt
        Dim header As NPOI.SS.UserModel.IRow = sheet.GetRow(0)
        For intI = 0 To header.LastCellNum - 1
            dt.Columns.Add(fmt.FormatCellValue(header.GetCell(intI)))
        Next
        For intRow As Integer = 1 To sheet.LastRowNum
            Dim row As NPOI.SS.UserModel.IRow = sheet.GetRow(intRow)
            If row IsNot Nothing Then
                Dim dr As DataRow = dt.NewRow()
                For intI = 0 To dt.Columns.Count - 1
                    dr(intI) = fmt.FormatCellValue(row.GetCell(intI))
                Next
                dt.Rows.Add(dr)
            End If
        Next
        Return dt
    End Function

    '************************************************************************************************************************
    '*Interest of a new instrument
    '************************************************************************************************************************
    ''' <summary>
    ''' The interest of an instrument of the product for DeptAmt over PerInMonths months and
    ''' PerInDays days from AccEffDate (dd/MM/yyyy). The rate is the ROI of the product's latest
    ''' rate row (LON_SPFetchIntDetl) in force on AccOpDate whose duration slab (in days "D" or months
    ''' "M") and amount slab hold the period and the amount, plus InterestDevPer when IntDeviation
    ''' allows it and plus SplRates. IntCalType "S" is simple interest over IntProdDays days a year;
    ''' "C" compounds at IntRepayFreq (MLY, QLY, HLY, YLY). "0" when no rate row fits.
    ''' </summary>
    Public Function FnGetInterestPayment(ByVal ProductId As String, ByVal AccOpDate As String, ByVal AccEffDate As String, ByVal DeptAmt As String, ByVal PerInMonths As String, ByVal PerInDays As String, _
                                         ByVal InterestDevPer As String, ByVal IntRepayFreq As String, ByVal IntCalType As String, ByVal IntProdDays As String, ByVal IntDeviation As String, ByVal SplRates As String) As String
        Dim culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim dtOpen As Date = Date.ParseExact(AccOpDate, "dd/MM/yyyy", culture)
        Dim dtEff As Date = Date.ParseExact(AccEffDate, "dd/MM/yyyy", culture)
        Dim dtMat As Date = dtEff.AddMonths(CInt(Val(PerInMonths))).AddDays(Val(PerInDays))
        Dim dblDays As Double = (dtMat - dtEff).TotalDays
        Dim dblAmt As Double = Val(DeptAmt)
        Dim colParam As New Collection
        colParam.Add(ProductId)
        Dim dtRates As DataTable = objTxn.FuncSPRtnDS(New System.Random().Next(999999).ToString, "LON_SPFetchIntDetl", colParam).Tables(0)
        Dim drRate As DataRow = Nothing
        For Each dr As DataRow In dtRates.Rows
            Dim dblPeriod As Double = If(FnFldValue(dr, "DurSlabType") = "M", Val(PerInMonths) + Val(PerInDays) / 30, dblDays)
            If FnFldValue(dr, "EffDate") <> "" AndAlso Date.ParseExact(FnFldValue(dr, "EffDate"), "dd/MM/yyyy", culture) > dtOpen Then Continue For
            If Not FnInSlab(dblPeriod, FnFldValue(dr, "DurSlabLower"), FnFldValue(dr, "DurSlabUpper")) Then Continue For
            If Not FnInSlab(dblAmt, FnFldValue(dr, "AmtSlabLower"), FnFldValue(dr, "AmtSlabUpper")) Then Continue For
            drRate = dr
        Next
        If drRate Is Nothing Then Return "0"
        Dim dblROI As Double = Val(FnFldValue(drRate, "ROI")) + Val(SplRates)
        If IntDeviation = "Y" OrElse IntDeviation = "1" OrElse UCase(IntDeviation) = "TRUE" Then dblROI += Val(InterestDevPer)
        Dim dblYears As Double = dblDays / Val(IntProdDays)
        Dim dblInterest As Double
        If IntCalType = "C" Then
            Dim intPerYear As Integer = FnPeriodsAYear(IntRepayFreq)
            dblInterest = dblAmt * Math.Pow(1 + dblROI / 100 / intPerYear, intPerYear * dblYears) - dblAmt
        Else
            dblInterest = dblAmt * dblROI / 100 * dblYears
        End If
        Return Math.Round(dblInterest, 2).ToString(culture)
    End Function

    Private Function FnInSlab(ByVal dblValue As Double, ByVal strLower As String, ByVal strUpper As String) As Boolean
        Return (strLower = "" OrElse dblValue >= Val(strLower)) AndAlso (strUpper = "" OrElse dblValue <= Val(strUpper))
    End Function

    Private Function FnPeriodsAYear(ByVal strFreq As String) As Integer
        Select Case strFreq
            Case "MLY" : Return 12
            Case "QLY" : Return 4
            Case "HLY" : Return 2
            Case Else : Return 1
        End Select
    End Function

    '*******************************************************************
    '*Account enquiry tabs (UL_AccountEnquiry.asmx): each returns "-1" and the rows as XML, or "0"
    '*when the account has none. Dates come as Date or as the text of the tab's date inputs.
    '********************************************************************
    Public Function FnAccountDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "SAM_sAcctEnqDetails", BranchId, ProductId, AccountId)
    End Function

    Public Function FnAccountBalanceDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String) As String()
        Return FnEnquiryRows(strUniqueId, "SAM_sAcctEnqBalance", BranchId, ProductId, AccountId, FnEnquiryDate(BussDate))
    End Function

    Public Function FnAccountSchdlDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String()
        Return FnEnquiryRows(strUniqueId, "LON_sAcctEnqSchedule", BranchId, ProductId, AccountId, Nothing, Nothing)
    End Function

    Public Function FnAccountArrearDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String()
        Return FnEnquiryRows(strUniqueId, "LON_sAcctEnqArrear", BranchId, ProductId, AccountId)
    End Function

    Public Function FnROIDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "SAM_sAcctEnqROI", BranchId, ProductId, AccountId)
    End Function

    Public Function FnRiskDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "SAM_sAcctEnqRisk", BranchId, ProductId, AccountId)
    End Function

    Public Function FnPF_RCDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "SAM_sAcctEnqPF_RC", BranchId, ProductId, AccountId)
    End Function

    Public Function FnRefiAccountDetails(ByVal strUniqueId As String, ByVal RefinanceId As String, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "LON_sRefiAccounts", RefinanceId)
    End Function

    Public Function FnRefiEligiDetails(ByVal strUniqueId As String, ByVal RefinanceId As String, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "LON_sRefiEligible", RefinanceId)
    End Function

    Public Function FnAccountTransactionDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal dtFrDate As Object, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "SAM_sAcctEnqTxn", BranchId, ProductId, AccountId, FnEnquiryDate(dtFrDate), FnEnquiryDate(BussDate))
    End Function

    ''' <summary>
    ''' "-1", the first and the last due date of the loan's schedule (yyyy-MM-dd) and its opening
    ''' date; "0" when it has no schedule.
    ''' </summary>
    Public Function FnScheduleBeginDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String()
        Dim arrResult() As String = FnEnquiryRows(strUniqueId, "LON_sAcctEnqSchdlRange", BranchId, ProductId, AccountId)
        If arrResult(0) = "-1" Then
            Dim dr As DataRow = objTTDepr.FnXMLToDS(arrResult(1)).Tables(0).Rows(0)
            Return New String() {"-1", CStr(dr("FirstDueDt")), CStr(dr("LastDueDt")), CStr(dr("OpenDt"))}
        End If
        Return arrResult
    End Function

    ''' <summary>
    ''' "-1" when the dates lie between the account's opening date and its last due date, else "0".
    ''' </summary>
    Public Function FnChkScheduleDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal dtFrDate As Object, ByVal BussDate As String, ByVal calling As String) As String()
        Dim arrRange() As String = FnScheduleBeginDetails(strUniqueId, BranchId, ProductId, AccountId)
        If arrRange(0) = "-1" AndAlso FnEnquiryDate(dtFrDate) >= CDate(arrRange(3)) AndAlso FnEnquiryDate(dtFrDate) <= FnEnquiryDate(BussDate) _
           AndAlso FnEnquiryDate(BussDate) <= CDate(arrRange(2)) Then
            Return New String() {"-1", ""}
        End If
        Return New String() {"0", ""}
    End Function

    Public Function FnAccountScheduleDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal dtFrDate As Object, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "LON_sAcctEnqSchedule", BranchId, ProductId, AccountId, FnEnquiryDate(dtFrDate), FnEnquiryDate(BussDate))
    End Function

    Public Function FnPDCDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal dtFrDate As Object, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "LON_sAcctEnqPDC", BranchId, ProductId, AccountId, FnEnquiryDate(dtFrDate), FnEnquiryDate(BussDate))
    End Function

    Public Function FnAccountTDSDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal dtFrDate As Object, ByVal BussDate As String, ByVal calling As String) As String()
        Return FnEnquiryRows(strUniqueId, "DEP_sAcctEnqTDS", BranchId, ProductId, AccountId, FnEnquiryDate(dtFrDate), FnEnquiryDate(BussDate))
    End Function

    Public Function FnChequeDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String()
        Return FnEnquiryRows(strUniqueId, "SAM_sAcctEnqChqBook", BranchId, ProductId, AccountId)
    End Function

    Public Function FnStopChequeDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String()
        Return FnEnquiryRows(strUniqueId, "SAM_sAcctEnqStopChq", BranchId, ProductId, AccountId)
    End Function

    ''' <summary>
    ''' The cheques of the account used in transactions, numbers FrChequeNo to ToChequeNo; "All"
    ''' (the tab's default) or blank leaves that end open.
    ''' </summary>
    Public Function FnUsedChequeDetails(ByVal strUniqueId As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String, ByVal FrChequeNo As String, ByVal ToChequeNo As String) As String()
        Return FnEnquiryRows(strUniqueId, "SAM_sAcctEnqUsedChq", BranchId, ProductId, AccountId, FnChequeNo(FrChequeNo), FnChequeNo(ToChequeNo))
    End Function

    Public Function FnLienDetl(ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String()
        Return FnEnquiryRows("LIEN_" & Guid.NewGuid().ToString(), "SAM_sAcctEnqLien", BranchId, ProductId, AccountId)
    End Function

    ''' <summary>
    ''' "-1" and the account's customer id (column 0) as XML, or "0".
    ''' </summary>
    Public Function FnSelCustID(ByVal strrandom As String, ByVal BranchId As String, ByVal ProductId As String, ByVal AccountId As String) As String()
        Return FnEnquiryRows(strrandom, "SAM_sAcctCustID", BranchId, ProductId, AccountId)
    End Function

    ''' <summary>
    ''' Runs strSPName with the values in order on a connection of its own under strUniqueId.
    ''' </summary>
    Private Function FnEnquiryRows(ByVal strUniqueId As String, ByVal strSPName As String, ByVal ParamArray arrParam() As Object) As String()
        Try
            objTxn.FuncCreateConnection(strUniqueId, objBConfg.GetCnStr)
            Return FnLookUp(strUniqueId, strSPName, arrParam)
        Finally
            objTxn.FuncCloseConnection(strUniqueId)
        End Try
    End Function

    ''' <summary>
    ''' A tab's date: a Date as it is, text as dd-MM-yyyy (the tabs' inputs and the session's
    ''' business date), dd/MM/yyyy or yyyy-MM-dd, else as the current culture reads it.
    ''' </summary>
    Private Function FnEnquiryDate(ByVal objDate As Object) As Date
        Dim dtResult As Date
        If TypeOf objDate Is Date Then Return CDate(objDate)
        If Date.TryParseExact(Trim(CStr(objDate)), New String() {"dd-MM-yyyy", "dd/MM/yyyy", "yyyy-MM-dd"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtResult) Then Return dtResult
        Return CDate(objDate)
    End Function

    Private Function FnChequeNo(ByVal strChequeNo As String) As Object
        If Trim(strChequeNo) = "" OrElse UCase(Trim(strChequeNo)) = "ALL" Then Return Nothing
        Return Trim(strChequeNo)
    End Function

    ''' <summary>
    ''' The XML of the rows of the procedure, or "0" when it gives none.
    ''' </summary>
    Private Function FnSPRtnXML(ByVal strSPName As String, ByVal ParamArray strValues() As String) As String
        Dim ds As DataSet = FnRtnDS(Nothing, strSPName, strValues)
        If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return "0"
        Return objTTDepr.FnDSToXML(ds)
    End Function

    ''' <summary>
    ''' The column 0 of the first row of the procedure, or "0" when it gives none.
    ''' </summary>
    Private Function FnSPRtnValue(ByVal strSPName As String, ByVal ParamArray strValues() As String) As String
        Dim ds As DataSet = FnRtnDS(Nothing, strSPName, strValues)
        If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Return "0"
        Return CStr(ds.Tables(0).Rows(0)(0))
    End Function

    ''' <summary>
    ''' The drawee bank and branch of a cheque's MICR number, as XML, or "0".
    ''' </summary>
    Public Function fngetbranchbank(ByVal MICRNO As String) As String
        Return FnSPRtnXML("CLG_sGetMICRBranchBank", MICRNO)
    End Function

    ''' <summary>
    ''' Deletes the transaction txnid that the branch entered on the business date busnsdate
    ''' (dd-MM-yyyy) and that is not yet authorised: "-1", or "0" when there is none.
    ''' </summary>
    Public Function FnCallServicedlettxn_fn(ByVal BrId As String, ByVal busnsdate As String, ByVal txnid As String) As String
        Return If(FnSPRtnValue("SAM_sDelTxn", BrId, busnsdate, txnid) = "0", "0", "-1")
    End Function

    ''' <summary>
    ''' The number of the next demand draft of the branch's DD series for the operation and the
    ''' drawing account, or "0" when there is no such series.
    ''' </summary>
    Public Function FnGetCurValue(ByVal BrID As String, ByVal OperationID As String, ByVal AccountID As String) As String
        Return FnSPRtnValue("REM_sGetDDCurVal", BrID, OperationID, AccountID)
    End Function

    ''' <summary>
    ''' Moves the branch's DD series for the operation past curValue, the number just issued, and
    ''' returns the next number, or "0" when there is no such series.
    ''' </summary>
    Public Function FnSetNextValue(ByVal BrID As String, ByVal OperationID As String, ByVal curValue As String) As String
        Return FnSPRtnValue("REM_sSetDDNextVal", BrID, OperationID, curValue)
    End Function

    ''' <summary>
    ''' The clearing types of a clearing option, as XML, or "0".
    ''' </summary>
    Public Function FnGetComboItems(ByVal ClrOption As String) As String
        Return FnSPRtnXML("CLG_sSelClrType", ClrOption)
    End Function

    ''' <summary>
    ''' The clearing types of a clearing option that the entry screens offer, as XML, or "0".
    ''' </summary>
    Public Function FnFillComboScr(ByVal ClrOption As String) As String
        Return FnSPRtnXML("CLG_sSelClrTypeScr", ClrOption)
    End Function

    ''' <summary>
    ''' The clearing types of a clearing option that the clearing open and close screens offer, as
    ''' XML, or "0".
    ''' </summary>
    Public Function FnFillComboScr_openclose(ByVal ClrOption As String) As String
        Return FnSPRtnXML("CLG_sSelClrTypeOpenClose", ClrOption)
    End Function

End Class
