Imports TTDataAccess.FRW.TTDataAccess

Public Class DAL_MainPage

    Dim DSobj As DataSet
    Dim objTxn As New DAComCon

    ''' <summary>
    ''' The menus of a role (SAM_sFetchMenu). Level "M": the modules, one row each. Level "S": the
    ''' menu tree of module strMdlid, one table per depth; the first column of a table holds its
    ''' parent's id, the second its own id.
    ''' </summary>
    Public Function FuncFetchMenu(ByVal strUniqID As String, ByVal Mnulvl As String, ByVal strId As String, ByVal strRoleId As String, ByVal strMdlid As String) As DataSet
        Return FnRtnDS(strUniqID, "SAM_sFetchMenu", Mnulvl, strId, strRoleId, strMdlid)
    End Function

    Public Function FuncFetchTopMenu(ByVal strUniqID As String, ByVal StrMnuId As String, ByVal StrUserId As String, ByVal StrRoleId As String) As DataSet
        Return FnRtnDS(strUniqID, "SAM_sFetchTopMenu", StrMnuId, StrUserId, StrRoleId)
    End Function

    Public Function FuncFetchUpMenu(ByVal strUniqID As String, ByVal StrMnuId As String, ByVal StrUserId As String, ByVal StrRoleId As String) As DataSet
        Return FnRtnDS(strUniqID, "SAM_sFetchUpMenu", StrMnuId, StrUserId, StrRoleId)
    End Function

    Public Function FuncFetchChildMenu(ByVal strUniqID As String, ByVal Mnulvl As String, ByVal strId As String, ByVal strMdlid As String, ByVal StrRoleId As String) As DataSet
        Return FnRtnDS(strUniqID, "SAM_sFetchChildMenu", Mnulvl, strId, strMdlid, StrRoleId)
    End Function

    Public Function FuncFetchChildMnu(ByVal strUniqID As String, ByVal StrToolTxt As String, ByVal strId As String, ByVal strMdlid As String, ByVal StrRoleId As String) As DataSet
        Return FnRtnDS(strUniqID, "SAM_sFetchChildMnu", StrToolTxt, strId, strMdlid, StrRoleId)
    End Function

    Public Function FuncFetchMenu2(ByVal strId As String) As DataSet
        Return FnRtnDS(strId, "SAM_sFetchMenu2", strId)
    End Function
End Class
