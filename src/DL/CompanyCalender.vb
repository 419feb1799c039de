' Stores company calendar headers in traCompanyCalender, their day rows in traCompanyCalenderDet
' and a status history in traCompanyCalenderStatus, all keyed by string IDs. Every method takes
' the caller's connection and transaction and runs one command through the shared SQL helper, so a
' save that spans several steps commits or fails as the caller decides. SaveData writes headers,
' and DeleteData soft-deletes them by setting IsDeleted and the deleted status rather than
' removing the row. DataExists, GetStatusID and IsDeleted each read a single fact back by ID. Day
' rows can only be inserted or deleted per header, and status rows are appended with IDs whose
' last three characters GetMaxIDStatus reads back.
Imports System.Data.SqlClient
Imports ERPSLib.VO

Namespace DL
    ''' <summary>
    ''' All members are Shared, and no state is kept between calls.
    ''' </summary>
    Public Class CompanyCalender

#Region " Data Access Layer "

#Region " List "

        ''' <summary>
        ''' Lists the headers of one company and program whose Period falls within the date range.
        ''' Each row is joined to mstStatus to supply StatusInfo, and the results are sorted by
        ''' Period and then by ID.
        ''' </summary>
        Public Shared Function ListData(ByRef sqlCon As SqlConnection, _
                                       ByRef sqlTrans As SqlTransaction, _
                                       ByVal intCompanyID As Integer, _
                                       ByVal intProgramID As Integer, _
                                       ByVal dtmDateFrom As Date, _
                                       ByVal dtmDateTo As Date, _
                                       ByVal intStatusID As Integer) As DataTable

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                .CommandText = "SELECT " & vbCrLf & _
                    "	A.ID, A.CompanyID, A.ProgramID, A.Period, A.StatusID, " & _
                    "StatusInfo=B.Name, A.CreatedBy, A.CreatedDate, " & vbCrLf & _
                    "	A.Remarks, A.LogBy, A.LogDate, A.LogInc" & vbCrLf & _
                    "FROM traCompanyCalender A" & vbCrLf & _
                    "INNER JOIN mstStatus B ON " & vbCrLf & _
                    "   A.StatusID=B.ID " & vbCrLf & _
                    "WHERE  " & vbCrLf & _
                    "   A.CompanyID=@CompanyID " & vbCrLf & _
                    "   AND A.ProgramID=@ProgramID " & vbCrLf & _
                    "   AND A.Period>=@DateFrom AND A.Period<=@DateTo " & vbCrLf

                ' Comparing an Integer with Nothing compares it with 0, so passing 0 lists every
                ' status, while any other value, such as 2, adds the StatusID filter. The
                ' @StatusID parameter is added either way and is simply not referenced when the
                ' clause is absent.
                If Not intStatusID = Nothing Then
                    .CommandText += _
                    "    AND A.StatusID=@StatusID" & vbCrLf
                End If

                .CommandText += _
                    "ORDER BY A.Period, A.ID ASC " & vbCrLf

                .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
                .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
                ' The time of day on dtmDateFrom is dropped, so 14:00 on some day becomes 00:00 on
                ' that same day, and every Period on that first day qualifies.
                .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
                ' Any time of day on dtmDateTo is dropped, so the upper bound is the last whole
                ' second of that day. For example, noon on the 31st becomes 23:59:59 on the 31st,
                ' so Periods later that day are included.
                .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = _
                    dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = intStatusID

                Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

            End With

        End Function

