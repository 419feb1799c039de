' Stand-in for SQL Server over SQLite: the connection and its transaction.
' "Data Source"/"Server" is a folder, "Initial Catalog"/"Database" the file <name>.db in it.
' Every other .db file of the folder is attached under its own name, so that the three-part
' names of another database (OtherDb.dbo.Table) can be read inside a transaction too.
Imports System.IO

Namespace System.Data.SqlClient

    Public NotInheritable Class SqlConnection
        Inherits DbConnection

        Private strConnectionString As String = ""
        Private strFolder As String = ""
        Private strDatabase As String = ""
        Friend Inner As SqliteConnection
        Friend Pending As SqlTransaction

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return strConnectionString
            End Get
            Set(value As String)
                strConnectionString = If(value, "")
                Dim csb As New DbConnectionStringBuilder With {.ConnectionString = strConnectionString}
                strFolder = Pick(csb, "Data Source", "Server")
                strDatabase = Pick(csb, "Initial Catalog", "Database")
            End Set
        End Property

        Private Shared Function Pick(csb As DbConnectionStringBuilder, ParamArray keys() As String) As String
            For Each k In keys
                Dim v As Object = Nothing
                If csb.TryGetValue(k, v) Then Return CStr(v)
            Next
            Return ""
        End Function

        Public Overrides ReadOnly Property Database As String
            Get
                Return strDatabase
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return strFolder
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return "SQLite " & If(Inner Is Nothing, "", Inner.ServerVersion)
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Inner Is Nothing, ConnectionState.Closed, Inner.State)
            End Get
        End Property

        ''' <summary>
        ''' Always throws in this stub; SqlClient switches the open connection to the named
        ''' database.
        ''' </summary>
        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' Calling Open on a connection that is already open builds a new inner connection here,
        ''' where SqlClient throws InvalidOperationException.
        ''' </summary>
        Public Overrides Sub Open()
            Try
                Directory.CreateDirectory(strFolder)
                Dim strFile As String = Path.Combine(strFolder, strDatabase & ".db")
                Inner = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = strFile, .Pooling = False}.ToString())
                Inner.Open()
                Inner.CreateFunction(Of String, Long, String)("TSQL_LEFT", Function(s, n) If(s Is Nothing, Nothing, s.Substring(0, CInt(Math.Min(Math.Max(n, 0), s.Length)))), True)
                Inner.CreateFunction(Of String, Long, String)("TSQL_RIGHT", Function(s, n) If(s Is Nothing, Nothing, s.Substring(s.Length - CInt(Math.Min(Math.Max(n, 0), s.Length)))), True)
                For Each strOther In Directory.GetFiles(strFolder, "*.db")
                    Dim strName As String = Path.GetFileNameWithoutExtension(strOther)
                    If Path.GetFullPath(strOther) = Path.GetFullPath(strFile) OrElse Not Regex.IsMatch(strName, "^[A-Za-z_]\w*$") Then Continue For
                    Using cmd = Inner.CreateCommand()
                        cmd.CommandText = "ATTACH DATABASE @file AS " & strName
                        cmd.Parameters.AddWithValue("@file", strOther)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            Catch ex As SqliteException
                Throw New SqlException(ex.Message, ex)
            End Try
        End Sub

        Public Overrides Sub Close()
            If Inner IsNot Nothing Then
                Inner.Dispose()
                Inner = Nothing
            End If
            Pending = Nothing
        End Sub

        Public Shadows Function BeginTransaction() As SqlTransaction
            Return CType(BeginDbTransaction(IsolationLevel.Unspecified), SqlTransaction)
        End Function

        ''' <summary>
        ''' isolationLevel is ignored, and the transaction always reports Serializable; SqlClient
        ''' applies the requested level, which is ReadCommitted by default.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            If Pending IsNot Nothing Then Throw New InvalidOperationException("SqlConnection does not support parallel transactions.")
            Pending = New SqlTransaction(Me, Inner.BeginTransaction())
            Return Pending
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New SqlCommand With {.Connection = Me}
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    Public NotInheritable Class SqlTransaction
        Inherits DbTransaction

        Private ReadOnly clsConnection As SqlConnection
        Friend Inner As SqliteTransaction

        Friend Sub New(connection As SqlConnection, transaction As SqliteTransaction)
            clsConnection = connection
            Inner = transaction
        End Sub

        Public Shadows ReadOnly Property Connection As SqlConnection
            Get
                Return If(Inner Is Nothing, Nothing, clsConnection)
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return Connection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return IsolationLevel.Serializable
            End Get
        End Property

        Public Overrides Sub Commit()
            Finish(True)
        End Sub

        Public Overrides Sub Rollback()
            Finish(False)
        End Sub

        Private Sub Finish(bolCommit As Boolean)
            If Inner Is Nothing Then Throw New InvalidOperationException("This SqlTransaction has completed; it is no longer usable.")
            Try
                If bolCommit Then Inner.Commit() Else Inner.Rollback()
            Catch ex As SqliteException
                Throw New SqlException(ex.Message, ex)
            Finally
                Inner.Dispose()
                Inner = Nothing
                If clsConnection.Pending Is Me Then clsConnection.Pending = Nothing
            End Try
        End Sub
    End Class

    Public NotInheritable Class SqlException
        Inherits DbException

        Friend Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace
