Imports ERPSLib.VO
Imports System.Data.SqlClient

Namespace DL
    ''' <summary>
    ''' All members are Shared and keep no state. Each method builds its own SqlCommand on the
    ''' caller's connection and transaction. Opening the connection and committing or rolling back
    ''' belong to the caller; nothing here commits.
    ''' </summary>
    Public Class Employee
        ''' <summary>
        ''' Returns one row per employee whose seven lookup IDs all resolve, with each lookup's Name
        ''' beside its ID. The command is only built here; SQL.QueryDataTable runs it inside
        ''' sqlTrans and returns the filled table. sqlCon and sqlTrans are passed ByRef but never
        ''' reassigned, so the caller's variables still point at the same objects. Example: an
        ''' employee with GenderID 2 is absent from the table when mstGender has no row with ID 2.
        ''' </summary>
        Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            ' Each call builds a new command, so no text or parameters carry over from an earlier
            ' call even though every method shares the caller's connection.
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                ' The command must use the connection that sqlTrans belongs to. SqlClient refuses
                ' to run a command whose connection differs from its transaction's connection.
                .Connection = sqlCon
                ' This assignment is required. When the connection has a pending local
                ' transaction, SqlClient throws on executing any command that is not enlisted in
                ' it. Every method below repeats these two assignments for the same reason.
                .Transaction = sqlTrans

                ' Pick is a constant False bit column, so every row of the returned table starts
                ' with a Boolean column set to False. There is no status filter, so inactive
                ' employees are listed too. INNER JOINs drop an employee whose lookup IDs have no
                ' matching row. ClassID, ClassName and OtherAllowances are not selected; GetDetail
                ' returns them.
                .CommandText = "SELECT " + vbCrLf + _
                                "	CAST(0 AS BIT) AS Pick, A.ID, A.UserID, A.StaffID, A.UserIDAttendanceMachine, A.IdentityCardNumber, A.FullName, A.PlaceOfBirth, A.BirthDate, A.GenderID, MG.Name AS GenderName, " + vbCrLf + _
                                "	A.BloodTypeID, MB.Name AS BloodTypeName, A.Address, A.ReligionID, MR.Name AS ReligionName, A.MaritalStatusID, MS.Name AS MaritalStatusName, A.NationalityID, " + vbCrLf + _
                                "	MN.Name AS NationalityName, A.SalaryTypeID, MST.Name AS SalaryTypeName, A.Salary, A.SalaryPerHour, A.NumberOfLeaves, A.PhoneNumber, A.TimeIn, A.TimeOut, " + vbCrLf + _
                                "   A.WorkHours, A.BreakHours, A.JoinDate, A.Remarks, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc, " + vbCrLf + _
                                "   A.NumberOfDependents, A.Position, A.Department " + vbCrLf + _
                                "FROM mstEmployee A" + vbCrLf + _
                                "INNER JOIN mstGender MG ON " + vbCrLf + _
                                "   A.GenderID=MG.ID " + vbCrLf + _
                                "INNER JOIN mstBloodType MB ON " + vbCrLf + _
                                "   A.BloodTypeID=MB.ID " + vbCrLf + _
                                "INNER JOIN mstReligion MR ON " + vbCrLf + _
                                "   A.ReligionID=MR.ID " + vbCrLf + _
                                "INNER JOIN mstMaritalStatus MS ON " + vbCrLf + _
                                "   A.MaritalStatusID=MS.ID " + vbCrLf + _
                                "INNER JOIN mstNationality MN ON " + vbCrLf + _
                                "   A.NationalityID=MN.ID " + vbCrLf + _
                                "INNER JOIN mstSalaryType MST ON " + vbCrLf + _
                                "   A.SalaryTypeID=MST.ID " + vbCrLf + _
                                "INNER JOIN mstStatus MSS ON " + vbCrLf + _
                                "   A.StatusID=MSS.ID " + vbCrLf

            End With

            ' Callers get the aliases, GenderName through StatusInfo, as column names of the
            ' returned table, so renaming an alias breaks any code that reads that column by name.
            ' The table is empty, not Nothing, when no employee survives the joins.
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Returns employees whose LogDate is at or after the last post. The test is inclusive, so
        ''' a row stamped exactly at dtmLastPostDate is sent again on the next run, and the
        ''' receiving side must accept repeats.
        ''' </summary>
        Public Shared Function ListDataForPostData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal dtmLastPostDate As DateTime) As DataTable
            ' A separate command per call gives a second post in the same transaction a clean
            ' parameter collection.
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                ' ClassID and OtherAllowances are not in this column list. Changes that
                ' SetupSalary makes to them therefore travel only through CollectDataForPostToHO.
                .CommandText = "SELECT [ID]" & vbCrLf & _
                                        "      ,[UserID]" & vbCrLf & _
                                        "      ,[StaffID]" & vbCrLf & _
                                        "      ,[UserIDAttendanceMachine]" & vbCrLf & _
                                        "      ,[IdentityCardNumber]" & vbCrLf & _
                                        "      ,[FullName]" & vbCrLf & _
                                        "      ,[PlaceOfBirth]" & vbCrLf & _
                                        "      ,[BirthDate]" & vbCrLf & _
                                        "      ,[GenderID]" & vbCrLf & _
                                        "      ,[BloodTypeID]" & vbCrLf & _
                                        "      ,[Address]" & vbCrLf & _
                                        "      ,[ReligionID]" & vbCrLf & _
                                        "      ,[MaritalStatusID]" & vbCrLf & _
                                        "      ,[NationalityID]" & vbCrLf & _
                                        "      ,[SalaryTypeID]" & vbCrLf & _
                                        "      ,[Salary]" & vbCrLf & _
                                        "      ,[SalaryPerHour]" & vbCrLf & _
                                        "      ,[NumberOfLeaves]" & vbCrLf & _
                                        "      ,[PhoneNumber]" & vbCrLf & _
                                        "      ,[JoinDate]" & vbCrLf & _
                                        "      ,[TimeIn]" & vbCrLf & _
                                        "      ,[TimeOut]" & vbCrLf & _
                                        "      ,[WorkHours]" & vbCrLf & _
                                        "      ,[BreakHours]" & vbCrLf & _
                                        "      ,[Remarks]" & vbCrLf & _
                                        "      ,[StatusID]" & vbCrLf & _
                                        "      ,[CreatedBy]" & vbCrLf & _
                                        "      ,[CreatedDate]" & vbCrLf & _
                                        "      ,[LogBy]" & vbCrLf & _
                                        "      ,[LogDate]" & vbCrLf & _
                                        "      ,[LogInc]" & vbCrLf & _
                                        "      ,[NumberOfDependents]" & vbCrLf & _
                                        "      ,[Position]" & vbCrLf & _
                                        "      ,[Department]" & vbCrLf & _
                                        "FROM [dbo].[mstEmployee]" & vbCrLf & _
                                        "WHERE " & vbCrLf & _
                                        "      [LogDate]>=@LastPostDate" & vbCrLf


                ' The cutoff is compared with LogDate values written by GETDATE(), which reads the
                ' database server's clock. A dtmLastPostDate taken from a clock that runs ahead of
                ' the server leaves out rows stamped in between. The value is sent as a typed
                ' DateTime, so the comparison is made on the server without any text conversion.
                .Parameters.Add("@LastPostDate", SqlDbType.DateTime).Value = dtmLastPostDate

            End With

            ' The rows hold raw lookup IDs, with no Name columns and no Pick column, so this
            ' table's schema differs from ListData's.
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function
        ''' <summary>
        ''' bolNew chooses between INSERT and UPDATE; both statements use the same parameter set
        ''' below.
        ''' </summary>
        Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.Employee)
            ' One command serves both branches. The parameter list below is added after the If, so
            ' the INSERT and the UPDATE get the same parameters.
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                ' The method does not check whether a row with clsData.ID already exists.
                ' DataExists answers that, and choosing bolNew rests with the caller. On insert
                ' the ID is taken from clsData and nothing here generates it.
                If bolNew = True Then
                    ' The insert leaves SalaryTypeID, Salary, SalaryPerHour, NumberOfLeaves,
                    ' ClassID, OtherAllowances and LogInc to the table's defaults until
                    ' SetupSalary or a later save sets them. CreatedBy takes @LogBy, and
                    ' CreatedDate and LogDate come from the server clock, not from clsData.
                    .CommandText = "INSERT INTO mstEmployee" + vbCrLf + _
                                        "	(ID, UserID, StaffID, UserIDAttendanceMachine, IdentityCardNumber, FullName, PlaceOfBirth, " + vbCrLf + _
                                        "	 BirthDate, GenderID, BloodTypeID, Address, ReligionID, MaritalStatusID, NationalityID, " + vbCrLf + _
                                        "	 PhoneNumber, WorkHours, BreakHours, JoinDate, TimeIn, TimeOut, Remarks, StatusID, CreatedBy, " + vbCrLf + _
                                        "    CreatedDate, LogBy, LogDate, NumberOfDependents, Position, Department)" + vbCrLf + _
                                    "VALUES " + vbCrLf + _
                                        "	(@ID, @UserID, @StaffID, @UserIDAttendanceMachine, @IdentityCardNumber, @FullName, @PlaceOfBirth, " + vbCrLf + _
                                        "	 @BirthDate, @GenderID, @BloodTypeID, @Address, @ReligionID, @MaritalStatusID, @NationalityID, " + vbCrLf + _
                                        "	 @PhoneNumber, @WorkHours, @BreakHours, @JoinDate, @TimeIn, @TimeOut, @Remarks, @StatusID, @LogBy, " + vbCrLf + _
                                        "    GETDATE(), @LogBy, GETDATE(), @NumberOfDependents, @Position, @Department)" + vbCrLf

                Else
                    ' The update leaves CreatedBy, CreatedDate and the salary columns untouched.
                    ' It stamps LogDate with the server clock, so ListDataForPostData picks the
                    ' row up, and it adds one to LogInc. An unknown ID updates zero rows without
                    ' an error, because the affected-row count is not checked.
                    .CommandText = "UPDATE mstEmployee SET " + vbCrLf + _
                                        "	UserID=@UserID, " + vbCrLf + _
                                        "	StaffID=@StaffID, " + vbCrLf + _
                                        "	UserIDAttendanceMachine=@UserIDAttendanceMachine, " + vbCrLf + _
                                        "	IdentityCardNumber=@IdentityCardNumber, " + vbCrLf + _
                                        "	FullName=@FullName, " + vbCrLf + _
                                        "	PlaceOfBirth=@PlaceOfBirth, " + vbCrLf + _
                                        "	BirthDate=@BirthDate, " + vbCrLf + _
                                        "	GenderID=@GenderID, " + vbCrLf + _
                                        "	BloodTypeID=@BloodTypeID, " + vbCrLf + _
                                        "	Address=@Address, " + vbCrLf + _
                                        "	ReligionID=@ReligionID, " + vbCrLf + _
                                        "	MaritalStatusID=@MaritalStatusID, " + vbCrLf + _
                                        "	NationalityID=@NationalityID, " + vbCrLf + _
                                        "	PhoneNumber=@PhoneNumber, " + vbCrLf + _
                                        "	JoinDate=@JoinDate, " + vbCrLf + _
                                        "	TimeIn=@TimeIn, " + vbCrLf + _
                                        "	TimeOut=@TimeOut, " + vbCrLf + _
                                        "	WorkHours=@WorkHours, " + vbCrLf + _
                                        "	BreakHours=@BreakHours, " + vbCrLf + _
                                        "	Remarks=@Remarks, " + vbCrLf + _
                                        "	StatusID=@StatusID, " + vbCrLf + _
                                        "	LogBy=@LogBy, " + vbCrLf + _
                                        "	LogDate=GETDATE(), " + vbCrLf + _
                                        "	LogInc=LogInc+1, " + vbCrLf + _
                                        "	NumberOfDependents=@NumberOfDependents, " + vbCrLf + _
                                        "	Position=@Position, " + vbCrLf + _
                                        "	Department=@Department " + vbCrLf + _
                                        "WHERE" + vbCrLf + _
                                        "	ID=@ID" + vbCrLf

                End If

                ' The sizes given to the VarChar parameters limit how much of each string is sent.
                ' Widen a size here together with its column.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                ' UserID and LogBy use size 20, the size every user-name parameter in this class
                ' uses. The other text fields use 100, 250 or 500.
                .Parameters.Add("@UserID", SqlDbType.VarChar, 20).Value = clsData.UserID
                .Parameters.Add("@StaffID", SqlDbType.VarChar, 100).Value = clsData.StaffID
                ' The machine number is written as given on insert and on update, with no
                ' comparison against other employees' numbers. GetMaxIDUserIDAttendanceMachine
                ' yields the highest stored number plus one.
                .Parameters.Add("@UserIDAttendanceMachine", SqlDbType.Int).Value = clsData.UserIDAttendanceMachine
                .Parameters.Add("@IdentityCardNumber", SqlDbType.VarChar, 100).Value = clsData.IdentityCardNumber
                .Parameters.Add("@FullName", SqlDbType.VarChar, 100).Value = clsData.FullName
                .Parameters.Add("@PlaceOfBirth", SqlDbType.VarChar, 100).Value = clsData.PlaceOfBirth
                ' An unset Date property holds DateTime.MinValue, which lies below the smallest
                ' value SQL DateTime can store, so SqlClient throws when the command runs. The
                ' same holds for JoinDate, TimeIn and TimeOut below.
                .Parameters.Add("@BirthDate", SqlDbType.DateTime).Value = clsData.BirthDate
                ' GenderID, BloodTypeID, ReligionID, MaritalStatusID and NationalityID must name
                ' existing lookup rows. Otherwise ListData and GetDetail drop this employee
                ' through their INNER JOINs, even when the save itself succeeds.
                .Parameters.Add("@GenderID", SqlDbType.Int).Value = clsData.GenderID
                .Parameters.Add("@BloodTypeID", SqlDbType.Int).Value = clsData.BloodTypeID
                .Parameters.Add("@Address", SqlDbType.VarChar, 500).Value = clsData.Address
                .Parameters.Add("@ReligionID", SqlDbType.Int).Value = clsData.ReligionID
                .Parameters.Add("@MaritalStatusID", SqlDbType.Int).Value = clsData.MaritalStatusID
                .Parameters.Add("@NationalityID", SqlDbType.Int).Value = clsData.NationalityID
                .Parameters.Add("@PhoneNumber", SqlDbType.VarChar, 500).Value = clsData.PhoneNumber
                .Parameters.Add("@JoinDate", SqlDbType.DateTime).Value = clsData.JoinDate
                ' TimeIn, TimeOut, WorkHours and BreakHours are also written by SetupWorkHours. A
                ' save here therefore overwrites whatever that method set last, and the reverse is
                ' also true.
                .Parameters.Add("@TimeIn", SqlDbType.DateTime).Value = clsData.TimeIn
                .Parameters.Add("@TimeOut", SqlDbType.DateTime).Value = clsData.TimeOut
                ' The Decimal parameters are given no precision or scale, so SqlClient takes both
                ' from the value passed. Rounding to the stored scale then happens in the column.
                .Parameters.Add("@WorkHours", SqlDbType.Decimal).Value = clsData.WorkHours
                .Parameters.Add("@BreakHours", SqlDbType.Decimal).Value = clsData.BreakHours
                .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
                ' On update StatusID is written from clsData, so a save can reactivate a row that
                ' DeleteData set to VO.Status.Values.InActive.
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                ' The INSERT uses @LogBy twice, for CreatedBy and for LogBy. A named parameter can
                ' appear any number of times in the command text, so no separate @CreatedBy is
                ' needed.
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
                .Parameters.Add("@NumberOfDependents", SqlDbType.Int).Value = clsData.NumberOfDependents
                ' Position and Department are sent with size 250, and SaveDataAll uses the same
                ' size.
                .Parameters.Add("@Position", SqlDbType.VarChar, 250).Value = clsData.Position
                .Parameters.Add("@Department", SqlDbType.VarChar, 250).Value = clsData.Department

            End With

            ' Only a SqlException is caught, and it is thrown straight on; other exceptions pass
            ' out unchanged. In either case nothing is rolled back here, so the caller's
            ' transaction decides what a failed save leaves behind.
            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Writes intAttendanceID to the one employee chosen by strID. An unknown strID updates no
        ''' row and raises no error. The number is not compared with other employees' numbers before
        ''' it is written.
        ''' </summary>
        Public Shared Sub UpdateUserIDAttendanceMachine(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal intAttendanceID As Integer)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                ' Only the machine number changes. LogDate and LogInc stay as they are, so this
                ' change on its own does not make the row show up in ListDataForPostData.
                .CommandText = "UPDATE mstEmployee SET " + vbCrLf + _
                                    "	UserIDAttendanceMachine=@UserIDAttendanceMachine " + vbCrLf + _
                                    "WHERE" + vbCrLf + _
                                    "	ID=@ID" + vbCrLf

                ' The ID parameter has the same VarChar size of 100 that every other employee ID
                ' parameter in this class uses.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
                .Parameters.Add("@UserIDAttendanceMachine", SqlDbType.Int).Value = intAttendanceID

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Only ID, LogBy and the six salary fields of clsData are read; every other property is
        ''' ignored. Salary and SalaryPerHour are both stored whatever SalaryTypeID holds, so the
        ''' code that reads them decides which one applies.
        ''' </summary>
        Public Shared Sub SetupSalary(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Employee)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                ' ClassID written here is what GetDetail joins against mstEmployeeClass. A ClassID
                ' with no class row makes GetDetail return an empty object. LogDate and LogInc are
                ' stamped, so the row is included in the next ListDataForPostData, although that
                ' query leaves out ClassID and OtherAllowances.
                .CommandText = "UPDATE mstEmployee SET " + vbCrLf + _
                                    "	SalaryTypeID=@SalaryTypeID, " + vbCrLf + _
                                    "	ClassID=@ClassID, " + vbCrLf + _
                                    "	Salary=@Salary, " + vbCrLf + _
                                    "	SalaryPerHour=@SalaryPerHour, " + vbCrLf + _
                                    "	OtherAllowances=@OtherAllowances, " + vbCrLf + _
                                    "	NumberOfLeaves=@NumberOfLeaves, " + vbCrLf + _
                                    "	LogBy=@LogBy, " + vbCrLf + _
                                    "	LogDate=GETDATE(), " + vbCrLf + _
                                    "	LogInc=LogInc+1" + vbCrLf + _
                                    "WHERE" + vbCrLf + _
                                    "	ID=@ID" + vbCrLf


                ' The ID alone selects the row. An unknown ID updates nothing and raises no error.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@SalaryTypeID", SqlDbType.Int).Value = clsData.SalaryTypeID
                ' Nothing here checks that the class exists. DataExistsClass can confirm a ClassID
                ' before this call.
                .Parameters.Add("@ClassID", SqlDbType.Int).Value = clsData.ClassID
                .Parameters.Add("@Salary", SqlDbType.Decimal).Value = clsData.Salary
                .Parameters.Add("@SalaryPerHour", SqlDbType.Decimal).Value = clsData.SalaryPerHour
                ' Only this method and SaveDataAll write OtherAllowances; SaveData never touches
                ' it.
                .Parameters.Add("@OtherAllowances", SqlDbType.Decimal).Value = clsData.OtherAllowances
                .Parameters.Add("@NumberOfLeaves", SqlDbType.Int).Value = clsData.NumberOfLeaves
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Only ID, LogBy, TimeIn, TimeOut, WorkHours and BreakHours are read from clsData.
        ''' WorkHours and BreakHours are stored as given. Nothing here derives them from TimeIn and
        ''' TimeOut or checks that the four values agree.
        ''' </summary>
        Public Shared Sub SetupWorkHours(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Employee)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                ' Writes only the schedule columns and stamps LogDate and LogInc, so the change is
                ' included in the next ListDataForPostData.
                .CommandText = "UPDATE mstEmployee SET " + vbCrLf + _
                                    "	TimeIn=@TimeIn, " + vbCrLf + _
                                    "	TimeOut=@TimeOut, " + vbCrLf + _
                                    "	WorkHours=@WorkHours, " + vbCrLf + _
                                    "	BreakHours=@BreakHours, " + vbCrLf + _
                                    "	LogBy=@LogBy, " + vbCrLf + _
                                    "	LogDate=GETDATE(), " + vbCrLf + _
                                    "	LogInc=LogInc+1" + vbCrLf + _
                                    "WHERE" + vbCrLf + _
                                    "	ID=@ID" + vbCrLf


                ' As in SetupSalary, an unknown ID updates no row and raises no error.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@TimeIn", SqlDbType.DateTime).Value = clsData.TimeIn
                .Parameters.Add("@TimeOut", SqlDbType.DateTime).Value = clsData.TimeOut
                .Parameters.Add("@WorkHours", SqlDbType.Decimal).Value = clsData.WorkHours
                .Parameters.Add("@BreakHours", SqlDbType.Decimal).Value = clsData.BreakHours
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' When no row matches, this returns a new, empty VO.Employee, not Nothing. Callers must
        ''' check a field such as ID to tell a miss from a hit.
        ''' </summary>
        Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As VO.Employee
            Dim sqlCmd As New SqlClient.SqlCommand
            ' The reader is declared outside the Try and starts as Nothing, so the Finally block
            ' can tell whether ExecuteReader got as far as returning one.
            Dim sqlDR As SqlClient.SqlDataReader = Nothing
            ' The object is created before the query, so on a miss it is returned with its
            ' properties as the VO constructor leaves them.
            Dim clsData As New VO.Employee

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    ' Every lookup table is joined with INNER JOIN, mstEmployeeClass included. An
                    ' employee whose ClassID or another lookup ID has no matching row therefore
                    ' comes back as not found. ListData does not join mstEmployeeClass, so it can
                    ' still list that employee.
                    .CommandText = "SELECT " + vbCrLf + _
                                        "	A.ID, A.UserID, A.StaffID, A.UserIDAttendanceMachine, A.IdentityCardNumber, A.FullName, A.PlaceOfBirth, A.BirthDate, A.GenderID, MG.Name AS GenderName, " + vbCrLf + _
                                        "	A.BloodTypeID, MB.Name AS BloodTypeName, A.Address, A.ReligionID, MR.Name AS ReligionName, A.MaritalStatusID, MS.Name AS MaritalStatusName, A.NationalityID, MN.Name AS NationalityName, " + vbCrLf + _
                                        "	A.SalaryTypeID, MST.Name AS SalaryTypeName, A.ClassID, MEC.Name AS ClassName, A.Salary, A.SalaryPerHour, A.OtherAllowances, A.NumberOfLeaves, A.PhoneNumber, A.JoinDate, A.TimeIn, A.TimeOut, A.WorkHours, A.BreakHours," + vbCrLf + _
                                        "	A.Remarks, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " + vbCrLf + _
                                        "	A.LogInc, A.NumberOfDependents, A.Position, A.Department " + vbCrLf + _
                                        "FROM mstEmployee A" + vbCrLf + _
                                        "INNER JOIN mstGender MG ON " + vbCrLf + _
                                        "   A.GenderID=MG.ID " + vbCrLf + _
                                        "INNER JOIN mstBloodType MB ON " + vbCrLf + _
                                        "   A.BloodTypeID=MB.ID " + vbCrLf + _
                                        "INNER JOIN mstReligion MR ON " + vbCrLf + _
                                        "   A.ReligionID=MR.ID " + vbCrLf + _
                                        "INNER JOIN mstMaritalStatus MS ON " + vbCrLf + _
                                        "   A.MaritalStatusID=MS.ID " + vbCrLf + _
                                        "INNER JOIN mstNationality MN ON " + vbCrLf + _
                                        "   A.NationalityID=MN.ID " + vbCrLf + _
                                        "INNER JOIN mstSalaryType MST ON " + vbCrLf + _
                                        "   A.SalaryTypeID=MST.ID " + vbCrLf + _
                                        "INNER JOIN mstEmployeeClass MEC ON " + vbCrLf + _
                                        "   A.ClassID=MEC.ID " + vbCrLf + _
                                        "INNER JOIN mstStatus MSS ON " + vbCrLf + _
                                        "   A.StatusID=MSS.ID " + vbCrLf + _
                                        "WHERE" + vbCrLf + _
                                        "	A.ID=@ID" + vbCrLf


                    ' The parameter is VarChar of size 100, the same size SaveData uses for @ID,
                    ' so any ID that SaveData stored can be looked up here.
                    .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

                    ' The command carries sqlTrans, so the read sees rows written earlier in the
                    ' same transaction, including uncommitted changes from SaveData or
                    ' SetupSalary.
                    sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                    With sqlDR
                        ' HasRows is False when the WHERE clause or any of the joins leaves
                        ' nothing. The method then skips straight to returning the unfilled
                        ' object.
                        If .HasRows Then
                            ' Only the first row is read; ID is expected to match at most one row.
                            .Read()

                            ' CStr, CInt, CDec and CDate throw on DBNull, so every column read
                            ' below must be non-null in the matched row.
                            clsData.ID = CStr(.Item("ID"))
                            clsData.UserID = CStr(.Item("UserID"))
                            clsData.StaffID = CStr(.Item("StaffID"))
                            clsData.UserIDAttendanceMachine = CInt(.Item("UserIDAttendanceMachine"))
                            clsData.IdentityCardNumber = CStr(.Item("IdentityCardNumber"))
                            clsData.FullName = CStr(.Item("FullName"))
                            clsData.PlaceOfBirth = CStr(.Item("PlaceOfBirth"))
                            clsData.BirthDate = CDate(.Item("BirthDate"))
                            clsData.GenderID = CInt(.Item("GenderID"))
                            clsData.GenderName = CStr(.Item("GenderName"))
                            clsData.BloodTypeID = CInt(.Item("BloodTypeID"))
                            clsData.BloodTypeName = CStr(.Item("BloodTypeName"))
                            clsData.Address = CStr(.Item("Address"))
                            clsData.ReligionID = CInt(.Item("ReligionID"))
                            clsData.ReligionName = CStr(.Item("ReligionName"))
                            clsData.MaritalStatusID = CInt(.Item("MaritalStatusID"))
                            clsData.MaritalStatusName = CStr(.Item("MaritalStatusName"))
                            clsData.NationalityID = CInt(.Item("NationalityID"))
                            clsData.NationalityName = CStr(.Item("NationalityName"))
                            clsData.SalaryTypeID = CInt(.Item("SalaryTypeID"))
                            clsData.SalaryTypeName = CStr(.Item("SalaryTypeName"))
                            ' ClassID and ClassName are filled only here, because ListData does
                            ' not select them. A caller that needs an employee's class must use
                            ' GetDetail.
                            clsData.ClassID = CInt(.Item("ClassID"))
                            clsData.ClassName = CStr(.Item("ClassName"))
                            ' Salary, SalaryPerHour and OtherAllowances hold what SetupSalary or
                            ' SaveDataAll last wrote. SaveData and the other updates leave these
                            ' columns alone.
                            clsData.Salary = CDec(.Item("Salary"))
                            clsData.SalaryPerHour = CDec(.Item("SalaryPerHour"))
                            clsData.OtherAllowances = CDec(.Item("OtherAllowances"))
                            clsData.NumberOfLeaves = CInt(.Item("NumberOfLeaves"))
                            clsData.PhoneNumber = CStr(.Item("PhoneNumber"))
                            clsData.TimeIn = CDate(.Item("TimeIn"))
                            clsData.TimeOut = CDate(.Item("TimeOut"))
                            clsData.WorkHours = CDec(.Item("WorkHours"))
                            clsData.BreakHours = CDec(.Item("BreakHours"))
                            clsData.JoinDate = CDate(.Item("JoinDate"))
                            clsData.Remarks = CStr(.Item("Remarks"))
                            clsData.StatusID = CInt(.Item("StatusID"))
                            clsData.CreatedBy = CStr(.Item("CreatedBy"))
                            ' CreatedBy and CreatedDate were set by SaveData's insert or copied by
                            ' SaveDataAll. No update in this class changes them afterwards.
                            clsData.CreatedDate = CDate(.Item("CreatedDate"))
                            clsData.LogBy = CStr(.Item("LogBy"))
                            clsData.LogDate = CDate(.Item("LogDate"))
                            ' LogInc goes up by one on each SaveData update, SetupSalary and
                            ' SetupWorkHours call. DeleteData and UpdateUserIDAttendanceMachine
                            ' leave it as it is, and SaveDataAll copies it from the source row.
                            clsData.LogInc = CInt(.Item("LogInc"))
                            clsData.NumberOfDependents = CInt(.Item("NumberOfDependents"))
                            clsData.Position = CStr(.Item("Position"))
                            clsData.Department = CStr(.Item("Department"))

                        End If
                    End With

                End With
            Catch ex As Exception
                ' Any exception from the query or from the conversions above is rethrown after
                ' Finally closes the reader. The caller therefore never receives a half-filled
                ' object.
                Throw ex
            Finally
                ' The reader is closed in Finally, even when reading throws. Without Multiple
                ' Active Result Sets, an open reader blocks further commands on the same
                ' connection, and the caller's transaction keeps using that connection.
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            ' This line runs on both a hit and a miss; only a thrown exception skips it.
            Return clsData
        End Function

        ''' <summary>
        ''' This is a soft delete. The row stays, with StatusID set to VO.Status.Values.InActive, so
        ''' DataExists still returns True and both the ID and the attendance machine number stay
        ''' taken.
        ''' </summary>
        Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                ' LogDate is stamped so the deactivation reaches head office through
                ' ListDataForPostData. LogBy and LogInc are not changed.
                .CommandText = "UPDATE mstEmployee SET " + vbCrLf + _
                                    "   StatusID=@StatusID, " + vbCrLf + _
                                    "   LogDate=GETDATE()" + vbCrLf + _
                                    "WHERE" + vbCrLf + _
                                    "   ID=@ID" + vbCrLf

                ' An unknown strID updates no row and raises no error, as with the other updates
                ' in this class.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
                ' The status written is the VO constant, not a value from the caller, so this
                ' method can only deactivate. GetStatusID reads the value back.
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive

            End With
            Try
                ' Only a SqlException is caught here; it is rethrown, and the rollback decision
                ' stays with the caller.
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Returns the next sequence number for IDs that start with strID, not a full ID.
        ''' Deactivated employees keep their rows, so their numbers are never handed out again.
        ''' </summary>
        Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Integer
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader = Nothing
            ' Stays 1 when no ID has this prefix, so the first ID under a new prefix gets number
            ' 1.
            Dim intResult As Integer = 1


            ' The Try and Finally pair makes sure the reader is closed before the connection is
            ' used for the caller's next command, whether or not the read succeeds.
            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    ' The next number comes from the last three characters of the highest ID that
                    ' starts with strID. ORDER BY compares whole IDs as text, so the top row holds
                    ' the numeric maximum only while every ID under the prefix has the same length
                    ' and a three-digit suffix.
                    .CommandText = "SELECT TOP 1 " + vbCrLf + _
                                        "   ID=ISNULL(RIGHT(ID,3),0) " + vbCrLf + _
                                        "FROM mstEmployee " + vbCrLf + _
                                        "WHERE  " + vbCrLf + _
                                        "   LEFT(ID,@Length)=@ID " + vbCrLf + _
                                        "ORDER BY ID DESC " + vbCrLf
                    ' strID.Length is read on this line and the next, so a Nothing strID throws
                    ' NullReferenceException before the query is sent. In the query, ISNULL takes
                    ' the type of its first argument, so its 0 becomes the text '0' and the column
                    ' is text either way.
                    .Parameters.Add("@ID", SqlDbType.VarChar, strID.Length).Value = strID
                    ' The parameter size and @Length both follow strID, so LEFT(ID,@Length)
                    ' compares exactly the prefix the caller passed.
                    .Parameters.Add("@Length", SqlDbType.Int).Value = strID.Length

                    ' TOP 1 returns at most one row, so a single Read is enough.
                    sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                    With sqlDR
                        ' HasRows is False when no stored ID starts with strID, and intResult then
                        ' keeps its starting value of 1.
                        If .HasRows Then
                            .Read()
                            ' RIGHT returns text, so this addition relies on Visual Basic
                            ' converting the string to a number, and a suffix that is not numeric
                            ' throws here. Example: with prefix "AB" and highest ID "AB014", the
                            ' query reads "014" and the method returns 15.
                            intResult = .Item("ID") + 1
                        End If
                    End With
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            ' The result is a bare number, and the caller puts it into the ID. Because the query
            ' reads only three trailing characters, numbers up to 999 read back whole on later
            ' calls.
            Return intResult
        End Function

        ''' <summary>
        ''' Nothing is reserved here. The number is only claimed when SaveData or
        ''' UpdateUserIDAttendanceMachine writes it.
        ''' </summary>
        Public Shared Function GetMaxIDUserIDAttendanceMachine(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader = Nothing
            ' The aggregate query always returns a row, so this starting value is replaced on
            ' every call. An empty table still ends at 1, through ISNULL in the query.
            Dim intResult As Integer = 1

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    ' MAX runs over the whole table, inactive employees included, so a deactivated
                    ' employee's machine number is not reused. An aggregate always returns one
                    ' row. ISNULL turns the NULL from an empty table into 0, which makes the first
                    ' number 1. Example: if the highest stored number is 57, the method returns
                    ' 58.
                    .CommandText = "SELECT " + vbCrLf + _
                                        "   ID=ISNULL(MAX(UserIDAttendanceMachine),0) " + vbCrLf + _
                                        "FROM mstEmployee  " + vbCrLf

                    sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                    With sqlDR
                        If .HasRows Then
                            .Read()
                            ' Item returns Object, so this addition is late-bound. The Int that
                            ' MAX returns yields an Integer result, which is stored as the next
                            ' free machine number.
                            intResult = .Item("ID") + 1
                        End If
                    End With
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return intResult
        End Function

        ''' <summary>
        ''' Matches on ID whatever the status, so an inactive employee still counts as existing.
        ''' </summary>
        Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader = Nothing
            Dim bolResult As Boolean = False

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    ' TOP 1 and the single ID column keep the check to one short row. The ID value
                    ' itself is never read; only whether a row came back matters.
                    .CommandText = "SELECT TOP 1" + vbCrLf + _
                                        "	ID" + vbCrLf + _
                                        "FROM mstEmployee" + vbCrLf + _
                                        "WHERE " + vbCrLf + _
                                        "	ID=@ID" + vbCrLf


                    .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

                    ' A reader is used even though only existence matters. The Finally block
                    ' closes it, so the caller can run the next command on the same connection.
                    sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                    With sqlDR
                        If .HasRows Then
                            .Read()
                            bolResult = True
                        End If
                    End With
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return bolResult
        End Function

        ''' <summary>
        ''' Returns the StatusID stored on the employee row, the column that DeleteData sets.
        ''' Nothing from mstEmployeeStatus is read.
        ''' </summary>
        Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Integer
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader = Nothing
            ' Returns 1 when no row has this ID, so a missing employee cannot be told apart from
            ' one whose StatusID is 1.
            Dim intResult As Integer = 1

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    ' CommandType.Text is already the default, so this line does not change how
                    ' the command runs; the methods that leave it out behave the same.
                    .CommandType = CommandType.Text

                    .CommandText = "SELECT TOP 1 " + vbCrLf + _
                                        "   StatusID " + vbCrLf + _
                                        "FROM mstEmployee " + vbCrLf + _
                                        "WHERE  " + vbCrLf + _
                                        "   ID=@ID " + vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

                    sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                    With sqlDR
                        If .HasRows Then
                            .Read()
                            ' CInt throws when an existing row has a NULL StatusID. The exception
                            ' reaches the caller after Finally closes the reader.
                            intResult = CInt(.Item("StatusID"))
                        End If
                    End With
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return intResult
        End Function