#End Region

        ''' <summary>
        ''' bolNew chooses between inserting a header and updating the one with clsData.ID, and the
        ''' same seven parameters serve both statements. No existence check is made here, so the
        ''' caller must know which case applies; DataExists can tell it.
        ''' </summary>
        Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, _
                           ByRef sqlTrans As SqlTransaction, _
                           ByVal bolNew As Boolean, _
                           ByVal clsData As VO.CompanyCalender)

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                If bolNew Then
                    ' On insert, CreatedBy is filled from @LogBy, and CreatedDate and LogDate both
                    ' come from the server clock through GETDATE(). The CreatedBy, CreatedDate and
                    ' LogDate values held in clsData are therefore not used, and LogInc is not
                    ' written.
                    .CommandText = "INSERT INTO traCompanyCalender" & vbCrLf & _
                        "	(ID, CompanyID, ProgramID, Period, StatusID, CreatedBy, CreatedDate, " & vbCrLf & _
                        "	 Remarks, LogBy, LogDate)" & vbCrLf & _
                        "VALUES" & vbCrLf & _
                        "	(@ID, @CompanyID, @ProgramID, @Period, @StatusID, @LogBy, GETDATE(), " & vbCrLf & _
                        "	 @Remarks, @LogBy, GETDATE())" & vbCrLf
                Else
                    ' The update leaves CreatedBy and CreatedDate unchanged, stamps LogDate from
                    ' the server clock and raises LogInc by one per save. A header saved three
                    ' times after it was created thus has a LogInc three above its starting value.
                    .CommandText = "UPDATE traCompanyCalender SET " & vbCrLf & _
                        "	CompanyID=@CompanyID, " & vbCrLf & _
                        "	ProgramID=@ProgramID, " & vbCrLf & _
                        "	Period=@Period, " & vbCrLf & _
                        "	StatusID=@StatusID, " & vbCrLf & _
                        "	Remarks=@Remarks, " & vbCrLf & _
                        "	LogBy=@LogBy, " & vbCrLf & _
                        "	LogDate=GETDATE(), " & vbCrLf & _
                        "   LogInc = LogInc + 1" & vbCrLf & _
                        "WHERE " & vbCrLf & _
                        "	ID=@ID" & vbCrLf
                End If

                ' Here the ID is a string of up to 100 characters, unlike the integer IDs used for
                ' mstCheckType.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
                .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
                .Parameters.Add("@Period", SqlDbType.DateTime).Value = clsData.Period
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch e As SqlException
                Throw e
            End Try

        End Sub
        ''' <summary>
        ''' Fills a new VO.CompanyCalender from the row with this ID. If no row exists, the object
        ''' comes back holding its default values rather than Nothing, so a caller cannot tell that
        ''' the row is absent from the result alone and may check DataExists first.
        ''' </summary>
        Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, _
                                       ByRef sqlTrans As SqlTransaction, _
                                       ByVal strID As String) As VO.CompanyCalender

            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim clsData As New VO.CompanyCalender

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    .CommandText = "SELECT TOP 1 " & vbCrLf & _
                    "	A.ID, A.CompanyID, A.ProgramID, A.Period, A.StatusID, A.CreatedBy, A.CreatedDate, " & vbCrLf & _
                    "	A.Remarks, A.LogBy, A.LogDate, A.LogInc" & vbCrLf & _
                    "FROM traCompanyCalender A" & vbCrLf & _
                    "WHERE" & vbCrLf & _
                    "	A.ID=@ID" & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

                End With

                ' The reader is opened on sqlCon with a command already bound to sqlTrans. An open
                ' reader blocks further commands on a SqlConnection unless multiple active result
                ' sets are enabled, so the Finally block closes it even when a cast throws.
                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

                With sqlDR
                    If .HasRows Then

                        .Read()

                        ' Every column is cast directly, so a NULL in any of them, such as
                        ' Remarks, raises an InvalidCastException, which is rethrown to the
                        ' caller.
                        clsData.ID = CType(.Item("ID"), String)
                        clsData.CompanyID = CType(.Item("CompanyID"), Integer)
                        clsData.ProgramID = CType(.Item("ProgramID"), Integer)
                        clsData.Period = CType(.Item("Period"), Date)
                        clsData.StatusID = CType(.Item("StatusID"), Integer)
                        clsData.CreatedBy = CType(.Item("CreatedBy"), String)
                        clsData.CreatedDate = CType(.Item("CreatedDate"), Date)
                        clsData.Remarks = CType(.Item("Remarks"), String)
                        clsData.LogBy = CType(.Item("LogBy"), String)
                        clsData.LogDate = CType(.Item("LogDate"), Date)
                        clsData.LogInc = CType(.Item("LogInc"), Integer)

                    End If
                End With

            Catch e As Exception
                Throw e
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return clsData

        End Function
        ''' <summary>
        ''' Performs a soft delete: the row stays, with StatusID set to the deleted status value and
        ''' IsDeleted set to 1. Detail and status rows are not touched, and LogBy, LogDate and
        ''' LogInc are not changed.
        ''' </summary>
        Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, _
                             ByRef sqlTrans As SqlTransaction, _
                             ByVal strID As String)

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "UPDATE traCompanyCalender SET " & vbCrLf & _
                    "   StatusID=@StatusID, " & vbCrLf & _
                    "   IsDeleted=1 " & vbCrLf & _
                    "WHERE " & vbCrLf & _
                    "   ID=@ID " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Deleted

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch e As Exception
                Throw e
            End Try

        End Sub
        ''' <summary>
        ''' Returns True when any header row has this ID, including one soft-deleted by DeleteData,
        ''' because IsDeleted is not checked.
        ''' </summary>
        Public Shared Function DataExists(ByRef sqlCon As SqlConnection, _
                                        ByRef sqlTrans As SqlTransaction, _
                                        ByVal strID As String) As Boolean
            Dim bolExists As Boolean = False

            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text

                    .CommandText = "SELECT TOP 1 " & vbCrLf & _
                        "   ID " & vbCrLf & _
                        "FROM traCompanyCalender " & vbCrLf & _
                        "WHERE  " & vbCrLf & _
                        "   ID=@ID " & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
                End With
                ' Only the presence of a row matters here; no row is read and no column is
                ' examined.
                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

                With sqlDR
                    If .HasRows Then
                        bolExists = True
                    End If
                End With

            Catch e As Exception
                Throw e
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return bolExists

        End Function
        ''' <summary>
        ''' Returns the stored StatusID for the ID, or 0 when no row matches; a NULL StatusID would
        ''' make the Integer cast throw.
        ''' </summary>
        Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, _
                             ByRef sqlTrans As SqlTransaction, _
                             ByVal strID As String) As Integer

            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim intStatusID As Integer = 0

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text

                    .CommandText = "SELECT TOP 1 " & vbCrLf & _
                        "   StatusID " & vbCrLf & _
                        "FROM traCompanyCalender " & vbCrLf & _
                        "WHERE  " & vbCrLf & _
                        "   ID=@ID " & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
                End With
                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

                With sqlDR
                    If .HasRows Then
                        .Read()

                        intStatusID = CType(.Item("StatusID"), Integer)
                    End If
                End With

            Catch e As Exception
                Throw e
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return intStatusID

        End Function
        ''' <summary>
        ''' Returns True only when the row exists and has IsDeleted set to 1. A missing ID and a
        ''' live row both give False, so combining it with DataExists is what tells those two cases
        ''' apart.
        ''' </summary>
        Public Shared Function IsDeleted(ByRef sqlCon As SqlConnection, _
                             ByRef sqlTrans As SqlTransaction, _
                             ByVal strID As String) As Boolean

            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim bolIsDeleted As Boolean = False

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text

                    .CommandText = "SELECT TOP 1 " & vbCrLf & _
                        "   StatusID " & vbCrLf & _
                        "FROM traCompanyCalender " & vbCrLf & _
                        "WHERE  " & vbCrLf & _
                        "   ID=@ID " & vbCrLf & _
                        "   AND IsDeleted=1 " & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
                End With
                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)

                With sqlDR
                    If .HasRows Then
                        .Read()

                        bolIsDeleted = True
                    End If
                End With

            Catch e As Exception
                Throw e
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return bolIsDeleted

        End Function

