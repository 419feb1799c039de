' Reads and writes the mstNationality table, with every method building one SqlCommand on the
' caller's connection and transaction and handing it to the SQL helper, so the caller owns
' opening, committing and rolling back. Full lists, a combo list limited to the active status,
' single-row reads, and existence and status checks serve lookups. SaveData inserts or updates one
' row, while DeleteData only switches its status to the inactive value. New rows need an ID from
' the caller, which GetMaxID can give as the current maximum plus one. The HO region copies whole
' tables: CollectDataForPostToHO reads every row, and DeleteDataAll followed by SaveDataAll per
' row rebuilds the table with its audit columns kept as sent.
Option Explicit On
Imports System.Data.SqlClient
Namespace DL
Public Class Nationality

    ''' <summary>
    ''' Returns every nationality row whatever its status, with the status name joined in as
    ''' StatusInfo; the inner join leaves out any row whose StatusID has no match in mstStatus.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "SELECT " & vbCrLf & _
                 "	A.ID, A.Name, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf & _
                 "	A.LogInc" & vbCrLf & _
                 "FROM mstNationality A" & vbCrLf & _
                 "INNER JOIN mstStatus MSS ON " & vbCrLf & _
                 "   A.StatusID=MSS.ID " & vbCrLf
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

    End Function

    ''' <summary>
    ''' Returns only ID and Name of rows whose status equals the Active value, so rows set inactive
    ''' through DeleteData drop out of this list.
    ''' </summary>
    Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT " & vbCrLf & _
                           "     A.ID, A.Name " & vbCrLf & _
                           "FROM mstNationality A " & vbCrLf & _
                           "WHERE A.StatusID=@StatusID " & vbCrLf
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

    End Function

    ''' <summary>
    ''' Inserts when bolNew is True, otherwise updates the row whose ID matches clsData.ID; an
    ''' update that matches no row changes nothing and raises no error here. On insert, LogBy fills
    ''' both CreatedBy and LogBy and the server clock fills both dates, so a new row starts with
    ''' creator and last editor equal; LogInc is not in the insert's column list, so its value is
    ''' left to the table.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, clsData As VO.Nationality)

        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans

            If bolNew Then
                .CommandText = "INSERT INTO mstNationality" & vbCrLf & _
                               "	(ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf & _
                               "VALUES " & vbCrLf & _
                               "	(@ID, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
            Else
                ' Each update stamps the editor and server time and raises LogInc by one, so
                ' LogInc counts edits made through this path; CreatedBy and CreatedDate keep their
                ' values.
                .CommandText = "UPDATE mstNationality SET " & vbCrLf & _
                               "	Name=@Name, " & vbCrLf & _
                               "	StatusID=@StatusID, " & vbCrLf & _
                               "	LogBy=@LogBy, " & vbCrLf & _
                               "	LogDate=GETDATE(), " & vbCrLf & _
                               "	LogInc=LogInc+1" & vbCrLf & _
                               "WHERE" & vbCrLf & _
                               "	ID=@ID" & vbCrLf
            End If
            ' The same parameters serve both statements; in the UPDATE, @ID appears only in the
            ' WHERE clause.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID

            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With

        ' Database errors are rethrown as SqlException, so the caller sees them and decides what
        ' happens to the transaction.
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns a VO.Nationality filled from the row with the given ID; when no row matches, the new
    ''' object comes back with properties as its constructor left them and no exception is raised,
    ''' so DataExists is the way to tell a miss.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As VO.Nationality

        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlDataReader = Nothing

        Dim clsData As New VO.Nationality

        Try

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                             "	A.ID, A.Name, A.StatusID, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf & _
                             "	A.LogInc" & vbCrLf & _
                             "FROM mstNationality A" & vbCrLf & _
                             "WHERE" & vbCrLf & _
                             "	A.ID=@ID" & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With
            ' The reader is built from the connection and command; the command already carries the
            ' transaction set above.
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                ' HasRows guards the single Read, so an empty result leaves clsData untouched.
                If .HasRows Then
                    .Read()
                    ' CInt, CStr and CDate throw on a DBNull value, so every listed column must be
                    ' filled for the row to load.
                    clsData.ID = CInt(.Item("ID"))
                    clsData.Name = CStr(.Item("Name"))
                    clsData.StatusID = CInt(.Item("StatusID"))
                    clsData.CreatedBy = CStr(.Item("CreatedBy"))
                    clsData.CreatedDate = CDate(.Item("CreatedDate"))
                    clsData.LogBy = CStr(.Item("LogBy"))
                    clsData.LogDate = CDate(.Item("LogDate"))
                    clsData.LogInc = CInt(.Item("LogInc"))
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing the reader in Finally runs whether the read succeeded or threw, so the
            ' connection can take the next command.
            If sqlDR IsNot Nothing Then sqlDR.Close()
        End Try

        Return clsData

    End Function

    ''' <summary>
    ''' Soft delete: the row stays and only its StatusID becomes the InActive value, so ListData
    ''' still shows it while ListDataForCombo does not. An unknown ID updates nothing and raises no
    ''' error here.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer)

        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "UPDATE mstNationality " & vbCrLf & _
                           "SET StatusID=@StatusID " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns the next ID as the largest ID plus one; ISNULL turns the MAX of an empty table into
    ''' 0, so the first ID is 1. Example: IDs 1, 2 and 5 give 6, since gaps are not reused.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer

        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlDataReader = Nothing

        Dim intID As Integer = 0

        Try

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1" & vbCrLf & _
                             "	ID=ISNULL(MAX(ID),0)" & vbCrLf & _
                             "FROM mstNationality" & vbCrLf
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                ' MAX without GROUP BY yields one row even on an empty table, so this branch runs
                ' and intID stays 0 only if no row is reported.
                If .HasRows Then
                    .Read()
                    ' The 1 is added to the value read from the column before CInt converts it, so
                    ' a maximum of 5 returns 6.
                    intID = CInt(.Item("ID") + 1)
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlDR IsNot Nothing Then sqlDR.Close()
        End Try

        Return intID

    End Function

    ''' <summary>
    ''' True when a row with the given ID exists in any status, so rows made inactive by DeleteData
    ''' still count as existing.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean

        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlDataReader = Nothing

        Dim bolData As Boolean = False

        Try

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1" & vbCrLf & _
                             "	ID" & vbCrLf & _
                             "FROM mstNationality" & vbCrLf & _
                             "WHERE " & vbCrLf & _
                             "	ID=@ID" & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolData = True
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlDR IsNot Nothing Then sqlDR.Close()
        End Try

        Return bolData

    End Function

    ''' <summary>
    ''' Returns the StatusID of the row with the given ID, or 1 when no row matches; the ID arrives
    ''' as a string and is sent as a VarChar of up to 20 characters, leaving the server to compare
    ''' it with the ID column.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As String) As Integer

        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlDataReader = Nothing

        Dim intStatusID As Integer = 1

        Try

            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   StatusID " & vbCrLf & _
                               "FROM mstNationality " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 20).Value = intID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    intStatusID = CInt(.Item("StatusID"))
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlDR IsNot Nothing Then sqlDR.Close()
        End Try

        Return intStatusID

    End Function

#Region "FOR HO Request"

    ''' <summary>
    ''' Reads every column of every row, active or not, with no join or filter, so each row carries
    ''' the columns that SaveDataAll inserts.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT [ID]" & vbCrLf & _
                           "      ,[Name]" & vbCrLf & _
                           "      ,[StatusID]" & vbCrLf & _
                           "      ,[CreatedBy]" & vbCrLf & _
                           "      ,[CreatedDate]" & vbCrLf & _
                           "      ,[LogBy]" & vbCrLf & _
                           "      ,[LogDate]" & vbCrLf & _
                           "      ,[LogInc]" & vbCrLf & _
                           "  FROM [dbo].[mstNationality]" & vbCrLf
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

    End Function

    ''' <summary>
    ''' Inserts one row exactly as given, including ID, creator, both dates and LogInc, whereas
    ''' SaveData stamps the server time and current user. Running DeleteDataAll first in the same
    ''' transaction and then this once per row rebuilds the table, and rolling back after any failed
    ''' insert restores the old rows.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Nationality)

        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO [dbo].[mstNationality]" & vbCrLf & _
                                   "           ([ID]" & vbCrLf & _
                                   "           ,[Name]" & vbCrLf & _
                                   "           ,[StatusID]" & vbCrLf & _
                                   "           ,[CreatedBy]" & vbCrLf & _
                                   "           ,[CreatedDate]" & vbCrLf & _
                                   "           ,[LogBy]" & vbCrLf & _
                                   "           ,[LogDate]" & vbCrLf & _
                                   "           ,[LogInc])" & vbCrLf & _
                                   "     VALUES" & vbCrLf & _
                                   "           (@ID " & vbCrLf & _
                                   "           ,@Name " & vbCrLf & _
                                   "           ,@StatusID " & vbCrLf & _
                                   "           ,@CreatedBy " & vbCrLf & _
                                   "           ,@CreatedDate " & vbCrLf & _
                                   "           ,@LogBy " & vbCrLf & _
                                   "           ,@LogDate " & vbCrLf & _
                                   "           ,@LogInc )" & vbCrLf
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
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
    ''' Deletes every row of mstNationality, active or inactive, since there is no WHERE clause; the
    ''' rows return only if the caller's transaction is rolled back.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)

        Dim sqlCmd As New SqlClient.SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE mstNationality " & vbCrLf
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