#Region "Status"
        ''' <summary>
        ''' There is no ORDER BY, so rows come back in no guaranteed order. Sort by StatusDate or ID
        ''' wherever order matters.
        ''' </summary>
        Public Shared Function ListDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strEmployeeID As String) As DataTable
            ' Reads one employee's rows from mstEmployeeStatus. An unknown employee, or one with
            ' no status rows, gives an empty table, not an error.
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT " + vbCrLf + _
                                    "   A.ID, A.EmployeeID, A.Status, A.StatusBy, A.StatusDate, A.Remarks " + vbCrLf + _
                                    "FROM mstEmployeeStatus A " + vbCrLf + _
                                    "WHERE " + vbCrLf + _
                                    "   A.EmployeeID=@EmployeeID " + vbCrLf

                .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = strEmployeeID
            End With

            ' The table holds one row per status entry. Its columns match the fields of
            ' VO.EmployeeStatus that SaveDataStatus writes.
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Returns the whole status history of every employee whose row changed since the last
        ''' post, not only new status rows. Status rows added without touching the employee's
        ''' LogDate are not picked up.
        ''' </summary>
        Public Shared Function ListDataStatusForPostData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal dtmLastPostDate As DateTime) As DataTable
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' ID and Remarks exist in both mstEmployeeStatus and mstEmployee, so they are
                ' qualified with A. Left bare, either one would make the query fail with an
                ' ambiguous column name.
                .CommandText = "SELECT A.[ID]" & vbCrLf & _
                                        "      ,[EmployeeID]" & vbCrLf & _
                                        "      ,[Status]" & vbCrLf & _
                                        "      ,[StatusBy]" & vbCrLf & _
                                        "      ,[StatusDate]" & vbCrLf & _
                                        "      ,A.[Remarks]" & vbCrLf & _
                                        "FROM [dbo].[mstEmployeeStatus] A " & vbCrLf & _
                                        "INNER JOIN [dbo].[mstEmployee] B ON " & vbCrLf & _
                                        "      A.EmployeeID=B.ID " & vbCrLf & _
                                        "WHERE " & vbCrLf & _
                                        "      B.[LogDate]>=@LastPostDate" & vbCrLf

                ' This is the same cutoff that ListDataForPostData uses. Calling both with one
                ' dtmLastPostDate gives status rows only for employees that are in that method's
                ' table, unless a save commits between the two calls. Employees with no status
                ' rows appear only there.
                .Parameters.Add("@LastPostDate", SqlDbType.DateTime).Value = dtmLastPostDate
            End With

            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Insert only; a status row is never updated here. The ID must not already exist for the
        ''' insert to succeed.
        ''' </summary>
        Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.EmployeeStatus)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "INSERT INTO mstEmployeeStatus " + vbCrLf + _
                                    "   (ID, EmployeeID, Status, StatusBy, StatusDate, Remarks) " + vbCrLf + _
                                    "VALUES " + vbCrLf + _
                                    "   (@ID, @EmployeeID, @Status, @StatusBy, @StatusDate, @Remarks) " + vbCrLf

                ' The caller builds the ID. GetMaxIDStatus gives this employee's current highest
                ' suffix, and DataExistsStatus can check a candidate ID before the insert.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = clsData.EmployeeID
                ' Status is stored as text of up to 100 characters, apart from the integer
                ' StatusID on the employee row. Writing a status row changes neither that StatusID
                ' nor the employee's LogDate.
                .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
                .Parameters.Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
                ' StatusDate is taken from clsData, whereas the employee methods stamp GETDATE()
                ' themselves.
                .Parameters.Add("@StatusDate", SqlDbType.DateTime).Value = clsData.StatusDate
                .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            End With

            ' This catch takes every exception type, while the employee methods catch only
            ' SqlException. Both rethrow and leave the transaction to the caller.
            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' A hard delete of the employee's entire status history, unlike DeleteData, which keeps
        ''' the employee row. Afterwards GetMaxIDStatus returns 0 for this employee.
        ''' </summary>
        Public Shared Sub DeleteDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strEmployeeID As String)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' DELETE without FROM is valid T-SQL. An employee with no status rows deletes
                ' nothing and raises no error.
                .CommandText = "DELETE mstEmployeeStatus " + vbCrLf + _
                                    "WHERE " + vbCrLf + _
                                    "   EmployeeID=@EmployeeID " + vbCrLf

                .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = strEmployeeID
            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Unlike GetMaxID, this returns the current highest suffix, not the next one, so the
        ''' caller has to add 1 itself. The search covers only this employee's status rows.
        ''' </summary>
        Public Shared Function GetMaxIDStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strEmployeeID As String) As Integer
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader = Nothing
            ' Stays 0 when the employee has no status rows yet.
            Dim intResult As Integer = 0

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text

                    ' As in GetMaxID, the order is by ID as text, so the top row is the numeric
                    ' maximum only while this employee's status IDs share one length and a
                    ' three-digit suffix.
                    .CommandText = "SELECT TOP 1 ISNULL(RIGHT(ID,3),'000') AS ID " + vbCrLf + _
                                        "FROM mstEmployeeStatus " + vbCrLf + _
                                        "WHERE " + vbCrLf + _
                                        "   EmployeeID=@EmployeeID " + vbCrLf + _
                                        "ORDER BY ID DESC " + vbCrLf

                    ' Only EmployeeID filters the rows, so suffixes are numbered per employee and
                    ' two employees can both reach suffix 001. In the query, ISNULL turns a NULL
                    ' ID into '000', which the conversion below reads as 0.
                    .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = strEmployeeID

                    sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                    With sqlDR
                        If .HasRows Then
                            .Read()
                            ' The text suffix is converted implicitly, so "003" becomes 3. A
                            ' suffix that is not numeric throws here.
                            intResult = .Item("ID")
                        End If
                    End With
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            ' Example: after rows ending in 001 and 002 the method returns 2, so the caller's next
            ' row needs suffix 003. With no rows it returns 0, and the first row gets 001.
            Return intResult
        End Function

        ''' <summary>
        ''' Looks up one status row by its own ID across all employees, whereas GetMaxIDStatus looks
        ''' at one employee only.
        ''' </summary>
        Public Shared Function DataExistsStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader = Nothing
            Dim bolResult As Boolean = False

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    .CommandText = "SELECT TOP 1" + vbCrLf + _
                                        "	ID" + vbCrLf + _
                                        "FROM mstEmployeeStatus" + vbCrLf + _
                                        "WHERE " + vbCrLf + _
                                        "	ID=@ID" + vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

                    sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                    With sqlDR
                        If .HasRows Then
                            .Read()
                            bolResult = True
                        End If
                    End With
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return bolResult
        End Function
#End Region

#Region "Class Employee "
        ''' <summary>
        ''' Existence check only; the class's StatusID is not considered.
        ''' </summary>
        Public Shared Function DataExistsClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean
            ' intID is an Int because mstEmployeeClass keys are integers. This matches ClassID on
            ' mstEmployee and the Int @ID in SaveDataAllClass.
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader = Nothing
            Dim bolResult As Boolean = False

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    .CommandText = "SELECT TOP 1" + vbCrLf + _
                                        "	ID" + vbCrLf + _
                                        "FROM mstEmployeeClass" + vbCrLf + _
                                        "WHERE " + vbCrLf + _
                                        "	ID=@ID" + vbCrLf


                    ' An ID with no class row simply returns False; no exception is raised for a
                    ' miss.
                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID

                    sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                    With sqlDR
                        If .HasRows Then
                            .Read()
                            bolResult = True
                        End If
                    End With
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return bolResult
        End Function
