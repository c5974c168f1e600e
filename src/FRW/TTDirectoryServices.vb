Namespace Global.WELNONOFRW.FRW.TTDirectoryServices
    ''' <summary>
    ''' Checks users against the directory named by the DAP and servername settings.
    ''' </summary>
    Public Class TTDirectoryServicesComponent
    End Class
End Namespace