#Region " Detail "

        ''' <summary>
        ''' Returns every day row for the header; the query has no ORDER BY, so the row order is
        ''' whatever the server returns.
        ''' </summary>
        Public Shared Function ListDataDetail(ByRef sqlCon As SqlConnection, _
                                       ByRef sqlTrans As SqlTransaction, _
                                       ByVal strCompanyCalenderID As String) As DataTable

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT " & vbCrLf & _
                        "   A.ID, A.CompanyCalenderID, A.OperationalDate, A.DayIndex, A.WorkingHours, A.IsHoliday, A.Remarks " & vbCrLf & _
                        "FROM traCompanyCalenderDet A " & vbCrLf & _
                        "WHERE " & vbCrLf & _
                        "   A.CompanyCalenderID=@CompanyCalenderID " & vbCrLf

                .Parameters.Add("@CompanyCalenderID", SqlDbType.VarChar, 100).Value = strCompanyCalenderID

                Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

            End With

        End Function
        ''' <summary>
        ''' Inserts one day row and never updates one. Changing a header's days therefore means
        ''' calling DeleteDataDetail and then inserting fresh rows, within the caller's transaction.
        ''' </summary>
        Public Shared Sub SaveDataDetail(ByRef sqlCon As SqlConnection, _
                                   ByRef sqlTrans As SqlTransaction, _
                                   ByVal clsData As VO.CompanyCalenderDet)

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "INSERT INTO traCompanyCalenderDet" & vbCrLf & _
                        "	(ID, CompanyCalenderID, OperationalDate, DayIndex, WorkingHours, IsHoliday, Remarks)" & vbCrLf & _
                        "VALUES " & vbCrLf & _
                        "	(@ID, @CompanyCalenderID, @OperationalDate, @DayIndex, @WorkingHours, @IsHoliday, @Remarks)" & vbCrLf

                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@CompanyCalenderID", SqlDbType.VarChar, 100).Value = clsData.CompanyCalenderID
                .Parameters.Add("@OperationalDate", SqlDbType.DateTime).Value = clsData.OperationalDate
                .Parameters.Add("@DayIndex", SqlDbType.Int).Value = clsData.DayIndex
                .Parameters.Add("@WorkingHours", SqlDbType.Decimal).Value = clsData.WorkingHours
                .Parameters.Add("@IsHoliday", SqlDbType.Bit).Value = clsData.IsHoliday
                .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch e As Exception
                Throw e
            End Try

        End Sub
        ''' <summary>
        ''' Hard-deletes every day row of the header, unlike DeleteData, which only soft-deletes the
        ''' header itself. When no rows match, nothing is removed and no error is raised.
        ''' </summary>
        Public Shared Sub DeleteDataDetail(ByRef sqlCon As SqlConnection,
                                     ByRef sqlTrans As SqlTransaction,
                                     ByVal strCompanyCalenderID As String)

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "DELETE FROM traCompanyCalenderDet    " & vbCrLf & _
                        "WHERE " & vbCrLf & _
                        "   CompanyCalenderID=@CompanyCalenderID" & vbCrLf

                .Parameters.Add("@CompanyCalenderID", SqlDbType.VarChar, 100).Value = strCompanyCalenderID

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch e As Exception
                Throw e
            End Try

        End Sub

