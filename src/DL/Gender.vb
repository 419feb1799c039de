' Reads and writes the mstGender master table, with every method binding its command to the
' caller's connection and transaction so all work joins the caller's unit of work. Reads come back
' either as DataTables from SQL.QueryDataTable or, for single values, through SQL.ExecuteReader
' with the reader closed in a Finally block. Writes go through SQL.ExecuteNonQuery. Normal
' deletion is a soft delete that only changes StatusID, so deleted rows stay visible to ListData
' and DataExists but drop out of ListDataForCombo. CollectDataForPostToHO, DeleteDataAll and
' SaveDataAll handle the whole table at once and keep each row's own audit values.
Imports System.Data.SqlClient
Imports ERPSLib.Common
Imports ERPSLib.UI
Imports ERPSLib.VO

Namespace DL
    ''' <summary>
    ''' Shared methods only, with no instance state; the caller opens the connection and transaction
    ''' and decides when to commit or roll back.
    ''' </summary>
    Friend Class Gender

#Region "Data Access Layer"
        ''' <summary>
        ''' Returns every row whatever its status, with the status name joined in as StatusInfo.
        ''' Because the join is an INNER JOIN, a row whose StatusID has no match in mstStatus is
        ''' left out.
        ''' </summary>
        Protected Friend Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT " & vbCrLf &
                "	A.ID, A.Name, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                "	A.LogInc" & vbCrLf &
                "FROM mstGender A" & vbCrLf &
                "INNER JOIN mstStatus MSS ON " & vbCrLf &
                "   A.StatusID=MSS.ID " & vbCrLf
            End With
            Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
        End Function
        ''' <summary>
        ''' Returns only ID and Name of rows whose StatusID equals VO.Status.Values.Active, so rows
        ''' soft-deleted by DeleteData disappear here while still appearing in ListData.
        ''' </summary>
        Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT " & vbCrLf &
                "     A.ID, A.Name " & vbCrLf &
                "FROM mstGender A " & vbCrLf &
                "WHERE A.StatusID=@StatusID " & vbCrLf
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
            End With
            Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
        End Function
        ''' <summary>
        ''' Handles both insert and update, chosen by bolNew. The same four parameters are bound in
        ''' both cases.
        ''' </summary>
        Protected Friend Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                             bolNew As Boolean, clsData As VO.Gender)
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' On insert, ID is not generated here and must come from the caller, for example
                ' the value GetMaxID returns. CreatedBy and LogBy are both filled from @LogBy and
                ' both dates from the server clock. LogInc is not in the column list, so its
                ' starting value comes from the table definition.
                If bolNew Then
                    .CommandText = "INSERT INTO mstGender" & vbCrLf &
                    "	(ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
                    "VALUES " & vbCrLf &
                    "	(@ID, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
                Else
                    ' On update, CreatedBy and CreatedDate are left alone and LogInc goes up by
                    ' one on every save, so it counts edits. If no row has the given ID, nothing
                    ' is changed.
                    .CommandText = "UPDATE mstGender SET " & vbCrLf &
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
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Returns a new VO.Gender filled from the first row matching intID. When no row matches,
        ''' the object comes back exactly as constructed, with no field set from the database. Use
        ''' DataExists to tell a miss apart from a real row.
        ''' </summary>
        Protected Friend Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                                   intID As Integer) As VO.Gender
            Dim sqlComm As New SqlCommand
            Dim sqlRead As SqlDataReader = Nothing
            Dim table As VO.Gender = New VO.Gender
            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "	A.ID, A.Name, A.StatusID, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                    "	A.LogInc" & vbCrLf &
                    "FROM mstGender A" & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	A.ID=@ID" & vbCrLf
                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With
                ' The reader is closed in Finally even when a cast throws, so the connection is
                ' free for the transaction's next command.
                sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlRead
                    If .HasRows Then
                        .Read()
                        ' Every column read here must be non-null, because CInt, CStr and CDate
                        ' throw on DBNull.
                        table.ID = CInt(.Item("ID"))
                        table.Name = CStr(.Item("Name"))
                        table.StatusID = CInt(.Item("StatusID"))
                        table.CreatedBy = CStr(.Item("CreatedBy"))
                        table.CreatedDate = CDate(.Item("CreatedDate"))
                        table.LogBy = CStr(.Item("LogBy"))
                        table.LogDate = CDate(.Item("LogDate"))
                        table.LogInc = CInt(.Item("LogInc"))
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlRead IsNot Nothing Then
                    sqlRead.Close()
                End If
            End Try
            Return table
        End Function
        ''' <summary>
        ''' A soft delete that only sets StatusID to InActive; the row and its ID remain in place.
        ''' </summary>
        Protected Friend Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                               intID As Integer)
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "UPDATE mstGender " & vbCrLf &
                "SET StatusID=@StatusID " & vbCrLf &
                "WHERE " & vbCrLf &
                "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive
            End With
            Try
                SQL.ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Returns the next free ID, not the current maximum. MAX without GROUP BY always yields
        ''' exactly one row and ISNULL turns an empty table into 0. So an empty table gives 1, and a
        ''' highest ID of 7 gives 8.
        ''' </summary>
        Protected Friend Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer
            Dim sqlComm As New SqlCommand
            Dim sqlRead As SqlDataReader = Nothing
            Dim intHasil As Integer = 0
            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" & vbCrLf &
                    "	ID=ISNULL(MAX(ID),0)" & vbCrLf &
                    "FROM mstGender" & vbCrLf
                End With
                sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlRead
                    If .HasRows Then
                        .Read()
                        intHasil = CInt(.Item("ID") + 1)
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlRead IsNot Nothing Then
                    sqlRead.Close()
                End If
            End Try
            Return intHasil
        End Function
        ''' <summary>
        ''' True when any row has this ID, whatever its status, so a row soft-deleted by DeleteData
        ''' still counts as existing.
        ''' </summary>
        Protected Friend Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                                    intID As Integer) As Boolean
            Dim sqlComm As New SqlCommand
            Dim sqlRead As SqlDataReader = Nothing
            Dim bolHasil As Boolean = False
            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" & vbCrLf &
                    "	ID" & vbCrLf &
                    "FROM mstGender" & vbCrLf &
                    "WHERE " & vbCrLf &
                    "	ID=@ID" & vbCrLf
                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With
                sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlRead
                    If .HasRows Then
                        .Read()
                        bolHasil = True
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlRead IsNot Nothing Then
                    sqlRead.Close()
                End If
            End Try
            Return bolHasil
        End Function
        ''' <summary>
        ''' The ID arrives as a String and is bound as VarChar(20) for the comparison with the ID
        ''' column. When no row matches, the method returns its starting value of 1.
        ''' </summary>
        Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intID As String) As Integer
            Dim sqlComm As New SqlCommand
            Dim sqlRead As SqlDataReader = Nothing
            Dim intHasil As Integer = 1
            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   StatusID " & vbCrLf &
                    "FROM mstGender " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ID=@ID " & vbCrLf
                    .Parameters.Add("@ID", SqlDbType.VarChar, 20).Value = intID
                End With
                sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlRead
                    If .HasRows Then
                        .Read()
                        intHasil = CInt(.Item("StatusID"))
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlRead IsNot Nothing Then
                    sqlRead.Close()
                End If
            End Try
            Return intHasil
        End Function
        ''' <summary>
        ''' Returns every row and column of the table, active or not, with no status join. The
        ''' column set is the same one SaveDataAll inserts.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlComm As New SqlCommand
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
  "  FROM [dbo].[mstGender]" & vbCrLf
            End With
            Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
        End Function
        ''' <summary>
        ''' Unlike SaveData's insert, every audit column comes from clsData, so CreatedBy,
        ''' CreatedDate, LogBy, LogDate and LogInc keep the values the object carries instead of
        ''' being reset to the current user and server time.
        ''' </summary>
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.Gender)
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "INSERT INTO [dbo].[mstGender]" & vbCrLf &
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
  .Parameters.Add("@ID",SqlDbType.Int).Value = clsData.ID
  .Parameters.Add("@Name",SqlDbType.VarChar, 50).Value = clsData.Name
  .Parameters.Add("@StatusID",SqlDbType.Int).Value = clsData.StatusID
  .Parameters.Add("@CreatedBy",SqlDbType.VarChar, 20).Value = clsData.CreatedBy
  .Parameters.Add("@CreatedDate",SqlDbType.DateTime).Value = clsData.CreatedDate
  .Parameters.Add("@LogBy",SqlDbType.VarChar, 20).Value = clsData.LogBy
  .Parameters.Add("@LogDate",SqlDbType.DateTime).Value = clsData.LogDate
  .Parameters.Add("@LogInc",SqlDbType.Int).Value = clsData.LogInc
            End With
            Try
                SQL.ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Has no WHERE clause, so it physically removes every row, unlike DeleteData. Since it
        ''' runs in the caller's transaction, a rollback brings the rows back.
        ''' </summary>
        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "DELETE mstGender " & vbCrLf
            End With
            Try
                SQL.ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub
#End Region
    End Class
End Namespace
