Imports System.Configuration

Namespace Global.WELNONOFRW.FRW.TTConfig
    ''' <summary>
    ''' The framework's settings, read from Web.config's appSettings (ConString, DBType, ...).
    ''' </summary>
    Public Class clsConfiguration
        Public Function FnGetConfigDet(ByVal strKey As String) As String
            Return ConfigurationManager.AppSettings(strKey)
        End Function
    End Class
End Namespace