#End Region

#Region " Status "

        ''' <summary>
        ''' Returns the status history rows of one header in no guaranteed order; the Status column
        ''' is text, not a status ID.
        ''' </summary>
        Public Shared Function ListDataStatus(ByRef sqlCon As SqlConnection, _
                                       ByRef sqlTrans As SqlTransaction, _
                                       ByVal strCompanyCalenderID As String) As DataTable

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT " & vbCrLf & _
                        "   A.ID, A.CompanyCalenderID, A.Status, A.StatusBy, A.StatusDate, A.Remarks " & vbCrLf & _
                        "FROM traCompanyCalenderStatus A " & vbCrLf & _
                        "WHERE " & vbCrLf & _
                        "   A.CompanyCalenderID=@CompanyCalenderID " & vbCrLf

                .Parameters.Add("@CompanyCalenderID", SqlDbType.VarChar, 100).Value = strCompanyCalenderID

                Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

            End With

        End Function
        ''' <summary>
        ''' Appends one history row, with StatusDate taken from the server clock. The row's ID comes
        ''' from clsData, and GetMaxIDStatus exposes the numeric suffix of the latest ID already
        ''' stored. Remarks is limited to 250 characters here, half the 500 allowed on the header.
        ''' </summary>
        Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, _
                                   ByRef sqlTrans As SqlTransaction, _
                                   ByVal clsData As VO.CompanyCalenderStatus)

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "INSERT INTO traCompanyCalenderStatus " & vbCrLf & _
                        "   (ID, CompanyCalenderID, Status, StatusBy, StatusDate, Remarks) " & vbCrLf & _
                        "VALUES " & vbCrLf & _
                        "   (@ID, @CompanyCalenderID, @Status, @StatusBy, GETDATE(), @Remarks) " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@CompanyCalenderID", SqlDbType.VarChar, 100).Value = clsData.CompanyCalenderID
                .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
                .Parameters.Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
                .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch e As Exception
                Throw e
            End Try

        End Sub
        ''' <summary>
        ''' Returns the last three characters of the header's highest status ID as an Integer, or 0
        ''' when the header has no status rows. ORDER BY ID DESC compares the IDs as text. For two
        ''' IDs of equal length and prefix ending in 009 and 010, the one ending in 010 sorts first,
        ''' and 10 is returned.
        ''' </summary>
        Public Shared Function GetMaxIDStatus(ByRef sqlCon As SqlConnection, _
                                               ByRef sqlTrans As SqlTransaction, _
                                               ByVal strCompanyCalenderID As String) As Integer
            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim intID As Integer = 0
            Try

                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text

                    ' ISNULL only covers a NULL ID. An empty result never reaches it; that case is
                    ' handled by the HasRows check, which leaves intID at 0.
                    .CommandText = "SELECT TOP 1 ISNULL(RIGHT(ID,3),'000') AS ID " & vbCrLf & _
                    "FROM traCompanyCalenderStatus " & vbCrLf & _
                    "WHERE " & vbCrLf & _
                    "   CompanyCalenderID=@CompanyCalenderID " & vbCrLf & _
                    "ORDER BY ID DESC " & vbCrLf

                    .Parameters.Add("@CompanyCalenderID", SqlDbType.VarChar, 100).Value = strCompanyCalenderID

                End With

                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                With sqlDR
                    If .HasRows Then
                        .Read()

                        ' CType converts the three-character text, so 007 becomes 7; a suffix that
                        ' is not numeric raises an InvalidCastException, which is rethrown.
                        intID = CType(.Item("ID"), Integer)

                    End If
                End With

            Catch e As Exception
                Throw e
            Finally
                If sqlDR IsNot Nothing Then sqlDR.Close()
            End Try

            Return intID

        End Function

#End Region
#End Region

    End Class

End Namespace
