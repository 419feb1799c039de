' Stand-in for SQL Server over SQLite: the command and its parameters.
' The command text is translated from T-SQL (TSql.vb) and run on the SQLite connection. Values are
' bound as SQL Server would store them: dates as text yyyy-MM-dd HH:mm:ss.fff, bits as 0/1, VarChar
' cut to its Size. As on SQL Server, an input parameter whose Value is Nothing is refused as not
' supplied; DBNull.Value is NULL.
Imports System.Collections

Namespace System.Data.SqlClient

    Public NotInheritable Class SqlCommand
        Inherits DbCommand

        Private ReadOnly clsParameters As New SqlParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As SqlConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        ''' <summary>
        ''' CommandType is never read when the command runs, so StoredProcedure text runs as a plain
        ''' statement, where SqlClient would call the procedure.
        ''' </summary>
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Public Shadows Property Connection As SqlConnection
        Public Shadows Property Transaction As SqlTransaction

        Public Shadows ReadOnly Property Parameters As SqlParameterCollection
            Get
                Return clsParameters
            End Get
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return Connection
            End Get
            Set(value As DbConnection)
                Connection = CType(value, SqlConnection)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return clsParameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return Transaction
            End Get
            Set(value As DbTransaction)
                Transaction = CType(value, SqlTransaction)
            End Set
        End Property

        ''' <summary>
        ''' Does nothing in this stub; SqlClient asks the server to stop a running command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing in this stub; SqlClient prepares the statement on the server.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New SqlParameter()
        End Function

        ''' <summary>The SQLite command for this text, its parameters and transaction.</summary>
        Private Function Build(ByRef dicCasts As Dictionary(Of String, String)) As SqliteCommand
            If Connection Is Nothing OrElse Connection.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("ExecuteReader requires an open and available Connection.")
            End If
            If Transaction Is Nothing AndAlso Connection.Pending IsNot Nothing Then
                Throw New InvalidOperationException("ExecuteReader requires the command to have a transaction when the connection assigned to the command is in a pending local transaction.  The Transaction property of the command has not been initialized.")
            End If
            If Transaction IsNot Nothing AndAlso Transaction.Connection IsNot Connection Then
                Throw New InvalidOperationException("The transaction is either not associated with the current connection or has been completed.")
            End If
            Dim cmd As SqliteCommand = Connection.Inner.CreateCommand()
            cmd.CommandText = TSql.Translate(CommandText, dicCasts)
            cmd.CommandTimeout = CommandTimeout
            If Transaction IsNot Nothing Then cmd.Transaction = Transaction.Inner
            For Each p As SqlParameter In clsParameters
                cmd.Parameters.AddWithValue(p.ParameterName, p.StoredValue())
            Next
            Return cmd
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Try
                Using cmd = Build(Nothing)
                    Return cmd.ExecuteNonQuery()
                End Using
            Catch ex As SqliteException
                Throw New SqlException(ex.Message, ex)
            End Try
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using sdr = ExecuteReader()
                Return If(sdr.Read(), sdr.GetValue(0), Nothing)
            End Using
        End Function

        Public Shadows Function ExecuteReader() As SqlDataReader
            Return CType(ExecuteDbDataReader(CommandBehavior.Default), SqlDataReader)
        End Function

        ''' <summary>
        ''' behavior is ignored, so flags such as CloseConnection have no effect, unlike SqlClient.
        ''' </summary>
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Try
                Dim dicCasts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim cmd = Build(dicCasts)
                Return New SqlDataReader(cmd, cmd.ExecuteReader(), dicCasts)
            Catch ex As SqliteException
                Throw New SqlException(ex.Message, ex)
            End Try
        End Function
    End Class

    Public NotInheritable Class SqlParameter
        Inherits DbParameter

        Public Sub New()
        End Sub

        Public Sub New(parameterName As String, dbType As SqlDbType, Optional size As Integer = 0)
            Me.ParameterName = parameterName
            SqlDbType = dbType
            Me.Size = size
        End Sub

        ''' <summary>
        ''' SqlDbType and DbType are separate here, and setting one leaves the other as it is;
        ''' SqlClient keeps the two in step.
        ''' </summary>
        Public Property SqlDbType As SqlDbType = SqlDbType.NVarChar
        Public Overrides Property DbType As DbType = DbType.String
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property Value As Object

        ''' <summary>
        ''' Does nothing in this stub; SqlClient lets the type be inferred again from Value.
        ''' </summary>
        Public Overrides Sub ResetDbType()
        End Sub

        ''' <summary>The value as SQLite stores it for this SqlDbType.</summary>
        Friend Function StoredValue() As Object
            ' Only values are sent. Output and return-value parameters are never filled after the
            ' call, unlike SqlClient.
            If Value Is Nothing AndAlso Direction = ParameterDirection.Input Then Throw New SqlException("The parameterized query expects the parameter '" & ParameterName & "', which was not supplied.", Nothing)
            If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
            Select Case SqlDbType
                Case SqlDbType.Bit
                    Return If(Convert.ToBoolean(Value, CultureInfo.InvariantCulture), 1L, 0L)
                Case SqlDbType.Int, SqlDbType.SmallInt, SqlDbType.TinyInt, SqlDbType.BigInt
                    Return Convert.ToInt64(Value, CultureInfo.InvariantCulture)
                Case SqlDbType.Decimal, SqlDbType.Money, SqlDbType.SmallMoney, SqlDbType.Float, SqlDbType.Real
                    ' Decimal and Money values go to SQLite as Double, so digits beyond Double
                    ' precision are lost, unlike SQL Server's exact decimal.
                    Return Convert.ToDouble(Value, CultureInfo.InvariantCulture)
                Case SqlDbType.DateTime, SqlDbType.Date, SqlDbType.SmallDateTime, SqlDbType.DateTime2
                    Dim dtm As Date = If(TypeOf Value Is String, Date.Parse(CStr(Value), CultureInfo.InvariantCulture), Convert.ToDateTime(Value, CultureInfo.InvariantCulture))
                    Return TSql.FormatDate(dtm)
                Case SqlDbType.VarChar, SqlDbType.NVarChar, SqlDbType.Char, SqlDbType.NChar, SqlDbType.Text, SqlDbType.NText
                    Dim str As String = Convert.ToString(Value, CultureInfo.InvariantCulture)
                    Return If(Size > 0 AndAlso str.Length > Size, str.Substring(0, Size), str)
                Case Else
                    Return Value
            End Select
        End Function
    End Class

    Public NotInheritable Class SqlParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly lstItems As New List(Of SqlParameter)

        Public Overloads Function Add(parameterName As String, sqlDbType As SqlDbType) As SqlParameter
            Return Add(New SqlParameter(parameterName, sqlDbType))
        End Function

        Public Overloads Function Add(parameterName As String, sqlDbType As SqlDbType, size As Integer) As SqlParameter
            Return Add(New SqlParameter(parameterName, sqlDbType, size))
        End Function

        Public Overloads Function Add(value As SqlParameter) As SqlParameter
            lstItems.Add(value)
            Return value
        End Function

        Public Overloads Overrides Function Add(value As Object) As Integer
            lstItems.Add(CType(value, SqlParameter))
            Return lstItems.Count - 1
        End Function

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return lstItems.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return lstItems
            End Get
        End Property

        Public Overrides Sub AddRange(values As Array)
            For Each v In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            lstItems.Clear()
        End Sub

        Public Overloads Overrides Function Contains(value As Object) As Boolean
            Return lstItems.Contains(TryCast(value, SqlParameter))
        End Function

        Public Overloads Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(lstItems, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return lstItems.GetEnumerator()
        End Function

        Protected Overloads Overrides Function GetParameter(index As Integer) As DbParameter
            Return lstItems(index)
        End Function

        Protected Overloads Overrides Function GetParameter(parameterName As String) As DbParameter
            ' An unknown name makes IndexOf return -1, which raises ArgumentOutOfRangeException
            ' here; SqlClient throws IndexOutOfRangeException.
            Return lstItems(IndexOf(parameterName))
        End Function

        Public Overloads Overrides Function IndexOf(value As Object) As Integer
            Return lstItems.IndexOf(TryCast(value, SqlParameter))
        End Function

        Public Overloads Overrides Function IndexOf(parameterName As String) As Integer
            Return lstItems.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            lstItems.Insert(index, CType(value, SqlParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            lstItems.Remove(TryCast(value, SqlParameter))
        End Sub

        Public Overloads Overrides Sub RemoveAt(index As Integer)
            lstItems.RemoveAt(index)
        End Sub

        Public Overloads Overrides Sub RemoveAt(parameterName As String)
            lstItems.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overloads Overrides Sub SetParameter(index As Integer, value As DbParameter)
            lstItems(index) = CType(value, SqlParameter)
        End Sub

        Protected Overloads Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            lstItems(IndexOf(parameterName)) = CType(value, SqlParameter)
        End Sub
    End Class

End Namespace
