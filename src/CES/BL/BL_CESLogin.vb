' Hands login credentials, login type and user type straight to the CES data layer's user check
' and returns its string unchanged; no checks happen here.
Imports System.Transactions
Imports System.Data.SqlClient
Imports System.Xml

Namespace CES.BL
Public Class BL_CESLogin
    Dim oBJDAL As New WELNONO.CES.DAL.clsDal_CESLogin

    Public Function FuncVerifyUserDetails(ByVal UniqueId As String, ByVal strUserName As String, ByVal StrPassword As String, ByVal LoginType As String, ByVal UserType As String) As String
        Dim strIsValidUser As String = oBJDAL.FnVerifyUser(UniqueId, strUserName, StrPassword, LoginType, UserType)
        Return strIsValidUser
    End Function

End Class
End Namespace
