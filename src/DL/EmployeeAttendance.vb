' Data access for the traEmployeeAttendance table: each method builds one parameterized SqlCommand
' on the caller's connection and transaction, then hands it to the SQL helper class. ListData,
' SaveData, GetMaxID and the delete methods serve ordinary entry. GetMaxID reads the highest
' four-character suffix among IDs that share a prefix. The transfer region moves rows between a
' location and HO. CollectDataForPost selects rows by the IsPostedHO or IsEditHO flag, SaveDataAll
' inserts a row with its audit columns as supplied, and SetIsPostedHO and DeleteDataAllIsNotEditHO
' update or remove rows by those flags. No method here opens, commits or rolls back anything; the
' caller owns both the connection and the transaction.
Imports System.Data.SqlClient
Namespace DL
''' <summary>
''' Has only Shared methods and no fields, so calls share nothing except the connection and
''' transaction the caller passes in.
''' </summary>
Public Class EmployeeAttendance

#Region "CRUD"
    ''' <summary>
    ''' Returns attendance rows for one company and program within a date range, each with the
    ''' employee name and status name. Because of the inner joins, a row whose StatusID or
    ''' EmployeeID has no match in mstStatus or mstEmployee is left out. The upper bound is compared
    ''' against dtmDateTo as given: a value at midnight excludes later rows on that day.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intCompanyID As Integer, intProgramID As Integer,
                                    dtmDateFrom As Date, dtmDateTo As Date, Optional intStatusID As Integer = 0, Optional strEmployeeID As String = "") As DataTable
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "SELECT 
	A.ID, A.CompanyID, A.ProgramID, A.TransactionDate, A.AttendanceType, A.EmployeeID, ME.FullName AS EmployeeName, A.TimeIn, A.TimeOut, 
	A.WorkHours, A.IsDeleted, A.Remarks, A.StatusID, StatusInfo=MS.Name, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate
FROM traEmployeeAttendance A
INNER JOIN mstStatus MS ON 
   A.StatusID=MS.ID 
INNER JOIN mstEmployee ME ON 
   A.EmployeeID=ME.ID 
WHERE  
   A.CompanyID=@CompanyID 
   AND A.ProgramID=@ProgramID 
   AND A.TransactionDate>=@DateFrom AND A.TransactionDate<=@DateTo 
"
            ' A status of 0 means no status filter, so it cannot be used to select rows whose
            ' StatusID really is 0.
            If intStatusID <> 0 Then
                .CommandText += "    AND A.StatusID=@StatusID
"
            End If
            ' An empty or all-blank employee ID means all employees. Trim is called on it, so it
            ' must not be Nothing.
            If strEmployeeID.Trim() <> "" Then
                .CommandText += "  AND A.EmployeeID=@EmployeeID
"
            End If
            ' Ordering by ID after TransactionDate keeps rows with the same date in a stable
            ' order.
            .CommandText += "ORDER BY A.TransactionDate, A.ID ASC 
"
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo
            ' Both optional parameters are always added, even when their clause was not appended;
            ' the query text only refers to them when it was.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = intStatusID
            .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = strEmployeeID
        End With
        ' The timeout of 300 is passed along with the transaction so the query runs inside the
        ' caller's transaction.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts a new attendance row. IsDeleted, LogInc, IsPostedHO and IsEditHO are not in the
    ''' column list, so the table supplies them.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.EmployeeAttendance)
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' CreatedBy is filled from @LogBy, and both CreatedDate and LogDate come from the
            ' server's GETDATE(), not from clsData.
            .CommandText = "INSERT INTO traEmployeeAttendance 
	(ID, CompanyID, ProgramID, TransactionDate, AttendanceType, EmployeeID, TimeIn, TimeOut, 
	 WorkHours, Remarks, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)
VALUES
	(@ID, @CompanyID, @ProgramID, @TransactionDate, @AttendanceType, @EmployeeID, @TimeIn, @TimeOut, 
	 @WorkHours, @Remarks, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())
