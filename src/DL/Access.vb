' Reads and writes rows of the mstAccess table through the shared SQL helper, each method building
' a text command on the connection and transaction the caller passes in. Ordinary editing uses
' GetMaxID to propose the next ID, DataExists or IsDeleted to check a row, SaveData to insert or
' update it and DeleteData to flag it as deleted without removing it. A second group copies the
' table whole: CollectDataForPostToHO reads every column of every row, DeleteDataAll empties the
' table and SaveDataAll inserts a row with all of its values as given. The methods keep no state
' of their own, and the caller owns the connection and transaction.
Namespace DL
Public Class Access

    ''' <summary>
    ''' Returns every row, deleted ones included since nothing filters on IsDeleted, with a leading
    ''' Pick column of type BIT that holds false in each row.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT " & vbCrLf & _
                "     CAST(0 AS BIT) AS Pick, A.ID, A.Name, A.IsDeleted, A.CreatedBy, A.CreatedDate, A.LogBy,   " & vbCrLf & _
                "     A.LogDate, A.LogInc  " & vbCrLf & _
                "FROM mstAccess A " & vbCrLf
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' When bolNew is True the row is inserted with the ID from clsData, otherwise the row with
    ''' that ID is updated; in both cases LogBy from clsData is recorded as the user making the
    ''' change.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, bolNew As Boolean, clsData As ERPSLib.VO.Access)
        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' On insert @LogBy fills both CreatedBy and LogBy and GETDATE() fills both dates, so a
            ' new row's creation and last-change values match; IsDeleted and LogInc are not set by
            ' this statement.
            If bolNew = True Then
                .CommandText = "INSERT INTO mstAccess " & vbCrLf & _
                    "    (ID, Name, CreatedBy, CreatedDate, LogBy,   " & vbCrLf & _
                    "      LogDate)   " & vbCrLf & _
                    "VALUES " & vbCrLf & _
                    "    (@ID, @Name, @LogBy, GETDATE(), @LogBy,   " & vbCrLf & _
                    "      GETDATE())  " & vbCrLf
            Else
                ' The update leaves CreatedBy and CreatedDate alone and adds one to LogInc, so a
                ' row edited twice after insert has LogInc two higher than it started with; if no
                ' row has the ID the statement affects no rows.
                .CommandText = "UPDATE mstAccess SET " & vbCrLf & _
                            "    Name=@Name, " & vbCrLf & _
                            "    LogInc=LogInc+1, " & vbCrLf & _
                            "    LogBy=@LogBy, " & vbCrLf & _
                            "    LogDate=GETDATE() " & vbCrLf & _
                            "WHERE " & vbCrLf & _
                            "    ID=@ID " & vbCrLf
            End If
            ' The same three parameters serve both statements, and the insert refers to @LogBy
            ' twice.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the row with the given ID into a new VO.Access, filling only ID, Name, IsDeleted,
    ''' LogBy and LogDate. If no row matches, the object comes back as constructed with nothing read
    ''' into it, and DataExists is what tells the two cases apart.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As ERPSLib.VO.Access
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim clsData As New ERPSLib.VO.Access

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "    A.ID, A.Name, A.IsDeleted, A.LogBy, A.LogDate  " & vbCrLf & _
                    "FROM mstAccess A " & vbCrLf & _
                    "WHERE " & vbCrLf & _
                    "    ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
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
            ' The check covers a failure inside ExecuteReader, where sqlDR stays Nothing;
            ' otherwise the reader is closed on success and on error, so the connection is not
            ' left with an open reader for the next command.
            If sqlDR IsNot Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return clsData
    End Function

    ''' <summary>
    ''' Flags the row rather than removing it, so ListData and CollectDataForPostToHO still return
    ''' it and DataExists still finds it. Unlike SaveData, this leaves LogInc, LogBy and LogDate
    ''' unchanged.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer)
        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE mstAccess " & vbCrLf & _
            "SET IsDeleted=1 " & vbCrLf & _
            "WHERE " & vbCrLf & _
            "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Proposes the next ID as the current maximum plus one; soft-deleted rows count toward the
    ''' maximum since nothing filters on IsDeleted.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As Integer
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        ' This starting value of 1 is what comes back if the reader reports no rows.
        Dim ID As Integer = 1

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' MAX over the table yields one row even when the table is empty, and ISNULL turns
                ' that NULL into 0, so an empty table gives 1 and a table whose highest ID is 7
                ' gives 8.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "   ID=ISNULL(MAX(ID),0) " & vbCrLf & _
                    "FROM mstAccess " & vbCrLf
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    ID = .Item("ID") + 1
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If sqlDR IsNot Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return ID
    End Function

    ''' <summary>
    ''' True when any row has the ID, whether or not it is flagged as deleted; the reader is used
    ''' only to see whether a row came back.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As Boolean
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim bolResult As Boolean = False

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "   ID " & vbCrLf & _
                    "FROM mstAccess " & vbCrLf & _
                    "WHERE  " & vbCrLf & _
                    "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If sqlDR IsNot Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' The integer read from IsDeleted converts to the Boolean result, so 1 gives True and 0 gives
    ''' False. A missing row leaves intResult at 0 and also yields False, the same as a row that is
    ''' not deleted, so DataExists is needed to tell those apart.
    ''' </summary>
    Public Shared Function IsDeleted(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As Boolean
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim intResult As Integer = 0

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "   IsDeleted " & vbCrLf & _
                    "FROM mstAccess " & vbCrLf & _
                    "WHERE  " & vbCrLf & _
                    "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID

                'Using Transaction if Any
                If SQL.bolUseTrans = True Then .Transaction = SQL.sqlTrans

            End With
            ' By this point the command runs under SQL.sqlTrans whenever SQL.bolUseTrans is True,
            ' which can differ from the sqlTrans passed in.
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    intResult = .Item("IsDeleted")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If sqlDR IsNot Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Reads every column of every row, deleted rows included, which are the same columns
    ''' SaveDataAll writes, so a row read here carries every value that method needs.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT [ID]" & vbCrLf &
                "      ,[Name]" & vbCrLf &
                "      ,[IsDeleted]" & vbCrLf &
                "      ,[CreatedBy]" & vbCrLf &
                "      ,[CreatedDate]" & vbCrLf &
                "      ,[LogBy]" & vbCrLf &
                "      ,[LogDate]" & vbCrLf &
                "      ,[LogInc]" & vbCrLf &
                "  FROM [dbo].[mstAccess]" & vbCrLf
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts a full row with every column taken from clsData, unlike SaveData which stamps the
    ''' audit fields itself; ID, creation and log values and LogInc are kept exactly as given, so a
    ''' copied row keeps the values it had where it was read.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As ERPSLib.VO.Access)
        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO [dbo].[mstAccess]" & vbCrLf &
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
            .Parameters.Add("@IsDeleted", SqlDbType.Bit).Value = clsData.IsDeleted
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Physically removes every row of mstAccess, unlike DeleteData which only sets a flag. When
    ''' run inside a transaction together with SaveDataAll, the emptying and refilling are undone
    ''' together if the transaction is rolled back.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction)
        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE mstAccess " & vbCrLf
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

End Class
End Namespace
