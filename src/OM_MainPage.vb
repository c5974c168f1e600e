''' <summary>
''' Fetches menu data for the main page through DAL_MainPage. Each method opens a connection on the
''' shared ObjTxn under the caller's key, using the configured connection string. It then runs one
''' DAL fetch with that same key, closes the connection and returns the DataSet. If the fetch
''' throws, the connection is closed in the Catch block before the exception is rethrown, so a
''' failed fetch also releases the key's connection. All methods share one ObjTxn instance, so the
''' key is what keeps one caller's connection separate from another's.
''' </summary>
Public Class OM_MainPage
    Dim strScrMnVal As String
    Dim strTblName As String
    Dim strMode, strScrID, strUsrID, strOPRTN, strMnuID, strLogTime As String
    Dim strKeyID As String
    Dim strKyFlds As String
    Dim strUnqID As String
    Dim StrRecStatus, StrTaskName, StrJobRole, StrLogDt As String
    Dim retval As Integer
    Dim strXML As String
    Dim strCrtdBy, strCrtdDt As String
    Dim strPKID As String
    Dim strKeyFld As String
    Dim ObjTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Dim ObjTTConfig As New WELNONOFRW.FRW.TTConfig.clsConfiguration
    Dim objDalMainPg As New DAL_MainPage
    Dim ObjConfig As New WELNONOFRW.FRW.CBS_Config.CBS_Config
    Public Function FnGetMenuDetl(ByVal strUniqID As String, ByVal Mnulvl As String, ByVal strId As String, ByVal strRoleId As String, ByVal strMdlid As String) As DataSet
        'Fetch menu
        Try
            With ObjTxn
                Dim DSGetMenu As New DataSet

                ' The DAL call below receives the same strUniqID, which is how it finds the
                ' connection opened here.
                .FuncCreateConnection(strUniqID, ObjConfig.GetCnStr)
                ' The New DataSet declared above is discarded and replaced by the one the DAL
                ' returns.
                DSGetMenu = objDalMainPg.FuncFetchMenu(strUniqID, Mnulvl, strId, strRoleId, strMdlid)
                .FuncCloseConnection(strUniqID)
                Return DSGetMenu
            End With
        Catch ex As Exception
            ObjTxn.FuncCloseConnection(strUniqID)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same open, fetch and close steps as FnGetMenuDetl, but filtered by menu, user and role
    ''' instead of menu level and module.
    ''' </summary>
    Public Function FnGetTopMenuDetl(ByVal strUniqID As String, ByVal StrMnuId As String, ByVal StrUserId As String, ByVal StrRoleId As String) As DataSet
        'To Fetch menu tool tip values and  its actions..
        Try
            With ObjTxn
                Dim DSFetchTopMenu As New DataSet

                .FuncCreateConnection(strUniqID, ObjConfig.GetCnStr)
                DSFetchTopMenu = objDalMainPg.FuncFetchTopMenu(strUniqID, StrMnuId, StrUserId, StrRoleId)
                .FuncCloseConnection(strUniqID)
                Return DSFetchTopMenu
            End With
        Catch ex As Exception
            ObjTxn.FuncCloseConnection(strUniqID)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same steps as FnGetTopMenuDetl with the same filters, calling FuncFetchUpMenu instead.
    ''' </summary>
    Public Function FnGetUpMenuDetl(ByVal strUniqID As String, ByVal StrMnuId As String, ByVal StrUserId As String, ByVal StrRoleId As String) As DataSet
        'To Fetch menu tool tip values and  its actions..
        Try
            With ObjTxn
                Dim DSFetchUpMenu As New DataSet

                .FuncCreateConnection(strUniqID, ObjConfig.GetCnStr)
                DSFetchUpMenu = objDalMainPg.FuncFetchUpMenu(strUniqID, StrMnuId, StrUserId, StrRoleId)
                .FuncCloseConnection(strUniqID)
                Return DSFetchUpMenu
            End With
        Catch ex As Exception
            ObjTxn.FuncCloseConnection(strUniqID)
            Throw

        End Try
    End Function
    ''' <summary>
    ''' Fetches child menus by menu level, while FnGetChildMnuDetl below looks them up by tooltip
    ''' text. Both also take module and role.
    ''' </summary>
    Function FnGetChildMenuDetl(ByVal strUniqID As String, ByVal Mnulvl As String, ByVal strId As String, ByVal strMdlid As String, ByVal StrRoleId As String) As DataSet
        Try
            'to fetch child menu tool tip and its action
            With ObjTxn
                Dim DSGetChildmenu As New DataSet

                .FuncCreateConnection(strUniqID, ObjConfig.GetCnStr)
                DSGetChildmenu = objDalMainPg.FuncFetchChildMenu(strUniqID, Mnulvl, strId, strMdlid, StrRoleId)
                .FuncCloseConnection(strUniqID)
                Return DSGetChildmenu
            End With
        Catch ar As Exception
            ObjTxn.FuncCloseConnection(strUniqID)
            Throw
        End Try
    End Function
    Function FnGetChildMnuDetl(ByVal strUniqID As String, ByVal StrToolTxt As String, ByVal strId As String, ByVal strMdlid As String, ByVal StrRoleId As String) As DataSet
        Try
            'to fetch child menu tool tip and its action
            With ObjTxn
                Dim DSGetChildmenu As New DataSet

                .FuncCreateConnection(strUniqID, ObjConfig.GetCnStr)
                DSGetChildmenu = objDalMainPg.FuncFetchChildMnu(strUniqID, StrToolTxt, strId, strMdlid, StrRoleId)
                .FuncCloseConnection(strUniqID)
                Return DSGetChildmenu
            End With
        Catch ar As Exception
            ObjTxn.FuncCloseConnection(strUniqID)
            Throw
        End Try
    End Function

    Public Function FnGetMenuDet2(ByVal strId As String) As DataSet
        Try
            With ObjTxn
                Dim DSGetMenu2 As New DataSet

                ' strId is both the connection key and the only filter passed to the DAL.
                .FuncCreateConnection(strId, ObjConfig.GetCnStr)
                DSGetMenu2 = objDalMainPg.FuncFetchMenu2(strId)
                .FuncCloseConnection(strId)
                Return DSGetMenu2
            End With
        Catch ar As Exception
            ObjTxn.FuncCloseConnection(strId)
            Throw
        End Try
    End Function
End Class
