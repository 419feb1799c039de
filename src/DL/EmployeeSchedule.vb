' Data access for work schedules, covering a header table (traEmployeeSchedule), its per-employee
' lines (traEmployeeScheduleDet) and a status history (traEmployeeScheduleStatus). Every method
' builds a parameterized SqlCommand on the caller's connection and transaction and passes it to
' the shared SQL helpers, so a caller can group several of these calls in one transaction that it
' opens and ends itself. No method here removes a header row: DeleteData only flags it, and the
' cross-schedule detail queries skip flagged headers. Submit, Unsubmit and DeleteData move a
' header between status values, while GetStatusID, IsDeleted and DataExists let a caller inspect a
' row first. GetMaxID and GetMaxIDStatus read the current highest numeric suffix of existing IDs
' as an Integer.
Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' Holds only Shared methods and no fields, so all state lives in the database and in the
''' connection and transaction the caller passes. The ByRef connection and transaction arguments are
''' never reassigned by any method here.
''' </summary>
Public Class EmployeeSchedule

#Region "Employee Schedule Header"

   ''' <summary>
   ''' Returns the header rows for one company and program whose TransactionDate lies between the
   ''' two dates, both ends included. The status name comes from mstStatus through an inner join, so
   ''' a header whose StatusID has no matching mstStatus row is left out. Soft-deleted headers are
   ''' not filtered out by IsDeleted. They appear unless the status filter excludes them.
   ''' </summary>
   Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intCompanyID As Integer, intProgramID As Integer, dtmDateFrom As Date, _
                                    dtmDateTo As Date, intStatusID As Integer) As DataTable
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandText = "SELECT " & vbCrLf & _
                        "	A.ID, A.CompanyID, A.ProgramID, A.TransactionNumber, A.TransactionDate, A.TimeIn, A.TimeOut, " & vbCrLf & _
                        "	A.WorkHours, A.BreakHours, A.SubmitBy, A.SubmitDate, A.IsDeleted, A.Remarks, " & vbCrLf & _
                        "	A.StatusID, StatusInfo=MS.Name, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.Tolerances" & vbCrLf & _
                        "FROM traEmployeeSchedule A" & vbCrLf & _
                        "INNER JOIN mstStatus MS ON " & vbCrLf & _
                        "   A.StatusID=MS.ID " & vbCrLf & _
                        "WHERE  " & vbCrLf & _
                        "   A.CompanyID=@CompanyID " & vbCrLf & _
                        "   AND A.ProgramID=@ProgramID " & vbCrLf & _
                        "   AND A.TransactionDate>=@DateFrom AND A.TransactionDate<=@DateTo " & vbCrLf

         ' A status of zero means all statuses. The extra condition is appended only for a nonzero
         ' ID, and it must come before the ORDER BY that is appended next.
         If intStatusID <> 0 Then
            .CommandText &= "    AND A.StatusID=@StatusID" & vbCrLf
         End If

         .CommandText &= "ORDER BY A.TransactionDate, A.ID ASC " & vbCrLf

         .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
         .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
         ' The bounds are compared with >= and <= on full DateTime values, so if dtmDateTo is at
         ' midnight, a row later on that same day falls outside the range.
         .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
         .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo
         ' @StatusID is always added. When the status condition was not appended, the parameter is
         ' simply not referenced by the SQL.
         .Parameters.Add("@StatusID", SqlDbType.Int).Value = intStatusID
      End With

      Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
   End Function

   Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, bolNew As Boolean, clsData As VO.EmployeeSchedule)
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans

         If bolNew = True Then
            ' @LogBy appears twice in the VALUES list, once for CreatedBy and once for LogBy, so
            ' the creator and the last editor start out identical.
            .CommandText = "INSERT INTO traEmployeeSchedule" & vbCrLf & _
                           "	(ID, CompanyID, ProgramID, TransactionNumber, TransactionDate, TimeIn, TimeOut, " & vbCrLf & _
                           "	 WorkHours, BreakHours, Remarks, StatusID, CreatedBy, CreatedDate, LogBy, LogDate, Tolerances)" & vbCrLf & _
                           "VALUES" & vbCrLf & _
                           "	(@ID, @CompanyID, @ProgramID, @TransactionNumber, @TransactionDate, @TimeIn, @TimeOut, " & vbCrLf & _
                           "	 @WorkHours, @BreakHours, @Remarks, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE(), @Tolerances)" & vbCrLf
         Else
            ' LogInc=LogInc+1 counts edits. For example, a row saved new and then updated twice
            ' holds its initial LogInc plus 2. If no row has the given ID, the statement affects
            ' zero rows.
            .CommandText = "UPDATE traEmployeeSchedule SET " & vbCrLf & _
                           "	CompanyID=@CompanyID, " & vbCrLf & _
                           "	ProgramID=@ProgramID, " & vbCrLf & _
                           "	TransactionNumber=@TransactionNumber, " & vbCrLf & _
                           "	TransactionDate=@TransactionDate, " & vbCrLf & _
                           "	TimeIn=@TimeIn, " & vbCrLf & _
                           "	TimeOut=@TimeOut, " & vbCrLf & _
                           "	WorkHours=@WorkHours, " & vbCrLf & _
                           "	BreakHours=@BreakHours, " & vbCrLf & _
                           "	Remarks=@Remarks, " & vbCrLf & _
                           "	StatusID=@StatusID, " & vbCrLf & _
                           "	LogInc=LogInc+1, " & vbCrLf & _
                           "	LogBy=@LogBy, " & vbCrLf & _
                           "   LogDate=GETDATE(), " & vbCrLf & _
                           "   Tolerances=@Tolerances" & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	ID=@ID" & vbCrLf
         End If

         ' One parameter set serves both statements. In the UPDATE, @ID appears only in the WHERE
         ' clause, so this method cannot change a header's ID.
         .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
         .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
         .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
         .Parameters.Add("@TransactionNumber", SqlDbType.VarChar, 100).Value = clsData.TransactionNumber
         .Parameters.Add("@TransactionDate", SqlDbType.DateTime).Value = clsData.TransactionDate
         .Parameters.Add("@TimeIn", SqlDbType.DateTime).Value = clsData.TimeIn
         .Parameters.Add("@TimeOut", SqlDbType.DateTime).Value = clsData.TimeOut
         .Parameters.Add("@WorkHours", SqlDbType.Decimal).Value = clsData.WorkHours
         .Parameters.Add("@BreakHours", SqlDbType.Decimal).Value = clsData.BreakHours
         .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
         .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
         .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
         .Parameters.Add("@Tolerances", SqlDbType.Decimal).Value = clsData.Tolerances
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)

      Catch ex As SqlException
         Throw ex

      End Try

   End Sub

   ''' <summary>
   ''' Loads one header by ID. When no row matches, it returns a new, default-initialized
   ''' VO.EmployeeSchedule rather than Nothing, so a caller cannot detect a missing row by testing
   ''' for Nothing. Unlike ListData, it does not join mstStatus, so no status name is loaded.
   ''' </summary>
   Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As VO.EmployeeSchedule
      Dim sqlCmd As New SqlCommand
      Dim sqlDR As SqlDataReader = Nothing
      Dim clsData As New VO.EmployeeSchedule

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans

            .CommandText = "SELECT TOP 1 " & vbCrLf & _
                           "	A.ID, A.CompanyID, A.ProgramID, A.TransactionNumber, A.TransactionDate, " & vbCrLf & _
                           "	A.TimeIn, A.TimeOut, A.WorkHours, A.BreakHours, A.SubmitBy, A.SubmitDate, A.IsDeleted, A.Remarks, " & vbCrLf & _
                           "	A.StatusID, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.Tolerances " & vbCrLf & _
                           "FROM traEmployeeSchedule A" & vbCrLf & _
                           "WHERE" & vbCrLf & _
                           "	A.ID=@ID" & vbCrLf

            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
         End With
         ' The reader runs on the command that already carries sqlTrans. It is closed in the
         ' Finally block whether the reads succeed or throw.
         sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

         With sqlDR
            ' TOP 1 limits the result to at most one row, so a single Read after HasRows is
            ' enough.
            If .HasRows = True Then
               .Read()

               ' Each column is converted with CType, so every selected column must be non-null. A
               ' DBNull value in any of them makes the conversion throw, and the exception goes to
               ' the caller after the reader is closed.
               clsData.ID = CType(sqlDR("ID"), String)
               clsData.CompanyID = CType(sqlDR("CompanyID"), Integer)
               clsData.ProgramID = CType(sqlDR("ProgramID"), Integer)
               clsData.TransactionNumber = CType(sqlDR("TransactionNumber"), String)
               clsData.TransactionDate = CType(sqlDR("TransactionDate"), Date)
               clsData.TimeIn = CType(sqlDR("TimeIn"), Date)
               clsData.TimeOut = CType(sqlDR("TimeOut"), Date)
               clsData.WorkHours = CType(sqlDR("WorkHours"), Decimal)
               clsData.BreakHours = CType(sqlDR("BreakHours"), Decimal)
               clsData.SubmitBy = CType(sqlDR("SubmitBy"), String)
               clsData.SubmitDate = CType(sqlDR("SubmitDate"), Date)
               clsData.IsDeleted = CType(sqlDR("IsDeleted"), Boolean)
               clsData.Remarks = CType(sqlDR("Remarks"), String)
               clsData.StatusID = CType(sqlDR("StatusID"), Integer)
               clsData.CreatedBy = CType(sqlDR("CreatedBy"), String)
               clsData.CreatedDate = CType(sqlDR("CreatedDate"), Date)
               clsData.LogInc = CType(sqlDR("LogInc"), Integer)
               clsData.LogBy = CType(sqlDR("LogBy"), String)
               clsData.LogDate = CType(sqlDR("LogDate"), Date)
               clsData.Tolerances = CType(sqlDR("Tolerances"), Decimal)
            End If
         End With

         Return clsData

      Catch ex As Exception
         Throw ex

      Finally
         ' A SqlConnection allows only one open reader at a time unless MARS is enabled, so
         ' closing here lets the next command on the same connection run.
         If IsNothing(sqlDR) = False Then sqlDR.Close()

      End Try
   End Function

   ''' <summary>
   ''' Marks a header as deleted instead of removing it. The row, its detail lines and its status
   ''' history stay in place, and LogInc, LogBy and LogDate are left unchanged. Afterwards,
   ''' IsDeleted returns True for this ID, and ListDataDetailByEmployee and GetDetailDetail no
   ''' longer see its lines.
   ''' </summary>
   Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text
         .CommandText = "UPDATE traEmployeeSchedule SET " & vbCrLf & _
                        "   StatusID=@StatusID, " & vbCrLf & _
                        "   IsDeleted=1 " & vbCrLf & _
                        "WHERE " & vbCrLf & _
                        "   ID=@ID " & vbCrLf

         .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
         ' Both columns are set in one statement, so StatusID and IsDeleted change together within
         ' the caller's transaction.
         .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Deleted
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)

      Catch ex As Exception
         Throw ex

      End Try
   End Sub

   ''' <summary>
   ''' Returns the highest numeric suffix among the header IDs that start with strNewID, or 0 when
   ''' none matches. For example, strNewID "ABC" and a highest ID "ABC0007" give RIGHT(ID, 4) =
   ''' "0007", which becomes 7.
   ''' </summary>
   Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strNewID As String) As Integer
      Dim sqlCmd As New SqlCommand
      Dim sqlDR As SqlDataReader = Nothing
      Dim intID As Integer = 0

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The row with the highest suffix is picked. A suffix that is not all digits makes the
            ' Integer conversion throw.
            .CommandText = "SELECT TOP 1 " & vbCrLf & _
                           "   ISNULL(RIGHT(ID, 4),'0000') AS ID " & vbCrLf & _
                           "FROM traEmployeeSchedule " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   LEFT(ID,@Length)=@ID " & vbCrLf & _
                           "ORDER BY RIGHT(ID, 4) DESC " & vbCrLf

            ' Any ID whose first strNewID.Length characters equal the prefix matches, whatever
            ' follows the prefix. Sorting the four-character suffix as text gives numeric order
            ' for zero-padded digits; for example, "0010" sorts above "0009". The parameter size
            ' is set to the prefix length.
            .Parameters.Add("@ID", SqlDbType.VarChar, strNewID.Length).Value = strNewID
            .Parameters.Add("@Length", SqlDbType.Int).Value = strNewID.Length
         End With
         sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

         With sqlDR
            If .HasRows = True Then
               .Read()

               ' CType turns the suffix text into an Integer, for example "0007" into 7 and "0120"
               ' into 120.
               intID = CType(sqlDR("ID"), Integer)
            End If
         End With

         Return intID

      Catch ex As Exception
         Throw ex

      Finally
         If IsNothing(sqlDR) = False Then sqlDR.Close()

      End Try
   End Function

   ''' <summary>
   ''' Returns True when some other header, one with a different ID, already uses the transaction
   ''' number. Excluding strID lets an edited header keep its own number. An ID not yet stored
   ''' excludes nothing, so every row is checked. Soft-deleted headers are included in the check.
   ''' </summary>
   Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strTransactionNumber As String, strID As String) As Boolean
      Dim bolResult As Boolean = False
      Dim sqlCmd As New SqlCommand
      Dim sqlDR As SqlDataReader = Nothing

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT TOP 1 " & vbCrLf & _
                           "   ID " & vbCrLf & _
                           "FROM traEmployeeSchedule " & vbCrLf & _
                           "WHERE  " & vbCrLf & _
                           "   TransactionNumber=@TransactionNumber " & vbCrLf & _
                           "   AND ID<>@ID " & vbCrLf

            .Parameters.Add("@TransactionNumber", SqlDbType.VarChar, 100).Value = strTransactionNumber
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
         End With
         sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

         With sqlDR
            ' Only the presence of a row matters here, so nothing is read from it.
            If .HasRows = True Then bolResult = True
         End With

         Return bolResult

      Catch ex As Exception
         Throw ex

      Finally
         If IsNothing(sqlDR) = False Then sqlDR.Close()

      End Try
   End Function

   ''' <summary>
   ''' Returns the stored StatusID of one header, or 0 when no row has that ID.
   ''' </summary>
   Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Integer
      Dim sqlCmd As New SqlCommand
      Dim sqlDR As SqlDataReader = Nothing
      Dim intID As Integer = 0

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT TOP 1 " & vbCrLf & _
                           "   StatusID " & vbCrLf & _
                           "FROM traEmployeeSchedule " & vbCrLf & _
                           "WHERE  " & vbCrLf & _
                           "   ID=@ID " & vbCrLf

            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
         End With
         sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

         With sqlDR
            If .HasRows = True Then
               .Read()

               intID = CType(sqlDR("StatusID"), Integer)
            End If
         End With

         Return intID

      Catch ex As Exception
         Throw ex

      Finally
         If IsNothing(sqlDR) = False Then sqlDR.Close()

      End Try
   End Function

   ''' <summary>
   ''' Returns True only when the row exists and has IsDeleted=1. A missing ID gives False, the same
   ''' answer as an existing header that is not deleted. StatusID is selected only so that the query
   ''' returns a column. Its value is never read.
   ''' </summary>
   Public Shared Function IsDeleted(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
      Dim sqlCmd As New SqlCommand
      Dim sqlDR As SqlDataReader = Nothing
      Dim bolResult As Boolean = False

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT TOP 1 " & vbCrLf & _
                           "   StatusID " & vbCrLf & _
                           "FROM traEmployeeSchedule " & vbCrLf & _
                           "WHERE  " & vbCrLf & _
                           "   ID=@ID " & vbCrLf & _
                           "   AND IsDeleted=1 " & vbCrLf

            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
         End With
         sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

         With sqlDR
            If .HasRows = True Then
               .Read()

               bolResult = True
            End If
         End With

         Return bolResult

      Catch ex As Exception
         Throw ex

      Finally
         If IsNothing(sqlDR) = False Then sqlDR.Close()

      End Try
   End Function

   ''' <summary>
   ''' Moves a header to the Submit status, recording the application's current user from
   ''' UI.usUserApp.UserID and the server time as the submit details. The user comes from that
   ''' global rather than from a parameter. LogInc, LogBy and LogDate are not touched. This method
   ''' enforces no current-status precondition; GetStatusID and IsDeleted are the available checks.
   ''' </summary>
   Public Shared Sub Submit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text
         .CommandText = "UPDATE traEmployeeSchedule SET " & vbCrLf & _
                        "    StatusID=@StatusID, " & vbCrLf & _
                        "    SubmitBy=@LogBy, " & vbCrLf & _
                        "    SubmitDate=GETDATE() " & vbCrLf & _
                        "WHERE   " & vbCrLf & _
                        "    ID=@ID " & vbCrLf

         .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
         .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Submit
         .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)

      Catch ex As Exception
         Throw ex

      End Try
   End Sub

   ''' <summary>
   ''' Returns a header to the Draft status. SubmitBy is set to an empty string rather than NULL,
   ''' which keeps the String conversion in GetDetail working. SubmitDate keeps the value written by
   ''' the last Submit.
   ''' </summary>
   Public Shared Sub Unsubmit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text
         .CommandText = "UPDATE traEmployeeSchedule SET " & vbCrLf & _
                        "    StatusID=@StatusID, " & vbCrLf & _
                        "    SubmitBy='' " & vbCrLf & _
                        "WHERE   " & vbCrLf & _
                        "    ID=@ID " & vbCrLf

         .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
         .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Draft
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)

      Catch ex As Exception
         Throw ex

      End Try
   End Sub

#End Region

#Region "Employee Schedule Detail"

   ''' <summary>
   ''' Lists every line of one schedule, with the employee's identity card number, full name and
   ''' address from mstEmployee. A line whose EmployeeID has no mstEmployee row is dropped by the
   ''' inner join. There is no ORDER BY, so the row order is not guaranteed.
   ''' </summary>
   Public Shared Function ListDataDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strEmployeeScheduleID As String) As DataTable
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandText = "SELECT " & vbCrLf & _
                        "	A.ID, A.EmployeeScheduleID, A.PeriodFrom, A.PeriodTo, A.EmployeeID, ME.IdentityCardNumber, ME.FullName, ME.Address, A.Remarks " & vbCrLf & _
                        "FROM traEmployeeScheduleDet A" & vbCrLf & _
                        "INNER JOIN mstEmployee ME ON " & vbCrLf & _
                        "   A.EmployeeID=ME.ID " & vbCrLf & _
                        "WHERE " & vbCrLf & _
                        "	A.EmployeeScheduleID=@EmployeeScheduleID " & vbCrLf

         .Parameters.Add("@EmployeeScheduleID", SqlDbType.VarChar, 100).Value = strEmployeeScheduleID
      End With

      Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
   End Function

   ''' <summary>
   ''' Gives one employee's schedule history across all headers that are not soft-deleted, with the
   ''' newest PeriodFrom first. Each period carries its header's TimeIn, TimeOut, WorkHours,
   ''' BreakHours and Tolerances. The header's status is not filtered, so Draft and Submit headers
   ''' both appear.
   ''' </summary>
   Public Shared Function ListDataDetailByEmployee(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strEmployeeID As String) As DataTable
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandText = "SELECT " & vbCrLf & _
                        "	A.PeriodFrom, A.PeriodTo, ESH.TimeIn, ESH.TimeOut, ESH.WorkHours, ESH.BreakHours, ESH.Tolerances " & vbCrLf & _
                        "FROM traEmployeeScheduleDet A" & vbCrLf & _
                        "INNER JOIN traEmployeeSchedule ESH ON " & vbCrLf & _
                        "   A.EmployeeScheduleID=ESH.ID " & vbCrLf & _
                        "WHERE " & vbCrLf & _
                        "	A.EmployeeID=@EmployeeID " & vbCrLf & _
                        "	AND ESH.IsDeleted=0 " & vbCrLf & _
                        "ORDER BY A.PeriodFrom DESC " & vbCrLf

         .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = strEmployeeID
      End With

      Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
   End Function

   ''' <summary>
   ''' Inserts one line and has no update counterpart. Apart from UpdatePeriodTo, the only way to
   ''' change a schedule's lines with these methods is DeleteDataDetail followed by fresh inserts.
   ''' </summary>
   Public Shared Sub SaveDataDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.EmployeeScheduleDet)
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandText = "INSERT INTO traEmployeeScheduleDet" & vbCrLf & _
                        "	(ID, EmployeeScheduleID, EmployeeID, PeriodFrom, PeriodTo, Remarks)" & vbCrLf & _
                        "VALUES" & vbCrLf & _
                        "	(@ID, @EmployeeScheduleID, @EmployeeID, @PeriodFrom, @PeriodTo, @Remarks)" & vbCrLf

         .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
         .Parameters.Add("@EmployeeScheduleID", SqlDbType.VarChar, 100).Value = clsData.EmployeeScheduleID
         .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = clsData.EmployeeID
         .Parameters.Add("@PeriodFrom", SqlDbType.DateTime).Value = clsData.PeriodFrom
         .Parameters.Add("@PeriodTo", SqlDbType.DateTime).Value = clsData.PeriodTo
         .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)

      Catch ex As SqlException
         Throw ex

      End Try
   End Sub

   ''' <summary>
   ''' Changes only PeriodTo of a single line, which is matched by the line's own ID rather than by
   ''' its schedule ID. A line ID returned by GetDetailDetail can be passed here.
   ''' </summary>
   Public Shared Sub UpdatePeriodTo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String, dtmPeriodTo As Date)
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandText = "UPDATE traEmployeeScheduleDet SET " & vbCrLf & _
                        "   PeriodTo=@PeriodTo " & vbCrLf & _
                        "WHERE " & vbCrLf & _
                        "	ID=@ID " & vbCrLf

         .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
         .Parameters.Add("@PeriodTo", SqlDbType.DateTime).Value = dtmPeriodTo
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)

      Catch ex As SqlException
         Throw ex

      End Try

   End Sub

   ''' <summary>
   ''' Physically removes all lines of one schedule. A schedule with no lines simply affects zero
   ''' rows, and the header and its status history are untouched.
   ''' </summary>
   Public Shared Sub DeleteDataDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strEmployeeScheduleID As String)
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandText = "DELETE FROM traEmployeeScheduleDet" & vbCrLf & _
                        "WHERE" & vbCrLf & _
                        "	EmployeeScheduleID=@EmployeeScheduleID" & vbCrLf

         .Parameters.Add("@EmployeeScheduleID", SqlDbType.VarChar, 100).Value = strEmployeeScheduleID
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)

      Catch ex As SqlException
         Throw ex

      End Try
   End Sub

   ''' <summary>
   ''' Finds the employee's most recent line, by highest PeriodFrom, in any other non-deleted
   ''' schedule. The schedule passed in is excluded, so its own line for this employee is never
   ''' returned. For example, with lines in S1 (earlier PeriodFrom) and S2 (later), calling with S3
   ''' returns S2's line, while calling with S2 returns S1's. With no match, it returns a
   ''' default-initialized VO rather than Nothing.
   ''' </summary>
   Public Shared Function GetDetailDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strEmployeeScheduleID As String, strEmployeeID As String) As VO.EmployeeScheduleDet
      Dim sqlCmd As New SqlCommand
      Dim sqlDR As SqlDataReader = Nothing
      Dim clsData As New VO.EmployeeScheduleDet

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "SELECT TOP 1 " & vbCrLf & _
                           "   ESD.ID, ESD.EmployeeScheduleID, ESD.EmployeeID, ESD.Remarks, ESH.TransactionDate, ESD.PeriodFrom, ESD.PeriodTo " & vbCrLf & _
                           "FROM traEmployeeSchedule ESH " & vbCrLf & _
                           "INNER JOIN traEmployeeScheduleDet ESD ON " & vbCrLf & _
                           "   ESH.ID=ESD.EmployeeScheduleID " & vbCrLf & _
                           "WHERE  " & vbCrLf & _
                           "   ESD.EmployeeScheduleID<>@EmployeeScheduleID " & vbCrLf & _
                           "   AND ESD.EmployeeID=@EmployeeID " & vbCrLf & _
                           "   AND ESH.IsDeleted=0 " & vbCrLf & _
                           "ORDER BY " & vbCrLf & _
                           "   ESD.PeriodFrom DESC " & vbCrLf

            .Parameters.Add("@EmployeeScheduleID", SqlDbType.VarChar, 100).Value = strEmployeeScheduleID
            .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = strEmployeeID
         End With
         sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

         With sqlDR
            If .HasRows = True Then
               .Read()

               clsData.ID = CType(sqlDR("ID"), String)
               clsData.EmployeeScheduleID = CType(sqlDR("EmployeeScheduleID"), String)
               clsData.PeriodFrom = CType(sqlDR("PeriodFrom"), Date)
               clsData.PeriodTo = CType(sqlDR("PeriodTo"), Date)
               clsData.EmployeeID = CType(sqlDR("EmployeeID"), String)
               clsData.Remarks = CType(sqlDR("Remarks"), String)
               ' TransactionDate comes from the header row through the join. All seven selected
               ' columns must be non-null, or the conversion throws.
               clsData.TransactionDate = CType(sqlDR("TransactionDate"), Date)
            End If
         End With

         Return clsData

      Catch ex As Exception
         Throw ex

      Finally
         If IsNothing(sqlDR) = False Then sqlDR.Close()

      End Try
   End Function

#End Region

#Region "Employee Schedule Status"

   ''' <summary>
   ''' Lists the status history entries of one schedule. There is no ORDER BY, so the rows are not
   ''' guaranteed to come back in the order they were written.
   ''' </summary>
   Public Shared Function ListDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strEmployeeScheduleID As String) As DataTable
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text
         .CommandText = "SELECT " & vbCrLf & _
                        "   A.ID, A.EmployeeScheduleID, A.Status, A.StatusBy, A.StatusDate, A.Remarks " & vbCrLf & _
                        "FROM traEmployeeScheduleStatus A " & vbCrLf & _
                        "WHERE " & vbCrLf & _
                        "   A.EmployeeScheduleID=@EmployeeScheduleID " & vbCrLf

         .Parameters.Add("@EmployeeScheduleID", SqlDbType.VarChar, 100).Value = strEmployeeScheduleID
      End With

      Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
   End Function

   ''' <summary>
   ''' Appends one history entry, with StatusDate taken from the server's GETDATE() rather than from
   ''' clsData. Status here is free text of up to 100 characters, unlike the integer StatusID on the
   ''' header.
   ''' </summary>
   Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.EmployeeScheduleStatus)
      Dim sqlCmd As New SqlCommand

      With sqlCmd
         .Connection = sqlCon
         .Transaction = sqlTrans
         .CommandType = CommandType.Text
         .CommandText = "INSERT INTO traEmployeeScheduleStatus " & vbCrLf & _
                        "   (ID, EmployeeScheduleID, Status, StatusBy, StatusDate, Remarks) " & vbCrLf & _
                        "VALUES " & vbCrLf & _
                        "   (@ID, @EmployeeScheduleID, @Status, @StatusBy, GETDATE(), @Remarks) " & vbCrLf

         .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
         .Parameters.Add("@EmployeeScheduleID", SqlDbType.VarChar, 100).Value = clsData.EmployeeScheduleID
         .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
         .Parameters.Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
         .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
      End With

      Try
         SQL.ExecuteNonQuery(sqlCmd, sqlTrans)

      Catch ex As Exception
         Throw ex

      End Try
   End Sub

   Public Shared Function GetMaxIDStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strEmployeeScheduleID As String) As Integer
      Dim sqlCmd As New SqlCommand
      Dim sqlDR As SqlDataReader = Nothing
      Dim intID As Integer = 0

      Try
         With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Sorts on the whole ID string and takes RIGHT(ID,3) of the top row. For the IDs of
            ' one schedule sharing a prefix with zero-padded three-digit suffixes, such as ones
            ' ending "001" and "002", this gives 2. With no status rows, no row is returned and 0
            ' is kept.
            .CommandText = "SELECT TOP 1 ISNULL(RIGHT(ID,3),'000') AS ID " & vbCrLf & _
                           "FROM traEmployeeScheduleStatus " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   EmployeeScheduleID=@EmployeeScheduleID " & vbCrLf & _
                           "ORDER BY ID DESC " & vbCrLf

            .Parameters.Add("@EmployeeScheduleID", SqlDbType.VarChar, 100).Value = strEmployeeScheduleID
         End With
         sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

         With sqlDR
            If .HasRows = True Then
               .Read()

               ' CType turns the three-character suffix into an Integer, so a suffix containing
               ' anything other than digits makes this line throw.
               intID = CType(sqlDR("ID"), Integer)
            End If
         End With

         Return intID

      Catch ex As Exception
         Throw ex

      Finally
         If IsNothing(sqlDR) = False Then sqlDR.Close()

      End Try
   End Function

#End Region

End Class
End Namespace
