Namespace Global.WELNONOFRW.FRW.TTErrorHandler
    ''' <summary>
    ''' Publishes exceptions to the event log under the source WELNONO.
    ''' </summary>
    Public Class ExceptionManager
        Public Shared Sub Publish(ByVal ex As Exception)
            EventLog.WriteEntry("WELNONO", ex.ToString(), EventLogEntryType.Error)
        End Sub
    End Class
End Namespace
