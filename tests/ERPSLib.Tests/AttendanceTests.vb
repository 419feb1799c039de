Imports ERPSLib

''' <summary>
''' The attendance machine, schedules, the company calendar, attendance and the post log, with the
''' employees written at head office and location.
''' </summary>
Public Class AttendanceTests
    Implements IClassFixture(Of HeadOfficeAndLocation)

    ''' <summary>
    ''' Shared by every test in the class: one head-office database and one location database. Tests
    ''' write to them without clearing anything, so each test uses its own employees, days or IDs.
    ''' </summary>
    Private ReadOnly fx As HeadOfficeAndLocation
    ''' <summary>
    ''' These are days in the past, fixed once for the whole class. Today is midnight, so AddHours
    ''' below gives clock times; for example, AddHours(7.75) is 07:45 on that day.
    ''' </summary>
    Private Shared ReadOnly dtmDay1 As Date = Today.AddDays(-3)
    Private Shared ReadOnly dtmDay2 As Date = Today.AddDays(-2)

    ''' <summary>
    ''' xUnit builds the class anew for each test. The constructor points the library's Shared
    ''' server settings back at the location database, which the BL calls below use by default.
    ''' </summary>
    Public Sub New(fx As HeadOfficeAndLocation)
        Me.fx = fx
        fx.Location.Use()
    End Sub

    ''' <summary>
    ''' Builds a draft schedule dated dtmDay1, 08:00 to 17:00 with 8 work hours, a BreakHours of 60
    ''' and a Tolerances of 10. It adds one detail row per employee ID, running from dtmDay1 to a
    ''' far-off end date. ID and TransactionNumber are empty so that SaveData(True, ...) numbers the
    ''' schedule.
    ''' </summary>
    Private Shared Function NewSchedule(ParamArray arrEmployeeIDs() As String) As VO.EmployeeSchedule
        Dim clsData As New VO.EmployeeSchedule With {.ID = "", .TransactionNumber = "", .TransactionDate = dtmDay1, .CompanyID = 2, .ProgramID = 1,
            .TimeIn = dtmDay1.AddHours(8), .TimeOut = dtmDay1.AddHours(17), .WorkHours = 8, .BreakHours = 60, .Tolerances = 10, .StatusID = VO.Status.Values.Draft, .Remarks = "",
            .LogBy = "TESTER", .Save = VO.Save.Action.SaveAsDraft}
        For Each strID In arrEmployeeIDs
            clsData.Detail.Add(New VO.EmployeeScheduleDet With {.EmployeeID = strID, .EmployeeName = strID, .PeriodFrom = dtmDay1, .PeriodTo = #1/1/3000#, .Remarks = ""})
        Next
        Return clsData
    End Function

    Private Sub Punch(strEmployeeID As String, dtmTime As Date, strType As String)
        Dim intUserID As Integer = CInt(fx.Location.Scalar("SELECT USERID FROM solution_x100c.dbo.USERINFO WHERE BADGENUMBER='" & strEmployeeID & "'"))
        fx.Location.Execute("INSERT INTO solution_x100c.dbo.CHECKINOUT (USERID, CHECKTIME, CHECKTYPE) VALUES (" & intUserID & ", '" & dtmTime.ToString("yyyy-MM-dd HH:mm:ss.fff") & "', '" & strType & "')")
    End Sub

    <Fact>
    Public Sub Punches_ArePostedFromTheMachine_ThenCalculatedIntoAttendance()
        ' Two new employees, saved in this order: ANI's ID is first in arrIDs and BAYU's is
        ' second.
        Dim arrIDs() As String = {BL.Employee.SaveData(True, HeadOfficeAndLocation.NewEmployee("ANI")), BL.Employee.SaveData(True, HeadOfficeAndLocation.NewEmployee("BAYU"))}
        For Each strID In arrIDs
            For Each dtmDay In {dtmDay1, dtmDay2}
                ' Each employee punches in and out on both days. The in-punch is 07:45, except
                ' BAYU on day two at 08:30, and the out-punch is 17:05.
                Punch(strID, dtmDay.AddHours(If(strID = arrIDs(1) AndAlso dtmDay = dtmDay2, 8.5, 7.75)), "I")
                Punch(strID, dtmDay.AddHours(17).AddMinutes(5), "O")
            Next
        Next
        ' An extra in-punch for ANI on the following day lies outside the posted range. It must
        ' not show up in the 8 rows or the two dates checked below.
        Punch(arrIDs(0), dtmDay2.AddDays(1).AddHours(8), "I")

        BL.Employee.ListDataHO()
        ' Posting moves machine punches for the date range into the library's punch table. It runs
        ' twice, and the count of 8 (2 employees × 2 days × in and out) shows that the second run
        ' adds no duplicates.
        Assert.True(BL.CheckInOutMachine.PostData(dtmDay1, dtmDay2))
        BL.CheckInOutMachine.PostData(dtmDay1, dtmDay2)
        Dim dtPunches As DataTable = BL.CheckInOutMachine.ListData(2, 1, dtmDay1, dtmDay2)
        Assert.Equal(8, dtPunches.Rows.Count)
        ' The first two rows carry the in and out type names, in that order.
        Assert.Equal({"MASUK", "KELUAR"}, dtPunches.Rows.Cast(Of DataRow)().Take(2).Select(Function(dr) CStr(dr("CheckTypeName"))))
        ' Grouping by date yields just the two posted days; the day-three punch from above is
        ' absent.
        Assert.Equal({dtmDay1, dtmDay2}, BL.CheckInOutMachine.ListDataGroupByDate(2, 1).Rows.Cast(Of DataRow)().Select(Function(dr) CDate(dr("CheckTime"))))

        BL.EmployeeSchedule.SaveData(True, NewSchedule(arrIDs))
        ' The expected hours fit counting from the later of the in-punch and 08:00 up to the
        ' out-punch, less the 60 break minutes, capped at 8. ANI's 07:45–17:05 becomes
        ' 08:00–17:05, which is 9.08 less 1 = 8.08, capped to 8. BAYU's 08:30–17:05 is 8.58 less 1
        ' = 7.58.
        BL.EmployeeAttendance.CalculateAttendance(1, 2, arrIDs.ToList(), New List(Of Date) From {dtmDay1, dtmDay2})
        Dim dtAttendance As DataTable = BL.EmployeeAttendance.ListData(2, 1, dtmDay1, dtmDay2)
        ' Rows are sorted by employee and then by date, so the four figures line up as ANI day 1,
        ' ANI day 2, BAYU day 1, BAYU day 2. WorkHours is rounded to 2 places so it compares equal
        ' to 7.58.
        Assert.Equal({8D, 8D, 8D, 7.58D}, dtAttendance.Rows.Cast(Of DataRow)().OrderBy(Function(dr) CStr(dr("EmployeeID"))).ThenBy(Function(dr) CDate(dr("TransactionDate"))).Select(Function(dr) Math.Round(CDec(dr("WorkHours")), 2)))
        Dim dtSummary As DataTable = BL.EmployeeAttendance.ListDataSummary(2, 1, dtmDay1, dtmDay2)
        ' The summary has one row per employee, with hours summed over the period: 8 + 8 = 16 and
        ' 8 + 7.58 = 15.58.
        Assert.Equal({16D, 15.58D}, dtSummary.Rows.Cast(Of DataRow)().Select(Function(dr) Math.Round(CDec(dr("TotalWorkHours")), 2)))
        Assert.Equal({"ANI", "BAYU"}, dtSummary.Rows.Cast(Of DataRow)().Select(Function(dr) CStr(dr("EmployeeName"))))

        ' Calculating the same employees and days again still leaves 4 rows, so a recalculation
        ' replaces the earlier rows instead of adding to them.
        BL.EmployeeAttendance.CalculateAttendance(1, 2, arrIDs.ToList(), New List(Of Date) From {dtmDay1, dtmDay2})
        Assert.Equal(4, BL.EmployeeAttendance.ListData(2, 1, dtmDay1, dtmDay2).Rows.Count)

        Dim dtPost As DataTable
        ' ServerDefault points new connections at the location database set by Use, and ServerVPS
        ' points them at the head-office one in VO.DefaultServer.VPS. The rows are collected on
        ' the first and written on the second.
        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            dtPost = BL.EmployeeAttendance.CollectDataForPost(sqlCon, Nothing, 1, 2, dtmDay1, dtmDay2, VO.PostData.SyncType.LocationToHO)
        End Using
        BL.Server.ServerVPS()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            ' All collected rows are saved at head office in one transaction, committed only after
            ' the loop. If a row throws, the Using disposes the connection with the transaction
            ' uncommitted.
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            For Each dr As DataRow In dtPost.Rows
                BL.EmployeeAttendance.SaveDataAll(sqlCon, sqlTrans, HeadOfficeCopyTests.ToVO("EmployeeAttendance", dr))
            Next
            sqlTrans.Commit()
        End Using
        ' Head office now holds exactly the 4 attendance rows.
        Assert.Equal(4D, fx.HeadOffice.Scalar("SELECT COUNT(ID) FROM traEmployeeAttendance"))
        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            ' Marking the period as posted to head office at the location makes the next
            ' collection empty, so the same rows are not sent twice.
            BL.EmployeeAttendance.SetIsPostedHO(sqlCon, Nothing, 1, 2, dtmDay1, dtmDay2, True)
            Assert.Empty(BL.EmployeeAttendance.CollectDataForPost(sqlCon, Nothing, 1, 2, dtmDay1, dtmDay2, VO.PostData.SyncType.LocationToHO).Rows)
        End Using

        ' A third day for ANI: with the 08:00 punch added earlier, the in-punches are 07:45 and
        ' 08:00 and the out-punch is 16:00.
        Dim dtmDay3 As Date = dtmDay2.AddDays(1)
        Punch(arrIDs(0), dtmDay3.AddHours(7.75), "I")
        Punch(arrIDs(0), dtmDay3.AddHours(16), "O")
        BL.CheckInOutMachine.PostData(dtmDay3, dtmDay3)
        BL.EmployeeAttendance.CalculateAttendance(1, 2, {arrIDs(0)}.ToList(), New List(Of Date) From {dtmDay3})
        ' An early leave is not topped up: 08:00 to 16:00 less the 1-hour break gives 7.
        Assert.Equal(7D, CDec(BL.EmployeeAttendance.ListData(2, 1, dtmDay3, dtmDay3).Rows(0)("WorkHours")))
    End Sub

    <Fact>
    Public Sub Punches_CopiedAsCalculated_RefusePostingAndDeletingTheirPeriod()
        ' CICI's punch falls a week before dtmDay1, away from the days the other tests punch on in
        ' the shared database. It is saved straight through BL, not through the machine table.
        Dim strID As String = BL.Employee.SaveData(True, HeadOfficeAndLocation.NewEmployee("CICI"))
        Dim clsPunch As New VO.CheckInOutMachine With {.CompanyID = 2, .ProgramID = 1, .EmployeeID = strID, .CheckTime = dtmDay1.AddDays(-7).AddHours(8), .CheckType = "I",
            .SensorID = "1", .MemoInfo = "", .WorkCode = "0", .SN = "", .Remarks = "", .LogBy = "TESTER"}
        Dim strPunchID As String = BL.CheckInOutMachine.SaveData(True, clsPunch)
        ' GetDetail reads the saved punch back by the ID that SaveData returned.
        Assert.Equal(strID, BL.CheckInOutMachine.GetDetail(strPunchID).EmployeeID)

        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            ' On the location database, in one transaction, the punch is first collected for
            ' posting and then marked as posted, so a second collection comes back empty.
            Dim dtPost As DataTable = BL.CheckInOutMachine.CollectDataForPost(sqlCon, sqlTrans, 1, 2, clsPunch.CheckTime.Date, clsPunch.CheckTime.Date, VO.PostData.SyncType.LocationToHO)
            Assert.Equal(strPunchID, CStr(dtPost.Rows(0)("ID")))
            BL.CheckInOutMachine.SetIsPostedHO(sqlCon, sqlTrans, 1, 2, clsPunch.CheckTime.Date, clsPunch.CheckTime.Date, True)
            Assert.Empty(BL.CheckInOutMachine.CollectDataForPost(sqlCon, sqlTrans, 1, 2, clsPunch.CheckTime.Date, clsPunch.CheckTime.Date, VO.PostData.SyncType.LocationToHO).Rows)
            ' The same punch is then written again through SaveDataAll with IsCalculated set and
            ' its audit fields filled, giving a row that counts as already calculated for that
            ' day.
            clsPunch.IsCalculated = True
            clsPunch.CalculatedBy = "TESTER"
            clsPunch.CreatedBy = "TESTER"
            clsPunch.CalculatedDate = Now
            clsPunch.CreatedDate = Now
            clsPunch.LogDate = Now
            BL.CheckInOutMachine.SaveDataAll(sqlCon, sqlTrans, clsPunch)
            sqlTrans.Commit()
        End Using

        BL.Server.ServerDefault()
        ' With a calculated punch on that day, three calls are refused with a message containing
        ' Perhitungan Absensi: posting over its time, deleting by punch ID, and deleting by
        ' employee and time.
        Assert.Contains("Perhitungan Absensi", Assert.ThrowsAny(Of Exception)(Function() BL.CheckInOutMachine.PostData(clsPunch.CheckTime, clsPunch.CheckTime)).Message)
        Assert.Contains("Perhitungan Absensi", Assert.ThrowsAny(Of Exception)(Sub() BL.CheckInOutMachine.DeleteData(strPunchID)).Message)
        Assert.Contains("Perhitungan Absensi", Assert.ThrowsAny(Of Exception)(Sub() BL.CheckInOutMachine.DeleteData(strID, clsPunch.CheckTime)).Message)

        ' Nothing is calculated one day earlier, so a punch saved there can be deleted. GetDetail
        ' then returns an object with no ID, because the row is no longer found.
        clsPunch.CheckTime = clsPunch.CheckTime.AddDays(-1)
        Dim strOtherID As String = BL.CheckInOutMachine.SaveData(True, clsPunch)
        BL.CheckInOutMachine.DeleteData(strOtherID)
        Assert.Null(BL.CheckInOutMachine.GetDetail(strOtherID).ID)
    End Sub

    <Fact>
    Public Sub Schedule_IsSubmittedUnsubmittedAndDeleted_AndASubmittedOneIsRefused()
        Dim clsData As VO.EmployeeSchedule = NewSchedule(BL.Employee.SaveData(True, HeadOfficeAndLocation.NewEmployee("DEDI")))
        Dim strID As String = BL.EmployeeSchedule.SaveData(True, clsData)
        ' New schedule numbers are ES, then the yyyyMMdd of the transaction date, then -SJ-01- and
        ' a running part.
        Assert.StartsWith("ES" & Format(dtmDay1, "yyyyMMdd") & "-SJ-01-", strID)
        Assert.Single(BL.EmployeeSchedule.ListDataDetail(strID).Rows)
        ' ListData over that single day includes the new schedule exactly once.
        Assert.Single(ReferenceMasterTests.Rows(BL.EmployeeSchedule.ListData(1, 2, dtmDay1, dtmDay1, 0), "ID", strID))

        ' Submitting sets StatusID 4. After that, delete, edit and a second submit are each
        ' refused, each with its own message text.
        BL.EmployeeSchedule.Submit(strID, "")
        Assert.Equal(4, BL.EmployeeSchedule.GetDetail(strID).StatusID)
        Assert.Contains("telah di submit", Assert.ThrowsAny(Of Exception)(Sub() BL.EmployeeSchedule.DeleteData(strID, "")).Message)
        Assert.Contains("telah di submit", Assert.ThrowsAny(Of Exception)(Function() BL.EmployeeSchedule.SaveData(False, clsData)).Message)
        Assert.Contains("telah SUBMIT", Assert.ThrowsAny(Of Exception)(Function() BL.EmployeeSchedule.Submit(strID, "")).Message)

        ' Unsubmitting reopens the schedule so the delete goes through. The delete only flags
        ' IsDeleted, and a second delete is refused.
        BL.EmployeeSchedule.Unsubmit(strID, "")
        BL.EmployeeSchedule.DeleteData(strID, "")
        Assert.True(BL.EmployeeSchedule.GetDetail(strID).IsDeleted)
        Assert.Contains("sudah pernah dihapus", Assert.ThrowsAny(Of Exception)(Sub() BL.EmployeeSchedule.DeleteData(strID, "")).Message)
        ' The status log holds 4 entries, one each for save, submit, unsubmit and delete.
        Assert.Equal(4, BL.EmployeeSchedule.ListDataStatus(strID).Rows.Count)
    End Sub

    <Fact>
    Public Sub Schedule_EditedWithoutAnEmployee_ReopensHisEarlierPeriod()
        Dim strEmployeeID As String = BL.Employee.SaveData(True, HeadOfficeAndLocation.NewEmployee("FAJAR"))
        ' FAJAR gets a schedule from dtmDay1, then a second one starting dtmDay2. Saving the
        ' second closes the first at dtmDay1, the day before the new start.
        Dim strEarlierID As String = BL.EmployeeSchedule.SaveData(True, NewSchedule(strEmployeeID))
        Dim clsLater As VO.EmployeeSchedule = NewSchedule(strEmployeeID)
        clsLater.Detail(0).PeriodFrom = dtmDay2
        BL.EmployeeSchedule.SaveData(True, clsLater)
        Assert.Equal(dtmDay1, CDate(BL.EmployeeSchedule.ListDataDetail(strEarlierID).Rows(0)("PeriodTo")))

        ' Editing the later schedule so it has no detail rows gives FAJAR's earlier period its
        ' open end date back.
        clsLater.Detail.Clear()
        BL.EmployeeSchedule.SaveData(False, clsLater)
        Assert.Equal(#1/1/3000#, CDate(BL.EmployeeSchedule.ListDataDetail(strEarlierID).Rows(0)("PeriodTo")))
    End Sub

    <Fact>
    Public Sub CompanyCalender_IsSavedOncePerMonth_EditedAndDeleted()
        ' A calendar for one month, with one working day of 8 hours.
        Dim clsData As New VO.CompanyCalender With {.CompanyID = 2, .ProgramID = 1, .Period = #3/1/2026#, .StatusID = VO.Status.Values.Draft, .Remarks = "", .LogBy = "TESTER"}
        clsData.Detail.Add(New VO.CompanyCalenderDet With {.OperationalDate = #3/2/2026#, .DayIndex = 1, .WorkingHours = 8, .Remarks = ""})
        Dim strID As String = BL.CompanyCalender.SaveData(True, clsData)
        ' The ID is SJ-01 plus the yyyyMM of Period, so there is one calendar per month, and a
        ' second new save for the same month is refused.
        Assert.Equal("SJ-01-202603", strID)
        Assert.Contains("sudah ada", Assert.ThrowsAny(Of Exception)(Function() BL.CompanyCalender.SaveData(True, clsData)).Message)

        ' Adding a holiday row and saving as an edit keeps both detail rows in order, with the
        ' holiday second.
        clsData.Detail.Add(New VO.CompanyCalenderDet With {.OperationalDate = #3/3/2026#, .DayIndex = 2, .IsHoliday = True, .Remarks = "LIBUR"})
        BL.CompanyCalender.SaveData(False, clsData)
        Assert.Equal({False, True}, BL.CompanyCalender.ListDataDetail(strID).Rows.Cast(Of DataRow)().Select(Function(dr) CBool(dr("IsHoliday"))))
        ' ListData finds the calendar within its own month but not within the month before.
        Assert.Single(ReferenceMasterTests.Rows(BL.CompanyCalender.ListData(1, 2, #3/1/2026#, #3/31/2026#, 0), "ID", strID))
        Assert.Empty(ReferenceMasterTests.Rows(BL.CompanyCalender.ListData(1, 2, #2/1/2026#, #2/28/2026 12:00:00 PM#, 0), "ID", strID))

        ' After the delete, an edit is refused, and the status log reads new, edit, delete in that
        ' order.
        BL.CompanyCalender.DeleteData(strID, "")
        Assert.Contains("sudah pernah dihapus", Assert.ThrowsAny(Of Exception)(Function() BL.CompanyCalender.SaveData(False, clsData)).Message)
        Assert.Equal({"BARU", "EDIT", "HAPUS"}, BL.CompanyCalender.ListDataStatus(strID).Rows.Cast(Of DataRow)().Select(Function(dr) CStr(dr("Status"))))
    End Sub

    <Fact>
    Public Sub PostData_IsNumberedPerDayProgramCompanyAndModule()
        ' Post log IDs are built from today's yyMMdd, the program as 2 digits, the company as 2,
        ' the module as 3 and a 3-digit counter. Program 1, company 2 and module 39 give
        ' -01-02-039-001, then 002 and 003 for the next saves on the same day with the same keys.
        Dim strID As String = BL.PostData.SaveData(True, New VO.PostData With {.ProgramID = 1, .CompanyID = 2, .ModuleID = 39, .PostDate = Today, .LogBy = "TESTER"})
        Assert.Equal(Format(Now, "yyMMdd") & "-01-02-039-001", strID)
        Assert.Equal(39, BL.PostData.GetDetail(strID).ModuleID)
        Assert.Equal(Format(Now, "yyMMdd") & "-01-02-039-002", BL.PostData.SaveData(True, New VO.PostData With {.ProgramID = 1, .CompanyID = 2, .ModuleID = 39, .PostDate = Today, .LogBy = "TESTER"}))
        Assert.Equal(Format(Now, "yyMMdd") & "-01-02-039-003", BL.PostData.SaveData(True, New VO.PostData With {.ProgramID = 1, .CompanyID = 2, .ModuleID = 39, .PostDate = Today, .LogBy = "TESTER"}))
        ' The count of 3 holds only while no other test in the class writes this log, since they
        ' all share one database.
        Assert.Equal(3, BL.PostData.ListData().Rows.Count)
    End Sub

    <Fact>
    Public Sub BioTemplates_AreCopiedWithTheMachineCalls()
        ' A template row is put into the head office's machine database.
        fx.HeadOffice.Execute("INSERT INTO solution_x100c.dbo.Biotemplate (user_id, user_pin, bio_type, version, template_no, template_no_index, Template_Data) VALUES (7, 'P7', 1, '10', 0, 0, 'XYZ')")
        ' SetServer points the shared settings at head office so the templates can be collected
        ' there. ServerDefault then goes back to the location, where each row is saved with all
        ' its columns in one transaction.
        ERPSLib.BL.Server.SetServer(fx.HeadOffice.Folder, "ERPS", "", "")
        Dim dtBio As DataTable
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            dtBio = BL.SolutionX100C.CollectDataBioTemplateForPostToHO(sqlCon, Nothing)
        End Using
        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            For Each dr As DataRow In dtBio.Rows
                BL.SolutionX100C.SaveDataAllBioTemplate(sqlCon, sqlTrans, New VO.BioTemplate With {.ID = CInt(dr("ID")), .UserID = CInt(dr("user_id")), .UserPin = CStr(dr("user_pin")),
                    .CreateOperator = CStr(dr("create_operator")), .CreateTime = CDate(dr("create_time")), .BioType = CInt(dr("bio_type")), .Version = CStr(dr("version")),
                    .TemplateNo = CInt(dr("template_no")), .TemplateNoIndex = CInt(dr("template_no_index")), .TemplateData = CStr(dr("Template_Data"))})
            Next
            sqlTrans.Commit()
        End Using
        ' The template data has arrived at the location.
        Assert.Equal("XYZ", CStr(fx.Location.Scalar("SELECT Template_Data FROM solution_x100c.dbo.Biotemplate WHERE user_pin='P7'")))

        ' An employee is saved first so the last check can show that clearing templates leaves
        ' employees in place.
        Dim strEmployeeID As String = BL.Employee.SaveData(True, HeadOfficeAndLocation.NewEmployee("GITA"))
        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            ' DeleteDataAllBioTemplate empties the location's template table, leaving 0 rows.
            BL.SolutionX100C.DeleteDataAllBioTemplate(sqlCon, sqlTrans)
            sqlTrans.Commit()
        End Using
        Assert.Equal(0D, fx.Location.Scalar("SELECT COUNT(ID) FROM solution_x100c.dbo.Biotemplate"))
        Assert.Equal(1D, fx.Location.Scalar("SELECT COUNT(ID) FROM mstEmployee WHERE ID='" & strEmployeeID & "'"))
    End Sub
End Class
