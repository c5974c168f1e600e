Imports System.Text

Namespace SAM.DAL
''' <summary>
''' Login, URL-access and password-change checks for the SAM module, each run through one stored
''' procedure.
''' </summary>
Public Class ClsDal_Login
    '*********************************/
    'COMMON 
    'VARIABLE DECLARATION
    '*********************************/
    Private ObjDb As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Public Function FnVerifyUser(ByVal UniqueId As String, ByVal UserName As String, ByVal Password As String, _
                                    ByVal LoginType As String) As String
        '*************************************************************************************************************
        'COMMON
        'DESCRIPTION     : Validates the user.
        'RETURN TYPE   : String (XML of the result dataset)
        'VARIABLE DECLARATION
        Try
            Dim ColParam As New Collection
            Dim DsObj As New DataSet

            ' The keys are Nothing, so the collection carries no names and the add order must
            ' follow the procedure's parameters.
            ColParam.Add(UserName, Nothing, Nothing, Nothing)
            ColParam.Add(Password, Nothing, Nothing, Nothing)
            ColParam.Add(LoginType, Nothing, Nothing, Nothing)

            DsObj = ObjDb.FuncSPRtnDS(UniqueId, "SAM_SVerifyUser", ColParam)
            Return DsObj.GetXml
        Catch Excp As Exception
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Returns the XML of the dataset from SAM_SVerifyURL. Any exception is passed to the caller.
    ''' </summary>
    Public Function FnVerifyURL(ByVal UniqueId As String, ByVal UserName As String, ByVal URL As String) As String
        '*************************************************************************************************************
        'COMON
        'DESCRIPTION     : Validates the user's access to a URL.
        'RETURN TYPE   : String (XML of the result dataset)
        'VARIABLE DECLARATION
        Try
            Dim ColParam As New Collection
            Dim DsObj As New DataSet

            ColParam.Add(UserName, Nothing, Nothing, Nothing)
            ColParam.Add(URL, Nothing, Nothing, Nothing)

            DsObj = ObjDb.FuncSPRtnDS(UniqueId, "SAM_SVerifyURL", ColParam)
            Return DsObj.GetXml
        Catch Excp As Exception
            Throw

        End Try
    End Function

    ''' <summary>
    ''' Returns the Status column of the first row. It returns "" when the procedure gives no table
    ''' or no rows, and passes any exception to the caller.
    ''' </summary>
    Public Function FnSAM_sUpdUsrPwd(ByVal UniqueId As String, ByVal UserName As String, ByVal OldPassword As String, ByVal NewPassword As String) As String
        '*************************************************************************************************************
        'COMON
        'DESCRIPTION     : Updates the user's password.
        'RETURN TYPE   : String (status)
        'VARIABLE DECLARATION
        Try
            Dim ColParam As New Collection
            Dim DsObj As New DataSet

            ColParam.Add(UserName, Nothing, Nothing, Nothing)
            ColParam.Add(OldPassword, Nothing, Nothing, Nothing)
            ColParam.Add(NewPassword, Nothing, Nothing, Nothing)

            DsObj = ObjDb.FuncSPRtnDS(UniqueId, "SAM_sUpdUsrPwd", ColParam)
            If DsObj.Tables.Count > 0 Then
                If DsObj.Tables(0).Rows.Count > 0 Then
                    ' The Status value is converted implicitly to String, so a DBNull value here
                    ' throws to the caller.
                    FnSAM_sUpdUsrPwd = DsObj.Tables(0).Rows(0).Item("Status")
                Else
                    FnSAM_sUpdUsrPwd = ""
                End If
            Else
                FnSAM_sUpdUsrPwd = ""
            End If
            FnSAM_sUpdUsrPwd = FnSAM_sUpdUsrPwd
        Catch Excp As Exception
            Throw

        End Try
    End Function

    ''' <summary>
    ''' The message is only assembled here, and the function returns Nothing.
    ''' </summary>
    Public Function FnWriteEventLog(ByVal LogName As String, ByVal SessionId As String, ByVal UserId As String, ByVal MenuId As String, ByVal UniqueId As String, ByVal FunctionName As String) As String
        Try
            Dim strbLogStr As New StringBuilder
            strbLogStr.Append("Session ID : " & SessionId & Chr(13))
            strbLogStr.Append("UserId     : " & UserId & Chr(13))
            strbLogStr.Append("MnuId      : " & MenuId & Chr(13))
            strbLogStr.Append("QryStr     : " & UniqueId & Chr(13))
            strbLogStr.Append("Fn Name    : " & FunctionName & Chr(13))
            strbLogStr.Append("TimeStame  : " & Now() & Chr(13))
        Catch Excp As Exception
            Throw
        End Try
    End Function
End Class

Public Class clsDAL_PersonalMenu
    Dim colParam, colparamname As Collection
    Dim dsobj As New DataSet
    Dim objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    Dim dsDet As New DataSet

    ''' <summary>
    ''' The menu's standard name, MnuName (SAM_sGetMenuName), as XML.
    ''' </summary>
    Public Function FuncSAM_sGetMenuName(ByVal strUniqueid As String, ByVal strMainVal As String) As String
        Return FnRun(strUniqueid, "SAM_sGetMenuName", strMainVal)
    End Function

    ''' <summary>
    ''' The user's own name for the menu, UserDefnMenuName (SAM_sPersonalMenuSelect), as XML with no
    ''' table when there is none.
    ''' </summary>
    Public Function FuncSAM_sPersonalMenuSelect(ByVal strUniqueid As String, ByVal strMenuID As String, ByVal strUserId As String) As String
        Return FnRun(strUniqueid, "SAM_sPersonalMenuSelect", strMenuID, strUserId)
    End Function

    ''' <summary>
    ''' Saves a user's name for a menu from the XML of its Table1 row (UserID, MenuID, Det,
    ''' CrtdDt, CrtdBy).
    ''' </summary>
    Public Function FuncSAM_sPersonalMenuInsert(ByVal strUniqueid As String, ByVal strMainVal As String) As String
        Return FnRun(strUniqueid, "SAM_sPersonalMenuInsert", strMainVal)
    End Function

    Public Function FuncSAM_sPersonalMenuUpdate(ByVal strUniqueid As String, ByVal strMainVal As String) As String
        Return FnRun(strUniqueid, "SAM_sPersonalMenuUpdate", strMainVal)
    End Function

    Public Function FuncSAM_sPersonalMenuDelete(ByVal strUniqueid As String, ByVal strMenuid As String, ByVal strUserID As String) As String
        Return FnRun(strUniqueid, "SAM_sPersonalMenuDelete", strMenuid, strUserID)
    End Function

    Private Function FnRun(ByVal strUniqueid As String, ByVal strSPName As String, ByVal ParamArray Values() As String) As String
        dsobj = FnRtnDS(strUniqueid, strSPName, Values)
        Return objtdll.FnDSToXML(dsobj)
    End Function
End Class
End Namespace
