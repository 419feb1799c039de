' Reads and writes the payment type master table, mstPaymentType. Each method builds one
' parameterized command on the caller's connection and transaction and runs it through the DL.SQL
' helpers, so a caller can group several calls into one unit of work. For a new type, the caller
' takes an ID from GetMaxID and passes it to SaveData, which stamps the audit columns itself. For
' a full reload, CollectDataForPostToHO reads every row with its audit values, DeleteDataAll
' empties the table, and SaveDataAll writes rows back with the audit values it is given, so
' DeleteDataAll must run before the inserts on the same transaction. Methods that read through a
' SqlDataReader close it in Finally before returning.
Namespace DL
''' <summary>
''' Data access for the payment type master table. All methods use the connection and transaction
''' passed in and never commit, roll back or close them.
''' </summary>
Public Class PaymentType
    ''' <summary>
    ''' Lists all types, including inactive ones. Rows whose StatusID is missing from mstStatus are
    ''' left out by the inner join.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "SELECT " & vbCrLf &
                "	A.ID, A.Name, A.StatusID, MS.Name AS StatusInfo, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                "FROM mstPaymentType A" & vbCrLf &
                "INNER JOIN mstStatus MS ON  	" & vbCrLf &
                "    A.StatusID=MS.ID 	" & vbCrLf
        End With
        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Returns only active types, for pick lists. Inactive types stay readable through ListData and
    ''' GetDetail.
    ''' </summary>
    Public Shared Function ListDataForCombo(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' Returns the same columns as ListData, with only the WHERE filter added, so callers
            ' can read either table by the same column names.
            .CommandText = "SELECT " & vbCrLf &
                "	A.ID, A.Name, A.StatusID, MS.Name AS StatusInfo, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                "FROM mstPaymentType A" & vbCrLf &
                "INNER JOIN mstStatus MS ON  	" & vbCrLf &
                "    A.StatusID=MS.ID 	" & vbCrLf &
                "WHERE " & vbCrLf &
                "   A.StatusID=@StatusID " & vbCrLf
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
        End With
        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    Public Shared Sub SaveData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, bolNew As Boolean, clsData As VO.PaymentType)
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' bolNew picks the statement. The insert puts @LogBy into both CreatedBy and LogBy,
            ' takes both dates from the server's GETDATE(), and leaves LogInc out of the column
            ' list. The update adds 1 to LogInc and never changes ID.
            If bolNew Then
                .CommandText = "INSERT INTO mstPaymentType" & vbCrLf &
                    "	(ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
                    "VALUES " & vbCrLf &
                    "	(@ID, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
            Else
                .CommandText = "UPDATE mstPaymentType SET " & vbCrLf &
                    "	Name=@Name, " & vbCrLf &
                    "	StatusID=@StatusID, " & vbCrLf &
                    "	LogBy=@LogBy, " & vbCrLf &
                    "	LogDate=GETDATE(), " & vbCrLf &
                    "	LogInc=LogInc+1" & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	ID=@ID" & vbCrLf
            End If
            ' Both branches use @ID. For an insert it is the new key, so the caller must already
            ' have set clsData.ID, for example from GetMaxID. For an update, an ID that matches no
            ' row changes nothing, and the row count from ExecuteNonQuery is not checked here.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With
        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    Public Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As VO.PaymentType
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlData As SqlClient.SqlDataReader = Nothing
        ' clsData is created before the query, so an ID with no row still returns this empty
        ' object rather than Nothing. Use DataExists to tell a missing type from a real one.
        Dim clsData As New VO.PaymentType
        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "	A.ID, A.Name, A.StatusID, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                    "	A.LogInc" & vbCrLf &
                    "FROM mstPaymentType A" & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	ID=@ID" & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With
            sqlData = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlData
                If .HasRows Then
                    .Read()
                    ' Only the first row is read. Because the WHERE clause is on ID, TOP 1 returns
                    ' at most that single matching type.
                    clsData.ID = sqlData("ID")
                    clsData.Name = sqlData("Name")
                    clsData.StatusID = sqlData("StatusID")
                    clsData.CreatedBy = sqlData("CreatedBy")
                    clsData.CreatedDate = sqlData("CreatedDate")
                    clsData.LogBy = sqlData("LogBy")
                    clsData.LogDate = sqlData("LogDate")
                    clsData.LogInc = sqlData("LogInc")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed even when reading fails. The caller's connection is shared, and
            ' without MARS a SqlConnection accepts no other command while a reader is still open
            ' on it.
            If Not sqlData Is Nothing Then
                sqlData.Close()
            End If
        End Try
        Return clsData
    End Function

    ''' <summary>
    ''' This marks the type inactive instead of removing it, so the ID stays taken and existing
    ''' references to it still resolve. Audit columns are not updated.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer)
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "UPDATE mstPaymentType " & vbCrLf &
                "SET StatusID=@StatusID " & vbCrLf &
                "WHERE " & vbCrLf &
                "   ID=@ID " & vbCrLf
            ' DeleteData passes the ID and the InActive status as parameters. An ID with no row
            ' changes nothing and raises no error from this code.
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive
        End With
        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the next free ID as MAX(ID)+1 over all rows, inactive ones included, because
    ''' DeleteData keeps the row. For example, IDs 1, 2 and 5 give 6, and an empty table gives
    ''' ISNULL(NULL,0)+1 = 1.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As Integer
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlData As SqlClient.SqlDataReader = Nothing
        ' This stays 0 only if the reader has no row. The ungrouped MAX aggregate always returns
        ' one row, so in practice the result comes from the query.
        Dim intReturn As Integer = 0

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   ID=ISNULL(MAX(ID),0) " & vbCrLf &
                    "FROM mstPaymentType " & vbCrLf
            End With

            sqlData = SQL.ExecuteReader(sqlCon, sqlComm, 300)

            With sqlData
                If .HasRows Then
                    .Read()
                    intReturn = sqlData("ID") + 1
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlData Is Nothing Then
                sqlData.Close()
            End If
        End Try

        Return intReturn
    End Function

    ''' <summary>
    ''' Checks the ID regardless of status, so an inactive type still reports True.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As Boolean
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlData As SqlClient.SqlDataReader = Nothing
        Dim bolReturn As Boolean = False

        ' This uses the same read-and-close pattern as GetMaxID. Finding any row sets the result,
        ' and the column values themselves are never read.
        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   ID " & vbCrLf &
                    "FROM mstPaymentType " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            sqlData = SQL.ExecuteReader(sqlCon, sqlComm, 300)

            With sqlData
                If .HasRows Then
                    .Read()
                    bolReturn = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlData Is Nothing Then
                sqlData.Close()
            End If
        End Try

        Return bolReturn
    End Function

    Public Shared Function GetStatusID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As Integer
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlData As SqlClient.SqlDataReader = Nothing
        ' If the ID has no row, this starting value of 1 is returned unchanged. A missing type
        ' therefore looks the same as one whose StatusID is 1.
        Dim intReturn As Integer = 1

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   StatusID " & vbCrLf &
                    "FROM mstPaymentType " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            sqlData = SQL.ExecuteReader(sqlCon, sqlComm, 300)

            With sqlData
                If .HasRows Then
                    .Read()
                    ' The StatusID is returned as stored, with no lookup in mstStatus, so a value
                    ' missing from that table is still returned.
                    intReturn = sqlData("StatusID")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlData Is Nothing Then
                sqlData.Close()
            End If
        End Try

        Return intReturn
    End Function

    ''' <summary>
    ''' Reads every row with its LogInc, whatever its status, and does not join mstStatus. Unlike
    ''' ListData, rows whose StatusID has no match in mstStatus are still returned. The column list
    ''' matches SaveDataAll's, so each row can be copied back field by field.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT [ID]" & vbCrLf &
                "      ,[Name]" & vbCrLf &
                "      ,[StatusID]" & vbCrLf &
                "      ,[CreatedBy]" & vbCrLf &
                "      ,[CreatedDate]" & vbCrLf &
                "      ,[LogBy]" & vbCrLf &
                "      ,[LogDate]" & vbCrLf &
                "      ,[LogInc]" & vbCrLf &
                "  FROM [dbo].[mstPaymentType]" & vbCrLf
        End With
        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts a row with the ID, creator, dates and LogInc exactly as supplied, while SaveData
    ''' stamps its own dates. Reloaded rows therefore keep their audit history. The table must not
    ''' already hold the same ID, which is why DeleteDataAll runs first.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.PaymentType)
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO [dbo].[mstPaymentType]" & vbCrLf &
                "           ([ID]" & vbCrLf &
                "           ,[Name]" & vbCrLf &
                "           ,[StatusID]" & vbCrLf &
                "           ,[CreatedBy]" & vbCrLf &
                "           ,[CreatedDate]" & vbCrLf &
                "           ,[LogBy]" & vbCrLf &
                "           ,[LogDate]" & vbCrLf &
                "           ,[LogInc])" & vbCrLf &
                "     VALUES" & vbCrLf &
                "           (@ID " & vbCrLf &
                "           ,@Name " & vbCrLf &
                "           ,@StatusID " & vbCrLf &
                "           ,@CreatedBy " & vbCrLf &
                "           ,@CreatedDate " & vbCrLf &
                "           ,@LogBy " & vbCrLf &
                "           ,@LogDate " & vbCrLf &
                "           ,@LogInc )" & vbCrLf
            ' The ID is not checked against GetMaxID. Whatever the source row carried becomes the
            ' key, so later GetMaxID calls continue from the highest reloaded ID.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 100).Value = clsData.Name
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
        End With
        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Permanently removes all types regardless of status. Running it in the same transaction as
    ''' the SaveDataAll calls means a rollback restores the previous rows.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction)
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' With no WHERE clause, every row is removed, and inactive rows cannot be told apart
            ' from active ones here.
            .CommandText = "DELETE mstPaymentType " & vbCrLf
        End With
        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub
End Class
End Namespace
