' Keeps the sysGenerateGL records of GL generation runs, each identified by ProgramID, CompanyID
' and a string ID and covering a DateFrom to DateTo range of a given type. ListData lists runs
' inside a date window, optionally for one type. LastGeneratedDate reports how far generation has
' reached for a type as a yyyyMMdd integer. GetMaxID reads the trailing character of the highest
' ID that starts with a given prefix. SaveData and DeleteData add and physically remove single
' runs, and all commands join the caller's transaction.
Imports System.Data.SqlClient
Imports ERPSLib.Common
Imports ERPSLib.UI
Imports ERPSLib.VO

Namespace DL
    Public Class GenerateGL
#Region "Data Access Layer"
        ''' <summary>
        ''' Lists runs for one company and program whose entire DateFrom to DateTo range falls
        ''' inside the requested window, joined to mstGenerateType for the type name.
        ''' </summary>
        Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                                 intCompanyID As Integer, intProgramID As Integer, intType As VO.GenerateGL.TypeValue,
                                                 dtmDateFrom As Date, dtmDateTo As Date) As DataTable
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT " & vbCrLf &
                "    A.ProgramID, A.CompanyID, A.ID, A.DateFrom, A.DateTo, A.CreatedBy, A.CreatedDate, " & vbCrLf &
                "    A.TypeID, MGT.Name AS TypeInfo  " & vbCrLf &
                "FROM sysGenerateGL A " & vbCrLf &
                "INNER JOIN mstGenerateType MGT ON " & vbCrLf &
                "    A.TypeID=MGT.ID " & vbCrLf &
                "WHERE  " & vbCrLf &
                "    A.CompanyID=@CompanyID " & vbCrLf &
                "    AND A.ProgramID=@ProgramID " & vbCrLf &
                "    AND A.DateFrom>=@DateFrom AND A.DateTo<=@DateTo " & vbCrLf
                ' Only when a specific type is asked for does the type condition go into the SQL;
                ' with TypeValue.All every type is returned.
                If intType <> VO.GenerateGL.TypeValue.All Then
                    .CommandText &= "    AND A.TypeID=@Type " & vbCrLf
                End If
                ' Sorts by type, then by ID descending; ID is a string, so that order is text
                ' order.
                .CommandText &= "ORDER BY " & vbCrLf &
                "    A.TypeID, A.ID DESC " & vbCrLf
                .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
                .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
                ' @Type is bound on every call, even when the SQL text does not refer to it; in
                ' that case SQL Server simply ignores it.
                .Parameters.Add("@Type", SqlDbType.Int).Value = intType
                ' The window starts at midnight of dtmDateFrom and ends at 23:59:59 of dtmDateTo.
                ' So a run whose DateTo has a time part later that same day still qualifies.
                .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
                .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            End With
            Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
        End Function
        ''' <summary>
        ''' Returns the last character of the highest ID beginning with strNewID, converted to an
        ''' integer. This is the last used suffix, not the next one. For example, with IDs "ABC1"
        ''' and "ABC3" and prefix "ABC", the result is 3. With no matching ID, TOP 1 returns no row
        ''' and the result stays 0.
        ''' </summary>
        Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                               strNewID As String) As Integer
            Dim sqlComm As New SqlCommand
            Dim sqlRead As SqlDataReader = Nothing
            Dim intHasil As Integer = 0
            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   ISNULL(RIGHT(ID, 1),'0') AS ID " & vbCrLf &
                    "FROM sysGenerateGL " & vbCrLf &
                    "WHERE " & vbCrLf &
                    "   LEFT(ID,@Length)=@ID " & vbCrLf &
                    "ORDER BY ID DESC " & vbCrLf
                    ' The parameter size and @Length both equal the prefix length, so
                    ' LEFT(ID,@Length) compares exactly the prefix part of each stored ID.
                    .Parameters.Add("@ID", SqlDbType.VarChar, strNewID.Length).Value = strNewID
                    .Parameters.Add("@Length", SqlDbType.Int).Value = strNewID.Length
                End With
                sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlRead
                    If .HasRows Then
                        .Read()
                        intHasil = CInt(.Item("ID"))
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlRead IsNot Nothing Then
                    sqlRead.Close()
                End If
            End Try
            Return intHasil
        End Function
        ''' <summary>
        ''' Finds the latest DateTo among runs for this company, program and type and returns it as
        ''' a yyyyMMdd integer. That integer orders the same way as the dates because year, month
        ''' and day run from most to least significant.
        ''' </summary>
        Public Shared Function LastGeneratedDate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                                 intCompanyID As Integer, intProgramID As Integer, intTypeID As VO.GenerateGL.TypeValue) As Integer
            Dim sqlComm As New SqlCommand
            Dim sqlRead As SqlDataReader = Nothing
            ' The value returned when no run of this type has been recorded yet.
            Dim intHasil As Integer = 20000101
            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   A.DateTo " & vbCrLf &
                    "FROM sysGenerateGL A " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   A.CompanyID=@CompanyID " & vbCrLf &
                    "   AND A.ProgramID=@ProgramID " & vbCrLf &
                    "   AND A.TypeID=@TypeID " & vbCrLf &
                    "ORDER BY " & vbCrLf &
                    "   A.DateTo DESC " & vbCrLf
                    .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
                    .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
                    .Parameters.Add("@TypeID", SqlDbType.Int).Value = intTypeID
                End With
                sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlRead
                    If .HasRows Then
                        .Read()
                        ' Format writes the DateTo as eight digits, dropping its time part, and
                        ' CInt turns those digits into the integer the caller compares.
                        intHasil = CInt(Format(.Item("DateTo"), "yyyyMMdd"))
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If sqlRead IsNot Nothing Then
                    sqlRead.Close()
                End If
            End Try
            Return intHasil
        End Function
        ''' <summary>
        ''' Inserts one run. ID is a caller-built string of up to 100 characters, CreatedBy is taken
        ''' from LogBy, and CreatedDate comes from the server clock.
        ''' </summary>
        Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                    clsData As VO.GenerateGL)
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "INSERT INTO sysGenerateGL " & vbCrLf &
                "    (ProgramID, CompanyID, ID, TypeID, DateFrom, DateTo, CreatedBy, CreatedDate)   " & vbCrLf &
                "VALUES " & vbCrLf &
                "    (@ProgramID, @CompanyID, @ID, @TypeID, @DateFrom, @DateTo, @LogBy, GETDATE())  " & vbCrLf
                .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
                .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@TypeID", SqlDbType.Int).Value = clsData.TypeID
                .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = clsData.DateFrom
                .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = clsData.DateTo
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            End With
            Try
                SQL.ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Physically removes the one run whose ProgramID, CompanyID and ID all match; a run with
        ''' the same ID under another company or program is not touched.
        ''' </summary>
        Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
            clsData As VO.GenerateGL)
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "DELETE sysGenerateGL " & vbCrLf &
                "WHERE " & vbCrLf &
                "    ProgramID=@ProgramID " & vbCrLf &
                "    AND CompanyID=@CompanyID " & vbCrLf &
                "    AND ID=@ID " & vbCrLf
                .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
                .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            End With
            Try
                SQL.ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub
#End Region
    End Class
End Namespace
