' Reads and writes employee-class rows in mstEmployeeClass using a connection and transaction that
' the caller opens and owns. Each method binds them to a fresh parameterised SqlCommand and hands
' it to the shared helpers imported from ERPSLib.DL.SQL, so all the work joins the caller's
' transaction. The INSERT supplies ID explicitly, so a caller needs a value such as GetMaxID's
' before saving a new row, and can check DataExists first to reject a duplicate ID or name.
' Deletion only marks a row inactive, so the combo list drops it while ListData, GetDetail,
' GetMaxID and DataExists still see it.
Imports ERPSLib.DL.SQL
Imports ERPSLib.VO


Namespace DL
    Public Class EmployeeClass


        ''' <summary>
        ''' Returns every class whatever its status, with the status name joined in as StatusInfo;
        ''' the INNER JOIN drops any row whose StatusID has no match in mstStatus.
        ''' </summary>
        Public Shared Function ListData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
            Dim sqlComm As New SqlClient.SqlCommand

            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT " & vbCrLf &
                               "	A.ID, A.Name, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                               "	A.LogInc" & vbCrLf &
                               "FROM mstEmployeeClass A" & vbCrLf &
                               "INNER JOIN mstStatus MSS ON " & vbCrLf &
                               "   A.StatusID=MSS.ID " & vbCrLf
            End With

            Return QueryDataTable(sqlComm, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Returns only ID and Name of Active rows for pick lists, so a row soft-deleted by
        ''' DeleteData vanishes here but stays in ListData.
        ''' </summary>
        Public Shared Function ListDataForCombo(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
            Dim sqlComm As New SqlClient.SqlCommand

            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT " & vbCrLf &
                               "	A.ID, A.Name " & vbCrLf &
                               "FROM mstEmployeeClass A" & vbCrLf &
                               "WHERE A.StatusID=@StatusID " & vbCrLf
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
            End With

            Return QueryDataTable(sqlComm, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' bolNew picks INSERT or UPDATE; both statements use the same four parameters, which are
        ''' added once after the branch.
        ''' </summary>
        Public Shared Sub SaveData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, bolNew As Boolean, clsData As VO.EmployeeClass)
            Dim sqlComm As New SqlClient.SqlCommand

            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans

                If bolNew Then
                    ' The one @LogBy value fills both CreatedBy and LogBy, and both dates come
                    ' from the server clock through GETDATE(), not the client; LogInc is not in
                    ' the column list, so a new row gets whatever value the table itself supplies.
                    .CommandText = "INSERT INTO mstEmployeeClass" & vbCrLf & _
                         "	(ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf & _
                         "VALUES " & vbCrLf & _
                         "	(@ID, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
                Else
                    ' CreatedBy and CreatedDate are left untouched, and LogInc counts edits, for
                    ' example 3 becomes 4 on each save.
                    .CommandText = "UPDATE mstEmployeeClass SET " & vbCrLf &
                                    "	Name=@Name, " & vbCrLf &
                                    "	StatusID=@StatusID, " & vbCrLf &
                                    "	LogBy=@LogBy, " & vbCrLf &
                                    "	LogDate=GETDATE(), " & vbCrLf &
                                    "	LogInc=LogInc+1" & vbCrLf &
                                    "WHERE" & vbCrLf &
                                    "	ID=@ID" & vbCrLf
                End If

                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                .Parameters.Add("@Name", SqlDbType.VarChar, 500).Value = clsData.Name
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            End With

            Try
                ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlClient.SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Loads one row by ID; when no row matches, the caller gets a freshly constructed
        ''' VO.EmployeeClass with no field read from the database, not Nothing, so it must test a
        ''' field to tell "not found".
        ''' </summary>
        Public Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As VO.EmployeeClass
            Dim sqlComm As New SqlClient.SqlCommand
            Dim sqlReader As SqlClient.SqlDataReader = Nothing
            Dim clsData As New VO.EmployeeClass

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1 " & vbCrLf & _
                                   "	A.ID, A.Name, A.StatusID, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf & _
                                   "	A.LogInc" & vbCrLf & _
                                   "FROM mstEmployeeClass A" & vbCrLf & _
                                   "WHERE" & vbCrLf & _
                                   "	A.ID=@ID" & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With

                ' The command already carries the transaction; the helper only receives the
                ' connection and command.
                sqlReader = SQL.ExecuteReader(sqlCon, sqlComm, 300)

                With sqlReader
                    ' ID selects at most one row, so a single Read is enough; without the HasRows
                    ' guard, reading columns would fail on an empty result.
                    If .HasRows Then
                        .Read()
                        clsData.ID = .Item("ID")
                        clsData.Name = .Item("Name")
                        clsData.StatusID = .Item("StatusID")
                        clsData.CreatedBy = .Item("CreatedBy")
                        clsData.CreatedDate = .Item("CreatedDate")
                        clsData.LogBy = .Item("LogBy")
                        clsData.LogDate = .Item("LogDate")
                        clsData.LogInc = .Item("LogInc")
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                ' Closing in Finally frees the connection even when a column read throws; an open
                ' reader would block the next command on the same connection.
                If Not sqlReader Is Nothing Then sqlReader.Close()
            End Try

            Return clsData
        End Function

        ''' <summary>
        ''' Soft delete: the row stays with StatusID set to InActive, so its ID remains taken for
        ''' GetMaxID and DataExists by ID still reports it.
        ''' </summary>
        Public Shared Sub DeleteData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer)
            Dim sqlComm As New SqlClient.SqlCommand

            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "UPDATE mstEmployeeClass " & vbCrLf & _
                               "SET StatusID=@StatusID " & vbCrLf & _
                               "WHERE " & vbCrLf & _
                               "   ID=@ID " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive
            End With

            Try
                ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlClient.SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Computes the next ID as the highest existing ID plus one, counting inactive rows too.
        ''' </summary>
        Protected Friend Shared Function GetMaxID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As Integer
            Dim sqlComm As New SqlClient.SqlCommand
            Dim sqlReader As SqlClient.SqlDataReader = Nothing
            Dim intNewID As Integer = 0

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    ' An aggregate without GROUP BY always yields one row, and ISNULL turns an
                    ' empty table's NULL maximum into 0.
                    .CommandText = "SELECT TOP 1" & vbCrLf & _
                                    "	ID=ISNULL(MAX(ID),0)" & vbCrLf & _
                                    "FROM mstEmployeeClass" & vbCrLf
                End With

                sqlReader = SQL.ExecuteReader(sqlCon, sqlComm, 300)

                With sqlReader
                    If .HasRows Then
                        .Read()
                        ' Empty table: 0 + 1 = 1; highest ID 41: 41 + 1 = 42.
                        intNewID = .Item("ID") + 1
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not sqlReader Is Nothing Then sqlReader.Close()
            End Try
            Return intNewID
        End Function

        ''' <summary>
        ''' True when any row, active or inactive, has this ID.
        ''' </summary>
        Protected Friend Shared Function DataExists(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As Boolean
            Dim sqlComm As New SqlClient.SqlCommand
            Dim sqlReader As SqlClient.SqlDataReader = Nothing
            Dim bolData As Boolean = False

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" & vbCrLf & _
                                    "	ID" & vbCrLf & _
                                    "FROM mstEmployeeClass" & vbCrLf & _
                                    "WHERE " & vbCrLf & _
                                    "	ID=@ID" & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With

                sqlReader = SQL.ExecuteReader(sqlCon, sqlComm, 300)

                With sqlReader
                    If .HasRows Then
                        .Read()
                        bolData = True
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not sqlReader Is Nothing Then sqlReader.Close()
            End Try
            Return bolData
        End Function

        ''' <summary>
        ''' True when another row already uses this name; the row with intID is excluded so an edit
        ''' can keep its own name. Example: row 5 saved as "Staff" while row 7 is "Staff" gives
        ''' True; row 5 alone named "Staff" gives False.
        ''' </summary>
        Protected Friend Shared Function DataExists(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer, strName As String) As Boolean
            Dim sqlComm As New SqlClient.SqlCommand
            Dim sqlReader As SqlClient.SqlDataReader = Nothing
            Dim bolData As Boolean = False

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" & vbCrLf & _
                                    "	ID" & vbCrLf & _
                                    "FROM mstEmployeeClass" & vbCrLf & _
                                    "WHERE " & vbCrLf & _
                                    "	Name=@Name " & vbCrLf & _
                                    "	AND ID<>@ID" & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                    .Parameters.Add("@Name", SqlDbType.VarChar, 500).Value = strName
                End With

                sqlReader = SQL.ExecuteReader(sqlCon, sqlComm, 300)

                With sqlReader
                    If .HasRows Then
                        .Read()
                        bolData = True
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not sqlReader Is Nothing Then sqlReader.Close()
            End Try
            Return bolData
        End Function

        ''' <summary>
        ''' The ID arrives as a String and is bound as VarChar(20), so the server converts it when
        ''' comparing with the ID column.
        ''' </summary>
        Public Shared Function GetStatusID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As String) As Integer
            Dim sqlComm As New SqlClient.SqlCommand
            Dim sqlReader As SqlClient.SqlDataReader = Nothing
            ' 1 is returned unchanged when no row has this ID.
            Dim intStatus As Integer = 1

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT TOP 1 " & vbCrLf & _
                                   "   StatusID " & vbCrLf & _
                                   "FROM mstEmployeeClass " & vbCrLf & _
                                   "WHERE  " & vbCrLf & _
                                   "   ID=@ID " & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 20).Value = intID
                End With

                sqlReader = SQL.ExecuteReader(sqlCon, sqlComm, 300)

                With sqlReader
                    If .HasRows Then
                        .Read()
                        intStatus = .Item("StatusID")
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not sqlReader Is Nothing Then sqlReader.Close()
            End Try
            Return intStatus
        End Function


    End Class

End Namespace
