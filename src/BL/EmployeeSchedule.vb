' Runs the business layer for employee schedules. Each public entry point opens a connection after
' Server.ServerVPS, and each write wraps an overload that takes a connection and transaction and
' does the checks and DL calls. After a write commits, it is repeated on a new connection opened
' after Server.ServerDefault, but only when VO.DefaultServer.VPS and VO.DefaultServer.Server
' differ; each database gets its own transaction. Writes first check the header status and deleted
' flag, keep each employee's schedule periods from overlapping by trimming or resetting PeriodTo
' on another schedule row, and append a numbered status record. Submit copies the header's work
' hours onto each listed employee, and Unsubmit restores them from that other row's schedule.
Imports System.Data.SqlClient
Namespace BL
Public Class EmployeeSchedule

    ''' <summary>
    ''' Reads without a transaction, and the Using block disposes the connection once the DL call
    ''' returns; the DL call takes the company ID before the program ID.
    ''' </summary>
    Public Shared Function ListData(ByVal intProgramID As Integer, ByVal intCompanyID As Integer _
                                            , ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal intStatusID As Integer) As DataTable
        Call Server.ServerVPS()
        Using con As SqlConnection = DL.SQL.OpenConnection
            Return DL.EmployeeSchedule.ListData(con, Nothing, intCompanyID, intProgramID, dtmDateFrom, dtmDateTo, intStatusID)
        End Using
    End Function

    ''' <summary>
    ''' The ID joins "ES", the transaction date as yyyyMMdd, the company's CompanyInitial and the
    ''' program as two digits with "-", then adds a four-digit running number one above what
    ''' GetMaxID returns for that prefix. For example, program 7 with a max of 12 ends in
    ''' "-07-0013", and a max of 0 gives "0001". It reads the max on the caller's transaction, so
    ''' the read shares the unit of work with the insert.
    ''' </summary>
    Public Shared Function GetNewID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction _
                             , ByVal dtmTransDate As Date, ByVal intCompanyID As Integer _
                             , ByVal intProgramID As Integer) As String
        Dim clsCompany As VO.Company = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)

        Dim strID As String

        strID = "ES" & Format(dtmTransDate, "yyyyMMdd") & "-" & clsCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-"
        strID &= Format(DL.EmployeeSchedule.GetMaxID(sqlCon, sqlTrans, strID) + 1, "0000")
        Return strID
    End Function
    ''' <summary>
    ''' Saves in one transaction on the first connection; any exception rolls it back and is
    ''' rethrown, so bolSave turns True only after a commit.
    ''' </summary>
    Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.EmployeeSchedule) As String
        Dim sqlTrans As SqlTransaction = Nothing

        Dim bolSave As Boolean = False

        Call Server.ServerVPS()
        Using con As SqlConnection = DL.SQL.OpenConnection
            sqlTrans = con.BeginTransaction
            Try
                Call SaveData(con, sqlTrans, bolNew, clsData)
                sqlTrans.Commit()
                bolSave = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        ' The second pass reuses clsData, whose ID and TransactionNumber the first pass has
        ' already filled, so GetNewID is skipped and both databases receive the same IDs; the two
        ' transactions commit separately.
        If bolSave Then
            If VO.DefaultServer.VPS <> VO.DefaultServer.Server Then
                Call Server.ServerDefault()
                sqlTrans = Nothing
                Using con As SqlConnection = DL.SQL.OpenConnection
                    sqlTrans = con.BeginTransaction
                    Try
                        Call SaveData(con, sqlTrans, bolNew, clsData)
                        sqlTrans.Commit()
                    Catch ex As Exception
                        sqlTrans.Rollback()
                        Throw ex
                    End Try
                End Using
            End If
        End If

        Return clsData.TransactionNumber
    End Function
    ''' <summary>
    ''' Does the save inside the caller's transaction, so any Err.Raise here lets the caller roll
    ''' back everything done so far, including the detail deletion on an edit. Returns the
    ''' TransactionNumber, which for a new record defaults to the generated ID.
    ''' </summary>
    Public Shared Function SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction _
                                    , ByVal bolNew As Boolean, ByVal clsData As VO.EmployeeSchedule) As String
        Dim intStatusID As Integer
        Dim dtbData As DataTable
        Dim intNo As Integer
        If bolNew = True Then
            ' A caller-supplied ID is kept; only a blank one is generated.
            If clsData.ID.Trim = "" Then clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.TransactionDate, clsData.CompanyID, clsData.ProgramID)
            If clsData.TransactionNumber.Trim = "" Then clsData.TransactionNumber = clsData.ID
        Else
            ' On edit, the old detail rows are read before they are deleted. For each of their
            ' employees, the row GetDetailDetail returns then has its PeriodTo reset to
            ' 3000-01-01, and the check loop below trims it again against the new periods.
            dtbData = DL.EmployeeSchedule.ListDataDetail(sqlCon, sqlTrans, clsData.ID)
            Call DL.EmployeeSchedule.DeleteDataDetail(sqlCon, sqlTrans, clsData.ID)
            Dim clsDet As VO.EmployeeScheduleDet
            Dim drRow As DataRow
            For Each drRow In dtbData.Rows
                clsDet = DL.EmployeeSchedule.GetDetailDetail(sqlCon, sqlTrans, clsData.ID, drRow("EmployeeID"))
                If IsNothing(clsDet.ID) = False Then DL.EmployeeSchedule.UpdatePeriodTo(sqlCon, sqlTrans, clsDet.ID, CDate("3000/01/01"))
            Next
        End If

        'Cek Pengeditan
        intStatusID = DL.EmployeeSchedule.GetStatusID(sqlCon, sqlTrans, clsData.ID)
        ' Per the messages, status 5 means approved and 4 means submitted; either blocks the save,
        ' as does a deleted record or a TransactionNumber that DataExists reports for this number
        ' and ID.
        If intStatusID = 5 Then
            Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data telah di approve")
        ElseIf intStatusID = 4 Then
            Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data telah di submit")
        ElseIf DL.EmployeeSchedule.IsDeleted(sqlCon, sqlTrans, clsData.ID) Then
            Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data sudah pernah dihapus")
        ElseIf DL.EmployeeSchedule.DataExists(sqlCon, sqlTrans, clsData.TransactionNumber, clsData.ID) Then
            Err.Raise(515, "", "Tidak dapat disimpan. Nomor " & clsData.TransactionNumber & " sudah ada.")
        End If

        Dim clsDetail As VO.EmployeeScheduleDet
        For Each clsDetail In clsData.Detail
            Dim clsEmp As VO.EmployeeScheduleDet
            clsEmp = DL.EmployeeSchedule.GetDetailDetail(sqlCon, sqlTrans, clsData.ID, clsDetail.EmployeeID)
            If IsNothing(clsEmp.ID) = False Then
                ' The dates are compared as yyyyMMdd strings, which sort like the dates and ignore
                ' the time of day. If the other row starts on or after the new PeriodFrom, the
                ' save is refused; otherwise its PeriodTo becomes the day before, so a new
                ' PeriodFrom on the 15th ends the other row on the 14th.
                If Format(clsEmp.PeriodFrom, "yyyyMMdd") >= Format(clsDetail.PeriodFrom, "yyyyMMdd") Then
                    Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan Karyawan " & clsDetail.EmployeeName & " telah ada ditransaksi dengan period yang lebih besar atau sama dengan tanggal transaksi ini")
                Else
                    Call DL.EmployeeSchedule.UpdatePeriodTo(sqlCon, sqlTrans, clsEmp.ID, clsDetail.PeriodFrom.Date.AddDays(-1))
                End If
            End If
        Next

        ' The header is written only after every detail has passed the period check above.
        Call DL.EmployeeSchedule.SaveData(sqlCon, sqlTrans, bolNew, clsData)
        'Detail
        intNo = 1
        For Each clsDetail In clsData.Detail
            ' Detail IDs are numbered from 001 in list order on every save, so the third detail
            ' gets the header ID plus "-003". On edit the old rows were already deleted above, so
            ' renumbering does not collide.
            clsDetail.ID = clsData.ID & "-" & Format(intNo, "000")
            clsDetail.EmployeeScheduleID = clsData.ID
            Call DL.EmployeeSchedule.SaveDataDetail(sqlCon, sqlTrans, clsDetail)
            intNo += 1
        Next

        ' The status text is BARU for a new record and EDIT otherwise, and the user comes from
        ' UI.usUserApp.
        Call SaveDataStatus(sqlCon, sqlTrans, clsData.ID, IIf(bolNew, "BARU", "EDIT") _
                                             , UI.usUserApp.UserID, clsData.Remarks)

        ' Submitting here runs in the same transaction, so a refused submit also undoes the save.
        If clsData.Save = VO.Save.Action.SaveAndSubmit Then
            Call Submit(sqlCon, sqlTrans, clsData.ID, clsData.Remarks)
        End If
        Return clsData.TransactionNumber
    End Function

    Public Shared Function GetDetail(ByVal strID As String) As VO.EmployeeSchedule
        Call Server.ServerVPS()
        Using con As SqlConnection = DL.SQL.OpenConnection
            Return DL.EmployeeSchedule.GetDetail(con, Nothing, strID)
        End Using
    End Function
    ''' <summary>
    ''' Follows the same two-database pattern as SaveData: the delete is repeated after
    ''' Server.ServerDefault only when the first commit succeeded and the two server values differ.
    ''' </summary>
    Public Shared Sub DeleteData(ByVal strID As String, ByVal strRemarks As String)
        Dim sqlTrans As SqlTransaction
        Dim bolSave As Boolean = False

        Call Server.ServerVPS()
        Using con As SqlConnection = DL.SQL.OpenConnection
            sqlTrans = con.BeginTransaction
            Try
                Call DeleteData(con, sqlTrans, strID, strRemarks)
                sqlTrans.Commit()
                bolSave = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        If bolSave Then
            If VO.DefaultServer.VPS <> VO.DefaultServer.Server Then
                Call Server.ServerDefault()
                Using con As SqlConnection = DL.SQL.OpenConnection
                    sqlTrans = con.BeginTransaction
                    Try
                        Call DeleteData(con, sqlTrans, strID, strRemarks)
                        sqlTrans.Commit()
                        bolSave = True
                    Catch ex As Exception
                        sqlTrans.Rollback()
                        Throw ex
                    End Try
                End Using
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refuses records in status 4 or 5 and records already deleted. Before the delete, each
    ''' employee in the details gets the row GetDetailDetail returns reset to a PeriodTo of
    ''' 3000-01-01, the same step an edit performs; the delete and a HAPUS status record then
    ''' follow.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction _
                                    , ByVal strID As String, ByVal strRemarks As String)

        'Cek Pengeditan
        Dim intStatusID As Integer = DL.EmployeeSchedule.GetStatusID(sqlCon, sqlTrans, strID)
        If intStatusID = 4 Then
            Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah di submit")
        ElseIf intStatusID = 5 Then
            Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah di setujui")
        ElseIf DL.EmployeeSchedule.IsDeleted(sqlCon, sqlTrans, strID) Then
            Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data sudah pernah dihapus")
        End If

        Dim dtbData As DataTable
        dtbData = DL.EmployeeSchedule.ListDataDetail(sqlCon, sqlTrans, strID)
        For Each drRow As DataRow In dtbData.Rows
            Dim clsDet As VO.EmployeeScheduleDet
            clsDet = DL.EmployeeSchedule.GetDetailDetail(sqlCon, sqlTrans, strID, drRow("EmployeeID"))
            If IsNothing(clsDet.ID) = False Then DL.EmployeeSchedule.UpdatePeriodTo(sqlCon, sqlTrans, clsDet.ID, CDate("3000/01/01"))
        Next
        Call DL.EmployeeSchedule.DeleteData(sqlCon, sqlTrans, strID)
        Call SaveDataStatus(sqlCon, sqlTrans, strID, "HAPUS", UI.usUserApp.UserID, strRemarks)
    End Sub

    ''' <summary>
    ''' Returns True only when the first database committed; a failure on the second connection is
    ''' thrown rather than returned.
    ''' </summary>
    Public Shared Function Submit(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim sqlTrans As SqlTransaction
        Dim bolSave As Boolean = False

        Call Server.ServerVPS()
        Using con As SqlConnection = DL.SQL.OpenConnection
            sqlTrans = con.BeginTransaction
            Try
                Call Submit(con, sqlTrans, strID, strRemarks)
                sqlTrans.Commit()
                bolSave = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        If bolSave Then
            If VO.DefaultServer.VPS <> VO.DefaultServer.Server Then
                Call Server.ServerDefault()
                Using con As SqlConnection = DL.SQL.OpenConnection
                    sqlTrans = con.BeginTransaction
                    Try
                        Call Submit(con, sqlTrans, strID, strRemarks)
                        sqlTrans.Commit()
                        bolSave = True
                    Catch ex As Exception
                        sqlTrans.Rollback()
                        Throw ex
                    End Try
                End Using
            End If
        End If
        Return bolSave
    End Function
    ''' <summary>
    ''' Accepts only records that are neither in status 4 or 5 nor deleted.
    ''' </summary>
    Public Shared Sub Submit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction _
                                   , ByVal strID As String, ByVal strRemarks As String)

        Dim bolError As Boolean = False

        Dim intStatusID As Integer = DL.EmployeeSchedule.GetStatusID(sqlCon, sqlTrans, strID)
        If intStatusID = 4 Then
            Err.Raise(515, "", "Data tidak dapat di submit. Dikarenakan status data telah SUBMIT")
        ElseIf intStatusID = 5 Then
            Err.Raise(515, "", "Data tidak dapat di submit. Dikarenakan status data telah APPROVED")
        ElseIf DL.EmployeeSchedule.IsDeleted(sqlCon, sqlTrans, strID) Then
            Err.Raise(515, "", "Data tidak dapat di submit. Dikarenakan data telah dihapus")
        End If

        ' The status change comes before the hours are copied, and both sit in one transaction.
        DL.EmployeeSchedule.Submit(sqlCon, sqlTrans, strID)

        'Ubah jam kerja
        Dim clsData As VO.EmployeeSchedule
        ' Every employee in the detail table receives the header's TimeIn, TimeOut, WorkHours and
        ' BreakHours through DL.Employee.SetupWorkHours. A matching UBAH JAM KERJA entry carrying
        ' the detail row's Remarks is logged through Employee.SaveDataStatus.
        clsData = DL.EmployeeSchedule.GetDetail(sqlCon, sqlTrans, strID)
        Dim dtbDetail As DataTable
        dtbDetail = DL.EmployeeSchedule.ListDataDetail(sqlCon, sqlTrans, strID)
        For Each drDetail As DataRow In dtbDetail.Rows
            Dim clsEmp As VO.Employee
            clsEmp = New VO.Employee
            With clsEmp
                .ID = drDetail("EmployeeID")
                .TimeIn = clsData.TimeIn
                .TimeOut = clsData.TimeOut
                .WorkHours = clsData.WorkHours
                .BreakHours = clsData.BreakHours
                .LogBy = UI.usUserApp.UserID
            End With
            Call DL.Employee.SetupWorkHours(sqlCon, sqlTrans, clsEmp)
            Call Employee.SaveDataStatus(sqlCon, sqlTrans, clsEmp.ID, "UBAH JAM KERJA", clsEmp.LogBy, drDetail("Remarks"))
        Next

        ' The schedule's own SUBMIT record is written last, after all employee updates.
        Call SaveDataStatus(sqlCon, sqlTrans, strID, "SUBMIT", UI.usUserApp.UserID, strRemarks)

    End Sub

    ''' <summary>
    ''' Follows the same two-database pattern as Submit; bolSave reflects only the first commit.
    ''' </summary>
    Public Shared Function Unsubmit(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim sqlTrans As SqlTransaction
        Dim bolSave As Boolean = False

        Call Server.ServerVPS()
        Using con As SqlConnection = DL.SQL.OpenConnection
            sqlTrans = con.BeginTransaction
            Try
                Call Unsubmit(con, sqlTrans, strID, strRemarks)
                sqlTrans.Commit()
                bolSave = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        If bolSave Then
            If VO.DefaultServer.VPS <> VO.DefaultServer.Server Then
                Call Server.ServerDefault()
                Using con As SqlConnection = DL.SQL.OpenConnection
                    sqlTrans = con.BeginTransaction
                    Try
                        Call Unsubmit(con, sqlTrans, strID, strRemarks)
                        sqlTrans.Commit()
                    Catch ex As Exception
                        sqlTrans.Rollback()
                        Throw ex
                    End Try
                End Using
            End If
        End If
        Return bolSave
    End Function
    ''' <summary>
    ''' Refuses only status 3 (DRAFT in its message), status 5 and deleted records, so unlike Submit
    ''' a status-4 record passes. It returns True whenever no refusal is raised.
    ''' </summary>
    Public Shared Function Unsubmit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction _
                               , ByVal strID As String, ByVal strRemarks As String) As Boolean
        'Cek Pengeditan
        Dim intStatusID As Integer = DL.EmployeeSchedule.GetStatusID(sqlCon, sqlTrans, strID)
        If intStatusID = 3 Then
            Err.Raise(515, "", "Data tidak dapat di batal submit. Dikarenakan status data telah DRAFT")
        ElseIf intStatusID = 5 Then
            Err.Raise(515, "", "Data tidak dapat di batal submit. Dikarenakan status data telah APPROVED")
        ElseIf DL.EmployeeSchedule.IsDeleted(sqlCon, sqlTrans, strID) Then
            Err.Raise(515, "", "Data tidak dapat di batal submit. Dikarenakan data telah dihapus")
        End If

        'Ubah jam kerja
        Dim clsData As VO.EmployeeSchedule
        clsData = DL.EmployeeSchedule.GetDetail(sqlCon, sqlTrans, strID)
        Dim dtbDetail As DataTable
        dtbDetail = DL.EmployeeSchedule.ListDataDetail(sqlCon, sqlTrans, strID)
        For Each drDetail As DataRow In dtbDetail.Rows
            Dim clsEmp As VO.EmployeeScheduleDet
            ' For each employee, the row GetDetailDetail returns is taken as the schedule to fall
            ' back to. If its TransactionDate is on or after this schedule's date, the whole
            ' unsubmit is refused; an employee with no such row keeps the hours this schedule set.
            clsEmp = DL.EmployeeSchedule.GetDetailDetail(sqlCon, sqlTrans, strID, drDetail("EmployeeID"))
            If IsNothing(clsEmp.ID) = False Then
                If Format(clsEmp.TransactionDate, "yyyyMMdd") >= Format(clsData.TransactionDate, "yyyyMMdd") Then
                    Err.Raise(515, "", "Data tidak dapat di batal submit. Dikarenakan Karyawan " & drDetail("FullName") & " telah ada ditransaksi selanjutnya")
                End If

                Dim clsEmpSchedule As VO.EmployeeSchedule
                ' The restored hours come from that row's own schedule header, loaded by its
                ' EmployeeScheduleID, and the change is logged as UBAH JAM KERJA [KEMBALI].
                clsEmpSchedule = DL.EmployeeSchedule.GetDetail(sqlCon, sqlTrans, clsEmp.EmployeeScheduleID)
                Dim clsEmp2 As VO.Employee
                clsEmp2 = New VO.Employee
                With clsEmp2
                    .ID = drDetail("EmployeeID")
                    .TimeIn = clsEmpSchedule.TimeIn
                    .TimeOut = clsEmpSchedule.TimeOut
                    .WorkHours = clsEmpSchedule.WorkHours
                    .BreakHours = clsEmpSchedule.BreakHours
                    .LogBy = UI.usUserApp.UserID
                End With
                Call DL.Employee.SetupWorkHours(sqlCon, sqlTrans, clsEmp2)
                Call Employee.SaveDataStatus(sqlCon, sqlTrans, clsEmp2.ID, "UBAH JAM KERJA [KEMBALI]", clsEmp2.LogBy, drDetail("Remarks"))
            End If
        Next

        ' The status changes only after every employee has been handled, so a refusal leaves
        ' nothing changed once the caller rolls back.
        Call DL.EmployeeSchedule.Unsubmit(sqlCon, sqlTrans, strID)
        Call SaveDataStatus(sqlCon, sqlTrans, strID, "BATAL SUBMIT", UI.usUserApp.UserID, strRemarks)
        Return True
    End Function

    ''' <summary>
    ''' Like the other reads, it opens a connection after Server.ServerVPS and passes no
    ''' transaction.
    ''' </summary>
    Public Shared Function ListDataDetail(ByVal strEmployeeScheduleID As String) As DataTable
        Call Server.ServerVPS()
        Using con As SqlConnection = DL.SQL.OpenConnection
            Return DL.EmployeeSchedule.ListDataDetail(con, Nothing, strEmployeeScheduleID)
        End Using
    End Function
    Public Shared Function ListDataDetailByEmployee(ByVal strEmployeeID As String) As DataTable
        Call Server.ServerVPS()
        Using con As SqlConnection = DL.SQL.OpenConnection
            Return DL.EmployeeSchedule.ListDataDetailByEmployee(con, Nothing, strEmployeeID)
        End Using
    End Function

    Public Shared Function ListDataStatus(ByVal strEmployeeScheduleID As String) As DataTable
        Call Server.ServerVPS()
        Using con As SqlConnection = DL.SQL.OpenConnection
            Return DL.EmployeeSchedule.ListDataStatus(con, Nothing, strEmployeeScheduleID)
        End Using
    End Function
    ''' <summary>
    ''' Status rows are keyed by the schedule ID plus a three-digit counter one above
    ''' GetMaxIDStatus, so a schedule with two entries gets "-003". It runs on the same transaction
    ''' as the change it logs, which keeps the counter read and the write together.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction _
                             , ByVal strEmployeeScheduleID As String, ByVal strStatus As String _
                             , ByVal strStatusBy As String, ByVal strRemarks As String)

        Dim strID As String = strEmployeeScheduleID & "-" & Format(DL.EmployeeSchedule.GetMaxIDStatus(sqlCon, sqlTrans, strEmployeeScheduleID) + 1, "000")
        Dim clsData As VO.EmployeeScheduleStatus = New VO.EmployeeScheduleStatus
        With clsData
            .ID = strID
            .EmployeeScheduleID = strEmployeeScheduleID
            .Status = strStatus
            .StatusBy = strStatusBy
            .Remarks = strRemarks
        End With
        Call DL.EmployeeSchedule.SaveDataStatus(sqlCon, sqlTrans, clsData)
    End Sub

End Class
End Namespace
