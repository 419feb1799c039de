' Data access for the mstChartOfAccountGroup table, written as shared methods that each build a
' text SqlCommand on the caller's connection and transaction and pass it to the SQL helper. Reads
' come back as DataTables, a VO.ChartOfAccountGroup, an ID, a status or a flag, and writes go
' through SQL.ExecuteNonQuery. No method commits or rolls back, so the caller owns the transaction
' and decides what happens after a thrown exception. GetMaxID gives the next free ID for SaveData
' inserts. DeleteData only flips the status, while CollectDataForPostToHO, DeleteDataAll and
' SaveDataAll read, wipe and rewrite whole rows with their audit columns kept.
Imports ERPSLib.VO
Imports ERPSLib.UI
Imports System.Data.SqlClient

Namespace DL
Public Class ChartOfAccountGroup
    ''' <summary>
    ''' Returns every group whatever its status, with the status and type names joined in. Because
    ''' both joins are INNER, a row whose StatusID or COAType has no match in mstStatus or
    ''' mstChartOfAccountType is left out of the result.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        'Deklarasi 
        Dim sqlCOM As New SqlCommand

        'Setting SQL Command
        With sqlCOM
            'Setting Properties SQL Command
            .Connection = sqlCon
            ' SqlCommand requires this to be the transaction pending on sqlCon when one is open,
            ' otherwise execution throws. Every method here therefore takes the pair together.
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "SELECT " & vbCrLf &
                            "     A.ID, A.Name, A.AliasName, C.Name AS Tipe, A.StatusID,B.Name AS StatusInfo, " &
                            " A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate  " & vbCrLf &
                            "FROM mstChartOfAccountGroup A " & vbCrLf &
                            "INNER JOIN mstStatus B " & " ON  " & vbCrLf &
                            "    A.StatusID=B.ID" & vbCrLf &
                            "INNER JOIN mstChartOfAccountType C " & " ON  " & vbCrLf &
                            "    A.COAType=C.ID" & vbCrLf


        End With

        'Eksekusi Query
        Return SQL.QueryDataTable(sqlCOM, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Lists only ID and Name, and only for groups whose StatusID equals the Active value, so rows
    ''' soft-deleted by DeleteData drop out of this list but still appear in ListData.
    ''' </summary>
    Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        'Deklarasi 
        Dim sqlCOM As New SqlCommand

        'Setting SQL Command
        With sqlCOM
            'Setting Properties SQL Command
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "SELECT " & vbCrLf &
                            "     A.ID, A.Name " & vbCrLf &
                            "FROM mstChartOfAccountGroup A " & vbCrLf &
                            "WHERE " & vbCrLf &
                            "    A.StatusID=@StatusID" & vbCrLf

            'Setting Value untuk masing-masing parameter.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = ERPSLib.VO.Status.Values.Active
        End With

        'Eksekusi Query
        Return SQL.QueryDataTable(sqlCOM, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' bolNew picks INSERT or UPDATE against the same parameter set. On insert, clsData.ID must
    ''' already hold a fresh key, for example from GetMaxID. On update, an ID that matches no row
    ''' changes nothing and raises no error.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                           ByVal bolNew As Boolean, ByVal clsData As VO.ChartOfAccountGroup)
        'Deklarasi 
        Dim sqlCOM As New SqlCommand

        'Setting SQL Command
        With sqlCOM
            'Setting Properties SQL Command
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            'Setting Query
            If bolNew = True Then
                'INSERT Data 
                .CommandText = "INSERT INTO mstChartOfAccountGroup " & vbCrLf & _
                               "    (ID, Name, AliasName, COAType, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)   " & vbCrLf & _
                               "VALUES " & vbCrLf & _
                               "    (@ID, @Name, @AliasName, @COAType, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())  " & vbCrLf
            Else
                'UPDATE Data 
                .CommandText = "UPDATE mstChartOfAccountGroup SET " & vbCrLf & _
                               "    Name=@Name, " & vbCrLf & _
                               "    AliasName=@AliasName, " & vbCrLf & _
                               "    COAType=@COAType, " & vbCrLf & _
                               "    StatusID=@StatusID, " & vbCrLf & _
                               "    LogInc=LogInc+1, " & vbCrLf & _
                               "    LogBy=@LogBy, " & vbCrLf & _
                               "    LogDate=GETDATE() " & vbCrLf & _
                               "WHERE " & vbCrLf & _
                               "    ID=@ID " & vbCrLf
            End If

            'Setting Value untuk masing-masing parameter.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID 'PK
            .Parameters.Add("@Name", SqlDbType.VarChar, 100).Value = clsData.Name
            .Parameters.Add("@AliasName", SqlDbType.VarChar, 100).Value = clsData.AliasName
            .Parameters.Add("@COAType", SqlDbType.Int).Value = clsData.COAType
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            ' A 20-character VarChar that also fills CreatedBy on insert.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

        End With

        'Eksekusi Query
        Try
            ' Only SqlException is caught and rethrown; any other exception passes up unchanged as
            ' well, so the caller's transaction is left open either way.
            SQL.ExecuteNonQuery(sqlCOM, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Always returns an object. When no row has intID, the new VO comes back with its default
    ''' field values, so callers that need to tell a missing row apart should check DataExists
    ''' first.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                     ByVal intID As Integer) As VO.ChartOfAccountGroup
        'Deklarasi 
        Dim sqlCOM As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing

        ' Assigning to the function name sets the return value early, so the object is returned
        ' even when the reader finds no row.
        GetDetail = New VO.ChartOfAccountGroup

        Try
            'Setting SQL Command
            With sqlCOM
                'Setting Properties SQL Command
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "    A.ID, A.Name, A.AliasName, A.COAType, A.StatusID, A.LogBy, A.LogDate  " & vbCrLf & _
                               "FROM mstChartOfAccountGroup A " & vbCrLf & _
                               "WHERE " & vbCrLf & _
                               "    ID=@ID " & vbCrLf

                'Setting Value untuk masing-masing parameter.
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            'Eksekusi Query
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCOM, 300)

            'Pengecekan Data
            With sqlDR
                ' ID is matched under TOP 1, so at most one row comes back and a single Read is
                ' enough.
                If (.HasRows) Then
                    'Jika Data Ada
                    'Baca data satu per satu  
                    Call .Read()
                    'Lalu masukan datanya ke Class yang bertipe VO
                    GetDetail.ID = CInt(.Item("ID"))
                    ' CStr, CInt and CDate throw on DBNull, so Name, COAType, AliasName, StatusID,
                    ' LogBy and LogDate must be non-null for this row. CreatedBy and CreatedDate
                    ' are not read.
                    GetDetail.Name = CStr(.Item("Name"))
                    GetDetail.COAType = CInt(.Item("COAType"))
                    GetDetail.AliasName = CStr(.Item("AliasName"))
                    GetDetail.StatusID = CInt(.Item("StatusID"))
                    GetDetail.LogBy = CStr(.Item("LogBy"))
                    GetDetail.LogDate = CDate(.Item("LogDate"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally so the connection is free for the next command even
            ' when a cast above throws.
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
    End Function

    ''' <summary>
    ''' A soft delete: the row stays and only StatusID becomes InActive, which hides it from
    ''' ListDataForCombo. LogBy, LogDate and LogInc are not touched.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer)
        'Deklarasi 
        Dim sqlCOM As New SqlCommand


        'Setting SQL Command
        With sqlCOM
            'Setting Properties SQL Command
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "UPDATE mstChartOfAccountGroup " & vbCrLf &
                           "SET StatusID=@StatusID " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "   ID=@ID " & vbCrLf


            'Setting Value untuk masing-masing parameter.
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive
        End With

        'Eksekusi Query
        Try
            SQL.ExecuteNonQuery(sqlCOM, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the highest ID plus one across all rows, inactive ones included. ISNULL turns the
    ''' MAX of an empty table into 0, giving 1. A table whose largest ID is 7 gives 8.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer
        'DEKLARASI
        Dim sqlCOM As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        'INISIALISASI
        GetMaxID = 1

        Try
            'SETTING SQL COMMAND
            With sqlCOM
                'SETTING PROPERTIES SQL COMMAND
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                'SQL Command untuk mengambil data 
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID=ISNULL(MAX(ID),0) " & vbCrLf & _
                               "FROM mstChartOfAccountGroup " & vbCrLf
            End With
            'EKSEKUSI QUERY
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCOM, 300)
            'PENGECEKAN DATA
            With sqlDR
                ' The early GetMaxID = 1 only remains if no row is returned, which the aggregate
                ' query above does not allow.
                If (.HasRows) Then
                    Call .Read()
                    'JIKA ADA MAKA AMBIL ID NYA
                    GetMaxID = .Item("ID") + 1
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' True when any row carries intID, whatever its status, so a soft-deleted ID still counts as
    ''' existing.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean
        'DEKLARASI
        Dim sqlCOM As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        'INISIALISASI
        DataExists = False

        Try
            'SETTING SQL COMMAND
            With sqlCOM
                'SETTING PROPERTIES SQL COMMAND
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM mstChartOfAccountGroup " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            'EKSEKUSI QUERY
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCOM, 300)

            'PENGECEKAN DATA
            With sqlDR
                If (.HasRows) Then
                    'JIKA ADA MAKA BACA DATANYA
                    Call .Read()
                    'KEMUDIAN SET DATAEXISTS MENJADI TRUE  
                    DataExists = True
                End If
            End With


        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns the row's StatusID, or 1 when no row has intID, because the initial value is kept
    ''' when the reader is empty.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Integer
        'DEKLARASI
        Dim sqlCOM As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        'INISIALISASI
        GetStatusID = 1

        Try
            'SETTING SQL COMMAND
            With sqlCOM
                'SETTING PROPERTIES SQL COMMAND
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   StatusID " & vbCrLf & _
                               "FROM mstChartOfAccountGroup " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            'EKSEKUSI QUERY
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCOM, 300)

            'PENGECEKAN DATA
            With sqlDR
                If (.HasRows) Then
                    'JIKA ADA MAKA BACA DATANYA
                    Call .Read()
                    ' CInt throws if StatusID is NULL in the stored row.
                    GetStatusID = CInt(.Item("StatusID"))
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
    End Function

    ''' <summary>
    ''' Reads every column of every row, LogInc and both Created columns included and with no status
    ''' filter. The result carries the full audit state that SaveDataAll writes back.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        'Deklarasi 
        Dim sqlCOM As New SqlCommand

        'Setting SQL Command
        With sqlCOM
            'Setting Properties SQL Command
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "SELECT [ID]" & vbCrLf & _
                            "      ,[AliasName]" & vbCrLf & _
                            "      ,[Name]" & vbCrLf & _
                            "      ,[COAType]" & vbCrLf & _
                            "      ,[StatusID]" & vbCrLf & _
                            "      ,[CreatedBy]" & vbCrLf & _
                            "      ,[CreatedDate]" & vbCrLf & _
                            "      ,[LogBy]" & vbCrLf & _
                            "      ,[LogDate]" & vbCrLf & _
                            "      ,[LogInc]" & vbCrLf & _
                            "  FROM [dbo].[mstChartOfAccountGroup]" & vbCrLf

        End With

        'Eksekusi Query
        Return SQL.QueryDataTable(sqlCOM, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Unlike SaveData, this inserts the row exactly as given. ID, CreatedBy, CreatedDate, LogBy,
    ''' LogDate and LogInc all come from clsData instead of GETDATE() or an increment, so a row read
    ''' by CollectDataForPostToHO can be written back with its values intact.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.ChartOfAccountGroup)
        'Deklarasi 
        Dim sqlCOM As New SqlCommand

        'Setting SQL Command
        With sqlCOM
            'Setting Properties SQL Command
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "INSERT INTO mstChartOfAccountGroup " & vbCrLf & _
                               "    (ID, Name, AliasName, COAType, StatusID, CreatedBy, CreatedDate, LogBy, LogDate, LogInc)   " & vbCrLf & _
                               "VALUES " & vbCrLf & _
                               "    (@ID, @Name, @AliasName, @COAType, @StatusID, @CreatedBy, @CreatedDate, @LogBy, @LogDate, @LogInc)  " & vbCrLf

            'Setting Value untuk masing-masing parameter.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID 'PK
            .Parameters.Add("@Name", SqlDbType.VarChar, 100).Value = clsData.Name
            .Parameters.Add("@AliasName", SqlDbType.VarChar, 100).Value = clsData.AliasName
            .Parameters.Add("@COAType", SqlDbType.Int).Value = clsData.COAType
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            ' DateTime parameters carry the caller's timestamps unchanged, so the stored dates
            ' keep their original values rather than the time of this insert.
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc

        End With

        'Eksekusi Query
        Try
            ' The insert uses the caller's ID as is; nothing here checks whether that ID already
            ' exists before writing.
            SQL.ExecuteNonQuery(sqlCOM, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Physically removes every row, with no WHERE clause and no status check. It runs inside the
    ''' caller's transaction, so a rollback restores the rows, which SaveDataAll can also refill row
    ''' by row.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        'Deklarasi 
        Dim sqlCOM As New SqlCommand


        'Setting SQL Command
        With sqlCOM
            'Setting Properties SQL Command
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' T-SQL accepts DELETE without FROM; this statement means DELETE FROM
            ' mstChartOfAccountGroup.
            .CommandText = "DELETE mstChartOfAccountGroup " & vbCrLf

        End With

        'Eksekusi Query
        Try
            SQL.ExecuteNonQuery(sqlCOM, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub
End Class
End Namespace