"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@TransactionDate", SqlDbType.DateTime).Value = clsData.TransactionDate
            .Parameters.Add("@AttendanceType", SqlDbType.VarChar, 500).Value = clsData.AttendanceType
            .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = clsData.EmployeeID
            .Parameters.Add("@TimeIn", SqlDbType.DateTime).Value = clsData.TimeIn
            .Parameters.Add("@TimeOut", SqlDbType.DateTime).Value = clsData.TimeOut
            .Parameters.Add("@WorkHours", SqlDbType.Decimal).Value = clsData.WorkHours
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch sqle As SqlException
            Throw sqle
        End Try

    End Sub

    ''' <summary>
    ''' Returns the numeric suffix of the highest matching ID, or 0 when none matches, for the
    ''' caller to use when building the next ID.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strNewID As String) As Integer
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim intMaxID As Integer = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Takes the last four characters of the ID with the highest suffix among those that
                ' start with strNewID. The order is by those four characters, not by CreatedDate. For
                ' example, a prefix "ABC-" whose highest row is "ABC-0012" yields 12. The result is 0
                ' when no ID has the prefix.
                .CommandText = "SELECT TOP 1 
   ISNULL(RIGHT(ID, 4),'0000') AS ID 
FROM traEmployeeAttendance 
WHERE 
   LEFT(ID,@Length)=@ID 
ORDER BY RIGHT(ID, 4) DESC 
"
                ' The parameter's size equals the prefix length, and @Length makes LEFT compare
                ' exactly that many leading characters.
                .Parameters.Add("@ID", SqlDbType.VarChar, strNewID.Length).Value = strNewID
                .Parameters.Add("@Length", SqlDbType.Int).Value = strNewID.Length
            End With
            ' The reader is opened through sqlCon; sqlCmd already carries the transaction set
            ' above.
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                ' HasRows is false when no ID starts with the prefix, which leaves intMaxID at 0.
                If .HasRows = True Then
                    .Read()
                    ' CInt turns the four characters into a number, so "0012" gives 12.
                    ' Non-numeric characters make CInt throw, and the exception propagates to the
                    ' caller.
                    intMaxID = CInt(sqlDR("ID"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and error, which frees the connection for the
            ' caller's next command.
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return intMaxID
    End Function

    ''' <summary>
    ''' Removes a row by ID only, with no check of IsEditHO or IsPostedHO.
    ''' </summary>
    Public Shared Sub DeleteDataPure(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "DELETE traEmployeeAttendance 
WHERE ID=@ID 
"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch sqle As SqlException
            Throw sqle
        End Try
    End Sub
#End Region

#Region "transfer data from Location to HO"
    ''' <summary>
    ''' Gathers rows for one program and company in a date range for transfer. Which rows are picked
    ''' depends on the sync direction, and the HO flag columns come back with them. dtmDateFrom
    ''' keeps whatever time it carries.
    ''' </summary>
    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer,
                                dtmDateFrom As DateTime, dtmDateTo As DateTime, enumSyncType As VO.PostData.SyncType) As DataTable
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT [ID]
      ,[CompanyID]
      ,[ProgramID]
      ,[TransactionDate]
      ,[AttendanceType]
      ,[EmployeeID]
      ,[TimeIn]
      ,[TimeOut]
      ,[WorkHours]
      ,[IsDeleted]
      ,[Remarks]
      ,[StatusID]
      ,[CreatedBy]
      ,[CreatedDate]
      ,[LogInc]
      ,[LogBy]
      ,[LogDate]
      ,[IsPostedHO]
      ,[IsEditHO]
FROM [dbo].[traEmployeeAttendance]
WHERE 
	ProgramID=@ProgramID 
	AND CompanyID=@CompanyID 
	AND TransactionDate>=@DateFrom AND TransactionDate<=@DateTo 
"
            ' Location to HO picks rows not yet posted, HO to location picks rows HO has edited,
            ' and any other SyncType adds no flag filter.
            If enumSyncType = VO.PostData.SyncType.LocationToHO Then
                .CommandText += "	AND IsPostedHO=0 
"
            ElseIf enumSyncType = VO.PostData.SyncType.HOToLocation Then
                .CommandText += "	AND IsEditHO=1 
"
            End If

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            ' dtmDateTo becomes 23:59:59 of its day, whatever time it carries, which makes the
            ' whole day inclusive.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts a transferred row with every value taken from clsData, including IsDeleted,
    ''' CreatedBy, CreatedDate, LogInc and LogDate. The copy therefore keeps its original audit
    ''' values instead of getting server time.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.EmployeeAttendance)
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' IsPostedHO and IsEditHO are not in the column list, so the inserted row takes the
            ' table's values for them, not the source row's flags.
            .CommandText = "INSERT INTO [dbo].[traEmployeeAttendance]
           ([ID]
           ,[CompanyID]
           ,[ProgramID]
           ,[TransactionDate]
           ,[AttendanceType]
           ,[EmployeeID]
           ,[TimeIn]
           ,[TimeOut]
           ,[WorkHours]
           ,[IsDeleted]
           ,[Remarks]
           ,[StatusID]
           ,[CreatedBy]
           ,[CreatedDate]
           ,[LogInc]
           ,[LogBy]
           ,[LogDate])
VALUES
           (@ID
           ,@CompanyID
           ,@ProgramID
           ,@TransactionDate
           ,@AttendanceType
           ,@EmployeeID
           ,@TimeIn
           ,@TimeOut
           ,@WorkHours
           ,@IsDeleted
           ,@Remarks
           ,@StatusID
           ,@CreatedBy
           ,@CreatedDate
           ,@LogInc
           ,@LogBy
           ,@LogDate)
"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@TransactionDate", SqlDbType.DateTime).Value = clsData.TransactionDate
            .Parameters.Add("@AttendanceType", SqlDbType.VarChar, 500).Value = clsData.AttendanceType
            .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = clsData.EmployeeID
            .Parameters.Add("@TimeIn", SqlDbType.DateTime).Value = clsData.TimeIn
            .Parameters.Add("@TimeOut", SqlDbType.DateTime).Value = clsData.TimeOut
            .Parameters.Add("@WorkHours", SqlDbType.Decimal).Value = clsData.WorkHours
            .Parameters.Add("@IsDeleted", SqlDbType.Bit).Value = clsData.IsDeleted
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch sqle As SqlException
            Throw sqle
        End Try
    End Sub

    ''' <summary>
    ''' Clears a program and company's rows in a date range, except rows flagged IsEditHO=1, which
    ''' stay in place.
    ''' </summary>
    Public Shared Sub DeleteDataAllIsNotEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer,
                                dtmDateFrom As DateTime, dtmDateTo As DateTime)
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE traEmployeeAttendance 
WHERE 
	IsEditHO=0 
	AND ProgramID=@ProgramID 
	AND CompanyID=@CompanyID 
	AND TransactionDate>=@DateFrom AND TransactionDate<=@DateTo
"
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            ' The end of the range is extended to 23:59:59 of its day as in CollectDataForPost.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch sqle As SqlException
            Throw sqle
        End Try
    End Sub

    ''' <summary>
    ''' True only when the ID exists and has IsEditHO=1; a missing ID gives False, the same as an
    ''' unflagged one.
    ''' </summary>
    Public Shared Function IsEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim bol As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 
   ID 
FROM traEmployeeAttendance 
WHERE  
   ID=@ID 
   AND IsEditHO=1 
"
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                ' Only the presence of a row matters; the ID value read back is not used.
                If .HasRows = True Then
                    .Read()
                    bol = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return bol
    End Function

    ''' <summary>
    ''' Sets IsPostedHO for one row by ID. An unknown ID changes nothing and raises no error.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String, bolValue As Boolean)
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traEmployeeAttendance SET 
   IsPostedHO=@Value 
WHERE  
   ID=@ID 
"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch sqle As SqlException
            Throw sqle
        End Try
    End Sub

    ''' <summary>
    ''' Range version: it sets IsPostedHO for every matching row of the program and company whose
    ''' TransactionDate lies between the two days, both days inclusive.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer,
                                dtmDateFrom As DateTime, dtmDateTo As DateTime, bolValue As Boolean)
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The IsPostedHO<>@Value condition skips rows that already hold the value, so only
            ' rows that actually change are written.
            .CommandText = "UPDATE traEmployeeAttendance SET 
   IsPostedHO=@Value 
WHERE 
	IsPostedHO<>@Value 
	AND ProgramID=@ProgramID 
	AND CompanyID=@CompanyID 
	AND TransactionDate>=@DateFrom AND TransactionDate<=@DateTo 
"
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' Unlike CollectDataForPost, the start is cut to midnight, so a start of 14:00 still
            ' covers that whole day.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch sqle As SqlException
            Throw sqle
        End Try
    End Sub
#End Region

#Region "Receiving ID to Delete"
    ''' <summary>
    ''' Deletes by ID like DeleteDataPure, again without checking the HO flags.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlClient.SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "DELETE FROM traEmployeeAttendance
WHERE
	ID=@ID
"
            ' The parameter size here is 200, where DeleteDataPure uses 100.
            .Parameters.Add("@ID", SqlDbType.VarChar, 200).Value = strID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch sqle As SqlException
            Throw sqle
        End Try
    End Sub
#End Region

End Class
End Namespace
