' Data-access routines for the mstUOM table. Every method builds a SqlCommand on the caller's
' connection and transaction and hands it to the shared SQL helper, so several calls can share one
' transaction that the caller commits or rolls back. Reads return either DataTables or a filled
' VO.UOM, and writes change rows one at a time. To add a record, the caller first gets the next ID
' from GetMaxID and then passes it to SaveData with bolNew set to True. CollectDataForPostToHO,
' DeleteDataAll and SaveDataAll read, clear and reload whole rows, keeping their audit columns as
' they are.
Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' The class holds only Shared methods and no fields, so calls share no state except the connection
''' and transaction the caller passes in.
''' </summary>
Public Class UOM

    ''' <summary>
    ''' Returns rows of every status. Because of the INNER JOIN, a row whose StatusID has no match
    ''' in mstStatus is left out. StatusInfo holds the status name.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Dim cmd As New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "SELECT " & vbCrLf &
                "     A.ID, A.Code, A.Name, A.StatusID, B.Name AS StatusInfo, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate  " & vbCrLf &
                "FROM mstUOM A " & vbCrLf &
                "INNER JOIN mstStatus B ON " & vbCrLf &
                "    A.StatusID=B.ID " & vbCrLf

        End With

        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Filters on VO.Status.Values.Active, so rows soft-deleted by DeleteData no longer appear
    ''' here. It returns only ID and Code.
    ''' </summary>
    Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Dim cmd As New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "SELECT " & vbCrLf &
                "     A.ID, A.Code " & vbCrLf &
                "FROM mstUOM A " & vbCrLf &
                "WHERE A.StatusID=@StatusID " & vbCrLf

            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
        End With

        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' bolNew chooses between INSERT and UPDATE. The insert never generates an ID, so clsData.ID
    ''' must already hold a new value, for example from GetMaxID.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.UOM)
        Dim cmd As New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            If bolNew = True Then
                ' On insert, @LogBy fills both CreatedBy and LogBy, and both dates come from the
                ' server clock through GETDATE(). Any CreatedBy or date values in clsData are
                ' ignored.
                .CommandText = "INSERT INTO mstUOM " & vbCrLf &
                    "    (ID, Code, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)   " & vbCrLf &
                    "VALUES " & vbCrLf &
                    "    (@ID, @Code, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())  " & vbCrLf
            Else
                ' The update matches on ID, adds 1 to LogInc and leaves CreatedBy and CreatedDate
                ' unchanged. If no row has that ID, zero rows are affected and the SQL itself
                ' raises no error.
                .CommandText = "UPDATE mstUOM SET " & vbCrLf &
                    "    Name=@Name, " & vbCrLf &
                    "    Code=@Code, " & vbCrLf &
                    "    StatusID=@StatusID, " & vbCrLf &
                    "    LogInc=LogInc+1, " & vbCrLf &
                    "    LogBy=@LogBy, " & vbCrLf &
                    "    LogDate=GETDATE() " & vbCrLf &
                    "WHERE " & vbCrLf &
                    "    ID=@ID " & vbCrLf
            End If

            ' All five parameters are added for both branches. The sizes 10, 20 and 100 match the
            ' VarChar lengths declared for these columns.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Code", SqlDbType.VarChar, 10).Value = clsData.Code
            .Parameters.Add("@Name", SqlDbType.VarChar, 100).Value = clsData.Name
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

        End With

        ' Only SqlException is caught and rethrown here. Other exceptions pass up unchanged.
        Try
            SQL.ExecuteNonQuery(cmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' If no row matches intID, the VO.UOM created above is returned without any fields set.
    ''' Callers that need to know whether the row exists can use DataExists.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As VO.UOM
        Dim cmd As New SqlCommand
        Dim sdr As SqlDataReader = Nothing
        Dim clsData As New VO.UOM

        Try

            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "    A.ID, A.Code, A.Name, A.StatusID, A.LogBy, A.LogDate  " & vbCrLf &
                    "FROM mstUOM A " & vbCrLf &
                    "WHERE " & vbCrLf &
                    "    ID=@ID " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = intID

            End With

            sdr = SQL.ExecuteReader(sqlCon, cmd, 300)

            ' TOP 1 on the ID filter means at most one row, so a single Read is enough.
            With sdr
                If .HasRows = True Then
                    .Read()
                    clsData.ID = .Item("ID")
                    clsData.Code = .Item("Code")
                    clsData.Name = .Item("Name")
                    clsData.StatusID = .Item("StatusID")
                    clsData.LogBy = .Item("LogBy")
                    clsData.LogDate = .Item("LogDate")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The Finally block closes the reader whether the read succeeds or fails. Without
            ' MARS, a connection allows only one open DataReader, so a reader left open would
            ' block the next command on this shared connection.
            If Not sdr Is Nothing Then
                sdr.Close()
            End If
        End Try

        Return clsData
    End Function

    ''' <summary>
    ''' Performs a soft delete by setting StatusID to InActive; the row stays in the table. LogBy,
    ''' LogDate and LogInc are not updated here.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer)
        Dim cmd As New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "UPDATE mstUOM " & vbCrLf &
                "SET StatusID=@StatusID " & vbCrLf &
                "WHERE " & vbCrLf &
                "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive

        End With

        Try
            SQL.ExecuteNonQuery(cmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Computes the next ID as the largest ID plus one. With IDs 3, 5 and 7, MAX gives 7 and the
    ''' method returns 8. On an empty table, ISNULL turns the NULL maximum into 0, so the result is
    ''' 1.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer
        Dim cmd As New SqlCommand
        Dim sdr As SqlDataReader = Nothing
        Dim intRes As Integer = 1
        Try
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   ID=ISNULL(MAX(ID),0) " & vbCrLf &
                    "FROM mstUOM " & vbCrLf

            End With

            ' An aggregate query with no GROUP BY always returns one row, so HasRows is True even
            ' on an empty table.
            sdr = SQL.ExecuteReader(sqlCon, cmd, 300)

            With sdr
                If .HasRows = True Then
                    .Read()
                    intRes = .Item("ID") + 1
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sdr Is Nothing Then
                sdr.Close()
            End If
        End Try

        Return intRes
    End Function

    ''' <summary>
    ''' Returns True when any row has this ID, whatever its status, so soft-deleted rows still
    ''' count.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean
        Dim cmd As New SqlCommand
        Dim sdr As SqlDataReader = Nothing
        Dim bolRes As Boolean = False

        Try

            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   ID " & vbCrLf &
                    "FROM mstUOM " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID

            End With

            sdr = SQL.ExecuteReader(sqlCon, cmd, 300)

            With sdr
                If .HasRows = True Then
                    .Read()
                    bolRes = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sdr Is Nothing Then
                sdr.Close()
            End If
        End Try

        Return bolRes
    End Function
  
    ''' <summary>
    ''' Returns 1 when no row matches intID, so callers cannot tell a missing row from a row whose
    ''' StatusID is 1.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Integer
        Dim cmd As New SqlCommand
        Dim sdr As SqlDataReader = Nothing
        Dim intRes As Integer = 1

        Try
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   StatusID " & vbCrLf &
                    "FROM mstUOM " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ID=@ID " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = intID

            End With

            sdr = SQL.ExecuteReader(sqlCon, cmd, 300)

            With sdr
                If .HasRows = True Then
                    .Read()
                    intRes = .Item("StatusID")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sdr Is Nothing Then
                sdr.Close()
            End If
        End Try

        Return intRes
    End Function

    ''' <summary>
    ''' Reads every row without a status filter or join, including LogInc. The column list matches
    ''' the parameters that SaveDataAll expects.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Dim cmd As New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "SELECT [ID]
      ,[Code]
      ,[Name]
      ,[StatusID]
      ,[CreatedBy]
      ,[CreatedDate]
      ,[LogBy]
      ,[LogDate]
      ,[LogInc]
  FROM [dbo].[mstUOM]
"

        End With

        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts the row exactly as given, including ID, creator, both dates and LogInc. Unlike
    ''' SaveData, it keeps the source's audit values instead of stamping GETDATE().
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.UOM)
        Dim cmd As New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "INSERT INTO [dbo].[mstUOM]
           ([ID]
           ,[Code]
           ,[Name]
           ,[StatusID]
           ,[CreatedBy]
           ,[CreatedDate]
           ,[LogBy]
           ,[LogDate]
           ,[LogInc])
     VALUES
           (@ID 
           ,@Code 
           ,@Name 
           ,@StatusID 
           ,@CreatedBy 
           ,@CreatedDate 
           ,@LogBy 
           ,@LogDate 
           ,@LogInc )
"

            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Code", SqlDbType.VarChar, 10).Value = clsData.Code
            .Parameters.Add("@Name", SqlDbType.VarChar, 100).Value = clsData.Name
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc

        End With

        Try
            SQL.ExecuteNonQuery(cmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Physically removes every row because there is no WHERE clause. Since it runs inside the
    ''' caller's transaction, a rollback restores the rows. When followed by SaveDataAll for each
    ''' collected row, it replaces the whole table.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        Dim cmd As New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' T-SQL accepts DELETE without FROM, so this form is the same as DELETE FROM mstUOM.
            .CommandText = "DELETE mstUOM " & vbCrLf

        End With

        Try
            SQL.ExecuteNonQuery(cmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub
End Class
End Namespace
