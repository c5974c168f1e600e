Imports System.Collections.Generic
Imports System.Configuration
Imports System.Web
Imports MySqlConnector

Namespace Global.TTDataAccess.FRW.TTDataAccess
    ''' <summary>
    ''' The framework's data access: one open MariaDB connection per id that the caller names, shared
    ''' by every DAComCon instance of the request, with at most one transaction on it. A procedure runs as
    ''' CALL name(?, ...) with the Collection's values in order; each result set becomes one DataTable.
    ''' </summary>
    Public Class DAComCon
        ' The open connections and transactions by id. In a web request the ids are that request's
        ' own, so two requests that name the same id (a selector opened before a screen set the
        ' session's UNQID, say) never share a connection; outside one they are shared.
        Private Class Store
            Public ReadOnly Connections As New Dictionary(Of String, MySqlConnection)
            Public ReadOnly Transactions As New Dictionary(Of String, MySqlTransaction)
            ' Ids whose connection FuncBeginTransaction opened: it closes when the transaction ends.
            Public ReadOnly TransactionConnections As New HashSet(Of String)
        End Class

        Private Shared ReadOnly SharedStore As New Store

        Private Shared ReadOnly Property Current As Store
            Get
                If HttpContext.Current Is Nothing Then Return SharedStore
                If HttpContext.Current.Items(GetType(Store)) Is Nothing Then HttpContext.Current.Items(GetType(Store)) = New Store
                Return HttpContext.Current.Items(GetType(Store))
            End Get
        End Property

        ''' <summary>
        ''' Isolation levels of FuncBeginTransaction, numbered as System.Data.IsolationLevel.
        ''' </summary>
        Public Enum UdtTransactionLevel
            ReadCommitted = IsolationLevel.ReadCommitted
            TTReadCommitted = IsolationLevel.ReadCommitted
            DirtyRead = IsolationLevel.ReadUncommitted
            ReadUnCommited = IsolationLevel.ReadUncommitted
            RepeatableRead = IsolationLevel.RepeatableRead
            CursorLib = IsolationLevel.ReadCommitted
            DACXactReadComm = IsolationLevel.ReadCommitted
            txReadCommitted = IsolationLevel.ReadCommitted
        End Enum

        ''' <summary>
        ''' The kind of connection FuncExecuteSP runs on.
        ''' </summary>
        Public Enum UdtCnnType
            ReadWrite = 1
        End Enum

        ''' <summary>
        ''' Opens a connection under strUnqID and returns True. strconn is the name of a connection
        ''' string in Web.config ("COMMON") or a connection string itself. An id that is already open
        ''' is kept as it is, and False is returned.
        ''' </summary>
        Public Function FuncCreateConnection(ByVal strUnqID As String, ByVal strconn As String) As Boolean
            Dim store As Store = Current
            SyncLock store
                If store.Connections.ContainsKey(strUnqID) Then Return False
                Dim cnSetting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(strconn)
                Dim cn As New MySqlConnection(If(cnSetting Is Nothing, strconn, cnSetting.ConnectionString))
                cn.Open()
                store.Connections(strUnqID) = cn
                Return True
            End SyncLock
        End Function

        ''' <summary>
        ''' Closes the connection of strUnqID; a transaction still open on it is rolled back.
        ''' </summary>
        Public Sub FuncCloseConnection(ByVal strUnqID As String)
            Dim store As Store = Current
            If strUnqID Is Nothing Then Exit Sub
            Dim cn As MySqlConnection = Nothing
            SyncLock store
                If Not store.Connections.TryGetValue(strUnqID, cn) Then Exit Sub
                store.Connections.Remove(strUnqID)
                store.Transactions.Remove(strUnqID)
            End SyncLock
            cn.Dispose()
        End Sub

        ''' <summary>
        ''' Starts the transaction of strUnqID's connection; the procedures run on it until it is
        ''' committed or rolled back. An id with no open connection gets one (COMMON) until then.
        ''' </summary>
        Public Function FuncBeginTransaction(ByVal strUnqID As String, ByVal udtTransactionLevel As UdtTransactionLevel) As Boolean
            Dim store As Store = Current
            If FuncCreateConnection(strUnqID, "COMMON") Then
                SyncLock store
                    store.TransactionConnections.Add(strUnqID)
                End SyncLock
            End If
            SyncLock store
                store.Transactions(strUnqID) = store.Connections(strUnqID).BeginTransaction(CType(udtTransactionLevel, IsolationLevel))
            End SyncLock
            Return True
        End Function

        ''' <summary>
        ''' Commits the transaction of strUnqID, when there is one.
        ''' </summary>
        Public Sub FuncCommitTransaction(ByVal strUnqID As String)
            FnEndTransaction(strUnqID, True)
        End Sub

        ''' <summary>
        ''' Rolls back the transaction of strUnqID, when there is one.
        ''' </summary>
        Public Sub FuncRollbackTransaction(ByVal strUnqID As String)
            FnEndTransaction(strUnqID, False)
        End Sub

        Private Function FnEndTransaction(ByVal strUnqID As String) As MySqlTransaction
            Dim store As Store = Current
            Dim txn As MySqlTransaction = Nothing
            SyncLock store
                If strUnqID IsNot Nothing AndAlso store.Transactions.TryGetValue(strUnqID, txn) Then store.Transactions.Remove(strUnqID)
            End SyncLock
            Return txn
        End Function

        ''' <summary>
        ''' Ends the transaction of strUnqID and closes the connection that FuncBeginTransaction
        ''' opened for it.
        ''' </summary>
        Private Sub FnEndTransaction(ByVal strUnqID As String, ByVal blnCommit As Boolean)
            Dim store As Store = Current
            Dim txn As MySqlTransaction = FnEndTransaction(strUnqID)
            If txn IsNot Nothing Then
                If blnCommit Then txn.Commit() Else txn.Rollback()
            End If
            Dim blnOwned As Boolean
            SyncLock store
                blnOwned = strUnqID IsNot Nothing AndAlso store.TransactionConnections.Remove(strUnqID)
            End SyncLock
            If blnOwned Then FuncCloseConnection(strUnqID)
        End Sub

        ''' <summary>
        ''' Runs a stored procedure that returns no rows and gives the number of rows it changed.
        ''' </summary>
        Public Function FuncExecuteSP(ByVal UniqueID As String, ByVal strSPName As String, ByVal udtCnnType As UdtCnnType) As Integer
            Dim blnOwnConnection As Boolean = FuncCreateConnection(UniqueID, "COMMON")
            Try
                Return FnCommand(UniqueID, "CALL `" & strSPName.Replace("`", "``") & "`()").ExecuteNonQuery()
            Finally
                If blnOwnConnection Then FuncCloseConnection(UniqueID)
            End Try
        End Function

        ''' <summary>
        ''' Runs a stored procedure on the connection of UniqueId and returns its result sets.
        ''' </summary>
        Public Function FuncSPRtnDS(ByVal UniqueId As String, ByVal strSPName As String, Optional ByVal ColParam As Collection = Nothing) As DataSet
            Dim marks As New List(Of String)
            If ColParam IsNot Nothing Then
                For Each value As Object In ColParam
                    marks.Add("?")
                Next
            End If
            Return FnRun(UniqueId, "CALL `" & strSPName.Replace("`", "``") & "`(" & String.Join(", ", marks) & ")", ColParam)
        End Function

        ''' <summary>
        ''' Runs query text (a configured query or view) on the connection of UniqueId.
        ''' </summary>
        Public Function FuncQryRtnDS(ByVal UniqueId As String, ByVal strqry As String) As DataSet
            Return FnRun(UniqueId, strqry, Nothing)
        End Function

        ''' <summary>
        ''' A command of strSQL on the open connection of UniqueId, in its transaction when it has one.
        ''' </summary>
        Private Function FnCommand(ByVal UniqueId As String, ByVal strSQL As String) As MySqlCommand
            Dim store As Store = Current
            SyncLock store
                Dim txn As MySqlTransaction = Nothing
                store.Transactions.TryGetValue(UniqueId, txn)
                Return New MySqlCommand(strSQL, store.Connections(UniqueId), txn)
            End SyncLock
        End Function

        ''' <summary>
        ''' Runs strSQL with the values of ColParam for its ? marks. An id with no open connection,
        ''' or no id (Nothing), gets one (COMMON) for this call only.
        ''' </summary>
        Private Function FnRun(ByVal UniqueId As String, ByVal strSQL As String, ByVal ColParam As Collection) As DataSet
            If UniqueId Is Nothing Then UniqueId = Guid.NewGuid().ToString()
            Dim blnOwnConnection As Boolean = FuncCreateConnection(UniqueId, "COMMON")
            Try
                Dim cmd As MySqlCommand = FnCommand(UniqueId, strSQL)
                If ColParam IsNot Nothing Then
                    For Each value As Object In ColParam
                        cmd.Parameters.Add(New MySqlParameter With {.Value = If(value, DBNull.Value)})
                    Next
                End If
                Dim ds As New DataSet
                Using da As New MySqlDataAdapter(cmd)
                    da.Fill(ds)
                End Using
                Return ds
            Finally
                If blnOwnConnection Then FuncCloseConnection(UniqueId)
            End Try
        End Function

        ''' <summary>
        ''' Loads the bank's administration settings (FRW_sGetAdminInfo, one row) into the
        ''' application state, one entry per column, e.g. ApplicationBankID.
        ''' </summary>
        Public Sub FnLoadAdminInfo()
            Dim ds As DataSet = FuncSPRtnDS("ADMIN_" & Guid.NewGuid().ToString(), "FRW_sGetAdminInfo")
            For Each col As DataColumn In ds.Tables(0).Columns
                HttpContext.Current.Application(col.ColumnName) = ds.Tables(0).Rows(0)(col)
            Next
        End Sub

        ''' <summary>
        ''' The settings this would decode are encrypted with a key that is not part of this
        ''' program, so nothing is decoded here.
        ''' </summary>
        Public Function TripleDESDecode(ByVal password As String, ByVal strKey As String) As String
            Throw New NotSupportedException("Encrypted settings cannot be decoded: the key is not available.")
        End Function
    End Class

    ''' <summary>
    ''' Data access over a connection object that the caller holds.
    ''' </summary>
    Public Class DataAccess
        ''' <summary>
        ''' The kind of the caller's connection object: 0 SqlClient, 1 OLE DB (the DBType setting).
        ''' </summary>
        Public Enum UdtDataAccessType
            SqlClient = 0
            OleDb = 1
        End Enum

        Public Property propDBType As UdtDataAccessType

        Private strConnection As String

        ''' <summary>
        ''' Takes the connection string for the caller's connection handle and returns True. Each call
        ''' below then runs on its own MariaDB connection, opened and closed around it.
        ''' </summary>
        Public Function FuncOpenConnection(ByVal P_cnStr As String, ByVal cn As IDbConnection) As Boolean
            strConnection = P_cnStr
            Return True
        End Function

        Public Function FuncSPRtnDS(ByVal cn As IDbConnection, ByVal Strsql As String, ByVal colParam As Collection) As DataSet
            Dim id As String = "DA_" & Guid.NewGuid().ToString()
            Dim db As New DAComCon
            db.FuncCreateConnection(id, strConnection)
            Try
                Return db.FuncSPRtnDS(id, Strsql, colParam)
            Finally
                db.FuncCloseConnection(id)
            End Try
        End Function

        Public Function FuncReturnDataset(ByVal Strsql As String, ByVal cn As IDbConnection) As DataSet
            Dim id As String = "DA_" & Guid.NewGuid().ToString()
            Dim db As New DAComCon
            db.FuncCreateConnection(id, strConnection)
            Try
                Return db.FuncQryRtnDS(id, Strsql)
            Finally
                db.FuncCloseConnection(id)
            End Try
        End Function
    End Class
End Namespace
