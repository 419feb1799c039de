' Manages employee records on two SQL Server databases: a head-office (VPS) one and a default
' local one. It wraps DL.Employee and DL.SolutionX100C calls in transactions. Each method that
' opens its own connection first calls Server.ServerVPS or Server.ServerDefault, and only then
' calls SQL.OpenConnection. Save, salary, work-hours and delete operations write to the VPS first.
' Only after that commit, and only when VO.DefaultServer.VPS differs from VO.DefaultServer.Server,
' they repeat the write on the default server in a second, separate transaction. Those operations
' also append a status row through SaveDataStatus in the same transaction, and the sync and post
' methods copy rows between the two servers.
Imports System.Data.SqlClient
Imports ERPSLib.DL
Imports ERPSLib.UI
Imports ERPSLib.VO

Namespace BL
''' <summary>
''' All members are Shared and the class holds no fields. The only state carried between calls is
''' the server selection made through Server, and every method that opens a connection sets it just
''' before opening.
''' </summary>
Public Class Employee

    ''' <summary>
    ''' Reads the employee list from the default server with no transaction. ListDataHO runs the
    ''' same data-layer query against the VPS instead.
    ''' </summary>
    Public Shared Function ListData() As DataTable
        Server.ServerDefault()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            Return DL.Employee.ListData(sqlCon, Nothing)
        End Using
    End Function

    Public Shared Function ListDataHO() As DataTable
        Server.ServerVPS()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            Return DL.Employee.ListData(sqlCon, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' The date is handed unchanged to the data layer, which uses it to pick rows for posting. The
    ''' read runs on the default server.
    ''' </summary>
    Public Shared Function ListDataForPostData(dtmLastPostDate As Date) As DataTable
        Server.ServerDefault()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            Return DL.Employee.ListDataForPostData(sqlCon, Nothing, dtmLastPostDate)
        End Using
    End Function

    ''' <summary>
    ''' Builds the ID from six date digits of Now (yyMMdd), followed by the value GetMaxID returns
    ''' for that prefix, padded to three digits. For example, a returned 7 gives the suffix 007,
    ''' while a value above 999 keeps all its digits and makes the ID longer. It takes the caller's
    ''' transaction, so the lookup runs inside the same transaction as the insert that follows.
    ''' </summary>
    Private Shared Function GetNewID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim strID As String = Format(Now, "yyMMdd")
        strID += Format(DL.Employee.GetMaxID(sqlCon, sqlTrans, strID), "000")
        Return strID
    End Function

    ''' <summary>
    ''' Returns clsData.ID. For a new employee that is the ID generated below and written back into
    ''' clsData, so the caller's object also carries the new ID, StaffID and attendance user number
    ''' afterwards.
    ''' </summary>
    Public Shared Function SaveData(bolNew As Boolean, clsData As VO.Employee) As String
        Server.ServerVPS()

        Dim bolSuccess As Boolean
        Dim sqlTrans As SqlTransaction

        Using sqlCon As SqlConnection = SQL.OpenConnection
            ' The first pass writes to the VPS. The employee row, the attendance-machine row and
            ' the status row commit together or roll back together.
            sqlTrans = sqlCon.BeginTransaction
            Try
                If bolNew Then
                    ' The ID, StaffID and attendance number are derived on the VPS connection.
                    ' StaffID is simply a copy of the generated ID.
                    clsData.ID = GetNewID(sqlCon, sqlTrans)
                    clsData.StaffID = clsData.ID
                    clsData.UserIDAttendanceMachine = DL.SolutionX100C.GetMaxIDAttendance(sqlCon, sqlTrans)

                    ' Both duplicate checks run after the ID is generated. Err.Raise with code 515
                    ' lands in the Catch below, which rolls back and rethrows, so nothing from
                    ' this pass is kept and the local pass never starts.
                    If DL.Employee.DataExists(sqlCon, sqlTrans, clsData.ID) Then
                        Err.Raise(515, , "ID sudah ada sebelumnya")
                    ElseIf DL.SolutionX100C.DataExistsAttendance(sqlCon, sqlTrans, clsData.ID) Then
                        Err.Raise(515, , "ID sudah terdaftar di Database Mesin Absensi")
                    End If
                End If

                ' bolNew is passed on so the data layer can choose between insert and update. For
                ' an edit, the ID supplied by the caller is used unchanged.
                DL.Employee.SaveData(sqlCon, sqlTrans, bolNew, clsData)

                'SOLUTION X100C
                DL.SolutionX100C.SaveDataAttendance(sqlCon, sqlTrans, bolNew, clsData)

                ' The status text is BARU for a new record and EDIT otherwise, logged under
                ' usUserApp.UserID with the record's remarks. Because it shares the transaction,
                ' the log entry rolls back with the data.
                SaveDataStatus(sqlCon, sqlTrans, clsData.ID, IIf(bolNew = True, "BARU", "EDIT"), usUserApp.UserID, clsData.Remarks)

                sqlTrans.Commit()
                bolSuccess = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex    'kirim exception ini ke bagian UI
            End Try
        End Using

        ' The local pass runs only after the VPS commit succeeded and only when the two configured
        ' servers differ. When they are the same, the single commit above is the whole save.
        If bolSuccess = True And VO.DefaultServer.VPS <> VO.DefaultServer.Server Then
            Server.ServerDefault()

            Using sqlCon As SqlConnection = SQL.OpenConnection
                ' This pass uses its own connection and transaction, so an error here rolls back
                ' only the local writes. The VPS commit from the first pass stays in place.
                sqlTrans = sqlCon.BeginTransaction
                Try
                    If bolNew Then
                        ' The local pass keeps the ID, StaffID and UserIDAttendanceMachine taken
                        ' on head office, so both servers hold the employee under the same ID.
                        If DL.Employee.DataExists(sqlCon, sqlTrans, clsData.ID) Then Err.Raise(515, , "ID sudah ada sebelumnya")
                    End If

                    ' Repeats the first pass's save sequence with the clsData values set there.
                    ' The local status row gets its own sequence number, computed from the local
                    ' status rows.
                    DL.Employee.SaveData(sqlCon, sqlTrans, bolNew, clsData)

                    'SOLUTION X100C
                    DL.SolutionX100C.SaveDataAttendance(sqlCon, sqlTrans, bolNew, clsData)

                    SaveDataStatus(sqlCon, sqlTrans, clsData.ID, IIf(bolNew = True, "BARU", "EDIT"), usUserApp.UserID, clsData.Remarks)

                    sqlTrans.Commit()
                    bolSuccess = True
                Catch ex As Exception
                    sqlTrans.Rollback()
                    Throw ex    'kirim exception ini ke bagian UI
                End Try
            End Using
        End If
        Return clsData.ID
    End Function

    ''' <summary>
    ''' Applies the salary set-up on the VPS and then, when the servers differ, on the default
    ''' server. Each time it logs a SETUP GAJI status with empty remarks. It returns the ID that was
    ''' passed in.
    ''' </summary>
    Public Shared Function SetupSalary(clsData As VO.Employee) As String
        Server.ServerVPS()

        Dim bolSuccess As Boolean
        Dim sqlTrans As SqlTransaction

        Using sqlCon As SqlConnection = SQL.OpenConnection
            sqlTrans = sqlCon.BeginTransaction
            Try
                DL.Employee.SetupSalary(sqlCon, sqlTrans, clsData)

                SaveDataStatus(sqlCon, sqlTrans, clsData.ID, "SETUP GAJI", usUserApp.UserID, "")

                sqlTrans.Commit()
                bolSuccess = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        ' As in SaveData, this runs only after the VPS commit and only for differing servers.
        ' bolSuccess is not touched in this pass.
        If bolSuccess = True And VO.DefaultServer.VPS <> VO.DefaultServer.Server Then
            Server.ServerDefault()

            Using sqlCon As SqlConnection = SQL.OpenConnection
                sqlTrans = sqlCon.BeginTransaction
                Try
                    DL.Employee.SetupSalary(sqlCon, sqlTrans, clsData)

                    SaveDataStatus(sqlCon, sqlTrans, clsData.ID, "SETUP GAJI", usUserApp.UserID, "")

                    sqlTrans.Commit()
                Catch ex As Exception
                    sqlTrans.Rollback()
                    Throw ex
                End Try
            End Using
        End If

        Return clsData.ID
    End Function

    ''' <summary>
    ''' All employees in the list share one transaction per server, so one failing entry rolls back
    ''' the whole batch on that server. The return value can only be True, because any failure is
    ''' rethrown rather than returned. An empty list still commits and returns True.
    ''' </summary>
    Public Shared Function SetupWorkHours(clsDataAll As List(Of VO.Employee)) As Boolean
        Server.ServerVPS()

        Dim bolSuccess As Boolean
        Dim sqlTrans As SqlTransaction

        Using sqlCon As SqlConnection = SQL.OpenConnection
            sqlTrans = sqlCon.BeginTransaction
            Try
                For Each clsData As VO.Employee In clsDataAll
                    DL.Employee.SetupWorkHours(sqlCon, sqlTrans, clsData)

                    SaveDataStatus(sqlCon, sqlTrans, clsData.ID, "SETUP JAM KERJA", usUserApp.UserID, clsData.Remarks)
                Next

                sqlTrans.Commit()
                bolSuccess = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        If bolSuccess = True And VO.DefaultServer.VPS <> VO.DefaultServer.Server Then
            Server.ServerDefault()

            Using sqlCon As SqlConnection = SQL.OpenConnection
                sqlTrans = sqlCon.BeginTransaction
                Try
                    For Each clsData As VO.Employee In clsDataAll
                        DL.Employee.SetupWorkHours(sqlCon, sqlTrans, clsData)

                        SaveDataStatus(sqlCon, sqlTrans, clsData.ID, "SETUP JAM KERJA", usUserApp.UserID, clsData.Remarks)
                    Next

                    sqlTrans.Commit()
                Catch ex As Exception
                    sqlTrans.Rollback()
                    Throw ex
                End Try
            End Using
        End If

        Return bolSuccess
    End Function

    ''' <summary>
    ''' Reads a single employee from the VPS rather than the default server, with no transaction.
    ''' </summary>
    Public Shared Function GetDetail(strID As String) As VO.Employee
        Server.ServerVPS()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            Return DL.Employee.GetDetail(sqlCon, Nothing, strID)
        End Using
    End Function

    ''' <summary>
    ''' The delete runs on the VPS first and then locally when the servers differ. Each pass
    ''' re-checks the status on its own server.
    ''' </summary>
    Public Shared Sub DeleteData(strID As String)
        Server.ServerVPS()

        Dim bolSuccess As Boolean
        Dim sqlTrans As SqlTransaction

        Using sqlCon As SqlConnection = SQL.OpenConnection
            sqlTrans = sqlCon.BeginTransaction
            Try
                ' A status ID of 2 blocks the delete. The raised error goes to the Catch, so the
                ' transaction is rolled back and the error reaches the caller.
                If DL.Employee.GetStatusID(sqlCon, sqlTrans, strID) = 2 Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                Else
                    ' The delete and its HAPUS status row are written in the same transaction.
                    DL.Employee.DeleteData(sqlCon, sqlTrans, strID)

                    SaveDataStatus(sqlCon, sqlTrans, strID, "HAPUS", usUserApp.UserID, "")

                    sqlTrans.Commit()
                    bolSuccess = True
                End If
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        If bolSuccess = True And VO.DefaultServer.VPS <> VO.DefaultServer.Server Then
            Server.ServerDefault()

            Using sqlCon As SqlConnection = SQL.OpenConnection
                sqlTrans = sqlCon.BeginTransaction
                Try
                    ' This local check can raise even though the VPS delete already committed, for
                    ' example when only the local row has status 2. The error then reaches the
                    ' caller while the head-office change is kept.
                    If DL.Employee.GetStatusID(sqlCon, sqlTrans, strID) = 2 Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                    Else
                        DL.Employee.DeleteData(sqlCon, sqlTrans, strID)

                        SaveDataStatus(sqlCon, sqlTrans, strID, "HAPUS", usUserApp.UserID, "")

                        sqlTrans.Commit()
                    End If
                Catch ex As Exception
                    sqlTrans.Rollback()
                    Throw ex
                End Try
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Works only on the default server. For each employee row with no attendance-machine entry, it
    ''' builds a minimal VO.Employee from ID, UserIDAttendanceMachine and FullName and inserts it;
    ''' existing entries are left as they are. All inserts share one transaction, so one failure
    ''' undoes them all. When it returns at all it returns True, because errors are rethrown.
    ''' </summary>
    Public Shared Function SyncDataAbsensi() As Boolean
        Dim bolSuccess As Boolean = False

        Server.ServerDefault()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim dtbAll As DataTable
                dtbAll = DL.Employee.ListData(sqlCon, sqlTrans)
                For Each drwRow As DataRow In dtbAll.Rows
                    ' Rows are matched on the employee ID, not on UserIDAttendanceMachine.
                    If Not DL.SolutionX100C.DataExistsAttendance(sqlCon, sqlTrans, drwRow("ID")) Then
                        Dim clsData As New VO.Employee
                        clsData.ID = drwRow("ID")
                        clsData.UserIDAttendanceMachine = drwRow("UserIDAttendanceMachine")
                        clsData.FullName = drwRow("FullName")
                        DL.SolutionX100C.SaveDataAttendance(sqlCon, sqlTrans, True, clsData)
                    End If
                Next

                sqlTrans.Commit()
                bolSuccess = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
        Return bolSuccess
    End Function

    ''' <summary>
    ''' Only the time-of-day parts of both dates are used, so the calendar dates never matter. For
    ''' example, 08:00 to 17:00 with decBreakHours 60 gives 9 minus 60/60, which is 8 hours.
    ''' </summary>
    Public Shared Function CalculateWorkTime(dtmTimeIn As Date, dtmTimeOut As Date, decBreakHours As Decimal) As Decimal
        Dim timeIN As New TimeSpan(dtmTimeIn.Hour, dtmTimeIn.Minute, dtmTimeIn.Second)
        Dim timeOut As New TimeSpan(dtmTimeOut.Hour, dtmTimeOut.Minute, dtmTimeOut.Second)
        Dim timeTotal As TimeSpan = timeOut - timeIN

        ' A time out whose hour is 12 or less drops the break: Nothing makes the decimal 0. So
        ' 08:00 to 12:30 gives 4.5 hours with no deduction, and 12:59 still counts as hour 12.
        If dtmTimeOut.Hour <= 12 Then decBreakHours = Nothing

        ' The break is divided by 60, so it is taken as minutes; for example, 30 takes off 0.5
        ' hours. A zero or negative break deducts nothing.
        Return timeTotal.TotalHours - IIf(decBreakHours > 0, decBreakHours / 60, 0)
    End Function

    ''' <summary>
    ''' Daily salaries are multiplied by 25 before dividing by 173, and any other type is divided
    ''' directly. For example, a daily salary of 100,000 gives 2,500,000 / 173, about 14,450.87. Any
    ''' other type with 3,460,000 gives 20,000.
    ''' </summary>
    Public Shared Function CalculateSalaryPerHour(enumSalaryType As VO.SalaryType.Values, decSalary As Decimal) As Decimal
        Dim decResult As Decimal
        decResult = Nothing
        If enumSalaryType = VO.SalaryType.Values.Daily Then
            decResult = (decSalary * 25) / 173
        Else
            decResult = decSalary / 173
        End If
        Return decResult
    End Function

    ''' <summary>
    ''' Opens its own VPS connection and transaction and hands them to the overload below. It
    ''' commits only if every employee in the list was written, returns True on success and rethrows
    ''' otherwise.
    ''' </summary>
    Public Shared Function PostDataLocationToHO(clsDataAll As List(Of VO.Employee)) As Boolean
        Dim bolSuccess As Boolean = False

        Server.ServerVPS()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            Try
                PostDataLocationToHO(sqlCon, sqlTrans, clsDataAll)

                sqlTrans.Commit()
                bolSuccess = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
            Return bolSuccess
        End Using
    End Function

    ''' <summary>
    ''' Upserts each employee on the caller's connection and transaction: DataExists decides between
    ''' insert and update. Then the employee's status rows on that server are replaced by the ones
    ''' carried in clsData.EmployeeStatus. It neither commits nor rolls back, so the caller owns the
    ''' transaction and must roll back on the rethrown error.
    ''' </summary>
    Public Shared Sub PostDataLocationToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsDataAll As List(Of VO.Employee))
        Try
            For Each clsData As VO.Employee In clsDataAll
                Dim bolIsExists As Boolean = DL.Employee.DataExists(sqlCon, sqlTrans, clsData.ID)
                DL.Employee.SaveData(sqlCon, sqlTrans, Not bolIsExists, clsData)
                ' Deleting first means the target ends with exactly the status history in the
                ' list, IDs included. An empty EmployeeStatus list leaves the employee with no
                ' status rows.
                DL.Employee.DeleteDataStatus(sqlCon, sqlTrans, clsData.ID)
                For Each clsDataStatus As VO.EmployeeStatus In clsData.EmployeeStatus
                    DL.Employee.SaveDataStatus(sqlCon, sqlTrans, clsDataStatus)
                Next
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Pulls five tables from the VPS and inserts into the default server only what is missing
    ''' there. Employees, classes, salary-type classes and status rows are insert-only, keyed by ID,
    ''' while bio templates are inserted or updated. The reads use no transaction, but all local
    ''' writes share one, so any failure rolls back the whole local import.
    ''' </summary>
    Public Shared Sub SyncDataHOToLocation()
        Dim dtbEmployee As New DataTable
        Dim dtbEmployeeClass As New DataTable
        Dim dtbEmployeeSalaryTypeClass As New DataTable
        Dim dtbEmployeeStatus As New DataTable
        Dim dtbEmployeeBioTemplate As New DataTable

        'Get Data From HO
        Server.ServerVPS()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            ' All five tables are read here and held in memory as DataTables, so the local pass
            ' below works only on the default-server connection.
            dtbEmployee = CollectDataForPostToHO(sqlCon, Nothing)
            dtbEmployeeClass = CollectDataClassForPostToHO(sqlCon, Nothing)
            dtbEmployeeSalaryTypeClass = CollectDataSalaryTypeClassForPostToHO(sqlCon, Nothing)
            dtbEmployeeStatus = CollectDataStatusForPostToHO(sqlCon, Nothing)
            dtbEmployeeBioTemplate = SolutionX100C.CollectDataBioTemplateForPostToHO(sqlCon, Nothing)
        End Using

        'Save Data to Local
        Server.ServerDefault()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                ' Employees that already exist locally are skipped, not updated, so later
                ' head-office edits to them are not pulled by this loop.
                For Each drwRow As DataRow In dtbEmployee.Rows
                    'Cek Data sudah ada..
                    If DL.Employee.DataExists(sqlCon, sqlTrans, drwRow("ID")) Then
                        'kosong
                    Else
                        'Save ke Table Employee
                        Dim clsData As New VO.Employee
                        clsData.ID = drwRow("ID")
                        clsData.UserID = drwRow("UserID")
                        clsData.StaffID = drwRow("StaffID")
                        clsData.UserIDAttendanceMachine = drwRow("UserIDAttendanceMachine")
                        clsData.IdentityCardNumber = drwRow("IdentityCardNumber")
                        clsData.FullName = drwRow("FullName")
                        clsData.PlaceOfBirth = drwRow("PlaceOfBirth")
                        clsData.BirthDate = drwRow("BirthDate")
                        clsData.GenderID = drwRow("GenderID")
                        clsData.BloodTypeID = drwRow("BloodTypeID")
                        clsData.Address = drwRow("Address")
                        clsData.ReligionID = drwRow("ReligionID")
                        clsData.MaritalStatusID = drwRow("MaritalStatusID")
                        clsData.NationalityID = drwRow("NationalityID")
                        clsData.SalaryTypeID = drwRow("SalaryTypeID")
                        clsData.Salary = drwRow("Salary")
                        clsData.SalaryPerHour = drwRow("SalaryPerHour")
                        clsData.NumberOfLeaves = drwRow("NumberOfLeaves")
                        clsData.PhoneNumber = drwRow("PhoneNumber")
                        clsData.JoinDate = drwRow("JoinDate")
                        clsData.TimeIn = drwRow("TimeIn")
                        clsData.TimeOut = drwRow("TimeOut")
                        clsData.WorkHours = drwRow("WorkHours")
                        clsData.BreakHours = drwRow("BreakHours")
                        clsData.Remarks = drwRow("Remarks")
                        clsData.StatusID = drwRow("StatusID")
                        clsData.CreatedBy = drwRow("CreatedBy")
                        clsData.CreatedDate = drwRow("CreatedDate")
                        clsData.LogBy = drwRow("LogBy")
                        clsData.LogDate = drwRow("LogDate")
                        clsData.LogInc = drwRow("LogInc")
                        clsData.NumberOfDependents = drwRow("NumberOfDependents")
                        clsData.Position = drwRow("Position")
                        clsData.Department = drwRow("Department")
                        clsData.ClassID = drwRow("ClassID")
                        clsData.OtherAllowances = drwRow("OtherAllowances")

                        ' SaveDataAll writes both the employee row and an attendance-machine row,
                        ' so each employee new to this server is also registered for attendance.
                        SaveDataAll(sqlCon, sqlTrans, clsData)
                    End If
                Next

                ' Classes, like employees, are copied only when their ID is absent locally.
                For Each drwRow As DataRow In dtbEmployeeClass.Rows
                    'Cek Data sudah ada..
                    If DL.Employee.DataExistsClass(sqlCon, sqlTrans, drwRow("ID")) Then
                        'kosong
                    Else
                        'Save ke Table EmployeeClass
                        Dim clsData As New VO.EmployeeClass
                        clsData.ID = drwRow("ID")
                        clsData.Name = drwRow("Name")
                        clsData.StatusID = drwRow("StatusID")
                        clsData.CreatedBy = drwRow("CreatedBy")
                        clsData.CreatedDate = drwRow("CreatedDate")
                        clsData.LogBy = drwRow("LogBy")
                        clsData.LogDate = drwRow("LogDate")
                        clsData.LogInc = drwRow("LogInc")

                        SaveDataAllClass(sqlCon, sqlTrans, clsData)
                    End If
                Next

                For Each drwRow As DataRow In dtbEmployeeSalaryTypeClass.Rows
                    'Cek Data sudah ada..
                    If DL.Employee.DataExistsSalaryTypeClass(sqlCon, sqlTrans, drwRow("ID")) Then
                        'kosong
                    Else
                        'Save ke Table EmployeeSalaryTypeClass
                        Dim clsData As New VO.EmployeeSalaryTypeClass
                        clsData.ID = drwRow("ID")
                        clsData.SalaryTypeID = drwRow("SalaryTypeID")
                        clsData.EmployeeClassID = drwRow("EmployeeClassID")
                        clsData.Salary = drwRow("Salary")
                        clsData.SalaryPerHour = drwRow("SalaryPerHour")
                        clsData.StatusID = drwRow("StatusID")
                        clsData.CreatedBy = drwRow("CreatedBy")
                        clsData.CreatedDate = drwRow("CreatedDate")
                        clsData.LogBy = drwRow("LogBy")
                        clsData.LogDate = drwRow("LogDate")
                        clsData.LogInc = drwRow("LogInc")

                        SaveDataAllSalaryTypeClass(sqlCon, sqlTrans, clsData)
                    End If
                Next

                ' Status rows keep their head-office IDs, employee IDs and dates.
                For Each drwRow As DataRow In dtbEmployeeStatus.Rows
                    'Cek Data sudah ada..
                    If DL.Employee.DataExistsStatus(sqlCon, sqlTrans, drwRow("ID")) Then
                        'kosong
                    Else
                        'Save ke Table EmployeeStatus
                        Dim clsData As New VO.EmployeeStatus
                        clsData.ID = drwRow("ID")
                        clsData.EmployeeID = drwRow("EmployeeID")
                        clsData.Status = drwRow("Status")
                        clsData.StatusBy = drwRow("StatusBy")
                        clsData.StatusDate = drwRow("StatusDate")
                        clsData.Remarks = drwRow("Remarks")

                        SaveDataAllStatus(sqlCon, sqlTrans, clsData)
                    End If
                Next

                ' Bio templates are matched on user_pin, bio_type, version, template_no and
                ' template_no_index rather than on ID. A match is updated and a miss is inserted.
                For Each drwRow As DataRow In dtbEmployeeBioTemplate.Rows
                    'Cek Data sudah ada..
                    Dim bolIsExists As Boolean = DL.SolutionX100C.DataExistsBioTemplate(sqlCon, sqlTrans, drwRow("user_pin"), drwRow("bio_type"), drwRow("version"), drwRow("template_no"), drwRow("template_no_index"))

                    'Save ke Table EmployeeBioTemplate
                    Dim clsData As New VO.BioTemplate
                    ' DBNull columns get defaults here: 0 for ID, an empty string for text, Now
                    ' for create_time and Nothing for the rest. user_id and user_pin are copied
                    ' without a DBNull check.
                    clsData.ID = IIf(IsDBNull(drwRow("ID")) = True, 0, drwRow("ID"))
                    clsData.UserID = drwRow("user_id")
                    clsData.UserPin = drwRow("user_pin")
                    clsData.CreateOperator = IIf(IsDBNull(drwRow("create_operator")) = True, "", drwRow("create_operator"))
                    clsData.CreateTime = IIf(IsDBNull(drwRow("create_time")) = True, Now, drwRow("create_time"))
                    clsData.ValidFlag = IIf(IsDBNull(drwRow("valid_flag")) = True, Nothing, drwRow("valid_flag"))
                    clsData.IsDuress = IIf(IsDBNull(drwRow("is_duress")) = True, Nothing, drwRow("is_duress"))
                    clsData.BioType = IIf(IsDBNull(drwRow("bio_type")) = True, Nothing, drwRow("bio_type"))
                    clsData.Version = IIf(IsDBNull(drwRow("version")) = True, "", drwRow("version"))
                    clsData.DataFormat = IIf(IsDBNull(drwRow("data_format")) = True, Nothing, drwRow("data_format"))
                    clsData.TemplateNo = IIf(IsDBNull(drwRow("template_no")) = True, Nothing, drwRow("template_no"))
                    clsData.TemplateNoIndex = IIf(IsDBNull(drwRow("template_no_index")) = True, Nothing, drwRow("template_no_index"))
                    clsData.TemplateData = IIf(IsDBNull(drwRow("Template_Data")) = True, "", drwRow("Template_Data"))
                    clsData.nOldType = IIf(IsDBNull(drwRow("nOldType")) = True, Nothing, drwRow("nOldType"))
                    DL.SolutionX100C.SaveDataBioTemplate(sqlCon, sqlTrans, Not bolIsExists, clsData)
                Next

                ' One commit covers all five loops, so a failure while saving bio templates also
                ' undoes the employees, classes and statuses inserted above.
                sqlTrans.Commit()
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Lists status rows from the default server for the given strAPID, passed to the data layer
    ''' as-is.
    ''' </summary>
    Public Shared Function ListDataStatus(strAPID As String) As DataTable
        Server.ServerDefault()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            Return DL.Employee.ListDataStatus(sqlCon, Nothing, strAPID)
        End Using
    End Function

    Public Shared Function ListDataStatusForPostData(dtmLastPostDate As Date) As DataTable
        Server.ServerDefault()

        Using sqlCon As SqlConnection = SQL.OpenConnection
            Return DL.Employee.ListDataStatusForPostData(sqlCon, Nothing, dtmLastPostDate)
        End Using
    End Function

    ''' <summary>
    ''' Numbers the new status row as the employee ID, a dash and the next sequence value, padded to
    ''' three digits. With a current maximum of 4 for employee E01, the ID becomes E01-005, and a
    ''' maximum of 999 gives E01-1000. The maximum is read through the caller's transaction, and
    ''' StatusDate comes from the local clock.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strEmployeeID As String, strStatus As String, strStatusBy As String, strRemarks As String)
        Dim strID As String = strEmployeeID & "-" & Format(DL.Employee.GetMaxIDStatus(sqlCon, sqlTrans, strEmployeeID) + 1, "000")

        Dim clsData As New VO.EmployeeStatus
        clsData.ID = strID
        clsData.EmployeeID = strEmployeeID
        clsData.Status = strStatus
        clsData.StatusBy = strStatusBy
        clsData.StatusDate = Now
        clsData.Remarks = strRemarks
        DL.Employee.SaveDataStatus(sqlCon, sqlTrans, clsData)
    End Sub

    ''' <summary>
    ''' These wrappers pass the caller's connection and transaction straight to DL.Employee. They
    ''' never open, commit or roll back anything themselves.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Return DL.Employee.CollectDataForPostToHO(sqlCon, sqlTrans)
    End Function

    ''' <summary>
    ''' Clears bio templates through DL.Employee.DeleteDataAllBioTemplate. No key is passed along.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        DL.Employee.DeleteDataAllBioTemplate(sqlCon, sqlTrans)
    End Sub

    ''' <summary>
    ''' Unlike SaveData, this writes the employee without generating IDs or logging a status. It
    ''' always registers the attendance row as new (True), so the employee should not yet exist on
    ''' the target.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.Employee)
        DL.Employee.SaveDataAll(sqlCon, sqlTrans, clsData)

        'SOLUTION X100C
        DL.SolutionX100C.SaveDataAttendance(sqlCon, sqlTrans, True, clsData)
    End Sub

    Public Shared Function CollectDataClassForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Return DL.Employee.CollectDataClassForPostToHO(sqlCon, sqlTrans)
    End Function

    Public Shared Sub DeleteDataAllClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        DL.Employee.DeleteDataAllClass(sqlCon, sqlTrans)
    End Sub

    ''' <summary>
    ''' Saves the class as received, its ID included.
    ''' </summary>
    Public Shared Sub SaveDataAllClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.EmployeeClass)
        DL.Employee.SaveDataAllClass(sqlCon, sqlTrans, clsData)
    End Sub

    Public Shared Function CollectDataSalaryTypeClassForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Return DL.Employee.CollectDataSalaryTypeClassForPostToHO(sqlCon, sqlTrans)
    End Function

    Public Shared Sub DeleteDataAllSalaryTypeClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        DL.Employee.DeleteDataAllSalaryTypeClass(sqlCon, sqlTrans)
    End Sub

    ''' <summary>
    ''' Saves the salary-type class as received, its ID included.
    ''' </summary>
    Public Shared Sub SaveDataAllSalaryTypeClass(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.EmployeeSalaryTypeClass)
        DL.Employee.SaveDataAllSalaryTypeClass(sqlCon, sqlTrans, clsData)
    End Sub


    Public Shared Function CollectDataStatusForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Return DL.Employee.CollectDataStatusForPostToHO(sqlCon, sqlTrans)
    End Function

    Public Shared Sub DeleteDataAllStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        DL.Employee.DeleteDataAllStatus(sqlCon, sqlTrans)
    End Sub

    ''' <summary>
    ''' Writes a status row exactly as given, ID included, unlike SaveDataStatus, which numbers the
    ''' ID itself.
    ''' </summary>
    Public Shared Sub SaveDataAllStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.EmployeeStatus)
        DL.Employee.SaveDataAllStatus(sqlCon, sqlTrans, clsData)
    End Sub

End Class
End Namespace
