Namespace Global.WELNONOFRW.FRW.TTErrorHandler
    ''' <summary>
    ''' Publishes exceptions to the event log under the source WELNONO.
    ''' </summary>
    Public Class ExceptionManager
        Public Shared Sub Publish(ByVal ex As Exception)
            EventLog.WriteEntry("WELNONO", ex.ToString(), EventLogEntryType.Error)
        End Sub
    End Class

    ''' <summary>
    ''' Held by pages and classes that report their errors through ExceptionManager.
    ''' </summary>
    Public Class ErrorHandler
    End Class

    ''' <summary>
    ''' The program's exceptions, and the text the error page shows for an error.
    ''' </summary>
    Public Class TTException
        Inherits Exception

        Public Shared Function GetErrMsg(ByVal Number As Integer, ByVal Description As String, ByVal strlang As String, Optional ByVal ex As Exception = Nothing) As Object
            Return "Error " & Number & ": " & Description
        End Function
    End Class
End Namespace
