Imports System.DirectoryServices

Namespace Global.WELNONOFRW.FRW.TTDirectoryServices
    ''' <summary>
    ''' Checks users against the directory at the path the DAP and servername settings make.
    ''' </summary>
    Public Class TTDirectoryServicesComponent
        ''' <summary>
        ''' True when the directory holds a user (objectClass user) with this account name and
        ''' accepts the password for it: the user's entry is looked up, then bound to with it.
        ''' </summary>
        Public Function FindUser(ByVal strPath As String, ByVal Username As String, ByVal Password As String, ByVal strDomain As String) As Boolean
            Dim searcher As New DirectorySearcher(New DirectoryEntry(strPath), "(&(objectClass=user)(sAMAccountName=" & FnEscape(Username) & "))")
            Dim result As SearchResult = searcher.FindOne()
            ' An empty password would bind anonymously.
            If result Is Nothing OrElse Password = "" Then Return False
            ' The entry's name follows the server in its path: ldap://server:port/cn=...
            Dim strDN As String = result.Path.Substring(result.Path.IndexOf("/", "ldap://".Length) + 1)
            Dim entry As New DirectoryEntry(result.Path, strDN, Password, AuthenticationTypes.None)
            Try
                entry.RefreshCache()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function FnEscape(ByVal strValue As String) As String
            Return strValue.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00")
        End Function
    End Class
End Namespace
