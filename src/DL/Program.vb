' Reads and writes the mstProgram table. Each shared method builds a SqlCommand on the caller's
' connection and transaction and runs it through the SQL helper, so the caller decides when the
' work is committed or rolled back. GetMaxID supplies the next ID for a new row, and SaveData
' inserts or updates that row. DeleteData only flags a row as deleted, so flagged rows still count
' for DataExists, GetMaxID and both listing queries. CollectDataForPostToHO reads every row and
' column, and SaveDataAll inserts rows with the same column set, so a table emptied by
' DeleteDataAll can be refilled with the stored audit values intact.
Imports System.Data.SqlClient

Namespace DL
Public Class Program
   Public Shared Function ListData(ByRef sqlCon As SqlConnection,
                                    ByRef sqlTrans As SqlTransaction) As DataTable
      Dim sqlCmd As New SqlCommand
      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text

         ' The query has no WHERE clause, so flagged rows are returned with their IsDeleted value.
         ' Pick is a constant 0 bit added to every row and does not come from the table.
         .CommandText = "SELECT " & vbCrLf &
                        "     CAST(0 AS BIT) AS Pick, A.ID AS ProgramID, A.Name AS ProgramName, A.IsDeleted, A.CreatedBy, A.CreatedDate, A.LogBy,   " & vbCrLf &
                        "     A.LogDate, A.LogInc  " & vbCrLf &
                        "FROM mstProgram A " & vbCrLf
      End With

      Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
   End Function

   Public Shared Sub SaveData(ByRef sqlCon As SqlConnection,
                              ByRef sqlTrans As SqlTransaction, bolNew As Boolean, clsData As VO.Program)
      Dim sqlCmd As New SqlCommand
      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text
         ' A new row takes @LogBy for both CreatedBy and LogBy and the server's GETDATE() for both
         ' dates. IsDeleted and LogInc are not listed, so they get whatever the table gives them.
         If bolNew Then
            .CommandText = "INSERT INTO mstProgram " & vbCrLf &
                           "    (ID, Name, CreatedBy, CreatedDate, LogBy,   " & vbCrLf &
                           "     LogDate)   " & vbCrLf &
                           "VALUES " & vbCrLf &
                           "    (@ID, @Name, @LogBy, GETDATE(), @LogBy,   " & vbCrLf &
                           "     GETDATE())  " & vbCrLf
         Else
            ' The update leaves CreatedBy and CreatedDate alone and bumps LogInc, so a row saved
            ' three times after insert has LogInc three higher than its starting value. An ID with
            ' no row updates nothing, and this code raises no error for that.
            .CommandText = "UPDATE mstProgram SET " & vbCrLf &
                           "    Name=@Name, " & vbCrLf &
                           "    LogInc=LogInc+1, " & vbCrLf &
                           "    LogBy=@LogBy, " & vbCrLf &
                           "    LogDate=GETDATE() " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "    ID=@ID " & vbCrLf
         End If

         ' The parameters are added after the command text is chosen. Both statements use @ID,
         ' @Name and @LogBy, so one set serves either branch.
         .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
         .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
         .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
      End With
      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
      Catch exSQL As SqlException
         Throw exSQL
      End Try
   End Sub

   Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intID As Integer) As VO.Program
      Dim sqlCmd As New SqlCommand
      Dim rsData As SqlDataReader = Nothing
      Dim clsData As New VO.Program

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' TOP 1 with no ORDER BY relies on ID matching at most one row. CreatedBy, CreatedDate
            ' and LogInc are not read, so those fields keep their defaults in the returned object.
            .CommandText = "SELECT TOP 1 " & vbCrLf &
                           "    A.ID, A.Name, A.IsDeleted, A.LogBy, A.LogDate  " & vbCrLf &
                           "FROM mstProgram A " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "    ID=@ID " & vbCrLf

            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
         End With

         ' The transaction is not passed here, but it was already set on the command above.
         rsData = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
         With rsData
            ' When no row matches, the method returns a fresh VO.Program with default values
            ' instead of Nothing. Callers can use DataExists to tell the two cases apart.
            If .HasRows Then
               .Read()
               ' The ! syntax reads a column by name through the reader's default indexer.
               clsData.ID = !ID
               clsData.Name = !Name
               clsData.IsDeleted = !IsDeleted
               clsData.LogBy = !LogBy
               clsData.LogDate = !LogDate
            End If
         End With
      Catch ex As Exception
         Throw ex
      Finally
         ' The reader must be closed before another command runs on the same connection, so the
         ' close sits in Finally to cover the error path as well.
         If rsData IsNot Nothing Then
            rsData.Close()
         End If
      End Try
      Return clsData
   End Function

   Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection,
                                ByRef sqlTrans As SqlTransaction, intID As Integer)
      Dim sqlCmd As New SqlCommand
      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text
         ' This is a soft delete: the row stays and only its flag changes. LogInc, LogBy and
         ' LogDate are not touched.
         .CommandText = "UPDATE mstProgram " & vbCrLf &
                        "SET IsDeleted=1 " & vbCrLf &
                        "WHERE " & vbCrLf &
                        "   ID=@ID " & vbCrLf
         .Parameters.Add("@ID", SqlDbType.Int).Value = intID
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
      Catch exSQL As SqlException
         Throw exSQL
      End Try
   End Sub

   Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer
      Dim sqlCmd As New SqlCommand
      Dim rsData As SqlDataReader = Nothing
      Dim intID As Integer = 1

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' MAX over an empty table gives NULL, which ISNULL turns into 0. The aggregate always
            ' yields one row, so HasRows holds and an empty table gives 0 + 1 = 1. With a highest
            ' ID of 7 the result is 8, and rows flagged as deleted still count toward the maximum.
            .CommandText = "SELECT TOP 1 " & vbCrLf &
                           "   ID=ISNULL(MAX(ID),0) " & vbCrLf &
                           "FROM mstProgram " & vbCrLf
         End With

         rsData = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
         With rsData
            If .HasRows Then
               .Read()
               intID = !ID + 1
            End If
         End With
      Catch ex As Exception
         Throw ex
      Finally
         If rsData IsNot Nothing Then
            rsData.Close()
         End If
      End Try
      Return intID
   End Function

   Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                     intID As Integer) As Boolean
      Dim sqlCmd As New SqlCommand
      Dim rsData As SqlDataReader = Nothing
      Dim bolExists As Boolean = False

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' The filter does not check IsDeleted, so an ID that was soft-deleted still reports
            ' True.
            .CommandText = "SELECT TOP 1 " & vbCrLf &
                           "   ID " & vbCrLf &
                           "FROM mstProgram " & vbCrLf &
                           "WHERE  " & vbCrLf &
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
         End With

         rsData = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
         With rsData
            If .HasRows Then
               .Read()
               bolExists = True
            End If
         End With
      Catch ex As Exception
         Throw ex
      Finally
         If rsData IsNot Nothing Then
            rsData.Close()
         End If
      End Try
      Return bolExists
   End Function

   Public Shared Function IsDeleted(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intID As Integer) As Boolean
      Dim sqlCmd As New SqlCommand
      Dim rsData As SqlDataReader = Nothing
      ' The flag is kept as an Integer and converted to Boolean on return, so 0 gives False and
      ' any nonzero value gives True. An ID with no row also gives False.
      Dim bolIsDeleted As Integer = 0

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "SELECT TOP 1 " & vbCrLf &
                           "   IsDeleted " & vbCrLf &
                           "FROM mstProgram " & vbCrLf &
                           "WHERE  " & vbCrLf &
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
         End With

         rsData = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
         With rsData
            If .HasRows Then
               .Read()
               bolIsDeleted = !IsDeleted
            End If
         End With
      Catch ex As Exception
         Throw ex
      Finally
         If rsData IsNot Nothing Then
            rsData.Close()
         End If
      End Try
      Return bolIsDeleted
   End Function

   Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
      Dim sqlCmd As New SqlCommand
      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text

         ' Every row is read, deleted ones included, with the full column set that SaveDataAll
         ' expects, and with no Pick column.
         .CommandText = "SELECT [ID]" & vbCrLf &
                        "      ,[Name]" & vbCrLf &
                        "      ,[IsDeleted]" & vbCrLf &
                        "      ,[CreatedBy]" & vbCrLf &
                        "      ,[CreatedDate]" & vbCrLf &
                        "      ,[LogBy]" & vbCrLf &
                        "      ,[LogDate]" & vbCrLf &
                        "      ,[LogInc]" & vbCrLf &
                        "  FROM [dbo].[mstProgram]" & vbCrLf
      End With

      Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
   End Function
   Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.Program)
      Dim sqlCmd As New SqlCommand
      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text
         ' Unlike SaveData, every column comes from clsData, with no GETDATE() or LogInc
         ' arithmetic, so the creation and log values are stored exactly as read.
         .CommandText = "INSERT INTO [dbo].[mstProgram]" & vbCrLf &
                        "           ([ID]" & vbCrLf &
                        "           ,[Name]" & vbCrLf &
                        "           ,[IsDeleted]" & vbCrLf &
                        "           ,[CreatedBy]" & vbCrLf &
                        "           ,[CreatedDate]" & vbCrLf &
                        "           ,[LogBy]" & vbCrLf &
                        "           ,[LogDate]" & vbCrLf &
                        "           ,[LogInc])" & vbCrLf &
                        "     VALUES" & vbCrLf &
                        "           (@ID " & vbCrLf &
                        "           ,@Name " & vbCrLf &
                        "           ,@IsDeleted " & vbCrLf &
                        "           ,@CreatedBy " & vbCrLf &
                        "           ,@CreatedDate " & vbCrLf &
                        "           ,@LogBy " & vbCrLf &
                        "           ,@LogDate " & vbCrLf &
                        "           ,@LogInc )" & vbCrLf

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
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
      Catch exSQL As SqlException
         Throw exSQL
      End Try
   End Sub
   Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
      Dim sqlCmd As New SqlCommand
      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text
         ' This is a hard delete of every row, unlike DeleteData. Because it runs inside the
         ' caller's transaction, a rollback restores the rows.
         .CommandText = "DELETE mstProgram " & vbCrLf
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
      Catch exSQL As SqlException
         Throw exSQL
      End Try
   End Sub


End Class
End Namespace
