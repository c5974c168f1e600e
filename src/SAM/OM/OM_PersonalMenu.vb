Imports WELNONO.SAM.DAL
Namespace SAM.OM
''' <summary>
''' Wraps clsDAL_PersonalMenu for a user's personal menu entries. Each method opens a connection
''' under the caller's key, makes one DAL call with that key and closes the connection in Finally.
''' </summary>
Public Class OM_PersonalMenu

    Dim objdal As New clsDAL_PersonalMenu
    'Const_Declaration
    Dim strlang As String
    Dim objBbkConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Dim strconn As String
    Dim tranmode1 As Boolean
    Dim objtxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim strUniqueid As String
    Dim Dsreturn As New DataSet
    Dim objtdll As New WELNONOFRW.FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' strreturn is an instance field, so calls on one instance all write to the same variable.
    ''' </summary>
    Dim strreturn As String

    Public Function FnGetMenuName(ByVal strUniqueid As String, ByVal strMainVal As String) As String
        strconn = objBbkConfig.GetCnStr
        ' The connection is opened before Try, so if opening throws, the Finally close is not
        ' reached.
        tranmode1 = objtxn.FuncCreateConnection(strUniqueid, strconn)
        Try
            strreturn = objdal.FuncSAM_sGetMenuName(strUniqueid, strMainVal)
            Return strreturn
        Catch
            Throw
        Finally
            objtxn.FuncCloseConnection(strUniqueid)
        End Try
    End Function

    Public Function FnGetMenuDet(ByVal strUniqueid As String, ByVal strMenuID As String, ByVal strUserId As String) As String
        strconn = objBbkConfig.GetCnStr
        tranmode1 = objtxn.FuncCreateConnection(strUniqueid, strconn)
        Try
            strreturn = objdal.FuncSAM_sPersonalMenuSelect(strUniqueid, strMenuID, strUserId)
            Return strreturn
        Catch
            Throw
        Finally
            objtxn.FuncCloseConnection(strUniqueid)
        End Try
    End Function

    Public Function FnInsertDet(ByVal strUniqueid As String, ByVal strMainVal As String) As String
        strconn = objBbkConfig.GetCnStr
        tranmode1 = objtxn.FuncCreateConnection(strUniqueid, strconn)
        Try
            ' CStr turns the DAL's insert result into the string returned to the caller.
            strreturn = CStr(objdal.FuncSAM_sPersonalMenuInsert(strUniqueid, strMainVal))
            Return strreturn
        Catch
            Throw
        Finally
            objtxn.FuncCloseConnection(strUniqueid)
        End Try
    End Function

    Public Function FnUpdateDet(ByVal strUniqueid As String, ByVal strMainVal As String) As String
        strconn = objBbkConfig.GetCnStr
        tranmode1 = objtxn.FuncCreateConnection(strUniqueid, strconn)
        Try
            ' CStr turns the DAL's update result into the string returned to the caller.
            strreturn = CStr(objdal.FuncSAM_sPersonalMenuUpdate(strUniqueid, strMainVal))
            Return strreturn
        Catch
            Throw
        Finally
            objtxn.FuncCloseConnection(strUniqueid)
        End Try
    End Function

    Public Function FnDeleteDet(ByVal strUniqueid As String, ByVal strUserID As String, ByVal strMenuid As String) As String
        strconn = objBbkConfig.GetCnStr
        tranmode1 = objtxn.FuncCreateConnection(strUniqueid, strconn)
        Try
            ' The DAL takes menu ID before user ID, the reverse of this method's own parameter
            ' order.
            strreturn = CStr(objdal.FuncSAM_sPersonalMenuDelete(strUniqueid, strMenuid, strUserID))
            Return strreturn
        Catch
            Throw
        Finally
            objtxn.FuncCloseConnection(strUniqueid)
        End Try
    End Function
End Class

End Namespace
