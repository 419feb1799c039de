' Data-access routines for the mstWorkHoursByDay table. Each one builds a parameterised SqlCommand
' on the caller's connection and transaction and passes it to the SQL helper to run. ListData
' reads all rows with their status and salary-type names, and GetDetail, DataExists and
' GetStatusID each read one row by ID. SaveData inserts or updates a row from a VO.WorkHoursByDay,
' DeleteData only marks a row inactive, and DeleteDataAll physically removes every row. The insert
' writes whatever ID the caller supplies, and GetMaxID computes one past the current highest ID
' for that purpose.
Namespace DL
    Friend Class WorkHoursByDay
        ''' <summary>
        ''' Returns every row with no filter or ordering, inactive ones included. Because both joins
        ''' are INNER, a row whose StatusID or SalaryTypeID has no match in mstStatus or
        ''' mstSalaryType is silently left out of the result.
        ''' </summary>
        Protected Friend Shared Function ListData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
            Dim cmd As New SqlClient.SqlCommand
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT " & vbCrLf _
                             & "	A.ID, A.Name, A.WorkDay, A.WorkHours, A.StatusID, StatusInfo=MSS.Name, A.SalaryTypeID, MST.Name AS SalaryTypeName, " & vbCrLf _
                             & "	A.CreatedBy, A.CreatedDate, A.Remarks, A.LogBy, A.LogDate, A.LogInc" & vbCrLf _
                             & "FROM mstWorkHoursByDay A" & vbCrLf _
                             & "INNER JOIN mstStatus MSS ON " & vbCrLf _
                             & "   A.StatusID=MSS.ID " & vbCrLf _
                             & "INNER JOIN mstSalaryType MST ON " & vbCrLf _
                             & "   A.SalaryTypeID=MST.ID " & vbCrLf

            End With
            Return SQL.QueryDataTable(cmd, sqlTrans, 300)
        End Function

        Protected Friend Shared Sub SaveData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.WorkHoursByDay)
            Dim cmd As New SqlClient.SqlCommand
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                If bolNew Then
                    .CommandText = "INSERT INTO mstWorkHoursByDay" & vbCrLf _
                                 & "	(ID, Name, WorkDay, WorkHours, StatusID, SalaryTypeID, CreatedBy, CreatedDate, " & vbCrLf _
                                 & "	 Remarks, LogBy, LogDate)" & vbCrLf _
                                 & "VALUES " & vbCrLf _
                                 & "	(@ID, @Name, @WorkDay, @WorkHours, @StatusID, @SalaryTypeID, @LogBy, GETDATE(), " & vbCrLf _
                                 & "	 @Remarks, @LogBy, GETDATE())" & vbCrLf
                Else
                    .CommandText = "UPDATE mstWorkHoursByDay SET " & vbCrLf _
                                 & "	Name=@Name, " & vbCrLf _
                                 & "	WorkDay=@WorkDay, " & vbCrLf _
                                 & "	WorkHours=@WorkHours, " & vbCrLf _
                                 & "	StatusID=@StatusID, " & vbCrLf _
                                 & "	SalaryTypeID=@SalaryTypeID, " & vbCrLf _
                                 & "	Remarks=@Remarks, " & vbCrLf _
                                 & "	LogBy=@LogBy, " & vbCrLf _
                                 & "	LogDate=GETDATE(), " & vbCrLf _
                                 & "	LogInc=LogInc+1" & vbCrLf _
                                 & "WHERE" & vbCrLf _
                                 & "	ID=@ID" & vbCrLf

                End If
                ' The sizes given for Name (50), Remarks (500) and LogBy (20) bound the values
                ' sent to the server.
                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
                .Parameters.Add("@WorkDay", SqlDbType.Int).Value = clsData.WorkDay
                .Parameters.Add("@WorkHours", SqlDbType.Int).Value = clsData.WorkHours
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                .Parameters.Add("@SalaryTypeID", SqlDbType.Int).Value = clsData.SalaryTypeID
                .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            End With
            Try
                SQL.ExecuteNonQuery(cmd, sqlTrans)
            Catch ex As SqlClient.SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' If no row has the ID, the method returns a fresh VO whose fields keep their defaults
        ''' rather than Nothing. Callers therefore cannot rely on a null check to detect a missing
        ''' row.
        ''' </summary>
        Protected Friend Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intID As Integer) As VO.WorkHoursByDay
            Dim cmd As New SqlClient.SqlCommand
            Dim dr As SqlClient.SqlDataReader = Nothing
            Dim clsData As New VO.WorkHoursByDay
            Try
                With cmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1 " & vbCrLf _
                                 & "	A.ID, A.Name, A.WorkDay, A.WorkHours, A.StatusID, A.SalaryTypeID, A.CreatedBy, A.CreatedDate, " & vbCrLf _
                                 & "	A.Remarks, A.LogBy, A.LogDate, A.LogInc" & vbCrLf _
                                 & "FROM mstWorkHoursByDay A" & vbCrLf _
                                 & "WHERE" & vbCrLf _
                                 & "	A.ID=@ID" & vbCrLf
                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With
                ' The reader is closed in Finally even when a read or cast throws. An open reader
                ' blocks further commands on the same connection unless multiple active result
                ' sets is enabled, so leaving it open would break later calls in the transaction.
                dr = SQL.ExecuteReader(sqlCon, cmd, 300)
                With dr
                    If .HasRows = True Then
                        .Read()
                        ' Each column is converted with CInt, CStr or CDate, so a column holding
                        ' DBNull makes the conversion throw instead of yielding an empty value.
                        clsData.ID = CInt(.Item("ID"))
                        clsData.Name = CStr(.Item("Name"))
                        clsData.WorkDay = CInt(.Item("WorkDay"))
                        clsData.WorkHours = CInt(.Item("WorkHours"))
                        clsData.StatusID = CInt(.Item("StatusID"))
                        clsData.SalaryTypeID = CInt(.Item("SalaryTypeID"))
                        clsData.CreatedBy = CStr(.Item("CreatedBy"))
                        clsData.CreatedDate = CDate(.Item("CreatedDate"))
                        clsData.Remarks = CStr(.Item("Remarks"))
                        clsData.LogBy = CStr(.Item("LogBy"))
                        clsData.LogDate = CDate(.Item("LogDate"))
                        clsData.LogInc = CInt(.Item("LogInc"))
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            End Try
            Return clsData
        End Function

        ''' <summary>
        ''' This is a soft delete: it only sets StatusID to the InActive value. The row stays in the
        ''' table, so ListData, DataExists and GetMaxID still see it. LogBy, LogDate and LogInc are
        ''' not touched.
        ''' </summary>
        Protected Friend Shared Sub DeleteData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intID As Integer)
            Dim cmd As New SqlClient.SqlCommand
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "UPDATE mstWorkHoursByDay " & vbCrLf _
                             & "SET StatusID=@StatusID " & vbCrLf _
                             & "WHERE " & vbCrLf _
                             & "   ID=@ID " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive
            End With
            Try
                SQL.ExecuteNonQuery(cmd, sqlTrans)
            Catch ex As SqlClient.SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Unlike DeleteData, this removes every row from the table with no WHERE clause. Whether
        ''' that can be undone depends on the caller rolling back sqlTrans.
        ''' </summary>
        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction)
            Dim cmd As New SqlClient.SqlCommand
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "DELETE mstWorkHoursByDay " & vbCrLf

            End With
            Try
                SQL.ExecuteNonQuery(cmd, sqlTrans)
            Catch ex As SqlClient.SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' MAX over an empty table yields NULL, which ISNULL turns into 0, so the first ID handed
        ''' out is 1. If the highest ID is 7, the method returns 8. Soft-deleted rows still count
        ''' toward the maximum, so their IDs are not reused.
        ''' </summary>
        Protected Friend Shared Function GetMaxID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As Integer
            Dim cmd As New SqlClient.SqlCommand
            Dim dr As SqlClient.SqlDataReader = Nothing
            Dim intReturn As Integer = 0
            Try
                With cmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" _
                                 & vbCrLf _
                                 & "	ID=ISNULL(MAX(ID),0)" _
                                 & vbCrLf _
                                 & "FROM mstWorkHoursByDay" _
                                 & vbCrLf

                End With
                dr = SQL.ExecuteReader(sqlCon, cmd, 300)
                With dr
                    ' An aggregate query without GROUP BY always yields exactly one row, so this
                    ' branch runs whenever the query succeeds. The zero initial value is returned
                    ' only if the query has no rows.
                    If .HasRows = True Then
                        .Read()
                        ' .Item returns an Object, so the + 1 is resolved at run time before CInt
                        ' converts the sum.
                        intReturn = CInt(.Item("ID") + 1)
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            End Try
            Return intReturn
        End Function

        ''' <summary>
        ''' Returns True whenever any row carries the ID, whatever its status, so a row removed by
        ''' DeleteData still counts as existing.
        ''' </summary>
        Protected Friend Shared Function DataExists(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intID As Integer) As Boolean
            Dim cmd As New SqlClient.SqlCommand
            Dim dr As SqlClient.SqlDataReader = Nothing
            Dim bolReturn As Boolean = False
            Try
                With cmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" _
                                 & vbCrLf _
                                 & "	ID" _
                                 & vbCrLf _
                                 & "FROM mstWorkHoursByDay" _
                                 & vbCrLf _
                                 & "WHERE " _
                                 & vbCrLf _
                                 & "	ID=@ID" _
                                 & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With
                dr = SQL.ExecuteReader(sqlCon, cmd, 300)
                With dr
                    If .HasRows = True Then
                        .Read()
                        bolReturn = True
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            End Try
            Return bolReturn
        End Function

        ''' <summary>
        ''' Despite its name, the ID arrives as a String and is sent as VarChar(20). When it is
        ''' compared with the ID column, SQL Server converts the text to the column's type, so a
        ''' non-numeric value fails in the query and is rethrown.
        ''' </summary>
        Public Shared Function GetStatusID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intID As String) As Integer
            Dim cmd As New SqlClient.SqlCommand
            Dim dr As SqlClient.SqlDataReader = Nothing
            ' Result starts at 1 and is returned unchanged when no row matches. A missing ID is
            ' therefore indistinguishable from a row whose StatusID is 1.
            Dim Result As Integer = 1
            Try
                With cmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT TOP 1 " & vbCrLf _
                                 & "   StatusID " & vbCrLf _
                                 & "FROM mstWorkHoursByDay " & vbCrLf _
                                 & "WHERE  " & vbCrLf _
                                 & "   ID=@ID " & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 20).Value = intID
                End With
                dr = SQL.ExecuteReader(sqlCon, cmd, 300)
                With dr
                    If .HasRows = True Then
                        .Read()
                        Result = CInt(.Item("StatusID"))
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                ' As in the other readers, closing in Finally keeps the connection free for the
                ' caller's next command on the same transaction.
                If Not dr Is Nothing Then
                    dr.Close()
                End If
            End Try
            Return Result
        End Function
    End Class
End Namespace