#End Region

#Region "Salary Type-Class Employee "
        ''' <summary>
        ''' Existence check only; the row's StatusID is not considered.
        ''' </summary>
        Public Shared Function DataExistsSalaryTypeClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean
            ' Checks mstEmployeeSalaryTypeClass, whose integer IDs SaveDataAllSalaryTypeClass
            ' copies unchanged from the source rows.
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader = Nothing
            Dim bolResult As Boolean = False

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    .CommandText = "SELECT TOP 1" + vbCrLf + _
                                        "	ID" + vbCrLf + _
                                        "FROM mstEmployeeSalaryTypeClass" + vbCrLf + _
                                        "WHERE " + vbCrLf + _
                                        "	ID=@ID" + vbCrLf


                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID

                    sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                    With sqlDR
                        If .HasRows Then
                            .Read()
                            bolResult = True
                        End If
                    End With
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return bolResult
        End Function
#End Region

#Region "POST DATA TO HO"
        ''' <summary>
        ''' Reads every employee row, active or not, including ClassID and OtherAllowances, which
        ''' ListDataForPostData leaves out. Audit columns are read as stored. Rows are ordered by
        ''' UserIDAttendanceMachine, so saving them in table order inserts them in that order.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' There is no WHERE clause, so the result grows with the whole table, whereas
                ' ListDataForPostData grows only with recent changes.
                .CommandText = "SELECT [ID]" & vbCrLf & _
                                        "      ,[UserID]" & vbCrLf & _
                                        "      ,[StaffID]" & vbCrLf & _
                                        "      ,[UserIDAttendanceMachine]" & vbCrLf & _
                                        "      ,[IdentityCardNumber]" & vbCrLf & _
                                        "      ,[FullName]" & vbCrLf & _
                                        "      ,[PlaceOfBirth]" & vbCrLf & _
                                        "      ,[BirthDate]" & vbCrLf & _
                                        "      ,[GenderID]" & vbCrLf & _
                                        "      ,[BloodTypeID]" & vbCrLf & _
                                        "      ,[Address]" & vbCrLf & _
                                        "      ,[ReligionID]" & vbCrLf & _
                                        "      ,[MaritalStatusID]" & vbCrLf & _
                                        "      ,[NationalityID]" & vbCrLf & _
                                        "      ,[SalaryTypeID]" & vbCrLf & _
                                        "      ,[Salary]" & vbCrLf & _
                                        "      ,[SalaryPerHour]" & vbCrLf & _
                                        "      ,[NumberOfLeaves]" & vbCrLf & _
                                        "      ,[PhoneNumber]" & vbCrLf & _
                                        "      ,[JoinDate]" & vbCrLf & _
                                        "      ,[TimeIn]" & vbCrLf & _
                                        "      ,[TimeOut]" & vbCrLf & _
                                        "      ,[WorkHours]" & vbCrLf & _
                                        "      ,[BreakHours]" & vbCrLf & _
                                        "      ,[Remarks]" & vbCrLf & _
                                        "      ,[StatusID]" & vbCrLf & _
                                        "      ,[CreatedBy]" & vbCrLf & _
                                        "      ,[CreatedDate]" & vbCrLf & _
                                        "      ,[LogBy]" & vbCrLf & _
                                        "      ,[LogDate]" & vbCrLf & _
                                        "      ,[LogInc]" & vbCrLf & _
                                        "      ,[NumberOfDependents]" & vbCrLf & _
                                        "      ,[Position]" & vbCrLf & _
                                        "      ,[Department]" & vbCrLf & _
                                        "      ,[ClassID]" & vbCrLf & _
                                        "      ,[OtherAllowances]" & vbCrLf & _
                                        "  FROM [dbo].[mstEmployee]" & vbCrLf & _
                                        "ORDER BY UserIDAttendanceMachine " & vbCrLf
            End With

            ' The column names here match SaveDataAll's parameter names one for one, so each row
            ' maps field by field onto the VO.Employee that SaveDataAll writes.
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Copies a row as it is. CreatedBy, CreatedDate, LogDate and LogInc come from clsData, not
        ''' from GETDATE() and LogInc+1, so the copy keeps the source's audit values. Insert only,
        ''' so a reload depends on DeleteDataAllBioTemplate having emptied mstEmployee first.
        ''' </summary>
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Employee)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' The column list and the VALUES list match by position. When adding a column,
                ' keep both lists and the parameters below in the same order.
                .CommandText = "INSERT INTO [dbo].[mstEmployee]" & vbCrLf & _
                                        "           ([ID]" & vbCrLf & _
                                        "           ,[UserID]" & vbCrLf & _
                                        "           ,[StaffID]" & vbCrLf & _
                                        "           ,[UserIDAttendanceMachine]" & vbCrLf & _
                                        "           ,[IdentityCardNumber]" & vbCrLf & _
                                        "           ,[FullName]" & vbCrLf & _
                                        "           ,[PlaceOfBirth]" & vbCrLf & _
                                        "           ,[BirthDate]" & vbCrLf & _
                                        "           ,[GenderID]" & vbCrLf & _
                                        "           ,[BloodTypeID]" & vbCrLf & _
                                        "           ,[Address]" & vbCrLf & _
                                        "           ,[ReligionID]" & vbCrLf & _
                                        "           ,[MaritalStatusID]" & vbCrLf & _
                                        "           ,[NationalityID]" & vbCrLf & _
                                        "           ,[SalaryTypeID]" & vbCrLf & _
                                        "           ,[Salary]" & vbCrLf & _
                                        "           ,[SalaryPerHour]" & vbCrLf & _
                                        "           ,[NumberOfLeaves]" & vbCrLf & _
                                        "           ,[PhoneNumber]" & vbCrLf & _
                                        "           ,[JoinDate]" & vbCrLf & _
                                        "           ,[TimeIn]" & vbCrLf & _
                                        "           ,[TimeOut]" & vbCrLf & _
                                        "           ,[WorkHours]" & vbCrLf & _
                                        "           ,[BreakHours]" & vbCrLf & _
                                        "           ,[Remarks]" & vbCrLf & _
                                        "           ,[StatusID]" & vbCrLf & _
                                        "           ,[CreatedBy]" & vbCrLf & _
                                        "           ,[CreatedDate]" & vbCrLf & _
                                        "           ,[LogBy]" & vbCrLf & _
                                        "           ,[LogDate]" & vbCrLf & _
                                        "           ,[LogInc]" & vbCrLf & _
                                        "           ,[NumberOfDependents]" & vbCrLf & _
                                        "           ,[Position]" & vbCrLf & _
                                        "           ,[Department]" & vbCrLf & _
                                        "           ,[ClassID]" & vbCrLf & _
                                        "           ,[OtherAllowances])" & vbCrLf & _
                                        "     VALUES" & vbCrLf & _
                                        "           (@ID" & vbCrLf & _
                                        "           ,@UserID" & vbCrLf & _
                                        "           ,@StaffID" & vbCrLf & _
                                        "           ,@UserIDAttendanceMachine" & vbCrLf & _
                                        "           ,@IdentityCardNumber" & vbCrLf & _
                                        "           ,@FullName" & vbCrLf & _
                                        "           ,@PlaceOfBirth" & vbCrLf & _
                                        "           ,@BirthDate" & vbCrLf & _
                                        "           ,@GenderID" & vbCrLf & _
                                        "           ,@BloodTypeID" & vbCrLf & _
                                        "           ,@Address" & vbCrLf & _
                                        "           ,@ReligionID" & vbCrLf & _
                                        "           ,@MaritalStatusID" & vbCrLf & _
                                        "           ,@NationalityID" & vbCrLf & _
                                        "           ,@SalaryTypeID" & vbCrLf & _
                                        "           ,@Salary" & vbCrLf & _
                                        "           ,@SalaryPerHour" & vbCrLf & _
                                        "           ,@NumberOfLeaves" & vbCrLf & _
                                        "           ,@PhoneNumber" & vbCrLf & _
                                        "           ,@JoinDate" & vbCrLf & _
                                        "           ,@TimeIn" & vbCrLf & _
                                        "           ,@TimeOut" & vbCrLf & _
                                        "           ,@WorkHours" & vbCrLf & _
                                        "           ,@BreakHours" & vbCrLf & _
                                        "           ,@Remarks" & vbCrLf & _
                                        "           ,@StatusID" & vbCrLf & _
                                        "           ,@CreatedBy" & vbCrLf & _
                                        "           ,@CreatedDate" & vbCrLf & _
                                        "           ,@LogBy" & vbCrLf & _
                                        "           ,@LogDate" & vbCrLf & _
                                        "           ,@LogInc" & vbCrLf & _
                                        "           ,@NumberOfDependents" & vbCrLf & _
                                        "           ,@Position" & vbCrLf & _
                                        "           ,@Department" & vbCrLf & _
                                        "           ,@ClassID" & vbCrLf & _
                                        "           ,@OtherAllowances)" & vbCrLf

                ' The ID comes from the source row and nothing is generated. The copy therefore
                ' keeps the keys that status rows refer to through EmployeeID.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@UserID", SqlDbType.VarChar, 20).Value = clsData.UserID
                .Parameters.Add("@StaffID", SqlDbType.VarChar, 100).Value = clsData.StaffID
                .Parameters.Add("@UserIDAttendanceMachine", SqlDbType.Int).Value = clsData.UserIDAttendanceMachine
                .Parameters.Add("@IdentityCardNumber", SqlDbType.VarChar, 100).Value = clsData.IdentityCardNumber
                .Parameters.Add("@FullName", SqlDbType.VarChar, 100).Value = clsData.FullName
                .Parameters.Add("@PlaceOfBirth", SqlDbType.VarChar, 100).Value = clsData.PlaceOfBirth
                .Parameters.Add("@BirthDate", SqlDbType.DateTime).Value = clsData.BirthDate
                .Parameters.Add("@GenderID", SqlDbType.Int).Value = clsData.GenderID
                .Parameters.Add("@BloodTypeID", SqlDbType.Int).Value = clsData.BloodTypeID
                .Parameters.Add("@Address", SqlDbType.VarChar, 500).Value = clsData.Address
                .Parameters.Add("@ReligionID", SqlDbType.Int).Value = clsData.ReligionID
                .Parameters.Add("@MaritalStatusID", SqlDbType.Int).Value = clsData.MaritalStatusID
                .Parameters.Add("@NationalityID", SqlDbType.Int).Value = clsData.NationalityID
                ' Unlike SaveData, this insert also writes SalaryTypeID, Salary, SalaryPerHour and
                ' NumberOfLeaves, so a copied row needs no SetupSalary call afterwards.
                .Parameters.Add("@SalaryTypeID", SqlDbType.Int).Value = clsData.SalaryTypeID
                .Parameters.Add("@Salary", SqlDbType.Decimal).Value = clsData.Salary
                .Parameters.Add("@SalaryPerHour", SqlDbType.Decimal).Value = clsData.SalaryPerHour
                .Parameters.Add("@NumberOfLeaves", SqlDbType.Int).Value = clsData.NumberOfLeaves
                .Parameters.Add("@PhoneNumber", SqlDbType.VarChar, 500).Value = clsData.PhoneNumber
                .Parameters.Add("@JoinDate", SqlDbType.DateTime).Value = clsData.JoinDate
                .Parameters.Add("@TimeIn", SqlDbType.DateTime).Value = clsData.TimeIn
                .Parameters.Add("@TimeOut", SqlDbType.DateTime).Value = clsData.TimeOut
                .Parameters.Add("@WorkHours", SqlDbType.Decimal).Value = clsData.WorkHours
                .Parameters.Add("@BreakHours", SqlDbType.Decimal).Value = clsData.BreakHours
                .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                ' CreatedBy and CreatedDate get their own parameters here, whereas SaveData fills
                ' them from @LogBy and GETDATE().
                .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
                .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
                ' LogDate keeps the source's value, so a copied row is picked up by a later
                ' ListDataForPostData only if its original LogDate falls at or after the cutoff.
                .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
                .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
                .Parameters.Add("@NumberOfDependents", SqlDbType.Int).Value = clsData.NumberOfDependents
                .Parameters.Add("@Position", SqlDbType.VarChar, 250).Value = clsData.Position
                .Parameters.Add("@Department", SqlDbType.VarChar, 250).Value = clsData.Department
                ' ClassID is copied as an Int. GetDetail finds this employee again only once
                ' SaveDataAllClass has put the matching class row back.
                .Parameters.Add("@ClassID", SqlDbType.Int).Value = clsData.ClassID
                .Parameters.Add("@OtherAllowances", SqlDbType.Decimal).Value = clsData.OtherAllowances
            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Deletes every row of mstEmployee, active or not; there is no WHERE clause. Running it in
        ''' the same transaction as the SaveDataAll calls that refill the table lets a failed reload
        ''' be rolled back to the previous rows.
        ''' </summary>
        Public Shared Sub DeleteDataAllBioTemplate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' The command is enlisted in sqlTrans. Readers on that transaction, such as
                ' GetDetail or DataExists, therefore see the table as empty until SaveDataAll
                ' refills it.
                .CommandText = "DELETE mstEmployee " + vbCrLf
            End With
            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reads the whole class table, with audit columns as stored, for a full copy.
        ''' </summary>
        Public Shared Function CollectDataClassForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' There is no join and no filter, so inactive classes are copied too, with their
                ' audit columns as stored.
                .CommandText = "SELECT [ID]" & vbCrLf & _
                                        "      ,[Name]" & vbCrLf & _
                                        "      ,[StatusID]" & vbCrLf & _
                                        "      ,[CreatedBy]" & vbCrLf & _
                                        "      ,[CreatedDate]" & vbCrLf & _
                                        "      ,[LogBy]" & vbCrLf & _
                                        "      ,[LogDate]" & vbCrLf & _
                                        "      ,[LogInc]" & vbCrLf & _
                                        "  FROM [dbo].[mstEmployeeClass]" & vbCrLf
            End With

            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' ID is an Int taken from the source row, not generated, and the audit fields are copied
        ''' as they are. Insert only, so the table must first be emptied by DeleteDataAllClass.
        ''' </summary>
        Public Shared Sub SaveDataAllClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.EmployeeClass)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "INSERT INTO [dbo].[mstEmployeeClass]" & vbCrLf & _
                                        "           ([ID]" & vbCrLf & _
                                        "           ,[Name]" & vbCrLf & _
                                        "           ,[StatusID]" & vbCrLf & _
                                        "           ,[CreatedBy]" & vbCrLf & _
                                        "           ,[CreatedDate]" & vbCrLf & _
                                        "           ,[LogBy]" & vbCrLf & _
                                        "           ,[LogDate]" & vbCrLf & _
                                        "           ,[LogInc])" & vbCrLf & _
                                        "     VALUES" & vbCrLf & _
                                        "           (@ID" & vbCrLf & _
                                        "           ,@Name" & vbCrLf & _
                                        "           ,@StatusID" & vbCrLf & _
                                        "           ,@CreatedBy" & vbCrLf & _
                                        "           ,@CreatedDate" & vbCrLf & _
                                        "           ,@LogBy" & vbCrLf & _
                                        "           ,@LogDate" & vbCrLf & _
                                        "           ,@LogInc)" & vbCrLf

                ' ID is an Int here, not VarChar as for employees. It must match the ClassID
                ' values copied into mstEmployee for GetDetail's join to find them.
                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                ' Name is the value that GetDetail returns as ClassName.
                .Parameters.Add("@Name", SqlDbType.VarChar, 500).Value = clsData.Name
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
                .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
                .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
                .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Empties mstEmployeeClass. GetDetail joins this table with INNER JOIN, so until
        ''' SaveDataAllClass refills it, every GetDetail call on this connection returns an empty
        ''' object.
        ''' </summary>
        Public Shared Sub DeleteDataAllClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "DELETE mstEmployeeClass " + vbCrLf
            End With
            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reads the whole salary type and class rate table for a full copy, status included.
        ''' </summary>
        Public Shared Function CollectDataSalaryTypeClassForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT [ID]" & vbCrLf & _
                                        "      ,[SalaryTypeID]" & vbCrLf & _
                                        "      ,[EmployeeClassID]" & vbCrLf & _
                                        "      ,[Salary]" & vbCrLf & _
                                        "      ,[SalaryPerHour]" & vbCrLf & _
                                        "      ,[StatusID]" & vbCrLf & _
                                        "      ,[CreatedBy]" & vbCrLf & _
                                        "      ,[CreatedDate]" & vbCrLf & _
                                        "      ,[LogBy]" & vbCrLf & _
                                        "      ,[LogDate]" & vbCrLf & _
                                        "      ,[LogInc]" & vbCrLf & _
                                        "  FROM [dbo].[mstEmployeeSalaryTypeClass]" & vbCrLf
            End With

            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' ID is an Int taken from the source row, and the audit fields are copied as they are.
        ''' Insert only, so the table must first be emptied by DeleteDataAllSalaryTypeClass.
        ''' </summary>
        Public Shared Sub SaveDataAllSalaryTypeClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.EmployeeSalaryTypeClass)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "INSERT INTO [dbo].[mstEmployeeSalaryTypeClass]" & vbCrLf & _
                                        "           ([ID]" & vbCrLf & _
                                        "           ,[SalaryTypeID]" & vbCrLf & _
                                        "           ,[EmployeeClassID]" & vbCrLf & _
                                        "           ,[Salary]" & vbCrLf & _
                                        "           ,[SalaryPerHour]" & vbCrLf & _
                                        "           ,[StatusID]" & vbCrLf & _
                                        "           ,[CreatedBy]" & vbCrLf & _
                                        "           ,[CreatedDate]" & vbCrLf & _
                                        "           ,[LogBy]" & vbCrLf & _
                                        "           ,[LogDate]" & vbCrLf & _
                                        "           ,[LogInc])" & vbCrLf & _
                                        "     VALUES" & vbCrLf & _
                                        "           (@ID" & vbCrLf & _
                                        "           ,@SalaryTypeID" & vbCrLf & _
                                        "           ,@EmployeeClassID" & vbCrLf & _
                                        "           ,@Salary" & vbCrLf & _
                                        "           ,@SalaryPerHour" & vbCrLf & _
                                        "           ,@StatusID" & vbCrLf & _
                                        "           ,@CreatedBy" & vbCrLf & _
                                        "           ,@CreatedDate" & vbCrLf & _
                                        "           ,@LogBy" & vbCrLf & _
                                        "           ,@LogDate" & vbCrLf & _
                                        "           ,@LogInc)" & vbCrLf

                ' The Int ID is copied from the source, so after a reload
                ' DataExistsSalaryTypeClass finds the same IDs as before.
                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                .Parameters.Add("@SalaryTypeID", SqlDbType.Int).Value = clsData.SalaryTypeID
                .Parameters.Add("@EmployeeClassID", SqlDbType.Int).Value = clsData.EmployeeClassID
                ' Salary and SalaryPerHour are Decimal parameters with no precision or scale set,
                ' as in SetupSalary.
                .Parameters.Add("@Salary", SqlDbType.Decimal).Value = clsData.Salary
                .Parameters.Add("@SalaryPerHour", SqlDbType.Decimal).Value = clsData.SalaryPerHour
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
                .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
                .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
                .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Removes every salary type and class rate row; there is no WHERE clause.
        ''' </summary>
        Public Shared Sub DeleteDataAllSalaryTypeClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' When this runs in the same transaction as the SaveDataAllSalaryTypeClass calls,
                ' readers on that transaction see an empty table only between the delete and the
                ' inserts.
                .CommandText = "DELETE mstEmployeeSalaryTypeClass " + vbCrLf
            End With
            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Reads every status row of every employee, unlike ListDataStatusForPostData, which only
        ''' covers employees changed since the last post.
        ''' </summary>
        Public Shared Function CollectDataStatusForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' There is no join to mstEmployee, so status rows whose EmployeeID has no employee
                ' row are returned as well.
                .CommandText = "SELECT [ID]" & vbCrLf & _
                                        "      ,[EmployeeID]" & vbCrLf & _
                                        "      ,[Status]" & vbCrLf & _
                                        "      ,[StatusBy]" & vbCrLf & _
                                        "      ,[StatusDate]" & vbCrLf & _
                                        "      ,[Remarks]" & vbCrLf & _
                                        "  FROM [dbo].[mstEmployeeStatus]" & vbCrLf

            End With

            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Insert only, with the source ID kept, so the table must first be emptied by
        ''' DeleteDataAllStatus.
        ''' </summary>
        Public Shared Sub SaveDataAllStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.EmployeeStatus)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "INSERT INTO [dbo].[mstEmployeeStatus]" & vbCrLf & _
                                        "           ([ID]" & vbCrLf & _
                                        "           ,[EmployeeID]" & vbCrLf & _
                                        "           ,[Status]" & vbCrLf & _
                                        "           ,[StatusBy]" & vbCrLf & _
                                        "           ,[StatusDate]" & vbCrLf & _
                                        "           ,[Remarks])" & vbCrLf & _
                                        "     VALUES" & vbCrLf & _
                                        "           (@ID" & vbCrLf & _
                                        "           ,@EmployeeID" & vbCrLf & _
                                        "           ,@Status" & vbCrLf & _
                                        "           ,@StatusBy" & vbCrLf & _
                                        "           ,@StatusDate" & vbCrLf & _
                                        "           ,@Remarks)" & vbCrLf

                ' The VarChar sizes match those in SaveDataStatus, so any row that fits there fits
                ' here.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = clsData.EmployeeID
                .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
                .Parameters.Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
                ' StatusDate is copied unchanged, so the history keeps its original timing.
                .Parameters.Add("@StatusDate", SqlDbType.DateTime).Value = clsData.StatusDate
                .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Removes the status history of all employees at once, unlike DeleteDataStatus, which
        ''' removes one employee's history.
        ''' </summary>
        Public Shared Sub DeleteDataAllStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            Dim sqlCmd As New SqlClient.SqlCommand

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' Neither this delete nor DeleteDataAllBioTemplate touches the other's table.
                ' Status rows for employees removed by that method stay until this one runs.
                .CommandText = "DELETE mstEmployeeStatus " + vbCrLf
            End With
            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub
#End Region

    End Class
End Namespace
