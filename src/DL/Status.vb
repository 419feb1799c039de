' Data access for the mstStatus table: it lists rows, reads one row, inserts or updates a row,
' soft-deletes, checks whether an ID exists or is flagged deleted, computes the next ID, and
' copies the whole table out and back in. Every method binds a new SqlCommand to the caller's
' connection and transaction before handing it to the SQL helper, so all work joins that
' transaction and committing or rolling back is left to the caller. The insert in SaveData takes
' its ID from the caller, and GetMaxID supplies max+1 within the same transaction.
' CollectDataForPostToHO, DeleteDataAll and SaveDataAll together allow the full table to be read
' out and rewritten row by row.
Imports System.Data.SqlClient

Namespace DL
Public Class Status

	Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

		Dim SQLCmd As New SqlCommand
		With SQLCmd
			.Connection = sqlCon
			.Transaction = sqlTrans
			.CommandType = CommandType.Text
			' Pick is a constant false BIT column added to each row and is not stored in the
			' table. There is no IsDeleted filter, so soft-deleted rows are listed as well.
			.CommandText = "SELECT " & vbCrLf &
			 "     CAST(0 AS BIT) AS Pick, A.ID, A.Name, A.IsDeleted, A.CreatedBy, A.CreatedDate, A.LogBy,   " & vbCrLf &
			 "     A.LogDate, A.LogInc  " & vbCrLf &
			 "FROM mstStatus A " & vbCrLf
		End With

		Return SQL.QueryDataTable(SQLCmd, sqlTrans, 300)

	End Function
	Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.Status)

		Dim SQLCmd As New SqlCommand
		With SQLCmd
			.Connection = sqlCon
			.Transaction = sqlTrans
			.CommandType = CommandType.Text
			If bolNew Then
				' @LogBy fills both CreatedBy and LogBy, and GETDATE() fills both dates. IsDeleted
				' and LogInc are not supplied, so they take whatever the table gives them.
				.CommandText = "INSERT INTO mstStatus " & vbCrLf &
				"    (ID, Name, CreatedBy, CreatedDate, LogBy,   " & vbCrLf &
				"      LogDate)   " & vbCrLf &
				"VALUES " & vbCrLf &
				"    (@ID, @Name, @LogBy, GETDATE(), @LogBy,   " & vbCrLf &
				"      GETDATE())  " & vbCrLf
			Else
				' Each save raises LogInc by one. If no row has this ID, nothing changes and no
				' error is raised.
				.CommandText = "UPDATE mstStatus SET " & vbCrLf &
				"    Name=@Name, " & vbCrLf &
				"    LogInc=LogInc+1, " & vbCrLf &
				"    LogBy=@LogBy, " & vbCrLf &
				"    LogDate=GETDATE() " & vbCrLf &
				"WHERE " & vbCrLf &
				"    ID=@ID " & vbCrLf
			End If
			.Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
			.Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
			.Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
		End With

		Try
			SQL.ExecuteNonQuery(SQLCmd, sqlTrans)
		Catch SQLex As SqlException
			Throw SQLex
		End Try

	End Sub

	''' <summary>
	''' When no row matches, the freshly constructed VO.Status is returned with none of these fields
	''' assigned. CreatedBy, CreatedDate and LogInc are never read here.
	''' </summary>
	Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As VO.Status

		Dim SQLCmd As New SqlCommand
		Dim tb As SqlDataReader = Nothing

		Dim clsData As New VO.Status
		Try

			With SQLCmd
				.Connection = sqlCon
				.Transaction = sqlTrans
				.CommandType = CommandType.Text
				.CommandText = "SELECT TOP 1 " & vbCrLf &
				 "    A.ID, A.Name, A.IsDeleted, A.LogBy, A.LogDate  " & vbCrLf &
				 "FROM mstStatus A " & vbCrLf &
				 "WHERE " & vbCrLf &
				 "    ID=@ID " & vbCrLf

				.Parameters.Add("@ID", SqlDbType.Int).Value = intID
			End With

			' The transaction is already set on the command. Closing the reader in Finally frees
			' the connection for the caller's next command, because a connection carries only one
			' open reader unless multiple active result sets are enabled.
			tb = SQL.ExecuteReader(sqlCon, SQLCmd, 300)
			With tb
				If .HasRows Then
					.Read()

					' A DBNull in any of these columns makes its assignment throw. The exception
					' then propagates after the reader has been closed.
					clsData.ID = .Item("ID")
					clsData.Name = .Item("Name")
					clsData.IsDeleted = .Item("IsDeleted")
					clsData.LogBy = .Item("LogBy")
					clsData.LogDate = .Item("LogDate")
				End If
			End With

		Catch ex As Exception
			Throw ex
		Finally
			If Not tb Is Nothing Then
				tb.Close()
			End If
		End Try

		Return clsData

	End Function
	''' <summary>
	''' This is a soft delete: the row stays in the table and DataExists still reports it. LogInc,
	''' LogBy and LogDate are not touched.
	''' </summary>
	Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer)

		Dim SQLCmd As New SqlCommand
		With SQLCmd
			.Connection = sqlCon
			.Transaction = sqlTrans
			.CommandType = CommandType.Text
			.CommandText = "UPDATE mstStatus " & vbCrLf &
			"SET IsDeleted=1 " & vbCrLf &
			"WHERE " & vbCrLf &
			"   ID=@ID " & vbCrLf
			.Parameters.Add("@ID", SqlDbType.Int).Value = intID
		End With

		Try
			SQL.ExecuteNonQuery(SQLCmd, sqlTrans)
		Catch SQLex As SqlException
			Throw SQLex
		End Try

	End Sub

	Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer

		Dim SQLCmd As New SqlCommand
		Dim tb As SqlDataReader = Nothing

		' This 1 survives only if the query returns no row.
		Dim intValue As Integer = 1
		Try

			With SQLCmd
				.Connection = sqlCon
				.Transaction = sqlTrans
				.CommandType = CommandType.Text
				' ISNULL(MAX(ID),0) always yields one row, even on an empty table. An empty table
				' gives 0+1 = 1, and a highest ID of 7 gives 8.
				.CommandText = "SELECT TOP 1 " & vbCrLf &
				 "   ID=ISNULL(MAX(ID),0) " & vbCrLf &
				 "FROM mstStatus " & vbCrLf

			End With

			tb = SQL.ExecuteReader(sqlCon, SQLCmd, 300)
			With tb
				If .HasRows Then
					.Read()
					intValue = .Item("ID") + 1
				End If
			End With

		Catch ex As Exception
			Throw ex
		Finally
			If Not tb Is Nothing Then
				tb.Close()
			End If
		End Try

		Return intValue

	End Function
	''' <summary>
	''' Soft-deleted rows count as existing. Pair this with IsDeleted to tell whether a row is still
	''' live.
	''' </summary>
	Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean

		Dim SQLCmd As New SqlCommand
		Dim tb As SqlDataReader = Nothing

		Dim bolValue As Boolean = False
		Try

			With SQLCmd
				.Connection = sqlCon
				.Transaction = sqlTrans
				.CommandType = CommandType.Text
				.CommandText = "SELECT TOP 1 " & vbCrLf &
				 "   ID " & vbCrLf &
				 "FROM mstStatus " & vbCrLf &
				 "WHERE  " & vbCrLf &
				 "   ID=@ID " & vbCrLf
				.Parameters.Add("@ID", SqlDbType.Int).Value = intID

			End With

			tb = SQL.ExecuteReader(sqlCon, SQLCmd, 300)
			With tb
				If .HasRows Then
					.Read()
					bolValue = True
				End If
			End With

		Catch ex As Exception
			Throw ex
		Finally
			If Not tb Is Nothing Then
				tb.Close()
			End If
		End Try

		Return bolValue

	End Function
	Public Shared Function IsDeleted(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean

		Dim SQLCmd As New SqlCommand
		Dim tb As SqlDataReader = Nothing

		Dim intValue As Integer = 0
		Try

			With SQLCmd
				.Connection = sqlCon
				.Transaction = sqlTrans
				.CommandType = CommandType.Text
				.CommandText = "SELECT TOP 1 " & vbCrLf &
				 "   IsDeleted " & vbCrLf &
				 "FROM mstStatus " & vbCrLf &
				 "WHERE  " & vbCrLf &
				 "   ID=@ID " & vbCrLf
				.Parameters.Add("@ID", SqlDbType.Int).Value = intID

			End With

			tb = SQL.ExecuteReader(sqlCon, SQLCmd, 300)
			With tb
				If .HasRows Then
					.Read()
					' Any non-zero stored value reads as deleted. A Boolean True converted to
					' Integer in VB is -1, which still compares unequal to 0.
					intValue = .Item("IsDeleted")
				End If
			End With

		Catch ex As Exception
			Throw ex
		Finally
			If Not tb Is Nothing Then
				tb.Close()
			End If
		End Try

		' False when no row matches, because intValue keeps its initial 0.
		Return (intValue <> 0)

	End Function

	''' <summary>
	''' Every row is read, including soft-deleted ones, along with all audit columns. These are the
	''' same columns SaveDataAll inserts.
	''' </summary>
	Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

		Dim SQLCmd As New SqlCommand
		With SQLCmd
			.Connection = sqlCon
			.Transaction = sqlTrans
			.CommandType = CommandType.Text
			.CommandText = "SELECT [ID]
      ,[Name]
      ,[IsDeleted]
      ,[CreatedBy]
      ,[CreatedDate]
      ,[LogBy]
      ,[LogDate]
      ,[LogInc]
  FROM [dbo].[mstStatus]
"
		End With

		Return SQL.QueryDataTable(SQLCmd, sqlTrans, 300)

	End Function

	''' <summary>
	''' Every value comes from clsData unchanged, including ID, creator, dates and LogInc. The
	''' inserted row therefore keeps the source row's audit history instead of taking GETDATE() or a
	''' new ID.
	''' </summary>
	Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Status)

		Dim SQLCmd As New SqlCommand
		With SQLCmd
			.Connection = sqlCon
			.Transaction = sqlTrans
			.CommandType = CommandType.Text
			.CommandText = "INSERT INTO [dbo].[mstStatus]
           ([ID]
           ,[Name]
           ,[IsDeleted]
           ,[CreatedBy]
           ,[CreatedDate]
           ,[LogBy]
           ,[LogDate]
           ,[LogInc])
     VALUES
           (@ID 
           ,@Name 
           ,@IsDeleted 
           ,@CreatedBy 
           ,@CreatedDate 
           ,@LogBy 
           ,@LogDate 
           ,@LogInc )
"
			.Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
			.Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
			.Parameters.Add("@IsDeleted", SqlDbType.Int).Value = clsData.IsDeleted
			.Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
			.Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
			.Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
			.Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
			.Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
		End With

		Try
			SQL.ExecuteNonQuery(SQLCmd, sqlTrans)
		Catch SQLex As SqlException
			Throw SQLex
		End Try

	End Sub

	''' <summary>
	''' This removes every row outright rather than flagging it. Run inside the caller's
	''' transaction, the removal can be rolled back if a later SaveDataAll fails. When the table is
	''' being replaced, calling this first keeps the copied rows from sitting beside old rows with
	''' the same IDs.
	''' </summary>
	Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)

		Dim SQLCmd As New SqlCommand
		With SQLCmd
			.Connection = sqlCon
			.Transaction = sqlTrans
			.CommandType = CommandType.Text
			.CommandText = "DELETE mstStatus " & vbCrLf
		End With

		Try
			SQL.ExecuteNonQuery(SQLCmd, sqlTrans)
		Catch SQLex As SqlException
			Throw SQLex
		End Try

	End Sub

End Class
End Namespace
