Imports ERPSLib

''' <summary>
''' Employees: written at head office first, then at the location; the salary and work-hour
''' setup, the status history, the calculations, and the copies between head office and location.
''' </summary>
Public Class EmployeeTests
    Implements IClassFixture(Of HeadOfficeAndLocation)

    ''' <summary>
    ''' Fixture holding both databases, shared by the tests in this class.
    ''' </summary>
    Private ReadOnly fx As HeadOfficeAndLocation

    Public Sub New(fx As HeadOfficeAndLocation)
        Me.fx = fx
        ' Each test starts on the location database; the sync test switches to the head office and
        ' back.
        fx.Location.Use()
    End Sub

    ''' <summary>
    ''' Filters a list table to the rows whose ID column equals strID.
    ''' </summary>
    Private Shared Function Rows(dt As DataTable, strID As String) As DataRow()
        Return ReferenceMasterTests.Rows(dt, "ID", strID)
    End Function

    <Fact>
    Public Sub Employee_IsSavedAtBothServers_SetUp_AndDeletedOnce()
        ' Seeds a location-only row in today's yyMMdd ID series before the save.
        fx.Location.Execute("INSERT INTO mstEmployee (ID, FullName) VALUES ('" & Format(Now, "yyMMdd") & "500', 'LAMA')")
        Dim clsData As VO.Employee = HeadOfficeAndLocation.NewEmployee("BUDI")
        Dim strID As String = BL.Employee.SaveData(True, clsData)
        ' The new ID starts with today's yyMMdd. The name is written to mstEmployee and to
        ' USERINFO, keyed by BADGENUMBER, at both servers.
        Assert.StartsWith(Format(Now, "yyMMdd"), strID)
        Assert.Equal("BUDI", CStr(fx.HeadOffice.Scalar("SELECT FullName FROM mstEmployee WHERE ID='" & strID & "'")))
        Assert.Equal("BUDI", CStr(fx.Location.Scalar("SELECT FullName FROM mstEmployee WHERE ID='" & strID & "'")))
        Assert.Equal("BUDI", CStr(fx.HeadOffice.Scalar("SELECT NAME FROM solution_x100c.dbo.USERINFO WHERE BADGENUMBER='" & strID & "'")))
        Assert.Equal("BUDI", CStr(fx.Location.Scalar("SELECT NAME FROM solution_x100c.dbo.USERINFO WHERE BADGENUMBER='" & strID & "'")))

        clsData.Salary = 100000
        ' The hourly rate is derived from the daily salary before SetupSalary stores both values.
        clsData.SalaryPerHour = BL.Employee.CalculateSalaryPerHour(VO.SalaryType.Values.Daily, clsData.Salary)
        BL.Employee.SetupSalary(clsData)
        clsData.BreakHours = 60
        ' 8:00 to 17:00 is 9 hours; the 60-minute break brings it to 8.
        clsData.WorkHours = BL.Employee.CalculateWorkTime(clsData.TimeIn, clsData.TimeOut, clsData.BreakHours)
        BL.Employee.SetupWorkHours(New List(Of VO.Employee) From {clsData})
        ' ListDataHO reads the head office, while ListData below reads the location.
        Assert.Equal("BUDI", CStr(Rows(BL.Employee.ListDataHO(), strID).Single()("FullName")))
        Assert.Equal(100000D, BL.Employee.GetDetail(strID).Salary)
        Assert.Equal("GOLONGAN I", BL.Employee.GetDetail(strID).ClassName)
        Dim drLocation As DataRow = Rows(BL.Employee.ListData(), strID).Single()
        Assert.Equal(8D, CDec(drLocation("WorkHours")))
        Assert.Equal(Math.Round(clsData.SalaryPerHour, 2), Math.Round(CDec(drLocation("SalaryPerHour")), 2))

        BL.Employee.DeleteData(strID)
        ' DeleteData sets status 2 rather than removing the row, and a second delete is refused as
        ' inactive.
        Assert.Equal(2, BL.Employee.GetDetail(strID).StatusID)
        Assert.Equal(2, CInt(Rows(BL.Employee.ListData(), strID).Single()("StatusID")))
        Assert.Contains("tidak aktif", Assert.ThrowsAny(Of Exception)(Sub() BL.Employee.DeleteData(strID)).Message)
        ' One status row is written per action, in order.
        Assert.Equal({"BARU", "SETUP GAJI", "SETUP JAM KERJA", "HAPUS"},
                     BL.Employee.ListDataStatus(strID).Rows.Cast(Of DataRow)().Select(Function(dr) CStr(dr("Status"))))
    End Sub

    <Fact>
    Public Sub CalculateWorkTimeAndSalaryPerHour_FollowTheirWorkedExamples()
        ' A nine-hour span loses the 60-minute break, but the four-hour span stays at 4 even with
        ' the same break.
        Assert.Equal(8D, BL.Employee.CalculateWorkTime(#8:00:00 AM#, #5:00:00 PM#, 60))
        Assert.Equal(4D, BL.Employee.CalculateWorkTime(#8:00:00 AM#, #12:00:00 PM#, 60))
        Assert.Equal(9D, BL.Employee.CalculateWorkTime(#8:00:00 AM#, #5:00:00 PM#, 0))
        ' These pinned values are: daily 100,000 gives 14,450.87 per hour, and salary type 2 with
        ' 3,460,000 gives 20,000.
        Assert.Equal(14450.87D, Math.Round(BL.Employee.CalculateSalaryPerHour(VO.SalaryType.Values.Daily, 100000), 2))
        Assert.Equal(20000D, BL.Employee.CalculateSalaryPerHour(CType(2, VO.SalaryType.Values), 3460000))
    End Sub

    <Fact>
    Public Sub Employee_SavedAtHeadOffice_ReachesTheLocationThroughSync()
        fx.HeadOffice.Use()
        Dim clsData As VO.Employee = HeadOfficeAndLocation.NewEmployee("SITI")
        Dim strID As String = BL.Employee.SaveData(True, clsData)
        BL.Employee.SetupSalary(clsData)
        ' Fingerprint template row at the head office, keyed by user_pin equal to the employee ID.
        fx.HeadOffice.Execute("INSERT INTO solution_x100c.dbo.Biotemplate (user_id, user_pin, bio_type, version, template_no, template_no_index, Template_Data) VALUES (1, '" & strID & "', 1, '10', 0, 0, 'ABC')")
        fx.Location.Use()
        ' Before the sync the location has no row for the new employee.
        Assert.Equal(0D, fx.Location.Scalar("SELECT COUNT(ID) FROM mstEmployee WHERE ID='" & strID & "'"))

        BL.Employee.SyncDataHOToLocation()
        Assert.Equal("SITI", CStr(Rows(BL.Employee.ListData(), strID).Single()("FullName")))
        Assert.Equal("ABC", CStr(fx.Location.Scalar("SELECT Template_Data FROM solution_x100c.dbo.Biotemplate WHERE user_pin='" & strID & "'")))
        ' A second sync adds no duplicate status rows.
        BL.Employee.SyncDataHOToLocation()
        Assert.Equal({"BARU", "SETUP GAJI"}, BL.Employee.ListDataStatus(strID).Rows.Cast(Of DataRow)().Select(Function(dr) CStr(dr("Status"))))

        ' The attendance row is removed at the location so that SyncDataAbsensi has to recreate it
        ' from mstEmployee.
        fx.Location.Execute("DELETE solution_x100c.dbo.USERINFO WHERE BADGENUMBER='" & strID & "'")
        Assert.True(BL.Employee.SyncDataAbsensi())
        Assert.Equal("SITI", CStr(fx.Location.Scalar("SELECT NAME FROM solution_x100c.dbo.USERINFO WHERE BADGENUMBER='" & strID & "'")))
    End Sub

    <Fact>
    Public Sub Employee_SavedAtTheLocation_IsPostedToHeadOffice_WithItsStatusHistory()
        ' Pointing VPS at the location's own folder makes the head-office write land in the
        ' location database; it is then restored.
        fx.Location.VPS = fx.Location.Folder
        fx.Location.Use()
        Dim clsData As VO.Employee = HeadOfficeAndLocation.NewEmployee("AGUS")
        Dim strID As String = BL.Employee.SaveData(True, clsData)
        fx.Location.VPS = fx.HeadOffice.Folder
        fx.Location.Use()
        ' Rows saved in the last minute are listed for posting, with their status history, while
        ' the head office still has none.
        Assert.Single(Rows(BL.Employee.ListDataForPostData(Now.AddMinutes(-1)), strID))
        Assert.Equal({"BARU"}, BL.Employee.ListDataStatusForPostData(Now.AddMinutes(-1)).Rows.Cast(Of DataRow)().Where(Function(dr) CStr(dr("EmployeeID")) = strID).Select(Function(dr) CStr(dr("Status"))))
        Assert.Equal(0D, fx.HeadOffice.Scalar("SELECT COUNT(ID) FROM mstEmployee WHERE ID='" & strID & "'"))

        ' PostDataLocationToHO takes status rows from each VO, so the "BARU" row is added before
        ' posting.
        clsData.EmployeeStatus.Add(New VO.EmployeeStatus With {.ID = strID & "-001", .EmployeeID = strID, .Status = "BARU", .StatusBy = "TESTER", .StatusDate = Now, .Remarks = ""})
        Assert.True(BL.Employee.PostDataLocationToHO(New List(Of VO.Employee) From {clsData}))
        Assert.Equal("AGUS", CStr(fx.HeadOffice.Scalar("SELECT FullName FROM mstEmployee WHERE ID='" & strID & "'")))
        ' Exactly one status row arrives at the head office.
        Assert.Equal(1D, fx.HeadOffice.Scalar("SELECT COUNT(ID) FROM mstEmployeeStatus WHERE EmployeeID='" & strID & "'"))
    End Sub
End Class
