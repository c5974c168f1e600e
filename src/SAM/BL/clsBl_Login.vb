' Login checks for the SAM side. Both functions pass the caller's values to ClsDal_Login and
' return its string unchanged: one checks credentials with a login type, and the other checks a
' user name against a URL.
Imports System.Transactions
Imports System.Data.SqlClient
Imports System.Xml

Namespace SAM.BL
Public Class clsBl_Login
    Dim oBJDAL As New WELNONO.SAM.DAL.ClsDal_Login


    Public Function FuncVerifyUserDetails(ByVal UniqueId As String, ByVal strUserName As String, ByVal StrPassword As String, ByVal LoginType As String) As String
        Dim strIsValidUser As String = oBJDAL.FnVerifyUser(UniqueId, strUserName, StrPassword, LoginType)
        Return strIsValidUser
    End Function

    Public Function FuncVerifyURLDetails(ByVal UniqueId As String, ByVal strUserName As String, ByVal URL As String) As String
        Dim strIsValidURL As String = oBJDAL.FnVerifyURL(UniqueId, strUserName, URL)
        Return strIsValidURL
    End Function

End Class
End Namespace
