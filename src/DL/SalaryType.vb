' Reads and writes the mstSalaryType table for callers in the same assembly, since the class is
' Friend. Every shared method binds its command to the connection and transaction the caller
' passes in. Row sets come back as DataTables from SQL.QueryDataTable. Single records and values
' come from SQL.ExecuteReader, with the reader closed in Finally, and changes run through
' SQL.ExecuteNonQuery. DeleteData only switches a row to the inactive status, while DeleteDataAll,
' CollectDataForPostToHO and SaveDataAll handle complete rows including their audit columns.
' GetMaxID supplies the next number above the highest existing ID.
Option Explicit On

Imports System.Data.SqlClient

Namespace DL
    Friend Class SalaryType

        ''' <summary>
        ''' Lists all salary types regardless of status and adds StatusInfo from mstStatus. The
        ''' INNER JOIN drops any row whose StatusID has no counterpart in mstStatus.
        ''' </summary>
        Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT " & vbCrLf &
                               "	A.ID, A.Name, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                               "	A.LogInc" & vbCrLf &
                               "FROM mstSalaryType A" & vbCrLf &
                               "INNER JOIN mstStatus MSS ON " & vbCrLf &
                               "   A.StatusID=MSS.ID " & vbCrLf
            End With
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Feeds selection lists with ID and Name only, filtered to the Active status value, so a
        ''' salary type deactivated through DeleteData stops appearing here.
        ''' </summary>
        Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT " & vbCrLf &
                               "     A.ID, A.Name " & vbCrLf &
                               "FROM mstSalaryType A " & vbCrLf &
                               "WHERE A.StatusID=@StatusID " & vbCrLf

                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
            End With
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.SalaryType)
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' The flag decides between INSERT and UPDATE without looking at the table. An
                ' UPDATE aimed at an absent ID affects no rows, and this method raises no error
                ' for it.
                If bolNew = True Then
                    ' A new row gets @LogBy as both creator and last editor and GETDATE() for both
                    ' timestamps. This statement does not supply LogInc.
                    .CommandText = "INSERT INTO mstSalaryType" & vbCrLf &
                                    "	(ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
                                    "VALUES " & vbCrLf &
                                    "	(@ID, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
                Else
                    ' Updating leaves CreatedBy and CreatedDate as they were and bumps LogInc by
                    ' one per call, so a row saved twice after insert has its LogInc raised by 2.
                    .CommandText = "UPDATE mstSalaryType SET " & vbCrLf &
                                    "	Name=@Name, " & vbCrLf &
                                    "	StatusID=@StatusID, " & vbCrLf &
                                    "	LogBy=@LogBy, " & vbCrLf &
                                    "	LogDate=GETDATE(), " & vbCrLf &
                                    "	LogInc=LogInc+1" & vbCrLf &
                                    "WHERE" & vbCrLf &
                                    "	ID=@ID" & vbCrLf
                End If
                ' Both statements reference all four parameters; Name is declared as VarChar(50)
                ' and LogBy as VarChar(20).
                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            End With

            ' A SqlException goes back to the caller, whose transaction decides the outcome.
            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reads one salary type by ID. When nothing matches, the freshly constructed VO.SalaryType
        ''' comes back untouched, so DataExists is the way to tell a missing ID apart.
        ''' </summary>
        Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As VO.SalaryType
            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim clsData As New VO.SalaryType

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1 " & vbCrLf &
                                   "	A.ID, A.Name, A.StatusID, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                                   "	A.LogInc" & vbCrLf &
                                   "FROM mstSalaryType A" & vbCrLf &
                                   "WHERE" & vbCrLf &
                                   "	A.ID=@ID" & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With

                ' The transaction travels on sqlCmd, so the helper gets only the connection, the
                ' command and 300.
                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                With sqlDR
                    If .HasRows Then
                        .Read()
                        ' Every column is converted without a DBNull check, so a NULL in any of
                        ' them makes the cast throw. That exception is rethrown after the reader
                        ' closes.
                        clsData.ID = CInt(.Item("ID"))
                        clsData.Name = CStr(.Item("Name"))
                        clsData.StatusID = CInt(.Item("StatusID"))
                        clsData.CreatedBy = CStr(.Item("CreatedBy"))
                        clsData.CreatedDate = CDate(.Item("CreatedDate"))
                        clsData.LogBy = CStr(.Item("LogBy"))
                        clsData.LogDate = CDate(.Item("LogDate"))
                        clsData.LogInc = CInt(.Item("LogInc"))
                    End If
                End With

            Catch ex As Exception
                Throw ex
            Finally
                ' An open reader blocks other commands on a connection without MARS, so it is
                ' closed in Finally on success and failure alike.
                If Not (sqlDR Is Nothing) Then sqlDR.Close()
            End Try
            Return clsData
        End Function

        ''' <summary>
        ''' Marks the row with the InActive status instead of removing it. The row keeps its ID,
        ''' still counts for DataExists and GetMaxID, and its log columns stay as they were.
        ''' </summary>
        Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer)
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "UPDATE mstSalaryType " & vbCrLf &
                               "SET StatusID=@StatusID " & vbCrLf &
                               "WHERE " & vbCrLf &
                               "   ID=@ID " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive
            End With
            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Yields MAX(ID) + 1, or 1 on an empty table because ISNULL replaces the NULL maximum with
        ''' 0; with IDs 4 and 9 stored it returns 10. Inactive rows count too, so a soft-deleted ID
        ''' is not handed out again while its row remains.
        ''' </summary>
        Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer
            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim intID As Integer = 0
            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" & vbCrLf &
                                   "	ID=ISNULL(MAX(ID),0)" & vbCrLf &
                                   "FROM mstSalaryType" & vbCrLf
                End With

                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                With sqlDR
                    If .HasRows Then
                        .Read()
                        intID = CInt(.Item("ID") + 1)
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not (sqlDR Is Nothing) Then sqlDR.Close()
            End Try
            Return intID
        End Function

        ''' <summary>
        ''' Reports whether a row with this ID is present at all, without regard to StatusID.
        ''' </summary>
        Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean
            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim bolRet As Boolean = False

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" & vbCrLf &
                                   "	ID" & vbCrLf &
                                   "FROM mstSalaryType" & vbCrLf &
                                   "WHERE " & vbCrLf &
                                   "	ID=@ID" & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With

                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                With sqlDR
                    If .HasRows Then
                        .Read()
                        bolRet = True
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not (sqlDR Is Nothing) Then sqlDR.Close()
            End Try
            Return bolRet
        End Function

        ''' <summary>
        ''' The ID arrives as a string and is bound as VarChar(20) for SQL Server to compare with
        ''' the ID column. If no row is found the preset 1 is returned, which cannot be told apart
        ''' from a real StatusID of 1.
        ''' </summary>
        Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As String) As Integer
            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim intStatusID As Integer = 1

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT TOP 1 " & vbCrLf &
                                   "   StatusID " & vbCrLf &
                                   "FROM mstSalaryType " & vbCrLf &
                                   "WHERE  " & vbCrLf &
                                   "   ID=@ID " & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 20).Value = intID
                End With

                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                With sqlDR
                    If .HasRows = True Then
                        .Read()
                        intStatusID = CType(.Item("StatusID"), Integer)
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not (sqlDR Is Nothing) Then sqlDR.Close()
            End Try
            Return intStatusID
        End Function

        ''' <summary>
        ''' Pulls every row with all eight stored columns and no status filter, in the same column
        ''' order SaveDataAll writes.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlCommand
            With sqlCmd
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
                                "  FROM [dbo].[mstSalaryType]" & vbCrLf

            End With
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Writes a complete row as given, audit columns included, instead of stamping the server
        ''' time and deriving CreatedBy from LogBy as SaveData does. LogInc is stored as supplied
        ''' rather than incremented.
        ''' </summary>
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.SalaryType)
            Dim sqlCmd As New SqlCommand
            'ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate, LogInc
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "INSERT INTO [dbo].[mstSalaryType]" & vbCrLf &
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

                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
                ' CreatedDate and LogDate are bound as DateTime, so the supplied values are stored
                ' instead of GETDATE().
                .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
                .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
                .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try

        End Sub


        ''' <summary>
        ''' Removes every salary type, active or inactive, with no WHERE clause; unlike DeleteData,
        ''' nothing is kept. Inside the caller's transaction a rollback restores the rows, and
        ''' SaveDataAll calls made afterwards in that transaction repopulate an empty table.
        ''' </summary>
        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "DELETE mstSalaryType " & vbCrLf
            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try

        End Sub

    End Class
End Namespace
