' Shared data-access routines for the mstPaymentReferences table. Each one builds a SqlCommand on
' the caller's connection and transaction and passes it to the SQL helper, so every read and write
' runs inside whatever transaction the caller has open. A new row gets its ID from GetMaxID before
' SaveData inserts it, and SaveData with bolNew False updates it in place. Removal is a soft
' delete that flips StatusID to the inactive value, so ListDataForCombo hides the row while
' ListData, GetDetail, DataExists and GetStatusID still see it. CollectDataForPostToHO,
' DeleteDataAll and SaveDataAll work on the whole table and keep every audit column as given.
Namespace DL
Public Class PaymentReferences
    ''' <summary>
    ''' Returns every row whatever its status, with StatusInfo taken from the matching mstStatus
    ''' name. Because the join is inner, a row whose StatusID has no entry in mstStatus is left out
    ''' of the result.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "SELECT " & vbCrLf &
                "	A.ID, A.Name, A.StatusID, MS.Name AS StatusInfo, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                "FROM mstPaymentReferences A" & vbCrLf &
                "INNER JOIN mstStatus MS ON  	" & vbCrLf &
                "    A.StatusID=MS.ID 	" & vbCrLf
        End With
        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Returns the same columns as ListData, filtered to the active status. Rows soft-deleted by
    ''' DeleteData therefore drop out of pick lists but still appear in ListData.
    ''' </summary>
    Public Shared Function ListDataForCombo(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "SELECT " & vbCrLf &
                "	A.ID, A.Name, A.StatusID, MS.Name AS StatusInfo, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                "FROM mstPaymentReferences A" & vbCrLf &
                "INNER JOIN mstStatus MS ON  	" & vbCrLf &
                "    A.StatusID=MS.ID 	" & vbCrLf &
                "WHERE " & vbCrLf &
                "   A.StatusID=@StatusID " & vbCrLf
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
        End With
        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts when bolNew is True and otherwise updates the row whose ID equals clsData.ID. The
    ''' caller supplies the ID in both cases, normally from GetMaxID for a new row. Audit dates come
    ''' from the server clock through GETDATE(), not from clsData.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, bolNew As Boolean, clsData As VO.PaymentReferences)
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            If bolNew Then
                ' On insert the single LogBy value fills both CreatedBy and LogBy, and both dates
                ' get the same server time. LogInc is not listed, so it takes whatever the table
                ' gives an omitted column.
                .CommandText = "INSERT INTO mstPaymentReferences" & vbCrLf &
                    "	(ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
                    "VALUES " & vbCrLf &
                    "	(@ID, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
            Else
                ' The update never touches CreatedBy or CreatedDate and adds one to LogInc per
                ' save, so a row at LogInc 2 reads 3 after the next save. An ID that matches no
                ' row makes the UPDATE change nothing.
                .CommandText = "UPDATE mstPaymentReferences SET " & vbCrLf &
                    "	Name=@Name, " & vbCrLf &
                    "	StatusID=@StatusID, " & vbCrLf &
                    "	LogBy=@LogBy, " & vbCrLf &
                    "	LogDate=GETDATE(), " & vbCrLf &
                    "	LogInc=LogInc+1" & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	ID=@ID" & vbCrLf
            End If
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

    ''' <summary>
    ''' Fills a new VO.PaymentReferences from the row with the given ID. When no row exists, the
    ''' freshly constructed object comes back untouched, so a missing ID is not reported here;
    ''' DataExists answers that separately.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As VO.PaymentReferences
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlData As SqlClient.SqlDataReader = Nothing
        Dim clsData As New VO.PaymentReferences
        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "	A.ID, A.Name, A.StatusID, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                    "	A.LogInc" & vbCrLf &
                    "FROM mstPaymentReferences A" & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	ID=@ID" & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With
            ' The command already carries sqlTrans, so this read sees rows written earlier in the
            ' same uncommitted transaction, such as an insert just made by SaveData.
            sqlData = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlData
                If .HasRows Then
                    .Read()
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
            ' The reader is closed in Finally on success or failure. A SqlConnection by default
            ' allows only one open reader at a time, so later commands on the same connection
            ' would otherwise fail.
            If Not sqlData Is Nothing Then
                sqlData.Close()
            End If
        End Try
        Return clsData
    End Function

    ''' <summary>
    ''' Soft delete: only StatusID changes, to the inactive value. The row and its ID stay in place,
    ''' and LogBy, LogDate and LogInc are left as they were.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer)
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "UPDATE mstPaymentReferences " & vbCrLf &
                "SET StatusID=@StatusID " & vbCrLf &
                "WHERE " & vbCrLf &
                "   ID=@ID " & vbCrLf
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
    ''' Returns the next ID as the largest existing ID plus one. With IDs 1, 2 and 5 it returns 6;
    ''' on an empty table ISNULL turns the NULL MAX into 0, so it returns 1.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As Integer
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlData As SqlClient.SqlDataReader = Nothing
        Dim intReturn As Integer = 0

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' An aggregate without GROUP BY always yields exactly one row, so the HasRows
                ' branch runs whenever the query succeeds and the starting 0 is not what callers
                ' normally get.
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   ID=ISNULL(MAX(ID),0) " & vbCrLf &
                    "FROM mstPaymentReferences " & vbCrLf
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
    ''' Returns True when a row with this ID exists in any status, including rows soft-deleted by
    ''' DeleteData. It checks presence only and reads no column.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As Boolean
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlData As SqlClient.SqlDataReader = Nothing
        Dim bolReturn As Boolean = False

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   ID " & vbCrLf &
                    "FROM mstPaymentReferences " & vbCrLf &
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

    ''' <summary>
    ''' Returns the stored StatusID, or 1 when no row matches, because intReturn starts at 1 and is
    ''' overwritten only after a successful Read. A missing ID and a row whose status is 1 therefore
    ''' give the same answer.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As Integer
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlData As SqlClient.SqlDataReader = Nothing
        Dim intReturn As Integer = 1

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   StatusID " & vbCrLf &
                    "FROM mstPaymentReferences " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            sqlData = SQL.ExecuteReader(sqlCon, sqlComm, 300)

            With sqlData
                If .HasRows Then
                    .Read()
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
    ''' Reads every row and every stored column with no join and no status filter, so inactive rows
    ''' are included. The columns line up one for one with the parameters of SaveDataAll.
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
                "  FROM [dbo].[mstPaymentReferences]" & vbCrLf
        End With
        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts a row with every column taken from clsData, including CreatedBy, CreatedDate,
    ''' LogDate and LogInc, so the audit values are kept as given rather than restamped by the
    ''' server as SaveData does. It only inserts and never overwrites an existing ID, so a full
    ''' reload needs DeleteDataAll first.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.PaymentReferences)
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO [dbo].[mstPaymentReferences]" & vbCrLf &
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
    ''' Physically removes every row because the DELETE has no WHERE clause. Unlike DeleteData,
    ''' nothing stays behind, and the removal lasts only if the caller commits sqlTrans.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction)
        Dim sqlComm As New SqlClient.SqlCommand
        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE mstPaymentReferences " & vbCrLf
        End With
        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub
End Class
End Namespace
