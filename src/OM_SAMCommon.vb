' Passes a unique ID and user ID straight to a DAL_SAMCommon instance and returns its string
' results unchanged. Exceptions propagate to the caller through Catch/Throw.
Imports System.Data.SqlClient
Imports TTUtils
Imports System.Web

Public Class OM_SAMCommon

    ''' <summary>
    ''' Created once per OM_SAMCommon instance and shared by every method here.
    ''' </summary>
    Dim ObjDal As New DAL_SAMCommon

    Public Function FuncGetUserRoles(ByVal UniqueID As String, ByVal UserId As String) As String
        Try
            Dim dt As String
            dt = ObjDal.FuncUserGroups(UniqueID, UserId)
            Return dt
        Catch
            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try
    End Function

    Public Function FuncGetMarquee(ByVal UniqueID As String, ByVal UserId As String) As String
        Try
            Dim dt As String
            dt = ObjDal.FuncUserMarquee(UniqueID, UserId)
            Return dt
        Catch
            Throw
        End Try
    End Function

    Public Function FuncGetUserDefaultRole(ByVal UniqueId As String, ByVal UserId As String) As String
        Try
            Dim GroupId As String
            GroupId = ObjDal.FuncgetUsrDefaultGrp(UniqueId, UserId)
            Return GroupId
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' No return type is declared and nothing is returned, so callers receive Nothing as an Object.
    ''' </summary>
    Public Function FuncLogoutUser(ByVal UniqueId As String, ByVal UserId As String)
        Try
            ObjDal.FuncLogoutUser(UniqueId, UserId)
        Catch
            Throw
        End Try
    End Function
End Class
