Imports System.Configuration

Namespace Global.WELNONOFRW.FRW.CBS_Config
    ''' <summary>
    ''' The framework's database settings: the COMMON connection string of Web.config.
    ''' </summary>
    Public Class CBS_Config
        Public ReadOnly Property GetCnStr() As String
            Get
                Return ConfigurationManager.ConnectionStrings("COMMON").ConnectionString
            End Get
        End Property

        ''' <summary>
        ''' The kind of database connection the callers hold: the DBType setting (0 SqlClient, 1 OLE DB).
        ''' </summary>
        Public ReadOnly Property GetDBType() As String
            Get
                Return ConfigurationManager.AppSettings("DBType")
            End Get
        End Property
    End Class
End Namespace
