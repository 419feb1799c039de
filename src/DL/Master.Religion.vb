' Reads and writes the mstReligion table for a caller that already holds an open SqlConnection and
' SqlTransaction, and every shared method attaches both to its own command. Lists come back as
' DataTables through SQL.QueryDataTable. Single records and values are read through
' SQL.ExecuteReader, with the reader closed in a Finally block. Writes go through
' SQL.ExecuteNonQuery. SaveData takes its ID from the caller, and GetMaxID yields the next number
' above the highest stored ID. DeleteData only flags a row inactive, while CollectDataForPostToHO,
' DeleteDataAll and SaveDataAll move whole rows with their audit columns unchanged.
Option Explicit On
Imports System.Data.SqlClient

Namespace DL
    Public Class Religion

        ''' <summary>
        ''' Returns every religion row, active or not, with StatusInfo holding the matching
        ''' mstStatus name. Because the join is INNER, a row whose StatusID has no mstStatus entry
        ''' is left out of the result.
        ''' </summary>
        Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT " & vbCrLf &
                               "	A.ID, A.Name, A.StatusID, StatusInfo=MSS.Name, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                               "	A.LogInc" & vbCrLf &
                               "FROM mstReligion A" & vbCrLf &
                               "INNER JOIN mstStatus MSS ON " & vbCrLf &
                               "   A.StatusID=MSS.ID " & vbCrLf
            End With
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Returns only ID and Name of rows whose StatusID equals VO.Status.Values.Active. Rows
        ''' flagged by DeleteData therefore disappear from this list while ListData still shows
        ''' them.
        ''' </summary>
        Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT " & vbCrLf &
                               "     A.ID, A.Name " & vbCrLf &
                               "FROM mstReligion A " & vbCrLf &
                               "WHERE A.StatusID=@StatusID " & vbCrLf

                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
            End With
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.Religion)
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' bolNew alone picks INSERT or UPDATE, and nothing here checks whether the ID
                ' exists. An UPDATE for a missing ID changes no rows and raises no error here.
                If bolNew = True Then
                    ' On insert, @LogBy fills both CreatedBy and LogBy and the server clock fills
                    ' both dates, so a new row starts with identical creation and log stamps.
                    ' LogInc is not named in this statement.
                    .CommandText = "INSERT INTO mstReligion" & vbCrLf &
                                    "	(ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
                                    "VALUES " & vbCrLf &
                                    "	(@ID, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
                Else
                    ' On update, ID serves only as the key and CreatedBy and CreatedDate stay
                    ' untouched, while LogInc grows by one per save, e.g. 3 becomes 4.
                    .CommandText = "UPDATE mstReligion SET " & vbCrLf &
                                    "	Name=@Name, " & vbCrLf &
                                    "	StatusID=@StatusID, " & vbCrLf &
                                    "	LogBy=@LogBy, " & vbCrLf &
                                    "	LogDate=GETDATE(), " & vbCrLf &
                                    "	LogInc=LogInc+1" & vbCrLf &
                                    "WHERE" & vbCrLf &
                                    "	ID=@ID" & vbCrLf
                End If
                ' The same four parameters serve both statements, and each statement text uses all
                ' four.
                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                .Parameters.Add("@Name", SqlDbType.VarChar, 50).Value = clsData.Name
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            End With

            ' A SqlException is rethrown to the caller, which owns the transaction and decides
            ' whether to roll back.
            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Loads one row by ID into a new VO.Religion. If no row matches, the object is returned
        ''' exactly as its constructor left it, so the return value alone cannot show a missing row;
        ''' DataExists answers that separately.
        ''' </summary>
        Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As VO.Religion
            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim clsData As New VO.Religion

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1 " & vbCrLf &
                                   "	A.ID, A.Name, A.StatusID, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
                                   "	A.LogInc" & vbCrLf &
                                   "FROM mstReligion A" & vbCrLf &
                                   "WHERE" & vbCrLf &
                                   "	A.ID=@ID" & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With

                ' The command already carries the transaction, so only the connection, the command
                ' and 300 are passed here.
                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                With sqlDR
                    If .HasRows Then
                        .Read()
                        ' Each conversion expects a non-null value, so a NULL in any of these
                        ' columns makes CInt, CStr or CDate throw; the Finally block still closes
                        ' the reader.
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
                ' An open reader blocks further commands on a connection without MARS, so it is
                ' closed here on both success and failure.
                If Not (sqlDR Is Nothing) Then sqlDR.Close()
            End Try
            Return clsData
        End Function

        ''' <summary>
        ''' Soft delete: sets StatusID to the InActive value and keeps the row, so DataExists still
        ''' returns True and ListData still lists it. LogBy, LogDate and LogInc are not touched.
        ''' </summary>
        Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer)
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "UPDATE mstReligion " & vbCrLf &
                               "SET StatusID=@StatusID " & vbCrLf &
                               "WHERE " & vbCrLf &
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
        ''' Returns one more than the highest stored ID, e.g. IDs 1, 2 and 7 give 8. ISNULL turns
        ''' the NULL that MAX yields on an empty table into 0, so the first ID is 1. An aggregate
        ''' without GROUP BY returns one row, so the HasRows branch runs; 0 comes back only if it
        ''' does not.
        ''' </summary>
        Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer
            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim intID As Integer = 0
            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" & vbCrLf &
                                   "	ID=ISNULL(MAX(ID),0)" & vbCrLf &
                                   "FROM mstReligion" & vbCrLf
                End With

                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                With sqlDR
                    If .HasRows Then
                        .Read()
                        intID = CInt(.Item("ID") + 1)
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not (sqlDR Is Nothing) Then sqlDR.Close()
            End Try
            Return intID
        End Function

        ''' <summary>
        ''' True when any row has this ID, whatever its status, including rows soft-deleted by
        ''' DeleteData.
        ''' </summary>
        Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean
            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim bolRet As Boolean = False

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandText = "SELECT TOP 1" & vbCrLf &
                                   "	ID" & vbCrLf &
                                   "FROM mstReligion" & vbCrLf &
                                   "WHERE " & vbCrLf &
                                   "	ID=@ID" & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.Int).Value = intID
                End With

                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                With sqlDR
                    If .HasRows Then
                        .Read()
                        bolRet = True
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not (sqlDR Is Nothing) Then sqlDR.Close()
            End Try
            Return bolRet
        End Function

        ''' <summary>
        ''' Takes the ID as a string and binds it as VarChar(20), leaving SQL Server to compare it
        ''' with the ID column. Returns the row's StatusID, or the initial 1 when no row matches, so
        ''' a missing ID and a row whose status is 1 look the same.
        ''' </summary>
        Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As String) As Integer
            Dim sqlCmd As New SqlCommand
            Dim sqlDR As SqlDataReader = Nothing
            Dim intStatusID As Integer = 1

            Try
                With sqlCmd
                    .Connection = sqlCon
                    .Transaction = sqlTrans
                    .CommandType = CommandType.Text
                    .CommandText = "SELECT TOP 1 " & vbCrLf &
                                   "   StatusID " & vbCrLf &
                                   "FROM mstReligion " & vbCrLf &
                                   "WHERE  " & vbCrLf &
                                   "   ID=@ID " & vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 20).Value = intID
                End With

                sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
                With sqlDR
                    If .HasRows = True Then
                        .Read()
                        intStatusID = CType(.Item("StatusID"), Integer)
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not (sqlDR Is Nothing) Then sqlDR.Close()
            End Try
            Return intStatusID
        End Function

        ''' <summary>
        ''' Returns every row with all stored columns, unfiltered and unjoined, so inactive rows and
        ''' the audit fields are included. Its column list matches what SaveDataAll inserts.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlCmd As New SqlCommand
            With sqlCmd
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
                                "  FROM [dbo].[mstReligion]" & vbCrLf

            End With
            Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Unlike SaveData, inserts every column from clsData, including CreatedBy, CreatedDate,
        ''' LogDate and LogInc. A row is therefore copied with its original stamps instead of being
        ''' restamped from GETDATE().
        ''' </summary>
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Religion)
            Dim sqlCmd As New SqlCommand
            'ID, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate, LogInc
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "INSERT INTO [dbo].[mstReligion]" & vbCrLf &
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
        ''' Hard delete with no WHERE clause, so every row goes, active or inactive. Because it runs
        ''' inside the caller's transaction, a rollback undoes it. SaveDataAll calls that follow in
        ''' the same transaction leave the table holding only the rows they insert.
        ''' </summary>
        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "DELETE mstReligion " & vbCrLf
            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try

        End Sub

    End Class
End Namespace
