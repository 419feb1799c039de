' Reads and writes the mstBloodType master table. Every method attaches the caller's connection
' and transaction to its command, so the caller opens the transaction and decides when to commit
' or roll back. Reads go through SQL.QueryDataTable (for DataTable results) or SQL.ExecuteReader
' (for single values or rows), and writes go through SQL.ExecuteNonQuery. A new row is usually
' created by calling GetMaxID for the next ID and then SaveData with bolNew True. DeleteData only
' marks a row inactive, while DeleteDataAll removes every row; together with
' CollectDataForPostToHO and SaveDataAll, it lets the whole table be exported and then rewritten
' row by row with its audit columns intact.
Imports System.Data.SqlClient

Namespace DL
Public Class BloodType

    ''' <summary>
    ''' Returns every blood type row whatever its status, with StatusInfo holding the matching
    ''' mstStatus name. Because the join is INNER, a row whose StatusID has no entry in mstStatus is
    ''' left out of the result.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable


        Dim sqlDT As DataTable

        Dim sqlcmd As New SqlCommand
        With sqlcmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "SELECT " & vbCrLf &
                            vbTab & "A.ID, A.Name, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                            "FROM mstBloodType A" & vbCrLf &
                            "INNER JOIN mstStatus MSS ON " & vbCrLf &
                            "   A.StatusID=MSS.ID " & vbCrLf &
                            ""
        End With

        ' The table comes back with the columns named in the SELECT, including the StatusInfo
        ' alias, which callers can bind to for display.
        sqlDT = SQL.QueryDataTable(sqlcmd, sqlTrans, 300)
        Return sqlDT

    End Function
    ''' <summary>
    ''' Returns only ID and Name for rows whose StatusID equals the Active value. A row made
    ''' inactive by DeleteData disappears from this list but still shows in ListData.
    ''' </summary>
    Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable


        Dim sqlDT As DataTable

        Dim sqlcmd As New SqlCommand
        With sqlcmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT " & vbCrLf &
                           "     A.ID, A.Name " & vbCrLf &
                           "FROM mstBloodType A " & vbCrLf &
                           "WHERE A.StatusID=@StatusID " & vbCrLf &
                           ""
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = ERPSLib.VO.Status.Values.Active
        End With

        sqlDT = SQL.QueryDataTable(sqlcmd, sqlTrans, 300)
        Return sqlDT

    End Function
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection,
                               ByRef sqlTrans As SqlTransaction,
                               ByVal bolNew As Boolean,
                               ByVal clsData As ERPSLib.VO.BloodType)


        Dim cmd As SqlCommand
        cmd = New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans

            ' The INSERT does not name LogInc, so that column gets whatever the table supplies on
            ' insert.
            If bolNew Then
                .CommandText = "INSERT INTO mstBloodType" & vbCrLf &
                               vbTab & "(ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
                               "VALUES " & vbCrLf &
                               vbTab & "(@ID, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf &
                               ""
            Else
                ' If no row has @ID, the UPDATE changes zero rows and this method raises no error.
                .CommandText = "UPDATE mstBloodType SET " & vbCrLf &
                               vbTab & "Name=@Name, " & vbCrLf &
                               vbTab & "StatusID=@StatusID, " & vbCrLf &
                               vbTab & "LogBy=@LogBy, " & vbCrLf &
                               vbTab & "LogDate=GETDATE(), " & vbCrLf &
                               vbTab & "LogInc=LogInc+1" & vbCrLf &
                               "WHERE" & vbCrLf &
                               vbTab & "ID=@ID" & vbCrLf &
                               ""
            End If

            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            ' The object's CreatedBy, CreatedDate, LogDate and LogInc are ignored here; only ID,
            ' Name, StatusID and LogBy are sent.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

        End With

        Try
            SQL.ExecuteNonQuery(cmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Reads one row by ID into a new object. When no row matches, the freshly constructed object
    ''' is returned with nothing assigned, so callers never receive Nothing and must check the
    ''' fields themselves.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As ERPSLib.VO.BloodType


        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim clsData As New ERPSLib.VO.BloodType

        Try
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               vbTab & "A.ID, A.Name, A.StatusID, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                               vbTab & "A.LogInc" & vbCrLf &
                               "FROM mstBloodType A" & vbCrLf &
                               "WHERE" & vbCrLf &
                               vbTab & "A.ID=@ID" & vbCrLf &
                               ""
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            ' The transaction travels on the command itself; only the connection and command are
            ' handed to the reader helper.
            dr = SQL.ExecuteReader(sqlCon, cmd, 300)

            With dr
                If .HasRows Then
                    ' A single Read is enough because the query is TOP 1 on a key match.
                    .Read()

                    clsData.ID = dr("ID")
                    clsData.Name = dr("Name")
                    clsData.StatusID = dr("StatusID")
                    clsData.CreatedBy = dr("CreatedBy")
                    clsData.CreatedDate = dr("CreatedDate")
                    clsData.LogBy = dr("LogBy")
                    clsData.LogDate = dr("LogDate")
                    clsData.LogInc = dr("LogInc")

                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally, on both success and failure, because a
            ' SqlConnection without multiple active result sets cannot run another command while a
            ' reader is open on it.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return clsData

    End Function
    ''' <summary>
    ''' Soft delete: the row stays in the table with StatusID set to InActive. LogBy, LogDate and
    ''' LogInc are not touched, unlike an update through SaveData.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer)


        Dim cmd As SqlCommand
        cmd = New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandText = "UPDATE mstBloodType " & vbCrLf &
                           "SET StatusID=@StatusID " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "   ID=@ID " & vbCrLf &
                           ""
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = ERPSLib.VO.Status.Values.InActive
        End With

        Try
            SQL.ExecuteNonQuery(cmd, sqlTrans)

        Catch ex As SqlException
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Despite the name, this returns the next free ID, not the current maximum. For example, if
    ''' the maximum ID is 7 it returns 8, and ISNULL turns an empty table into 0 so the first ID is
    ''' 1.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection,
                                    ByRef sqlTrans As SqlTransaction) As Integer

        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim intNewID As Integer = 0

        Try
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1" & vbCrLf &
                                vbTab & "ID=ISNULL(MAX(ID),0)" & vbCrLf &
                                "FROM mstBloodType" & vbCrLf &
                                ""
            End With

            dr = SQL.ExecuteReader(sqlCon, cmd, 300)

            With dr
                ' An aggregate query always yields one row, so this branch runs; the starting
                ' value of 0 is kept only if no row comes back.
                If .HasRows Then
                    .Read()
                    intNewID = dr("ID") + 1
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return intNewID

    End Function
    ''' <summary>
    ''' Returns True when any row has the given ID, whether it is active or inactive, so it can be
    ''' used to check an ID before inserting it.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection,
                                      ByRef sqlTrans As SqlTransaction,
                                      ByVal intID As Integer) As Boolean

        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim bolResult As Boolean = False

        Try
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT TOP 1" & vbCrLf &
                               vbTab & "ID" & vbCrLf &
                               "FROM mstBloodType" & vbCrLf &
                               "WHERE " & vbCrLf &
                               vbTab & "ID=@ID" & vbCrLf &
                               ""
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            dr = SQL.ExecuteReader(sqlCon, cmd, 300)

            With dr
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return bolResult

    End Function
    ''' <summary>
    ''' intID is a String and is sent as VarChar(20) to be compared with ID. SQL Server converts it
    ''' to match the column, so a value that is not numeric makes the query fail on the server.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection,
                                       ByRef sqlTrans As SqlTransaction,
                                       ByVal intID As String) As Integer

        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        ' Returns 1 when no row matches the ID.
        Dim intResult As Integer = 1

        Try
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               "   StatusID " & vbCrLf &
                               "FROM mstBloodType " & vbCrLf &
                               "WHERE  " & vbCrLf &
                               "   ID=@ID " & vbCrLf &
                               ""
                .Parameters.Add("@ID", SqlDbType.VarChar, 20).Value = intID
            End With

            dr = SQL.ExecuteReader(sqlCon, cmd, 300)

            With dr
                If .HasRows = True Then
                    .Read()
                    ' The StatusID read here is the same column that DeleteData sets to InActive,
                    ' so it reflects soft deletes.
                    intResult = .Item("StatusID")
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

        Return intResult

    End Function
    ''' <summary>
    ''' Returns every row with all eight stored columns, inactive rows included and without the
    ''' status join. This is the shape that SaveDataAll expects to write back one row at a time.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim sqlDT As DataTable
        Dim sqlcmd As New SqlCommand

        With sqlcmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT [ID]" & vbCrLf &
                            "      ,[Name]" & vbCrLf &
                            "      ,[StatusID]" & vbCrLf &
                            "      ,[CreatedBy]" & vbCrLf &
                            "      ,[CreatedDate]" & vbCrLf &
                            "      ,[LogBy]" & vbCrLf &
                            "      ,[LogDate]" & vbCrLf &
                            "      ,[LogInc]" & vbCrLf &
                            "  FROM [dbo].[mstBloodType]" & vbCrLf &
                            ""
        End With

        sqlDT = SQL.QueryDataTable(sqlcmd, sqlTrans, 300)
        Return sqlDT

    End Function
    ''' <summary>
    ''' Inserts a row exactly as given, including CreatedDate, LogDate and LogInc. SaveData instead
    ''' stamps the server time, so this is the method that keeps a copied row's audit history
    ''' unchanged.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection,
                               ByRef sqlTrans As SqlTransaction,
                               ByVal clsData As ERPSLib.VO.BloodType)


        Dim cmd As SqlCommand
        cmd = New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO [dbo].[mstBloodType]" & vbCrLf &
                            "           ([ID]" & vbCrLf &
                            "           ,[Name]" & vbCrLf &
                            "           ,[StatusID]" & vbCrLf &
                            "           ,[CreatedBy]" & vbCrLf &
                            "           ,[CreatedDate]" & vbCrLf &
                            "           ,[LogBy]" & vbCrLf &
                            "           ,[LogDate]" & vbCrLf &
                            "           ,[LogInc])" & vbCrLf &
                            "     VALUES" & vbCrLf &
                            "           (@ID " & vbCrLf &
                            "           ,@Name " & vbCrLf &
                            "           ,@StatusID " & vbCrLf &
                            "           ,@CreatedBy " & vbCrLf &
                            "           ,@CreatedDate " & vbCrLf &
                            "           ,@LogBy " & vbCrLf &
                            "           ,@LogDate " & vbCrLf &
                            "           ,@LogInc )" & vbCrLf &
                            ""

            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            ' LogInc is written as given rather than incremented, so a copied row keeps its edit
            ' count.
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc

        End With

        Try
            SQL.ExecuteNonQuery(cmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Hard delete: every row is removed with no WHERE clause, unlike DeleteData's status change.
    ''' The rows can be recovered only by rolling back the caller's transaction.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)


        Dim cmd As SqlCommand
        cmd = New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The trailing line break is harmless; the statement is just DELETE on the whole
            ' table.
            .CommandText = "DELETE mstBloodType " & vbCrLf
        End With

        Try
            ' Any SqlException raised here propagates to the caller, which is expected to roll
            ' back the shared transaction.
            SQL.ExecuteNonQuery(cmd, sqlTrans)

        Catch ex As SqlException
            Throw ex
        End Try

    End Sub



End Class
End Namespace
