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

End Class
