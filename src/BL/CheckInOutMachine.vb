' Business-layer entry points for check-in/out machine records that open their own connection, or
' reuse a caller's connection and transaction, and delegate all SQL to DL.CheckInOutMachine. Every
' write that opens its own connection runs in one transaction: it first asks IsCalculated whether
' attendance calculation has already covered the record or period, raises error 515 if so, then
' writes and commits, rolling back on any exception. The ByRef-connection methods do no
' Server.ServerDefault or commit, so callers must supply an open connection and transaction and
' handle commit themselves.
Imports System.Data.SqlClient
Imports ERPSLib.DL.SQL
Imports ERPSLib.VO.PostData
Namespace BL
Public Class CheckInOutMachine

    Public Shared Function ListData(ByVal intCompanyID As Integer, _
                                    ByVal intProgramID As Integer, _
                                    ByVal dtmDateFrom As Date, _
                                    ByVal dtmDateTo As Date) As DataTable

            ' Called before OpenConnection in every method here that opens its own connection.
            Server.ServerDefault()
            Using sqlCon As SqlConnection = OpenConnection()

                ' A Nothing transaction is passed, so this read runs outside any transaction.
                Dim sqlTransaction As SqlTransaction = Nothing
                ListData = DL.CheckInOutMachine.ListData(sqlCon, sqlTransaction, _
                                    intCompanyID, _
                                    intProgramID, _
                                    dtmDateFrom, _
                                    dtmDateTo)
            End Using

    End Function

    Public Shared Function ListDataGroupByDate(ByVal intCompanyID As Integer, _
                                    ByVal intProgramID As Integer) As DataTable

        Server.ServerDefault()
        Using sqlCon As SqlConnection = OpenConnection()

            Dim sqlTransaction As SqlTransaction = Nothing
            ListDataGroupByDate = DL.CheckInOutMachine.ListDataGroupByDate(sqlCon, sqlTransaction, _
                                intCompanyID, _
                                intProgramID)
        End Using

    End Function

    ''' <summary>
    ''' Must run inside the caller's transaction so the max-ID lookup and the following insert see
    ''' the same data.
    ''' </summary>
    Public Shared Function GetNewID(ByRef sqlCon As SqlConnection, _
                                    ByRef sqlTrans As SqlTransaction, _
                                    ByVal dtmTransDate As Date, _
                                    ByVal intCompanyID As Integer, _
                                    ByVal intProgramID As Integer, _
                                    ByVal strEmployeeID As String) As String

        Dim clsCompany As VO.Company = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)

        ' Builds the prefix "AE" + employee ID + "-" + check time as yyyyMMddHHmmss + "-" +
        ' company initial + "-" + program ID padded to two digits + "-". For example, program 7
        ' becomes "07", and program 123 stays "123" because the format only pads.
        GetNewID = "AE" & strEmployeeID & "-" & Format(dtmTransDate, "yyyyMMddHHmmss") & "-" & clsCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-"
        ' Appends the counter that GetMaxID returns for this prefix, plus one, padded to four
        ' digits. If GetMaxID returns 3, the suffix is "0004"; a result of 10000 would print all
        ' five digits.
        GetNewID &= Format(DL.CheckInOutMachine.GetMaxID(sqlCon, sqlTrans, GetNewID) + 1, "0000")

    End Function

    ''' <summary>
    ''' Returns the record's ID. A new record's ID is assigned here and written back into clsData,
    ''' so the caller's object also changes.
    ''' </summary>
    Public Shared Function SaveData(ByVal bolNew As Boolean, _
            ByVal clsData As VO.CheckInOutMachine) As String

        Server.ServerDefault()
        Using sqlCon As SqlConnection = OpenConnection()
            Dim sqlTransaction As SqlTransaction
            sqlTransaction = sqlCon.BeginTransaction()
            Try
                ' For an existing record, clsData.ID must already hold the stored key.
                If bolNew Then
                    clsData.ID = GetNewID(sqlCon, sqlTransaction, clsData.CheckTime, clsData.CompanyID, clsData.ProgramID, clsData.EmployeeID)
                End If
                ' The calculated check runs after ID generation, so a new record is checked under
                ' its freshly built ID.
                If DL.CheckInOutMachine.IsCalculated(sqlCon, sqlTransaction, clsData.ID) Then
                    Err.Raise(515, "", "Data Tidak Dapat Diposting. Periode yang dipilih terdapat data yang sudah dilakukan proses Perhitungan Absensi.")
                End If
                DL.CheckInOutMachine.SaveData(sqlCon, sqlTransaction, bolNew, clsData)

                sqlTransaction.Commit()
            Catch ex As Exception
                sqlTransaction.Rollback()
                Throw ex
            End Try
        End Using

        Return clsData.ID
    End Function

    ''' <summary>
    ''' Replaces all machine records in the date range with fresh rows from the machine source. It
    ''' returns True only after a successful commit; on failure it throws rather than returning
    ''' False.
    ''' </summary>
    Public Shared Function PostData(ByVal dtmDateFrom As Date, _
                                     ByVal dtmDateTo As Date) As Boolean

        PostData = False
        Server.ServerDefault()
        Using sqlCon As SqlConnection = OpenConnection()
            Dim sqlTransaction As SqlTransaction
            sqlTransaction = sqlCon.BeginTransaction()
            Try
                ' The whole range is refused if any of it has already been calculated, so nothing
                ' is deleted in that case.
                If DL.CheckInOutMachine.IsCalculated(sqlCon, sqlTransaction, dtmDateFrom, dtmDateTo) Then
                    Err.Raise(515, "", "Data Tidak Dapat Diposting. Periode yang dipilih terdapat data yang sudah dilakukan proses Perhitungan Absensi.")
                End If
                ' Existing rows in the range are deleted first, so reposting the same range does
                ' not duplicate records. Because this is in the same transaction, a failure later
                ' in the loop restores them.
                DL.CheckInOutMachine.DeleteData(sqlCon, sqlTransaction, dtmDateFrom, dtmDateTo)

                Dim tblData As DataTable
                tblData = DL.CheckInOutMachine.CollectDataMachine(sqlCon, sqlTransaction, dtmDateFrom, dtmDateTo)
                ' An empty source table leaves the range empty after commit.
                For Each row As DataRow In tblData.Rows
                    ' Company, program and LogBy come from the logged-in user, not from the source
                    ' row. CStr and CInt throw on a DBNull column, which rolls back the whole
                    ' post.
                    Dim clsChkInOutMachine As New VO.CheckInOutMachine With {.ID = GetNewID(sqlCon, sqlTransaction, CDate(row!CHECKTIME), UI.usUserApp.CompanyID, UI.usUserApp.ProgramID, CStr(row!BADGENUMBER)), _
                                                                              .CompanyID = UI.usUserApp.CompanyID, _
                                                                              .ProgramID = UI.usUserApp.ProgramID, _
                                                                              .EmployeeID = CStr(row!BADGENUMBER), _
                                                                              .CheckTime = CDate(row!CHECKTIME), _
                                                                              .CheckType = CStr(row!CHECKTYPE), _
                                                                              .VerifyCode = CInt(row!VERIFYCODE), _
                                                                              .SensorID = CStr(row!SENSORID), _
                                                                              .MemoInfo = CStr(row!Memoinfo), _
                                                                              .WorkCode = CStr(row!WorkCode), _
                                                                              .SN = CStr(row!SN), _
                                                                              .UserExtFmt = CInt(row!UserExtFmt), _
                                                                              .LogBy = UI.usUserApp.UserID, _
                                                                              .Remarks = ""}
                    ' Inserts directly through the DL layer, skipping BL.SaveData and its
                    ' per-record calculated check, because the range was already checked above.
                    DL.CheckInOutMachine.SaveData(sqlCon, sqlTransaction, True, clsChkInOutMachine)
                Next

                sqlTransaction.Commit()
                PostData = True
            Catch ex As Exception
                sqlTransaction.Rollback()
                Throw ex
            End Try
        End Using

    End Function

    Public Shared Function GetDetail(ByVal strID As String) As VO.CheckInOutMachine

            Server.ServerDefault()
            Using sqlCon As SqlConnection = OpenConnection()

                Dim sqlTransaction As SqlTransaction = Nothing
                GetDetail = DL.CheckInOutMachine.GetDetail(sqlCon, sqlTransaction, strID)
            End Using

    End Function

    Public Shared Sub DeleteData(ByVal strID As String)

        Server.ServerDefault()
        Using sqlCon As SqlConnection = OpenConnection()
            Dim sqlTransaction As SqlTransaction
            sqlTransaction = sqlCon.BeginTransaction()
            Try
                ' Refuses deletion once the record has been used in attendance calculation,
                ' leaving the transaction to roll back.
                If DL.CheckInOutMachine.IsCalculated(sqlCon, sqlTransaction, strID) Then
                    Err.Raise(515, "", "Data Tidak Dapat Dihapus. Data sudah dilanjutkan proses Perhitungan Absensi.")
                End If
                DL.CheckInOutMachine.DeleteData(sqlCon, sqlTransaction, strID)

                sqlTransaction.Commit()
            Catch ex As Exception
                sqlTransaction.Rollback()
                Throw ex
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Deletes by employee and check time rather than by generated ID, under the same
    ''' calculated-data guard.
    ''' </summary>
    Public Shared Sub DeleteData(ByVal strEmployeeID As String, _
                                 ByVal dtmCheckTime As Date)

        Server.ServerDefault()
        Using sqlCon As SqlConnection = OpenConnection()
            Dim sqlTransaction As SqlTransaction
            sqlTransaction = sqlCon.BeginTransaction()
            Try
                If DL.CheckInOutMachine.IsCalculated(sqlCon, sqlTransaction, strEmployeeID, dtmCheckTime) Then
                    Err.Raise(515, "", "Data Tidak Dapat Dihapus. Data sudah dilanjutkan proses Perhitungan Absensi.")
                End If
                DL.CheckInOutMachine.DeleteData(sqlCon, sqlTransaction, strEmployeeID, dtmCheckTime)

                sqlTransaction.Commit()
            Catch ex As Exception
                sqlTransaction.Rollback()
                Throw ex
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' A straight pass-through that uses the caller's connection and transaction. Note that the
    ''' program ID comes before the company ID in its parameter order.
    ''' </summary>
    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlConnection, _
                             ByRef sqlTrans As SqlTransaction, _
                             ByVal intProgramID As Integer, _
                             ByVal intCompanyID As Integer, _
                             ByVal dtmDateFrom As Date, _
                             ByVal dtmDateTo As Date, _
                             ByVal enumSyncType As SyncType) As DataTable

        CollectDataForPost = DL.CheckInOutMachine.CollectDataForPost(sqlCon, sqlTrans, _
                                                intProgramID, _
                                                intCompanyID, _
                                                dtmDateFrom, _
                                                dtmDateTo, _
                                                enumSyncType)
    End Function

    ''' <summary>
    ''' Overwrites a record by delete-then-insert, but only when IsEditHO reports False for that ID;
    ''' otherwise the existing row is left untouched and nothing is signalled.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, _
                               ByRef sqlTrans As SqlTransaction, _
                               ByVal clsData As VO.CheckInOutMachine)

        If DL.CheckInOutMachine.IsEditHO(sqlCon, sqlTrans, clsData.ID) = False Then
            DL.CheckInOutMachine.DeleteData(sqlCon, sqlTrans, clsData.ID)
            DL.CheckInOutMachine.SaveDataAll(sqlCon, sqlTrans, clsData)
        End If

    End Sub

    ''' <summary>
    ''' Flags one record by ID; the overload below flags every record matching program, company and
    ''' date range.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, _
                                   ByRef sqlTrans As SqlTransaction, _
                                   ByVal strID As String, _
                                   ByVal bolValue As Boolean)

        DL.CheckInOutMachine.SetIsPostedHO(sqlCon, sqlTrans, strID, bolValue)

    End Sub

    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, _
                                    ByRef sqlTrans As SqlTransaction, _
                                    ByVal intProgramID As Integer, _
                                    ByVal intCompanyID As Integer, _
                                    ByVal dtmDateFrom As Date, _
                                    ByVal dtmDateTo As Date, _
                                    ByVal bolValue As Boolean)

        DL.CheckInOutMachine.SetIsPostedHO(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, bolValue)

    End Sub

End Class
End Namespace
