' Maintains mstEmployeeSalaryTypeClass, where each row ties a salary type to an employee class and
' stores a Salary and a SalaryPerHour. As with the employee-class table, every method binds the
' caller's connection and transaction to a fresh parameterised SqlCommand and passes it to the
' shared helpers from ERPSLib.DL.SQL. IDs are supplied by the caller, typically from GetMaxID, and
' SaveData writes them as given. The pair overload of DataExists finds another row with the same
' salary type and employee class, and the pair overload of GetDetail looks a row up by that pair.
' Delete only switches the status to inactive, so the row keeps its ID and pair.
Imports ERPSLib.DL.SQL
Imports ERPSLib.VO


Namespace DL
    Public Class EmployeeSalaryTypeClass


        ''' <summary>
        ''' Lists every row whatever its status, adding the salary type name, the employee class
        ''' name and the status name; all three joins are INNER, so a row whose class, type or
        ''' status is missing from its master table is left out.
        ''' </summary>
        Public Shared Function ListData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
            Dim sqlComm As New SqlClient.SqlCommand

            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT " & vbCrLf &
                               "	A.ID, A.SalaryTypeID, C.Name AS SalaryTypeName, A.EmployeeClassID, B.Name AS EmployeeClassName, A.Salary, A.SalaryPerHour, " & vbCrLf &
                               "	A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                               "FROM mstEmployeeSalaryTypeClass A" & vbCrLf &
                               "INNER JOIN mstEmployeeClass B ON  " & vbCrLf &
                               "   A.EmployeeClassID=B.ID " & vbCrLf &
                               "INNER JOIN mstSalaryType C ON  " & vbCrLf &
                               "   A.SalaryTypeID=C.ID " & vbCrLf &
                               "INNER JOIN mstStatus MSS ON " & vbCrLf &
                               "   A.StatusID=MSS.ID " & vbCrLf
            End With

            Return QueryDataTable(sqlComm, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' bolNew picks INSERT or UPDATE; both statements use the same seven parameters, which are
        ''' added once after the branch.
        ''' </summary>
        Public Shared Sub SaveData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, bolNew As Boolean, clsData As VO.EmployeeSalaryTypeClass)
            Dim sqlComm As New SqlClient.SqlCommand

            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans

                If bolNew Then
                    ' The one @LogBy value fills both CreatedBy and LogBy, and both dates come
                    ' from GETDATE() on the server; LogInc is not listed, so a new row gets
                    ' whatever value the table supplies.
                    .CommandText = "INSERT INTO mstEmployeeSalaryTypeClass" & vbCrLf &
                                   "	(ID, SalaryTypeID, EmployeeClassID, Salary, SalaryPerHour, StatusID, CreatedBy, CreatedDate, " & vbCrLf &
                                   "	 LogBy, LogDate)" & vbCrLf &
                                   "VALUES " & vbCrLf &
                                   "	(@ID, @SalaryTypeID, @EmployeeClassID, @Salary, @SalaryPerHour, @StatusID, @LogBy, GETDATE(), " & vbCrLf &
                                   "	 @LogBy, GETDATE())" & vbCrLf
                Else
                    ' Every editable column is overwritten, including the pair, and LogInc counts
                    ' edits, for example 0 becomes 1 on the first update; CreatedBy and
                    ' CreatedDate are left as they were.
                    .CommandText = "UPDATE mstEmployeeSalaryTypeClass SET " & vbCrLf &
                                    "	SalaryTypeID=@SalaryTypeID, " & vbCrLf &
                                    "	EmployeeClassID=@EmployeeClassID, " & vbCrLf &
                                    "	Salary=@Salary, " & vbCrLf &
                                    "	SalaryPerHour=@SalaryPerHour, " & vbCrLf &
                                    "	StatusID=@StatusID, " & vbCrLf &
                                    "	LogBy=@LogBy, " & vbCrLf &
                                    "	LogDate=GETDATE(), " & vbCrLf &
                                    "	LogInc=LogInc+1" & vbCrLf &
                                    "WHERE" & vbCrLf &
                                    "	ID=@ID" & vbCrLf
                End If

                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                .Parameters.Add("@SalaryTypeID", SqlDbType.Int).Value = clsData.SalaryTypeID
                .Parameters.Add("@EmployeeClassID", SqlDbType.Int).Value = clsData.EmployeeClassID
                ' Salary and SalaryPerHour go out as Decimal, so the VO values reach the database
                ' without a floating-point conversion.
                .Parameters.Add("@Salary", SqlDbType.Decimal).Value = clsData.Salary
                .Parameters.Add("@SalaryPerHour", SqlDbType.Decimal).Value = clsData.SalaryPerHour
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
        ''' Loads one row by ID; if nothing matches, the caller gets a freshly constructed VO with
        ''' no field read from the database, not Nothing.
        ''' </summary>
        Public Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer) As VO.EmployeeSalaryTypeClass
            Dim sqlComm As New SqlClient.SqlCommand
            Dim sqlReader As SqlClient.SqlDataReader = Nothing
            Dim clsData As New VO.EmployeeSalaryTypeClass

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    ' The INNER JOINs mean a row whose class, type or status is missing from its
                    ' master table is reported as not found even though it exists; StatusInfo is
                    ' selected but not copied into the VO.
                    .CommandText = "SELECT " & vbCrLf &
                                   "	A.ID, A.SalaryTypeID, A.EmployeeClassID, A.Salary, A.SalaryPerHour, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, " & vbCrLf &
                                   "	A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                                   "FROM mstEmployeeSalaryTypeClass A" & vbCrLf &
                                   "INNER JOIN mstEmployeeClass B ON  " & vbCrLf &
                                   "   A.EmployeeClassID=B.ID " & vbCrLf &
                                   "INNER JOIN mstSalaryType C ON  " & vbCrLf &
                                   "   A.SalaryTypeID=C.ID " & vbCrLf &
                                   "INNER JOIN mstStatus MSS ON " & vbCrLf &
                                   "   A.StatusID=MSS.ID " & vbCrLf &
                                   "WHERE " & vbCrLf &
                                   "   A.ID=@ID"

                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With

                sqlReader = SQL.ExecuteReader(sqlCon, sqlComm, 300)

                With sqlReader
                    ' ID identifies at most one row, so one Read fills the VO; without the HasRows
                    ' check, reading columns from an empty result would fail.
                    If .HasRows Then
                        .Read()
                        clsData.ID = .Item("ID")
                        clsData.SalaryTypeID = .Item("SalaryTypeID")
                        clsData.EmployeeClassID = .Item("EmployeeClassID")
                        clsData.Salary = .Item("Salary")
                        clsData.SalaryPerHour = .Item("SalaryPerHour")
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
                ' Closing in Finally frees the connection for the caller's next command even when
                ' a column read throws.
                If Not sqlReader Is Nothing Then sqlReader.Close()
            End Try

            Return clsData
        End Function

        ''' <summary>
        ''' Looks a row up by its salary type and employee class rather than its ID, with no status
        ''' filter, so an inactive row can be returned; no match gives a freshly constructed VO with
        ''' no field read from the database.
        ''' </summary>
        Public Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intSalaryTypeID As Integer, intEmployeeClassID As Integer) As VO.EmployeeSalaryTypeClass
            Dim sqlComm As New SqlClient.SqlCommand
            Dim sqlReader As SqlClient.SqlDataReader = Nothing
            Dim clsData As New VO.EmployeeSalaryTypeClass

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    ' There is no TOP 1 or ORDER BY; the pair check in DataExists keeps the pair
                    ' unique, but if duplicates exist the server's first row is the one read.
                    .CommandText = "SELECT " & vbCrLf &
                                   "	A.ID, A.SalaryTypeID, A.EmployeeClassID, A.Salary, A.SalaryPerHour, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, " & vbCrLf &
                                   "	A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                                   "FROM mstEmployeeSalaryTypeClass A" & vbCrLf &
                                   "INNER JOIN mstEmployeeClass B ON  " & vbCrLf &
                                   "   A.EmployeeClassID=B.ID " & vbCrLf &
                                   "INNER JOIN mstSalaryType C ON  " & vbCrLf &
                                   "   A.SalaryTypeID=C.ID " & vbCrLf &
                                   "INNER JOIN mstStatus MSS ON " & vbCrLf &
                                   "   A.StatusID=MSS.ID " & vbCrLf &
                                   "WHERE " & vbCrLf &
                                   "   A.SalaryTypeID=@SalaryTypeID" & vbCrLf &
                                   "   AND A.EmployeeClassID=@EmployeeClassID"

                    .Parameters.Add("@SalaryTypeID", SqlDbType.Int).Value = intSalaryTypeID
                    .Parameters.Add("@EmployeeClassID", SqlDbType.Int).Value = intEmployeeClassID
                End With

                sqlReader = SQL.ExecuteReader(sqlCon, sqlComm, 300)

                With sqlReader
                    ' Only the first row is read; any further matches are ignored.
                    If .HasRows Then
                        .Read()
                        clsData.ID = .Item("ID")
                        clsData.SalaryTypeID = .Item("SalaryTypeID")
                        clsData.EmployeeClassID = .Item("EmployeeClassID")
                        clsData.Salary = .Item("Salary")
                        clsData.SalaryPerHour = .Item("SalaryPerHour")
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
                If Not sqlReader Is Nothing Then sqlReader.Close()
            End Try

            Return clsData
        End Function

        ''' <summary>
        ''' Soft delete: StatusID becomes InActive and the row remains, so its ID and pair still
        ''' count in GetMaxID and in both DataExists overloads.
        ''' </summary>
        Protected Friend Shared Sub DeleteData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer)
            Dim sqlComm As New SqlClient.SqlCommand

            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "UPDATE mstEmployeeSalaryTypeClass " & vbCrLf & _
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
        ''' Computes the next ID as the highest existing ID plus one, including inactive rows; the
        ''' aggregate always returns one row, and ISNULL maps an empty table to 0.
        ''' </summary>
        Protected Friend Shared Function GetMaxID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As Integer
            Dim sqlComm As New SqlClient.SqlCommand
            Dim sqlReader As SqlClient.SqlDataReader = Nothing
            Dim intNewID As Integer = 0

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" & vbCrLf & _
                                    "	ID=ISNULL(MAX(ID),0)" & vbCrLf & _
                                    "FROM mstEmployeeSalaryTypeClass" & vbCrLf
                End With

                sqlReader = SQL.ExecuteReader(sqlCon, sqlComm, 300)

                With sqlReader
                    If .HasRows Then
                        .Read()
                        ' Empty table: 0 + 1 = 1; highest ID 17: 17 + 1 = 18.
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
        ''' True when any row with this ID exists, active or inactive.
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
                                    "FROM mstEmployeeSalaryTypeClass" & vbCrLf & _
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
        ''' True when another row already links this salary type to this employee class; intID is
        ''' excluded so an edit can keep its own pair.
        ''' </summary>
        Protected Friend Shared Function DataExists(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intID As Integer, intSalaryTypeID As Integer, intEmployeeClassID As Integer) As Boolean
            Dim sqlComm As New SqlClient.SqlCommand
            Dim sqlReader As SqlClient.SqlDataReader = Nothing
            Dim bolData As Boolean = False

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    ' Example: row 4 holds type 2 with class 3; saving row 9 with type 2 and class
                    ' 3 gives True, while saving row 4 again gives False.
                    .CommandText = "SELECT TOP 1" & vbCrLf & _
                                    "	ID" & vbCrLf & _
                                    "FROM mstEmployeeSalaryTypeClass" & vbCrLf & _
                                    "WHERE " & vbCrLf &
                                    "	EmployeeClassID=@EmployeeClassID " & vbCrLf &
                                    "	AND SalaryTypeID=@SalaryTypeID " & vbCrLf &
                                    "	AND ID<>@ID " & vbCrLf

                    .Parameters.Add("@EmployeeClassID", SqlDbType.Int).Value = intEmployeeClassID
                    .Parameters.Add("@SalaryTypeID", SqlDbType.Int).Value = intSalaryTypeID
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
        ''' The ID arrives as a String and is bound as VarChar(20), leaving the server to convert it
        ''' for the comparison with ID.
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
                                   "FROM mstEmployeeSalaryTypeClass " & vbCrLf & _
                                   "WHERE  " & vbCrLf & _
                                   "   ID=@ID " & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 20).Value = intID
                End With

                sqlReader = SQL.ExecuteReader(sqlCon, sqlComm, 300)

                With sqlReader
                    ' StatusID from the single matching row replaces the default.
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
