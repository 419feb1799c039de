' Turns raw check-in/check-out machine records into saved attendance records, and reads those
' records back. CalculateAttendance opens one connection and transaction and loads the machine
' records for the whole date range. For each employee it deletes the attendance already in that
' range, splits the machine records into normal and overtime check types, and matches each
' selected date to a schedule row. It then passes that day's ordered records to
' SaveEmployeeAttendance, which works out the hours and uses GetNewID for the key, all inside the
' caller's transaction.
Namespace BL
Public Class EmployeeAttendance

    ''' <summary>
    ''' Returns one row per EmployeeID and EmployeeName, with the WorkHours of all attendance rows
    ''' in the range added up into TotalWorkHours.
    ''' </summary>
    Public Shared Function ListDataSummary(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As DataTable
        Server.ServerDefault()

        Using sqlCon = DL.SQL.OpenConnection
            ListDataSummary = DL.EmployeeAttendance.ListData(sqlCon, Nothing, intCompanyID, intProgramID, dtmDateFrom, dtmDateTo)
            Dim dh As New DataSetHelper

            ' The first result is replaced by its grouped form, so the detail rows are dropped
            ' once DataSetHelper has summed them.
            ListDataSummary = dh.SelectGroupByInto("Summary", ListDataSummary, "EmployeeID, EmployeeName, SUM(WorkHours) TotalWorkHours", , "EmployeeID, EmployeeName")
        End Using
    End Function

    Public Shared Function ListData(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As DataTable
        Server.ServerDefault()

        Using sqlCon = DL.SQL.OpenConnection
            ListData = DL.EmployeeAttendance.ListData(sqlCon, Nothing, intCompanyID, intProgramID, dtmDateFrom, dtmDateTo)
        End Using
    End Function

    ''' <summary>
    ''' selectedDate must be in ascending order, because its first and last items become the bounds
    ''' for loading and deleting. An empty list fails on First inside the Try, so it is rolled back
    ''' and rethrown like any other error.
    ''' </summary>
    Public Shared Sub CalculateAttendance(ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal selectedEmployeeID As List(Of String), ByVal selectedDate As List(Of Date))
        Dim strError As String = ""
        Server.ServerDefault()

        Using sqlCon = DL.SQL.OpenConnection
            ' Every delete and insert for every employee runs in this one transaction, so a
            ' failure on any date undoes the whole run.
            Dim sqlTrans = sqlCon.BeginTransaction()

            Try
                Dim dtmFrom As Date = selectedDate.First
                Dim dtmTo As Date = selectedDate(selectedDate.Count - 1)
                Dim dtCheckInOutMachine As DataTable = DL.CheckInOutMachine.ListData(sqlCon, sqlTrans, intCompanyID, intProgramID, dtmFrom, dtmTo)

                For Each employeeID In selectedEmployeeID
                    ' The range is widened to 23:59:59 of the last date. Any attendance already
                    ' stored for this employee in the range is deleted first, so running the
                    ' calculation again replaces the records instead of adding duplicates.
                    Dim dtEmployeeAttendance As DataTable = DL.EmployeeAttendance.ListData(sqlCon, sqlTrans, intCompanyID, intProgramID, dtmFrom.Date, dtmTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59), 0, employeeID)
                    For Each rEmployeeAttendance As DataRow In dtEmployeeAttendance.Rows
                        Call DL.EmployeeAttendance.DeleteDataPure(sqlCon, sqlTrans, rEmployeeAttendance("ID"))
                    Next


                    ' The normal table keeps every check type except the two "LEMBUR" entries. A
                    ' row with any other type name ends up in both this table and the overtime
                    ' table below.
                    Dim dtCheckInOutMachineNormal As DataTable = dtCheckInOutMachine.Clone
                    For Each rCheckInOutMachine As DataRow In dtCheckInOutMachine.Rows
                        If rCheckInOutMachine("CheckTypeName") <> "LEMBUR - MASUK" And rCheckInOutMachine("CheckTypeName") <> "LEMBUR - KELUAR" Then
                            dtCheckInOutMachineNormal.ImportRow(rCheckInOutMachine)
                        End If
                    Next
                    ' The overtime table leaves out only the plain "MASUK" and "KELUAR" types.
                    Dim dtCheckInOutMachineLembur As DataTable = dtCheckInOutMachine.Clone
                    For Each rCheckInOutMachine As DataRow In dtCheckInOutMachine.Rows
                        If rCheckInOutMachine("CheckTypeName") <> "MASUK" And rCheckInOutMachine("CheckTypeName") <> "KELUAR" Then
                            dtCheckInOutMachineLembur.ImportRow(rCheckInOutMachine)
                        End If
                    Next

                    Dim dtEmployeeSchedule As DataTable = DL.EmployeeSchedule.ListDataDetailByEmployee(sqlCon, sqlTrans, employeeID)
                    For Each tmpDate As Date In selectedDate
                        ' Holds the date being processed, so the catch block can show which day
                        ' failed.
                        strError = tmpDate.ToString("yyyy MMMM dd")

                        ' Only finds schedule rows whose period covers the whole day, from
                        ' midnight to 23:59:59. Dates with no such row are skipped. Dates are put
                        ' into the filter text with their default ToString format.
                        Dim drEmployeeSchedule() As DataRow = dtEmployeeSchedule.Select("'" & tmpDate.Date & "'>=PeriodFrom AND '" & tmpDate.Date.AddHours(23).AddMinutes(59).AddSeconds(59) & "'<=PeriodTo")
                        If drEmployeeSchedule.Length = 0 Then
                            Continue For
                        End If

                        ' Sorting by CheckTime ascending makes the first row the time in and the
                        ' last row the time out. A day needs at least two records to produce
                        ' attendance.
                        Dim drCheckInOutMachineLembur() As DataRow = dtCheckInOutMachineNormal.Select("EmployeeID='" & employeeID & "' AND CheckTime>='" & tmpDate.Date & "' AND CheckTime<='" & tmpDate.Date.AddHours(23).AddMinutes(59).AddSeconds(59) & "'", "CheckTime ASC")
                        If drCheckInOutMachineLembur.Length <= 1 Then
                            Continue For
                        End If
                        Call SaveEmployeeAttendance(sqlCon, sqlTrans, intProgramID, intCompanyID, employeeID, drCheckInOutMachineLembur, drEmployeeSchedule, VO.EmployeeAttendance.AttendanceTypeValue.NORMAL)
                    Next

                    For Each tmpDate As Date In selectedDate
                        ' In this overtime pass the filter is reversed: it takes schedule rows
                        ' whose period lies inside the day, not rows that cover it.
                        Dim drEmployeeSchedule2() As DataRow = dtEmployeeSchedule.Select("PeriodFrom>='" & tmpDate.Date & "' AND PeriodTo<='" & tmpDate.Date.AddHours(23).AddMinutes(59).AddSeconds(59) & "'")
                        If drEmployeeSchedule2.Length = 0 Then
                            Continue For
                        End If

                        Dim drCheckInOutMachineLembur2() As DataRow = dtCheckInOutMachineLembur.Select("EmployeeID='" & employeeID & "' AND CheckTime>='" & tmpDate.Date & "' AND CheckTime<='" & tmpDate.Date.AddHours(23).AddMinutes(59).AddSeconds(59) & "'", "CheckTime ASC")
                        If drCheckInOutMachineLembur2.Length <= 1 Then
                            Continue For
                        End If
                        Call SaveEmployeeAttendance(sqlCon, sqlTrans, intProgramID, intCompanyID, employeeID, drCheckInOutMachineLembur2, drEmployeeSchedule2, VO.EmployeeAttendance.AttendanceTypeValue.LEMBUR)
                    Next
                Next

                ' Commits only after all employees and dates are done.
                sqlTrans.Commit()
            Catch ex As Exception
                ' Shows the last date that was being processed before rolling back, then passes
                ' the error on to the caller.
                MsgBox(strError)

                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Builds the key as "AE" + employee ID + "-" + time in and time out as yyyyMMddHHmmss + "-" +
    ''' company initial + "-" + program ID padded to two digits + "-". It then adds GetMaxID for
    ''' that prefix plus one, padded to four digits. For example, program 7 gives "07", and if
    ''' nothing matches the prefix yet (max 0) the key ends in "0001".
    ''' </summary>
    Public Shared Function GetNewID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal dtmTransDate As Date, ByVal dtmTransDate2 As Date, ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal strEmployeeID As String) As String
        Dim goCompany As VO.Company = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)
        GetNewID = "AE" & strEmployeeID & "-" & Format(dtmTransDate, "yyyyMMddHHmmss") & "-" & Format(dtmTransDate2, "yyyyMMddHHmmss") & "-" & goCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-"
        GetNewID = GetNewID & Format(DL.EmployeeAttendance.GetMaxID(sqlCon, sqlTrans, GetNewID) + 1, "0000")
    End Function

    ''' <summary>
    ''' drAttendanceDate must be sorted by CheckTime and contain at least one row. Only the first
    ''' schedule row is used.
    ''' </summary>
    Public Shared Sub SaveEmployeeAttendance(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal strEmployeeID As String, ByVal drAttendanceDate() As DataRow, ByVal drEmployeeSchedule() As DataRow, ByVal enumAttendanceType As VO.EmployeeAttendance.AttendanceTypeValue)
        Dim bolRoundHour As Boolean = False

        Dim dtmTimeIn As Date = CDate(drAttendanceDate.First.Item("CheckTime"))
        Dim dtmTimeOut As Date = CDate(drAttendanceDate.Last.Item("CheckTime"))
        Dim dtmScheduleTimeIn As Date = drEmployeeSchedule.First.Item("TimeIn")
        Dim dtmScheduleTimeOut As Date = drEmployeeSchedule.First.Item("TimeOut")
        ' The latest on-time arrival is the schedule's TimeIn plus Tolerances minutes. For
        ' example, 08:00 with a tolerance of 15 gives 08:15:00.
        Dim dtmToleranceScheduleTimeIn As Date = dtmScheduleTimeIn.AddMinutes(drEmployeeSchedule.First.Item("Tolerances"))
        ' By default the hours run from the scheduled clock times placed on the actual in and out
        ' dates, so an early arrival or a late departure adds nothing.
        Dim dtmHourTimeIn As Date = dtmTimeIn.Date.AddHours(dtmScheduleTimeIn.Hour).AddMinutes(dtmScheduleTimeIn.Minute()).AddSeconds(dtmScheduleTimeIn.Second)
        Dim dtmHourTimeOut As Date = dtmTimeOut.Date.AddHours(dtmScheduleTimeOut.Hour).AddMinutes(dtmScheduleTimeOut.Minute()).AddSeconds(dtmScheduleTimeOut.Second)

        ' Times are compared as fixed-width "HHmmss" strings, so the date part is ignored. An
        ' arrival exactly at the tolerance limit (081500 against 081500) counts as late. A late
        ' arrival switches both ends to the actual punch times.
        If enumAttendanceType = VO.EmployeeAttendance.AttendanceTypeValue.NORMAL Then
            'HITUNG JAM KERJA
            If Format(dtmTimeIn, "HHmmss") >= Format(dtmToleranceScheduleTimeIn, "HHmmss") Then
                dtmHourTimeIn = dtmTimeIn
                dtmHourTimeOut = dtmTimeOut
                bolRoundHour = True

            End If
            ' Leaving before the scheduled TimeOut clock time uses the actual time out and also
            ' switches to calculated hours.
            If Format(dtmTimeOut, "HHmmss") < Format(dtmScheduleTimeOut, "HHmmss") Then
                dtmHourTimeOut = dtmTimeOut
                bolRoundHour = True

            End If

        ElseIf enumAttendanceType = VO.EmployeeAttendance.AttendanceTypeValue.LEMBUR Then
            'HITUNG JAM KERJA
            dtmHourTimeIn = dtmTimeIn
            ' Overtime always counts the actual first and last punch.
            dtmHourTimeOut = dtmTimeOut
            bolRoundHour = True
        End If

        ' Scheduled WorkHours apply only when the employee is on time on both ends. Otherwise, and
        ' for every overtime record, the hours are calculated from the schedule-adjusted in and
        ' out times and BreakHours.
        Dim dblWorkHours As Decimal = drEmployeeSchedule.First.Item("WorkHours")
        If bolRoundHour = True Then
            dblWorkHours = BL.Employee.CalculateWorkTime(dtmHourTimeIn, dtmHourTimeOut, drEmployeeSchedule.First.Item("BreakHours"))
        End If

        'ISI DATA ABSENSI
        Dim clsData As New VO.EmployeeAttendance

        clsData.ID = GetNewID(sqlCon, sqlTrans, dtmTimeIn, dtmTimeOut, intCompanyID, intProgramID, strEmployeeID)
        clsData.ProgramID = intProgramID
        clsData.CompanyID = intCompanyID
        ' The record is filed under the date of the time in, even when the time out falls on the
        ' next day.
        clsData.TransactionDate = dtmTimeIn.Date
        clsData.AttendanceType = enumAttendanceType.ToString
        clsData.EmployeeID = strEmployeeID
        clsData.TimeIn = dtmTimeIn
        clsData.TimeOut = dtmTimeOut
        clsData.WorkHours = dblWorkHours
        clsData.StatusID = 3
        clsData.LogBy = UI.usUserApp.UserID
        clsData.Remarks = ""

        'SIMPAN KEHADIRAN KHUSUS
        Call DL.EmployeeAttendance.SaveData(sqlCon, sqlTrans, clsData)

    End Sub

    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        CollectDataForPost = DL.EmployeeAttendance.CollectDataForPost(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, enumSyncType)
    End Function

    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal clsData As VO.EmployeeAttendance)
        ' A record flagged by IsEditHO is left as it is. Otherwise the stored row is deleted and
        ' the incoming data is saved in its place.
        If DL.EmployeeAttendance.IsEditHO(sqlCon, sqlTrans, clsData.ID) = False Then
            Call DL.EmployeeAttendance.DeleteData(sqlCon, sqlTrans, clsData.ID)
            Call DL.EmployeeAttendance.SaveDataAll(sqlCon, sqlTrans, clsData)
        End If
    End Sub
    ''' <summary>
    ''' Sets the posted flag for a single attendance ID.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal strID As String, ByVal bolValue As Boolean)
        Call DL.EmployeeAttendance.SetIsPostedHO(sqlCon, sqlTrans, strID, bolValue)
    End Sub

    ''' <summary>
    ''' Sets the posted flag for every record that matches the program, company and date range in
    ''' the DL layer.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolValue As Boolean)
        Call DL.EmployeeAttendance.SetIsPostedHO(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, bolValue)
    End Sub

End Class
End Namespace
