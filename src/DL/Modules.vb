' Data access for the mstModules table, written as shared methods that each build one text
' SqlCommand on the caller's connection and transaction and pass it to the SQL helper. Because
' every command joins the caller's transaction, a caller can group several of these calls into one
' unit of work. SaveData takes its ID from the caller, and GetMaxID can supply the next one.
' DeleteData only sets a flag, which the combo and post-data lists then filter out.
' CollectDataForPostToHO, DeleteDataAll and SaveDataAll copy whole rows, with every audit column
' kept as it was.
Imports System.Data.SqlClient
Imports ERPSLib.UI

Namespace DL
Public Class Modules

    Shared Function ListData(ByRef sqlCon As SqlConnection, _
                             ByRef sqlTrans As SqlTransaction) As DataTable
        Dim sqlCom As New SqlClient.SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Lists every row, deleted ones included. It adds a constant Pick column that is false
            ' on each row, so callers get a ready boolean column to tick, and it sorts by Name.
            .CommandText = "SELECT " & vbCrLf &
                "     CAST(0 AS BIT) AS Pick, A.ID, A.Name, A.IsDeleted, A.CreatedBy, A.CreatedDate, A.LogBy,   " & vbCrLf &
                "     A.LogDate, A.LogInc  " & vbCrLf &
                "FROM mstModules A " & vbCrLf &
                "ORDER BY A.Name ASC " & vbCrLf
        End With
        Return SQL.QueryDataTable(sqlCom, sqlTrans, 300)
    End Function

    Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, _
                                     ByRef sqlTrans As SqlTransaction) As DataTable
        Dim sqlCom As New SqlClient.SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Returns only rows not flagged as deleted. There is no ORDER BY, so the row order is
            ' whatever the server returns.
            .CommandText = "SELECT " & vbCrLf & _
                "     A.ID, A.Name " & vbCrLf & _
                "FROM mstModules A " & vbCrLf & _
                "WHERE IsDeleted=0 " & vbCrLf
        End With
        Return SQL.QueryDataTable(sqlCom, sqlTrans, 300)
    End Function

    Shared Function ListDataForPostData(ByRef sqlCon As SqlConnection,
                                         ByRef sqlTrans As SqlTransaction) As DataTable
        Dim sqlCom As New SqlClient.SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Applies the same deleted filter as the combo list but also keeps only the IDs in the
            ' fixed IN list, sorted by Name.
            .CommandText = "SELECT " & vbCrLf &
                                "     A.ID, A.Name " & vbCrLf &
                                "FROM mstModules A " & vbCrLf &
                                "WHERE " & vbCrLf &
                                "    A.IsDeleted=0 " & vbCrLf &
                                "    AND A.ID IN (39) " & vbCrLf &
                                "ORDER BY A.Name ASC " & vbCrLf
        End With

        Return SQL.QueryDataTable(sqlCom, sqlTrans, 300)
    End Function


    Shared Sub SaveData(ByRef sqlCon As SqlConnection, _
                        ByRef sqlTrans As SqlTransaction, _
                        ByVal bolNew As Boolean, _
                        ByVal clsData As VO.Modules)
        Dim sqlCom As New SqlClient.SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' bolNew picks the statement. Both statements share the three parameters added below,
            ' so one parameter set serves either branch.
            If bolNew Then
                ' On insert, @LogBy fills both CreatedBy and LogBy, and GETDATE() stamps both
                ' dates on the server. IsDeleted and LogInc are not listed, so the table supplies
                ' their values.
                .CommandText = "INSERT INTO mstModules " & vbCrLf & _
                    "    (ID, Name, CreatedBy, CreatedDate, LogBy,   " & vbCrLf & _
                    "      LogDate)   " & vbCrLf & _
                    "VALUES " & vbCrLf & _
                    "    (@ID, @Name, @LogBy, GETDATE(), @LogBy,   " & vbCrLf & _
                    "      GETDATE())  " & vbCrLf
            Else
                ' The update touches only Name and the log columns. LogInc+1 counts edits per row,
                ' so a row saved three times after creation ends with LogInc three higher. An ID
                ' with no row updates nothing and raises no error here.
                .CommandText = "UPDATE mstModules SET " & vbCrLf & _
                    "    Name=@Name, " & vbCrLf & _
                    "    LogInc=LogInc+1, " & vbCrLf & _
                    "    LogBy=@LogBy, " & vbCrLf & _
                    "    LogDate=GETDATE() " & vbCrLf & _
                    "WHERE " & vbCrLf & _
                    "    ID=@ID " & vbCrLf
            End If
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            ' Lengths here match the declared VarChar sizes. A Name longer than 150 characters is
            ' cut to 150 when sent.
            .Parameters.Add("@Name", SqlDbType.VarChar, 150).Value = clsData.Name
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With

        Try
            SQL.ExecuteNonQuery(sqlCom, sqlTrans)
        Catch exp As SqlClient.SqlException
            Throw exp
        End Try
    End Sub

    Shared Function GetDetail(ByRef sqlCon As SqlConnection, _
                              ByRef sqlTrans As SqlTransaction, _
                              ByVal intID As Integer) As VO.Modules
        ' Returns a new, empty VO.Modules when no row matches. Callers cannot tell "not found"
        ' from the result alone and can check DataExists first.
        Dim sqlCom As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim clsData As New VO.Modules

        Try
            With sqlCom
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "    A.ID, A.Name, A.IsDeleted, A.LogBy, A.LogDate  " & vbCrLf & _
                    "FROM mstModules A " & vbCrLf & _
                    "WHERE " & vbCrLf & _
                    "    ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCom, 300)
            With sqlDR
                ' HasRows followed by a single Read is enough because TOP 1 on the ID filter
                ' yields at most one row.
                If .HasRows Then
                    .Read()
                    clsData.ID = CInt(.Item("ID"))
                    ' CStr and CDate throw on a NULL column, so a row with a NULL Name, LogBy or
                    ' LogDate makes this method fail instead of returning.
                    clsData.Name = CStr(.Item("Name"))
                    clsData.IsDeleted = CBool(.Item("IsDeleted"))
                    clsData.LogBy = CStr(.Item("LogBy"))
                    clsData.LogDate = CDate(.Item("LogDate"))
                End If
            End With
        Catch exp As Exception
            Throw exp
        Finally
            ' The reader is closed in Finally on both the success and the error path. An open
            ' reader blocks further commands on the same connection, so the next method call would
            ' fail if it stayed open.
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return clsData
    End Function

    Shared Sub DeleteData(ByRef sqlCon As SqlConnection, _
                        ByRef sqlTrans As SqlTransaction, _
                        ByVal intID As Integer)
        Dim sqlCom As New SqlClient.SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE mstModules " & vbCrLf & _
                "SET IsDeleted=1 " & vbCrLf & _
                "WHERE " & vbCrLf & _
                "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
        End With

        Try
            SQL.ExecuteNonQuery(sqlCom, sqlTrans)
        Catch exp As SqlException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' Returns one more than the largest ID, deleted rows included. It is meant as the ID for a new
    ''' row in SaveData.
    ''' </summary>
    Shared Function GetMaxID(ByRef sqlCon As SqlConnection, _
                             ByRef sqlTrans As SqlTransaction) As Integer
        Dim sqlCom As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim intResult As Integer = 1

        Try
            With sqlCom
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' MAX over an empty table gives NULL, which ISNULL turns into 0. The aggregate
                ' always returns exactly one row. An empty table therefore yields 1, and a table
                ' whose top ID is 12 yields 13.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "   ID=ISNULL(MAX(ID),0) " & vbCrLf & _
                    "FROM mstModules " & vbCrLf
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCom, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    ' The value is read as Object and added to 1 before conversion. intResult
                    ' keeps its starting value of 1 only if no row comes back.
                    intResult = CInt(.Item("ID") + 1)
                End If
            End With
        Catch exp As Exception
            Throw exp
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' True when any row has this ID, whether or not it is flagged deleted. Only the presence of a
    ''' row is tested, never the column value.
    ''' </summary>
    Shared Function DataExists(ByRef sqlCon As SqlConnection, _
                               ByRef sqlTrans As SqlTransaction, _
                               ByVal intID As Integer) As Boolean
        Dim sqlCom As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim bolResult As Boolean = False

        Try
            With sqlCom
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "   ID " & vbCrLf & _
                    "FROM mstModules " & vbCrLf & _
                    "WHERE  " & vbCrLf & _
                    "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCom, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With
        Catch exp As Exception
            Throw exp
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' An ID with no row returns False, the same as a live row. Use DataExists to tell the two
    ''' cases apart.
    ''' </summary>
    Shared Function IsDeleted(ByRef sqlCon As SqlConnection, _
                              ByRef sqlTrans As SqlTransaction, _
                              ByVal intID As Integer) As Boolean
        Dim sqlCom As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim intResult As Integer = 0

        Try
            With sqlCom
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "   IsDeleted " & vbCrLf & _
                    "FROM mstModules " & vbCrLf & _
                    "WHERE  " & vbCrLf & _
                    "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCom, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    ' The bit column comes back as a Boolean, and CInt(True) is -1 in Visual
                    ' Basic. The result therefore compares against zero rather than one.
                    intResult = CInt(.Item("IsDeleted"))
                End If
            End With
        Catch exp As Exception
            Throw exp
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return intResult <> 0
    End Function

    ''' <summary>
    ''' Reads every column of every row, deleted rows included, with no filter or order. The result
    ''' carries what SaveDataAll needs to rebuild each row exactly.
    ''' </summary>
    Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, _
                                         ByRef sqlTrans As SqlTransaction) As DataTable
        Dim sqlCom As New SqlClient.SqlCommand
        With sqlCom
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
                  "  FROM [dbo].[mstModules]" & vbCrLf
        End With
        Return SQL.QueryDataTable(sqlCom, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Unlike SaveData, this method writes every column from clsData, including IsDeleted, the
    ''' creation fields, LogDate and LogInc. The copied row keeps its original audit history instead
    ''' of being stamped now.
    ''' </summary>
    Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, _
                        ByRef sqlTrans As SqlTransaction, _
                        ByVal clsData As VO.Modules)
        Dim sqlCom As New SqlClient.SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO [dbo].[mstModules]" & vbCrLf & _
            "           ([ID]" & vbCrLf & _
            "           ,[Name]" & vbCrLf & _
            "           ,[IsDeleted]" & vbCrLf & _
            "           ,[CreatedBy]" & vbCrLf & _
            "           ,[CreatedDate]" & vbCrLf & _
            "           ,[LogBy]" & vbCrLf & _
            "           ,[LogDate]" & vbCrLf & _
            "           ,[LogInc])" & vbCrLf & _
            "     VALUES" & vbCrLf & _
            "           (@ID " & vbCrLf & _
            "           ,@Name " & vbCrLf & _
            "           ,@IsDeleted " & vbCrLf & _
            "           ,@CreatedBy " & vbCrLf & _
            "           ,@CreatedDate " & vbCrLf & _
            "           ,@LogBy " & vbCrLf & _
            "           ,@LogDate " & vbCrLf & _
            "           ,@LogInc )" & vbCrLf
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 150).Value = clsData.Name
            ' IsDeleted is a Boolean on the object but is sent as Int here. The provider converts
            ' it when it binds the parameter.
            .Parameters.Add("@IsDeleted", SqlDbType.Int).Value = clsData.IsDeleted
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc

        End With

        Try
            SQL.ExecuteNonQuery(sqlCom, sqlTrans)
        Catch exp As SqlException
            Throw exp
        End Try
    End Sub

    ''' <summary>
    ''' Physically removes every row with no WHERE clause. Paired with SaveDataAll in one
    ''' transaction, it lets a caller replace the whole table. A rollback restores the old rows if
    ''' any insert fails.
    ''' </summary>
    Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, _
                        ByRef sqlTrans As SqlTransaction)
        Dim sqlCom As New SqlClient.SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE mstModules " & vbCrLf
        End With

        Try
            SQL.ExecuteNonQuery(sqlCom, sqlTrans)
        Catch exp As SqlException
            Throw exp
        End Try
    End Sub
End Class
End Namespace
