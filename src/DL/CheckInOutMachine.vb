' Reads, writes and flags attendance punch rows in traCheckInOutMachine. Each method builds one
' parameterized SQL statement on the caller's connection and transaction, then hands it to the SQL
' helper to run. Raw punches are pulled from the solution_x100c database by CollectDataMachine and
' stored with SaveData, where GetMaxID gives the highest numeric suffix under an ID prefix. Rows
' are then listed, checked with IsCalculated and deleted, either by ID, by employee and exact
' time, or by date range. The HO methods exchange rows in the directions named by
' VO.PostData.SyncType, using the IsPostedHO and IsEditHO flags. No method opens, commits or
' closes the connection or transaction, so callers own both and must pass a transaction that
' belongs to that connection.
Imports System.Data
Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' Holds only Shared methods and no fields. Apart from the connection and transaction passed in,
''' each call stands alone and shares nothing with the others.
''' </summary>
Public Class CheckInOutMachine

    ''' <summary>
    ''' Returns raw punches from the machine tables for whole days from dtmDateFrom to dtmDateTo,
    ''' one DataTable row per punch. An empty range gives an empty table.
    ''' </summary>
    Public Shared Function CollectDataMachine(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, dtmDateFrom As DateTime, dtmDateTo As DateTime) As DataTable
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' The join turns the machine's internal USERID into the user's BADGENUMBER, so the
            ' result carries no USERID column. A NULL Memoinfo comes back as an empty string. The
            ' database name is fixed in the text, so that database must be reachable from sqlCon's
            ' server.
            .CommandText = "SELECT " & vbCrLf &
                            vbTab & "B.BADGENUMBER, A.CHECKTIME, A.CHECKTYPE, A.VERIFYCODE, A.SENSORID, ISNULL(A.Memoinfo,'') AS Memoinfo, A.WorkCode, A.SN, A.UserExtFmt " & vbCrLf &
                            "FROM solution_x100c.dbo.CHECKINOUT A " & vbCrLf &
                            "INNER JOIN solution_x100c.dbo.USERINFO B ON " & vbCrLf &
                            vbTab & "A.USERID=B.USERID " & vbCrLf &
                            "WHERE " & vbCrLf &
                            vbTab & "A.CHECKTIME>=@DateFrom AND A.CHECKTIME<=@DateTo" & vbCrLf

            ' The start is cut to midnight, so 5 Mar 10:00 becomes 5 Mar 00:00 and the morning of
            ' the first day is included.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            ' dtmDateTo is cut to its day. For example, 5 Mar 10:00
            ' becomes 5 Mar 23:59:59, the last whole second of that day. Every @DateTo built this
            ' way in this class follows the same rule. Punches stamped in the fraction of a second
            ' after 23:59:59 fall outside the range.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        ' The 300 is handed to the helper together with the transaction. The command itself
        ' carries no timeout of its own.
        Return SQL.QueryDataTable(clsCommand, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Gives one row per calendar day that has at least one stored punch for the company and
    ''' program. Days run in ascending order, and only the last 365 days are covered.
    ''' </summary>
    Public Shared Function ListDataGroupByDate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intCompanyID As Integer, intProgramID As Integer) As DataTable
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' CONVERT(DATE, …) drops the time, so punches at 5 Mar 08:00 and 5 Mar 17:00 collapse
            ' into one row, 5 Mar. Pick is a constant 0 bit on every row. GETDATE()-365 keeps the
            ' server's current time of day, so a punch exactly 365 days ago but earlier in the day
            ' than now is left out.
            .CommandText = "SELECT " & vbCrLf &
                            vbTab & "CAST(0 AS BIT) AS Pick, CONVERT(DATE,A.CheckTime) AS CheckTime " & vbCrLf &
                            "FROM traCheckInOutMachine A" & vbCrLf &
                            "WHERE  " & vbCrLf &
                            "   A.CompanyID=@CompanyID " & vbCrLf &
                            "   AND A.ProgramID=@ProgramID " & vbCrLf &
                            "   AND A.CheckTime>=GETDATE()-365" & vbCrLf &
                            "GROUP BY CONVERT(DATE,A.CheckTime) " & vbCrLf &
                            "ORDER BY CONVERT(DATE,A.CheckTime)" & vbCrLf

            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
        End With
        Return SQL.QueryDataTable(clsCommand, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Lists the stored punches of one company and program between two whole days, with the
    ''' employee's FullName and the check type's Name.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intCompanyID As Integer, intProgramID As Integer, dtmDateFrom As DateTime, dtmDateTo As DateTime) As DataTable
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' Both joins are INNER, so a punch whose EmployeeID has no mstEmployee row, or whose
            ' CheckType matches no mstCheckType.Initial, is dropped. The case-sensitive collation
            ' makes 'I' and 'i' different types. CalculatedDate is returned as NULL only when
            ' CalculatedBy is an empty string; a NULL CalculatedBy falls to ELSE. The ORDER BY
            ' keeps each employee's punches together in time order, with ID breaking ties on equal
            ' times.
            .CommandText = "SELECT " & vbCrLf &
                            vbTab & "A.ID, A.CompanyID, A.ProgramID, A.EmployeeID, B.FullName, A.CheckTime, A.CheckType, C.Name AS CheckTypeName, " & vbCrLf &
                            vbTab & "A.VerifyCode, A.SensorID, A.MemoInfo, A.WorkCode, A.SN, A.UserExtFmt, A.IsCalculated, A.CalculatedBy, " & vbCrLf &
                            vbTab & "CASE WHEN A.CalculatedBy='' THEN NULL ELSE A.CalculatedDate END AS CalculatedDate, A.CreatedBy, " & vbCrLf &
                            vbTab & "A.CreatedDate, A.Remarks, A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                            "FROM traCheckInOutMachine A" & vbCrLf &
                            "INNER JOIN mstEmployee B ON " & vbCrLf &
                            "   A.EmployeeID=B.ID " & vbCrLf &
                            "INNER JOIN mstCheckType C ON " & vbCrLf &
                            vbTab & "A.CheckType COLLATE Latin1_General_CS_AS = C.Initial COLLATE Latin1_General_CS_AS   " & vbCrLf &
                            "WHERE  " & vbCrLf &
                            "   A.CompanyID=@CompanyID " & vbCrLf &
                            "   AND A.ProgramID=@ProgramID " & vbCrLf &
                            "   AND A.CheckTime>=@DateFrom AND A.CheckTime<=@DateTo " & vbCrLf &
                            "ORDER BY A.EmployeeID, A.CheckTime, A.ID ASC " & vbCrLf

            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            ' Same day bounds as CollectDataMachine: the start becomes midnight and the end
            ' becomes 23:59:59 of its day.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return SQL.QueryDataTable(clsCommand, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Writes one punch. bolNew=True inserts a new row with the caller's ID, and False updates the
    ''' row whose ID equals clsData.ID.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, bolNew As Boolean, clsData As VO.CheckInOutMachine)
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            If bolNew Then
                ' CreatedBy and LogBy both take @LogBy, and CreatedDate and LogDate both take the
                ' server clock. IsCalculated, CalculatedBy, CalculatedDate and LogInc are not
                ' listed, so the insert gives them the table's defaults.
                .CommandText = "INSERT INTO traCheckInOutMachine" & vbCrLf &
                            vbTab & "(ID, CompanyID, ProgramID, EmployeeID, CheckTime, CheckType, VerifyCode, " & vbCrLf &
                            vbTab & " SensorID, MemoInfo, WorkCode, SN, UserExtFmt, CreatedBy, CreatedDate, " & vbCrLf &
                            "    Remarks, LogBy, LogDate)" & vbCrLf &
                            "VALUES " & vbCrLf &
                            vbTab & "(@ID, @CompanyID, @ProgramID, @EmployeeID, @CheckTime, @CheckType, @VerifyCode, " & vbCrLf &
                            vbTab & " @SensorID, @MemoInfo, @WorkCode, @SN, @UserExtFmt, @LogBy, GETDATE(), " & vbCrLf &
                            "    @Remarks, @LogBy, GETDATE())" & vbCrLf
            Else
                ' A new SqlCommand starts with an empty CommandText, so &= yields just the UPDATE.
                ' The update leaves the Created and calculation columns alone and raises LogInc by
                ' one on each save. If no row has that ID, the statement changes nothing.
                .CommandText &= "UPDATE traCheckInOutMachine SET " & vbCrLf &
                            vbTab & "CompanyID=@CompanyID, " & vbCrLf &
                            vbTab & "ProgramID=@ProgramID, " & vbCrLf &
                            vbTab & "EmployeeID=@EmployeeID, " & vbCrLf &
                            vbTab & "CheckTime=@CheckTime, " & vbCrLf &
                            vbTab & "CheckType=@CheckType, " & vbCrLf &
                            vbTab & "VerifyCode=@VerifyCode, " & vbCrLf &
                            vbTab & "SensorID=@SensorID, " & vbCrLf &
                            vbTab & "MemoInfo=@MemoInfo, " & vbCrLf &
                            vbTab & "WorkCode=@WorkCode, " & vbCrLf &
                            vbTab & "SN=@SN, " & vbCrLf &
                            vbTab & "UserExtFmt=@UserExtFmt, " & vbCrLf &
                            vbTab & "Remarks=@Remarks, " & vbCrLf &
                            vbTab & "LogBy=@LogBy, " & vbCrLf &
                            vbTab & "LogDate=GETDATE(), " & vbCrLf &
                            vbTab & "LogInc=LogInc+1" & vbCrLf &
                            "WHERE" & vbCrLf &
                            vbTab & "ID=@ID" & vbCrLf
            End If

            ' Both statements use every one of these parameters. They bind by name, so the order
            ' they are added in does not matter.
            .Parameters.Add("@ID", SqlDbType.VarChar, 200).Value = clsData.ID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = clsData.EmployeeID
            .Parameters.Add("@CheckTime", SqlDbType.DateTime).Value = clsData.CheckTime
            .Parameters.Add("@CheckType", SqlDbType.VarChar, 100).Value = clsData.CheckType
            .Parameters.Add("@VerifyCode", SqlDbType.Int).Value = clsData.VerifyCode
            .Parameters.Add("@SensorID", SqlDbType.VarChar, 100).Value = clsData.SensorID
            .Parameters.Add("@MemoInfo", SqlDbType.VarChar, 100).Value = clsData.MemoInfo
            .Parameters.Add("@WorkCode", SqlDbType.VarChar, 100).Value = clsData.WorkCode
            .Parameters.Add("@SN", SqlDbType.VarChar, 100).Value = clsData.SN
            .Parameters.Add("@UserExtFmt", SqlDbType.Int).Value = clsData.UserExtFmt
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With

        ' Any SqlException reaches the caller, who decides whether the shared transaction is
        ' rolled back.
        Try
            SQL.ExecuteNonQuery(clsCommand, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads one punch by ID into a new VO.CheckInOutMachine, with FullName taken from mstEmployee.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As VO.CheckInOutMachine
        Dim clsCommand As New SqlCommand
        Dim clsDataReader As SqlDataReader = Nothing
        Dim clsData As New VO.CheckInOutMachine
        Try
            With clsCommand
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' The INNER JOIN means a punch whose employee is missing from mstEmployee is
                ' treated like a missing ID.
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                vbTab & "A.ID, A.CompanyID, A.ProgramID, A.EmployeeID, B.FullName, A.CheckTime, A.CheckType, A.VerifyCode, " & vbCrLf &
                                vbTab & "A.SensorID, A.MemoInfo, A.WorkCode, A.SN, A.UserExtFmt, A.IsCalculated, " & vbCrLf &
                                vbTab & "A.CalculatedBy, A.CalculatedDate, A.CreatedBy, A.CreatedDate, A.Remarks, A.LogBy, " & vbCrLf &
                                vbTab & "A.LogDate, A.LogInc" & vbCrLf &
                                "FROM traCheckInOutMachine A" & vbCrLf &
                                "INNER JOIN mstEmployee B ON " & vbCrLf &
                                "   A.EmployeeID=B.ID " & vbCrLf &
                                "WHERE" & vbCrLf &
                                vbTab & "A.ID=@ID" & vbCrLf

                .Parameters.Add("@ID", SqlDbType.VarChar, 200).Value = strID
            End With
            ' The helper receives the connection and the command. The transaction travels on the
            ' command, set above.
            clsDataReader = SQL.ExecuteReader(sqlCon, clsCommand, 300)
            With clsDataReader
                ' When no row matches, the fresh object is returned unfilled rather than Nothing.
                If .HasRows Then
                    .Read()
                    ' !ID is the VB default-member lookup, clsDataReader("ID"). Each column is
                    ' read by name and converted to the property's type when assigned.
                    clsData.ID = !ID
                    clsData.CompanyID = !CompanyID
                    clsData.ProgramID = !ProgramID
                    clsData.EmployeeID = !EmployeeID
                    clsData.FullName = !FullName
                    clsData.CheckTime = !CheckTime
                    clsData.CheckType = !CheckType
                    clsData.VerifyCode = !VerifyCode
                    clsData.SensorID = !SensorID
                    clsData.MemoInfo = !MemoInfo
                    clsData.WorkCode = !WorkCode
                    clsData.SN = !SN
                    clsData.UserExtFmt = !UserExtFmt
                    clsData.IsCalculated = !IsCalculated
                    clsData.CalculatedBy = !CalculatedBy
                    clsData.CalculatedDate = !CalculatedDate
                    clsData.CreatedBy = !CreatedBy
                    clsData.CreatedDate = !CreatedDate
                    clsData.Remarks = !Remarks
                    clsData.LogBy = !LogBy
                    clsData.LogDate = !LogDate
                    clsData.LogInc = !LogInc
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed on both success and error, so the connection can run its next
            ' command.
            If Not clsDataReader Is Nothing Then clsDataReader.Close()
        End Try
        Return clsData
    End Function

    ''' <summary>
    ''' Deletes the single punch with this ID. This overload does not check IsCalculated.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "DELETE FROM traCheckInOutMachine" & vbCrLf &
                            "WHERE" & vbCrLf &
                            vbTab & "ID=@ID" & vbCrLf

            .Parameters.Add("@ID", SqlDbType.VarChar, 200).Value = strID
        End With

        Try
            SQL.ExecuteNonQuery(clsCommand, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every punch of the employee stamped at exactly dtmCheckTime, which is more than one
    ''' row if that pair is stored twice. No time rounding is applied, so the time must match the
    ''' stored value.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strEmployeeID As String, dtmCheckTime As Date)
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "DELETE FROM traCheckInOutMachine" & vbCrLf &
                            "WHERE" & vbCrLf &
                            vbTab & "EmployeeID=@EmployeeID " & vbCrLf &
                            vbTab & "AND CheckTime=@CheckTime " & vbCrLf

            .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = strEmployeeID
            .Parameters.Add("@CheckTime", SqlDbType.DateTime).Value = dtmCheckTime
        End With

        Try
            SQL.ExecuteNonQuery(clsCommand, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes all punches in the whole-day range. There is no CompanyID or ProgramID filter, so
    ''' every company and program loses its rows for those days.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, dtmDateFrom As DateTime, dtmDateTo As DateTime)
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "DELETE FROM traCheckInOutMachine" & vbCrLf &
                            "WHERE" & vbCrLf &
                            vbTab & "CheckTime>=@DateFrom AND CheckTime<=@DateTo " & vbCrLf

            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With

        Try
            SQL.ExecuteNonQuery(clsCommand, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the highest four-character suffix among IDs that start with strNewID,
    ''' as an Integer, or 0 when no ID starts with it. For example, prefix "CIO2403" with highest ID
    ''' "CIO24030007" gives 7.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strNewID As String) As Integer
        Dim clsCommand As New SqlCommand
        Dim clsDataReader As SqlDataReader = Nothing
        Dim intID As Integer = 0
        Try
            With clsCommand
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' LEFT(ID,@Length)=@ID picks IDs that begin with the prefix. RIGHT(ID,4) sorts as
                ' text, which matches numeric order only while all suffixes are four digits:
                ' '0012' sorts above '0007'. ISNULL applies only when the chosen ID itself is
                ' NULL.
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   ISNULL(RIGHT(ID, 4),'0000') AS ID " & vbCrLf &
                                "FROM traCheckInOutMachine " & vbCrLf &
                                "WHERE " & vbCrLf &
                                "   LEFT(ID,@Length)=@ID " & vbCrLf &
                                "ORDER BY RIGHT(ID, 4) DESC " & vbCrLf

                ' Both parameters come from the prefix length. For "CIO2403" (7 characters), the
                ' first 7 characters of each ID are compared.
                .Parameters.Add("@ID", SqlDbType.VarChar, strNewID.Length).Value = strNewID
                .Parameters.Add("@Length", SqlDbType.Int).Value = strNewID.Length
            End With
            clsDataReader = SQL.ExecuteReader(sqlCon, clsCommand, 300)
            With clsDataReader
                If .HasRows Then
                    .Read()
                    ' The text suffix, such as "0007", is converted to the Integer 7 on
                    ' assignment. A non-numeric suffix raises an InvalidCastException that is
                    ' re-thrown below.
                    intID = !ID
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not clsDataReader Is Nothing Then clsDataReader.Close()
        End Try
        Return intID
    End Function

    ''' <summary>
    ''' Returns True only when a row with this ID exists and has IsCalculated=1. A missing ID and an
    ''' uncalculated row both give False.
    ''' </summary>
    Public Shared Function IsCalculated(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
        Dim blnResult As Boolean = False
        Dim clsCommand As New SqlCommand
        Dim clsDataReader As SqlDataReader = Nothing

        Try
            With clsCommand
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   ID " & vbCrLf &
                                "FROM traCheckInOutMachine " & vbCrLf &
                                "WHERE  " & vbCrLf &
                                "   ID=@ID " & vbCrLf &
                                vbCrLf &
                                "   AND IsCalculated=1 " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.VarChar, 200).Value = strID
            End With
            clsDataReader = SQL.ExecuteReader(sqlCon, clsCommand, 300)
            With clsDataReader
                ' Existence is enough, so no Read is needed before the reader is closed.
                If .HasRows Then blnResult = True
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not clsDataReader Is Nothing Then clsDataReader.Close()
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Same check keyed by employee and exact punch time. It is True if any matching row is
    ''' calculated.
    ''' </summary>
    Public Shared Function IsCalculated(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strEmployeeID As String, dtmCheckTime As Date) As Boolean
        Dim blnResult As Boolean = False
        Dim clsCommand As New SqlCommand
        Dim clsDataReader As SqlDataReader = Nothing

        Try
            With clsCommand
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   ID " & vbCrLf &
                                "FROM traCheckInOutMachine " & vbCrLf &
                                "WHERE  " & vbCrLf &
                                "   EmployeeID=@EmployeeID " & vbCrLf &
                                "   AND CheckTime=@CheckTime " & vbCrLf &
                                "   AND IsCalculated=1 " & vbCrLf

                .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 200).Value = strEmployeeID
                .Parameters.Add("@CheckTime", SqlDbType.DateTime).Value = dtmCheckTime
            End With
            clsDataReader = SQL.ExecuteReader(sqlCon, clsCommand, 300)
            With clsDataReader
                If .HasRows Then blnResult = True
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not clsDataReader Is Nothing Then clsDataReader.Close()
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Returns True when any punch in the whole-day range is calculated, across all companies and
    ''' programs.
    ''' </summary>
    Public Shared Function IsCalculated(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, dtmDateFrom As DateTime, dtmDateTo As DateTime) As Boolean
        Dim blnResult As Boolean = False
        Dim clsCommand As New SqlCommand
        Dim clsDataReader As SqlDataReader = Nothing

        Try
            With clsCommand
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   ID " & vbCrLf &
                                "FROM traCheckInOutMachine " & vbCrLf &
                                "WHERE  " & vbCrLf &
                                "   CheckTime>=@DateFrom AND CheckTime<=@DateTo " & vbCrLf &
                                "   AND IsCalculated=1 " & vbCrLf

                .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
                ' These bounds equal those of the date-range DeleteData, so a check and a delete
                ' given the same dates look at the same rows.
                .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            End With
            clsDataReader = SQL.ExecuteReader(sqlCon, clsCommand, 300)
            With clsDataReader
                If .HasRows Then blnResult = True
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not clsDataReader Is Nothing Then clsDataReader.Close()
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Gathers the full rows of one company and program for exchange with HO. The SyncType decides
    ''' which flag, if any, narrows the set.
    ''' </summary>
    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer, dtmDateFrom As DateTime, dtmDateTo As DateTime, enumSyncType As VO.PostData.SyncType) As DataTable
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' This is the only select here that also returns IsPostedHO and IsEditHO.
            ' SaveDataAll's insert does not write them back.
            .CommandText = "SELECT [ID]" & vbCrLf &
                                "      ,[CompanyID]" & vbCrLf &
                                "      ,[ProgramID]" & vbCrLf &
                                "      ,[EmployeeID]" & vbCrLf &
                                "      ,[CheckTime]" & vbCrLf &
                                "      ,[CheckType]" & vbCrLf &
                                "      ,[VerifyCode]" & vbCrLf &
                                "      ,[SensorID]" & vbCrLf &
                                "      ,[MemoInfo]" & vbCrLf &
                                "      ,[WorkCode]" & vbCrLf &
                                "      ,[SN]" & vbCrLf &
                                "      ,[UserExtFmt]" & vbCrLf &
                                "      ,[IsCalculated]" & vbCrLf &
                                "      ,[CalculatedBy]" & vbCrLf &
                                "      ,[CalculatedDate]" & vbCrLf &
                                "      ,[CreatedBy]" & vbCrLf &
                                "      ,[CreatedDate]" & vbCrLf &
                                "      ,[Remarks]" & vbCrLf &
                                "      ,[LogBy]" & vbCrLf &
                                "      ,[LogDate]" & vbCrLf &
                                "      ,[LogInc]" & vbCrLf &
                                "      ,[IsPostedHO]" & vbCrLf &
                                "      ,[IsEditHO]" & vbCrLf &
                            "FROM [dbo].[traCheckInOutMachine]" & vbCrLf &
                            "WHERE " & vbCrLf &
                            vbTab & "ProgramID=@ProgramID " & vbCrLf &
                            vbTab & "AND CompanyID=@CompanyID " & vbCrLf &
                            vbTab & "AND CheckTime>=@DateFrom AND CheckTime<=@DateTo " & vbCrLf

            ' LocationToHO keeps only rows not yet posted (IsPostedHO=0), and HOToLocation keeps
            ' only rows with IsEditHO=1. Any other SyncType value adds no flag filter and returns
            ' every row in the range.
            If enumSyncType = VO.PostData.SyncType.LocationToHO Then
                .CommandText &= vbTab & "AND IsPostedHO=0 " & vbCrLf
            ElseIf enumSyncType = VO.PostData.SyncType.HOToLocation Then
                .CommandText &= vbTab & "AND IsEditHO=1 " & vbCrLf
            End If

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' dtmDateFrom is used with its time of day, unlike most methods here. A start of 5 Mar
            ' 10:00 skips that morning's punches, while the end is still pushed to 23:59:59.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return SQL.QueryDataTable(clsCommand, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts a row copying every value from clsData, including ID, CreatedDate, LogDate, LogInc
    ''' and the calculation fields. Unlike SaveData, it keeps the source's audit values instead of
    ''' stamping the server clock. IsPostedHO and IsEditHO are not listed, so they take the table's
    ''' defaults.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.CheckInOutMachine)
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "INSERT INTO [dbo].[traCheckInOutMachine]" & vbCrLf &
                                "           ([ID]" & vbCrLf &
                                "           ,[CompanyID]" & vbCrLf &
                                "           ,[ProgramID]" & vbCrLf &
                                "           ,[EmployeeID]" & vbCrLf &
                                "           ,[CheckTime]" & vbCrLf &
                                "           ,[CheckType]" & vbCrLf &
                                "           ,[VerifyCode]" & vbCrLf &
                                "           ,[SensorID]" & vbCrLf &
                                "           ,[MemoInfo]" & vbCrLf &
                                "           ,[WorkCode]" & vbCrLf &
                                "           ,[SN]" & vbCrLf &
                                "           ,[UserExtFmt]" & vbCrLf &
                                "           ,[IsCalculated]" & vbCrLf &
                                "           ,[CalculatedBy]" & vbCrLf &
                                "           ,[CalculatedDate]" & vbCrLf &
                                "           ,[CreatedBy]" & vbCrLf &
                                "           ,[CreatedDate]" & vbCrLf &
                                "           ,[Remarks]" & vbCrLf &
                                "           ,[LogBy]" & vbCrLf &
                                "           ,[LogDate]" & vbCrLf &
                                "           ,[LogInc])" & vbCrLf &
                            "     VALUES" & vbCrLf &
                                "           (@ID" & vbCrLf &
                                "           ,@CompanyID" & vbCrLf &
                                "           ,@ProgramID" & vbCrLf &
                                "           ,@EmployeeID" & vbCrLf &
                                "           ,@CheckTime" & vbCrLf &
                                "           ,@CheckType" & vbCrLf &
                                "           ,@VerifyCode" & vbCrLf &
                                "           ,@SensorID" & vbCrLf &
                                "           ,@MemoInfo" & vbCrLf &
                                "           ,@WorkCode" & vbCrLf &
                                "           ,@SN" & vbCrLf &
                                "           ,@UserExtFmt" & vbCrLf &
                                "           ,@IsCalculated" & vbCrLf &
                                "           ,@CalculatedBy" & vbCrLf &
                                "           ,@CalculatedDate" & vbCrLf &
                                "           ,@CreatedBy" & vbCrLf &
                                "           ,@CreatedDate" & vbCrLf &
                                "           ,@Remarks" & vbCrLf &
                                "           ,@LogBy" & vbCrLf &
                                "           ,@LogDate" & vbCrLf &
                                "           ,@LogInc)" & vbCrLf

            ' Added in a different order from the column list; the names do the binding.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@EmployeeID", SqlDbType.VarChar, 100).Value = clsData.EmployeeID
            .Parameters.Add("@CheckTime", SqlDbType.DateTime).Value = clsData.CheckTime
            .Parameters.Add("@CheckType", SqlDbType.VarChar, 100).Value = clsData.CheckType
            .Parameters.Add("@VerifyCode", SqlDbType.Int).Value = clsData.VerifyCode
            .Parameters.Add("@SensorID", SqlDbType.VarChar, 100).Value = clsData.SensorID
            .Parameters.Add("@MemoInfo", SqlDbType.VarChar, 100).Value = clsData.MemoInfo
            .Parameters.Add("@WorkCode", SqlDbType.VarChar, 100).Value = clsData.WorkCode
            .Parameters.Add("@SN", SqlDbType.VarChar, 100).Value = clsData.SN
            .Parameters.Add("@UserExtFmt", SqlDbType.Int).Value = clsData.UserExtFmt
            .Parameters.Add("@IsCalculated", SqlDbType.Bit).Value = clsData.IsCalculated
            .Parameters.Add("@CalculatedBy", SqlDbType.VarChar, 20).Value = clsData.CalculatedBy
            .Parameters.Add("@CalculatedDate", SqlDbType.DateTime).Value = clsData.CalculatedDate
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
        End With

        ' A duplicate or failing insert surfaces as a SqlException to the caller, who owns the
        ' transaction.
        Try
            SQL.ExecuteNonQuery(clsCommand, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the company and program's rows in the range, except those with IsEditHO=1. A NULL
    ''' IsEditHO also fails IsEditHO=0, so those rows survive too.
    ''' </summary>
    Public Shared Sub DeleteDataAllIsNotEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer, dtmDateFrom As DateTime, dtmDateTo As DateTime)
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE traCheckInOutMachine " & vbCrLf &
                            "WHERE " & vbCrLf &
                            vbTab & "IsEditHO=0 " & vbCrLf &
                            vbTab & "AND ProgramID=@ProgramID " & vbCrLf &
                            vbTab & "AND CompanyID=@CompanyID " & vbCrLf &
                            vbTab & "AND CheckTime>=@DateFrom AND CheckTime<=@DateTo" & vbCrLf

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' The start keeps its time of day, like CollectDataForPost. Given the same arguments,
            ' both methods cover exactly the same bounds.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With

        Try
            SQL.ExecuteNonQuery(clsCommand, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the row with this ID exists and has IsEditHO=1. A missing ID gives False.
    ''' </summary>
    Public Shared Function IsEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
        Dim clsCommand As New SqlCommand
        Dim clsDataReader As SqlDataReader = Nothing
        Dim blnResult As Boolean = False

        Try
            With clsCommand
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   ID " & vbCrLf &
                                "FROM traCheckInOutMachine " & vbCrLf &
                                "WHERE  " & vbCrLf &
                                "   ID=@ID " & vbCrLf &
                                "   AND IsEditHO=1 " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            clsDataReader = SQL.ExecuteReader(sqlCon, clsCommand, 300)
            With clsDataReader
                ' The Read does not change the result; HasRows alone decides it.
                If .HasRows Then
                    .Read()
                    blnResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not clsDataReader Is Nothing Then clsDataReader.Close()
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Sets IsPostedHO on the single row with this ID, whatever its current value.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String, bolValue As Boolean)
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traCheckInOutMachine SET " & vbCrLf &
                            "   IsPostedHO=@Value " & vbCrLf &
                            "WHERE  " & vbCrLf &
                            "   ID=@ID " & vbCrLf

            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With

        Try
            SQL.ExecuteNonQuery(clsCommand, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Marks a range of the company and program's rows as posted or unposted. The start is cut to
    ''' midnight here, unlike CollectDataForPost. With a start of 5 Mar 10:00, this marks all of 5
    ''' Mar, while CollectDataForPost read only from 10:00.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer, dtmDateFrom As DateTime, dtmDateTo As DateTime, bolValue As Boolean)
        Dim clsCommand As New SqlCommand
        With clsCommand
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' IsPostedHO<>@Value touches only rows whose flag actually changes. Rows whose
            ' IsPostedHO is NULL fail the comparison and are left as they are.
            .CommandText = "UPDATE traCheckInOutMachine SET " & vbCrLf &
                            "   IsPostedHO=@Value " & vbCrLf &
                        "WHERE " & vbCrLf &
                        vbTab & "IsPostedHO<>@Value " & vbCrLf &
                        vbTab & "AND ProgramID=@ProgramID " & vbCrLf &
                        vbTab & "AND CompanyID=@CompanyID " & vbCrLf &
                        vbTab & "AND CheckTime>=@DateFrom AND CheckTime<=@DateTo " & vbCrLf

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With

        Try
            SQL.ExecuteNonQuery(clsCommand, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

End Class
End Namespace
