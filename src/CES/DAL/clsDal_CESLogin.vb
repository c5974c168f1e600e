' Two login-side data calls. FnVerifyUser sends the user's four values to the CES_SVerifyUser
' procedure through the instance's shared DAComCon and returns the result set as XML.
' FnWriteEventLog builds a multi-line text block from the session and function details and writes
' it to the Windows event log.
Imports System.Text

Namespace CES.DAL
Public Class clsDal_CESLogin
    '*********************************/
    'COMMON
    'VARIABLE DECLARATION
    '*********************************/
    Private ObjDb As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Public Function FnVerifyUser(ByVal UniqueId As String, ByVal UserName As String, ByVal Password As String, _
                                    ByVal LoginType As String, _
                                    ByVal UserType As String) As String
        '*************************************************************************************************************
        'COMMON
        'DESCRIPTION     : Validates the user.
        'RETURN TYPE   : String (XML of the result dataset)
        'VARIABLE DECLARATION
        Try
            Dim ColParam As New Collection
            Dim DsObj As New DataSet

            ' The values are passed by position with no keys, so this order (name, password, login
            ' type, user type) must match the procedure's parameter order.
            ColParam.Add(UserName, Nothing, Nothing, Nothing)
            ColParam.Add(Password, Nothing, Nothing, Nothing)
            ColParam.Add(LoginType, Nothing, Nothing, Nothing)
            ColParam.Add(UserType, Nothing, Nothing, Nothing)

            DsObj = ObjDb.FuncSPRtnDS(UniqueId, "CES_SVerifyUser", ColParam)
            Return DsObj.GetXml
        Catch Excp As Exception
            Throw
        End Try
    End Function
    Public Function FnWriteEventLog(ByVal LogName As String, ByVal SessionId As String, ByVal UserId As String, ByVal MenuId As String, ByVal UniqueId As String, ByVal FunctionName As String) As String
        Try
            Dim strbLogStr As New StringBuilder
            ' Chr(13) ends each field, so each of the six fields appears on its own line in the
            ' entry.
            strbLogStr.Append("Session ID : " & SessionId & Chr(13))
            strbLogStr.Append("UserId     : " & UserId & Chr(13))
            strbLogStr.Append("MnuId      : " & MenuId & Chr(13))
            strbLogStr.Append("QryStr     : " & UniqueId & Chr(13))
            strbLogStr.Append("Fn Name    : " & FunctionName & Chr(13))
            strbLogStr.Append("TimeStame  : " & Now() & Chr(13))
            ' LogName is passed as the event source argument of EventLog.WriteEntry, so it must be
            ' a source the process can write to or register.
            System.Diagnostics.EventLog.WriteEntry(LogName, strbLogStr.ToString)
        Catch Excp As Exception
            Throw
        End Try
    End Function
End Class
End Namespace
