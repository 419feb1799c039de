' Data access for the marital-status master table mstMaritalStatus, with every routine a Shared
' method that runs on the caller's connection and transaction. Each method builds a SqlCommand
' bound to both and hands it to the SQL helper's QueryDataTable, ExecuteReader or ExecuteNonQuery.
' Single records are written through SaveData, whose new IDs come from GetMaxID, and DeleteData
' retires a record by changing its status rather than removing the row. CollectDataForPostToHO,
' DeleteDataAll and SaveDataAll move whole rows with their audit columns intact, so rows read by
' the first can be written back unchanged by the last after the table is emptied.
Imports System.Data.SqlClient
Namespace DL
''' <summary>
''' Holds no state of its own; committing or rolling back the work done here is left to whoever owns
''' sqlTrans.
''' </summary>
Public Class MaritalStatus

    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieve all Data
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' ------------------------------------------------------------------------------------
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Dim sqlCom As New SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' The INNER JOIN drops any row whose StatusID has no match in mstStatus. There is no
            ' status filter, so inactive rows are listed too, with the status name exposed as
            ' StatusInfo.
            .CommandText = "SELECT " & vbCrLf &
                "	A.ID, A.Name, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                "	A.LogInc" & vbCrLf &
                "FROM mstMaritalStatus A" & vbCrLf &
                "INNER JOIN mstStatus MSS ON " & vbCrLf &
                "   A.StatusID=MSS.ID " & vbCrLf
        End With

        ' The third argument, 300, is passed in the same way by every read in this class.
        Return SQL.QueryDataTable(sqlCom, sqlTrans, 300)
    End Function

    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieve all Data for Combo
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' ------------------------------------------------------------------------------------
    Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Dim sqlCom As New SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT " & vbCrLf & _
                "     A.ID, A.Name " & vbCrLf & _
                "FROM mstMaritalStatus A " & vbCrLf & _
                "WHERE A.StatusID=@StatusID " & vbCrLf
            ' Only rows with the Active status are returned, so a record retired by DeleteData
            ' disappears from the combo but stays in ListData.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
        End With

        Return SQL.QueryDataTable(sqlCom, sqlTrans, 300)
    End Function

    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Postdata
    ''' </summary>
    ''' ------------------------------------------------------------------------------------
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.MaritalStatus)
        Dim sqlCom As New SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' For a new row, the single @LogBy value fills both CreatedBy and LogBy, and both
            ' dates come from the server's GETDATE(). LogInc is not in the insert column list.
            If bolNew Then
                .CommandText = "INSERT INTO mstMaritalStatus" & vbCrLf &
                    "	(ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
                    "VALUES " & vbCrLf &
                    "	(@ID, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
            Else
                ' Each update raises LogInc by one, so a row at 3 becomes 4, and it leaves
                ' CreatedBy and CreatedDate untouched. An ID that matches no row updates nothing,
                ' and the statement itself raises no error.
                .CommandText = "UPDATE mstMaritalStatus SET " & vbCrLf &
                    "	Name=@Name, " & vbCrLf &
                    "	StatusID=@StatusID, " & vbCrLf &
                    "	LogBy=@LogBy, " & vbCrLf &
                    "	LogDate=GETDATE(), " & vbCrLf &
                    "	LogInc=LogInc+1" & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	ID=@ID" & vbCrLf
            End If

            ' The same four parameters serve both branches, because the INSERT and the UPDATE each
            ' reference @ID, @Name, @StatusID and @LogBy.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With

        ' A SqlException passes straight to the caller, which decides whether the shared
        ' transaction is rolled back.
        Try
            SQL.ExecuteNonQuery(sqlCom, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Get Detail
    ''' </summary>
    ''' ------------------------------------------------------------------------------------
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As VO.MaritalStatus
        Dim sqlCom As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        ' Created before the query runs, so when no row matches, the caller receives this fresh
        ' object with whatever values VO.MaritalStatus starts with.
        Dim clsData As New VO.MaritalStatus
        Try
            With sqlCom
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "	A.ID, A.Name, A.StatusID, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                    "	A.LogInc" & vbCrLf &
                    "FROM mstMaritalStatus A" & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	A.ID=@ID" & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With
            ' Only the connection is passed here, and the command already carries the transaction.
            ' The reader is closed in Finally so the connection is free for the caller's next
            ' command.
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCom, 300)


            With sqlDR
                If .HasRows Then
                    .Read()
                    ' Each column is cast directly, so a NULL in any of them, for example LogInc,
                    ' makes CType fail and the exception is rethrown.
                    clsData.ID = CType(.Item("ID"), Integer)
                    clsData.Name = CType(.Item("Name"), String)
                    clsData.StatusID = CType(.Item("StatusID"), Integer)
                    clsData.CreatedBy = CType(.Item("CreatedBy"), String)
                    clsData.CreatedDate = CType(.Item("CreatedDate"), Date)
                    clsData.LogBy = CType(.Item("LogBy"), String)
                    clsData.LogDate = CType(.Item("LogDate"), Date)
                    clsData.LogInc = CType(.Item("LogInc"), Integer)
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return clsData
    End Function

    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Delete Data
    ''' </summary>
    ''' ------------------------------------------------------------------------------------
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer)
        Dim sqlCom As New SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' A soft delete: the row keeps its data and only its StatusID becomes InActive.
            ' GetDetail, DataExists and ListData still see the row; ListDataForCombo does not.
            .CommandText = "UPDATE mstMaritalStatus " & vbCrLf &
                "SET StatusID=@StatusID " & vbCrLf &
                "WHERE " & vbCrLf &
                "   ID=@ID " & vbCrLf

            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            ' The same InActive value is what ListDataForCombo filters against through its Active
            ' comparison.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive
        End With

        Try
            SQL.ExecuteNonQuery(sqlCom, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Get Maximum ID
    ''' </summary>
    ''' <returns>Integer</returns>
    ''' ------------------------------------------------------------------------------------
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer
        Dim sqlCom As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim intID As Integer = 0
        Try
            With sqlCom
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' MAX over an empty table yields NULL, which ISNULL turns into 0. The aggregate
                ' always produces one row.
                .CommandText = "SELECT TOP 1" & vbCrLf &
                    "	ID=ISNULL(MAX(ID),0)" & vbCrLf &
                    "FROM mstMaritalStatus" & vbCrLf
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCom, 300)


            With sqlDR
                If .HasRows Then
                    .Read()
                    ' The next ID is the current maximum plus one, so an empty table gives 1 and a
                    ' maximum of 7 gives 8. Callers use this value as @ID for SaveData with bolNew
                    ' True.
                    intID = .Item("ID") + 1
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return intID
    End Function

    ''' ------------------------------------------------------------------------------------
    ''' <summary>
    ''' Check Information Exists or Not
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' ------------------------------------------------------------------------------------
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean
        Dim sqlCom As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolFound As Boolean = False
        Try
            With sqlCom
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' Only the presence of the ID is tested, whatever its status, so a record retired
                ' by DeleteData still counts as existing.
                .CommandText = "SELECT TOP 1" & vbCrLf &
                    "	ID" & vbCrLf &
                    "FROM mstMaritalStatus" & vbCrLf &
                    "WHERE " & vbCrLf &
                    "	ID=@ID" & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCom, 300)


            With sqlDR
                If .HasRows Then
                    .Read()
                    bolFound = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return bolFound
    End Function
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As String) As Integer
        Dim sqlCom As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        ' Returned unchanged when no row matches, so an unknown ID yields 1 instead of an error.
        Dim intStatusID As Integer = 1

        Try
            With sqlCom
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "   StatusID " & vbCrLf & _
                    "FROM mstMaritalStatus " & vbCrLf & _
                    "WHERE  " & vbCrLf & _
                    "   ID=@ID " & vbCrLf

                ' The ID arrives as a string and is sent as VarChar(20), and the server compares
                ' it with the ID column.
                .Parameters.Add("@ID", SqlDbType.VarChar, 20).Value = intID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCom, 300)


            With sqlDR
                If .HasRows Then
                    .Read()
                    ' The reader value is assigned without an explicit cast, relying on Visual
                    ' Basic's implicit conversion to Integer.
                    intStatusID = .Item("StatusID")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return intStatusID
    End Function
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Dim sqlCom As New SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Returns every row regardless of status, with all audit columns, in the shape
            ' SaveDataAll expects to insert.
            .CommandText = "SELECT [ID]" & vbCrLf & _
                            "      ,[Name]" & vbCrLf & _
                            "      ,[StatusID]" & vbCrLf & _
                            "      ,[CreatedBy]" & vbCrLf & _
                            "      ,[CreatedDate]" & vbCrLf & _
                            "      ,[LogBy]" & vbCrLf & _
                            "      ,[LogDate]" & vbCrLf & _
                            "      ,[LogInc]" & vbCrLf & _
                            "  FROM [dbo].[mstMaritalStatus]" & vbCrLf

        End With
        Return SQL.QueryDataTable(sqlCom, sqlTrans, 300)
    End Function

    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.MaritalStatus)
        Dim sqlCom As New SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Unlike SaveData, every column, including CreatedDate, LogDate and LogInc, is taken
            ' from clsData rather than from GETDATE() or an increment, so a copied row keeps its
            ' original audit trail.
            .CommandText = "INSERT INTO [dbo].[mstMaritalStatus]" & vbCrLf & _
                           "           ([ID]" & vbCrLf & _
                           "           ,[Name]" & vbCrLf & _
                           "           ,[StatusID]" & vbCrLf & _
                           "           ,[CreatedBy]" & vbCrLf & _
                           "           ,[CreatedDate]" & vbCrLf & _
                           "           ,[LogBy]" & vbCrLf & _
                           "           ,[LogDate]" & vbCrLf & _
                           "           ,[LogInc])" & vbCrLf & _
                           "     VALUES" & vbCrLf & _
                           "           (@ID " & vbCrLf & _
                           "           ,@Name " & vbCrLf & _
                           "           ,@StatusID " & vbCrLf & _
                           "           ,@CreatedBy " & vbCrLf & _
                           "           ,@CreatedDate " & vbCrLf & _
                           "           ,@LogBy " & vbCrLf & _
                           "           ,@LogDate " & vbCrLf & _
                           "           ,@LogInc )" & vbCrLf

            ' CreatedBy and LogBy are limited to 20 characters and Name to 50, matching the sizes
            ' used in SaveData.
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
            SQL.ExecuteNonQuery(sqlCom, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim sqlCom As New SqlCommand
        With sqlCom
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Physically removes every row, whatever its status, unlike the status change made by
            ' DeleteData. Because it runs inside the caller's transaction, a rollback restores the
            ' rows.
            .CommandText = "DELETE mstMaritalStatus " & vbCrLf
        End With
        Try
            ' As with the other writes, a SqlException is passed upward so the transaction owner
            ' can abandon the whole replacement.
            SQL.ExecuteNonQuery(sqlCom, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

End Class
End Namespace
