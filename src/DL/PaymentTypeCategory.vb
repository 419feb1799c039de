Option Explicit On

Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' Data access for mstPaymentTypeCategory. Every method runs on the connection and transaction
''' given by the caller and never commits or rolls back itself.
''' </summary>
Public Class PaymentTypeCategory

    ''' <summary>
    ''' Returns every category, active or inactive, with StatusInfo holding the status name from
    ''' mstStatus. The INNER JOIN drops any category whose StatusID has no matching mstStatus row,
    ''' so such a row never appears here even though it exists in the table.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The vbCrLf breaks only make the statement easier to read in traces; the query would
            ' run the same without them.
            .CommandText = "SELECT " & vbCrLf &
                            "     A.ID, A.Code, A.Name, A.StatusID,B.Name AS StatusInfo,  A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate  " & vbCrLf &
                            "FROM mstPaymentTypeCategory A " & vbCrLf &
                            "INNER JOIN mstStatus B  ON  " & vbCrLf &
                            "    A.StatusID=B.ID" & vbCrLf
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

    End Function


    ''' <summary>
    ''' Returns only ID and Name, the two columns a selection list needs: ID as the value and Name
    ''' as the text shown.
    ''' </summary>
    Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT " & vbCrLf &
                            "     A.ID, A.Name " & vbCrLf &
                            "FROM mstPaymentTypeCategory A " & vbCrLf &
                            "WHERE " & vbCrLf &
                            "    A.StatusID=@StatusID" & vbCrLf
            ' Only active categories are offered for selection. A category marked inactive by
            ' DeleteData drops out of this list but stays in ListData.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

    End Function
    ''' <summary>
    ''' The bolNew flag chooses between INSERT and UPDATE. Both statements use the same parameters,
    ''' so a VO.PaymentTypeCategory filled the same way works for either. The caller decides which
    ''' applies, for example with DataExists on the ID.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, bolNew As Boolean, clsData As VO.PaymentTypeCategory)

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            If bolNew Then
                ' On insert, CreatedBy and LogBy both take @LogBy, and CreatedDate and LogDate
                ' both take the server time from GETDATE(). A new row therefore starts with its
                ' creator and its last editor being the same user at the same moment.
                .CommandText = "INSERT INTO mstPaymentTypeCategory " & vbCrLf &
                                "    (ID, Code, Name, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)   " & vbCrLf &
                                "VALUES " & vbCrLf &
                                "    (@ID, @Code, @Name, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())  " & vbCrLf
            Else
                ' The update keeps CreatedBy and CreatedDate and adds one to LogInc, so LogInc
                ' counts the edits. For example, a row edited twice after its insert has LogInc
                ' raised by 2. If no row has the given ID, the statement itself changes nothing.
                .CommandText = "UPDATE mstPaymentTypeCategory SET " & vbCrLf &
                                "    Code=@Code, " & vbCrLf &
                                "    Name=@Name, " & vbCrLf &
                                "    StatusID=@StatusID, " & vbCrLf &
                                "    LogInc=LogInc+1, " & vbCrLf &
                                "    LogBy=@LogBy, " & vbCrLf &
                                "    LogDate=GETDATE() " & vbCrLf &
                                "WHERE " & vbCrLf &
                                "    ID=@ID " & vbCrLf
            End If
            ' The ID is supplied by the caller, for example from GetMaxID; this statement does not
            ' generate one.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            ' Code and Name use size 100, the same as in DataExistsCode and DataExistsName, so the
            ' duplicate checks compare the same value that is saved.
            .Parameters.Add("@Code", SqlDbType.VarChar, 100).Value = clsData.Code
            .Parameters.Add("@Name", SqlDbType.VarChar, 100).Value = clsData.Name
            ' StatusID is written as given. A save can therefore reactivate a row that DeleteData
            ' marked inactive.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With

        ' A SqlException, such as a key or constraint violation on insert, goes back to the
        ' caller. The caller owns the transaction and decides whether to roll it back.
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Loads one category by ID into a value object. Only ID, Code, Name, StatusID, LogBy and
    ''' LogDate are read, so the other fields of the returned object keep their defaults. This
    ''' method does not read a row's creator and creation time.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intID As Integer) As VO.PaymentTypeCategory

        Dim sqlCmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim clsData As New VO.PaymentTypeCategory

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "    A.ID, A.Code, A.Name, A.StatusID, A.LogBy, A.LogDate  " & vbCrLf &
                                "FROM mstPaymentTypeCategory A " & vbCrLf &
                                "WHERE " & vbCrLf &
                                "    ID=@ID " & vbCrLf
                ' The ID is sent as an Int parameter rather than placed into the SQL text, and the
                ' same is done in every lookup below.
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            ' The command already carries sqlTrans from above, so the read sees the caller's
            ' uncommitted changes made in the same transaction.
            dr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With dr
                ' HasRows is checked first so that Read and the column reads run only when a row
                ' came back. With no match, clsData stays as it was created.
                If .HasRows Then
                    Call .Read()
                    ' Each .Item value is an Object that is converted to the field's type when
                    ' assigned. A NULL in one of these columns would not convert, and the
                    ' exception would go back to the caller.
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
            ' The reader is closed in Finally, on success or failure, because an open reader keeps
            ' the connection busy. Without this, the caller's next command on the same connection
            ' and transaction would fail.
            If Not dr Is Nothing Then Call dr.Close()
        End Try

        ' When no row matches, this returns a new PaymentTypeCategory with its default field
        ' values, not Nothing.
        Return clsData

    End Function
    ''' <summary>
    ''' This is a soft delete: the row stays in the table with the inactive status. DataExists,
    ''' DataExistsCode and DataExistsName still find it, so its code and name stay taken.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intID As Integer)

        ' Sets StatusID to inactive for the given ID only. An unknown ID matches no row, and the
        ' statement changes nothing.
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE mstPaymentTypeCategory " & vbCrLf &
                            "SET StatusID=@StatusID " & vbCrLf &
                            "WHERE " & vbCrLf &
                            "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            ' The status value comes from VO.Status.Values. It is the same enumeration that
            ' ListDataForCombo filters on with Active, so the two stay in step.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Returns the highest existing ID plus one; the value is only computed, not reserved, so the
    ''' caller passes it to SaveData as the new row's ID. For example, if the highest ID is 7, it
    ''' returns 8.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer

        Dim sqlCmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        ' Starts at 1 so that the method still returns a usable first ID if no row is read.
        Dim intID As Integer = 1

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' MAX always returns exactly one row. ISNULL turns an empty table's NULL into 0,
                ' so an empty table gives 0 + 1 = 1.
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   ID=ISNULL(MAX(ID),0) " & vbCrLf &
                                "FROM mstPaymentTypeCategory " & vbCrLf
            End With

            dr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With dr
                If .HasRows Then
                    Call .Read()
                    ' The value read is the highest ID. With IDs 3, 5 and 9 present, it returns
                    ' 10. Gaps left by DeleteDataAll or by missing IDs are never reused.
                    intID = .Item("ID") + 1
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then Call dr.Close()
        End Try

        Return intID

    End Function
    ''' <summary>
    ''' Matches by ID regardless of status, so an inactive row also counts as existing.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intID As Integer) As Boolean

        ' Selects only the ID with TOP 1. The mere presence of a row decides the result, and no
        ' column value is used.
        Dim sqlCmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim bolFound As Boolean = False

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   ID " & vbCrLf &
                                "FROM mstPaymentTypeCategory " & vbCrLf &
                                "WHERE  " & vbCrLf &
                                "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            dr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With dr
                ' HasRows alone gives the answer. Read is called but nothing from the row is used.
                If .HasRows Then
                    Call .Read()
                    bolFound = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then Call dr.Close()
        End Try

        Return bolFound

    End Function

    Public Shared Function DataExistsCode(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strCode As String, intID As Integer) As Boolean

        Dim sqlCmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim bolFound As Boolean = False

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   ID " & vbCrLf &
                                "FROM mstPaymentTypeCategory " & vbCrLf &
                                "WHERE  " & vbCrLf &
                                "   Code=@Code " & vbCrLf &
                                "   AND ID<>@ID " & vbCrLf
                ' The comparison is an exact match under the column's collation. Whether case or
                ' trailing spaces count as different depends on the database, not on this code.
                .Parameters.Add("@Code", SqlDbType.VarChar, 100).Value = strCode
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            dr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With dr
                If .HasRows Then
                    Call .Read()
                    bolFound = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then Call dr.Close()
        End Try

        Return bolFound

    End Function
    ''' <summary>
    ''' Works like DataExistsCode but on Name. The caller runs both before SaveData to keep both
    ''' code and name unique among all rows, including inactive ones.
    ''' </summary>
    Public Shared Function DataExistsName(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strName As String, intID As Integer) As Boolean

        Dim sqlCmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        Dim bolFound As Boolean = False

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   ID " & vbCrLf &
                                "FROM mstPaymentTypeCategory " & vbCrLf &
                                "WHERE  " & vbCrLf &
                                "   Name=@Name " & vbCrLf &
                                "   AND ID<>@ID " & vbCrLf
                .Parameters.Add("@Name", SqlDbType.VarChar, 100).Value = strName
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            dr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With dr
                If .HasRows Then
                    Call .Read()
                    bolFound = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then Call dr.Close()
        End Try

        Return bolFound

    End Function

    ''' <summary>
    ''' Returns the stored StatusID for one category. A caller can use this to tell whether a row is
    ''' active before changing it.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intID As Integer) As Integer

        Dim sqlCmd As New SqlCommand
        Dim dr As SqlDataReader = Nothing
        ' Returns 1 when no row has this ID. A caller cannot tell a missing ID from a stored
        ' status of 1.
        Dim intStatusID As Integer = 1

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                                "   StatusID " & vbCrLf &
                                "FROM mstPaymentTypeCategory " & vbCrLf &
                                "WHERE  " & vbCrLf &
                                "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            dr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With dr
                If .HasRows Then
                    Call .Read()
                    ' The stored value is returned exactly as it is, without checking it against
                    ' the VO.Status.Values members.
                    intStatusID = .Item("StatusID")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then Call dr.Close()
        End Try

        Return intStatusID

    End Function
    ''' <summary>
    ''' Returns the whole table as a DataTable with all nine columns. Its column names match the VO
    ''' fields that SaveDataAll writes. Column order does not matter, because values are read by
    ''' name.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Reads every row whatever its status, including LogInc, so SaveDataAll can copy rows
            ' exactly as they are.
            .CommandText = "SELECT [ID]" & vbCrLf &
                           "      ,[Name]" & vbCrLf &
                           "      ,[Code]" & vbCrLf &
                           "      ,[StatusID]" & vbCrLf &
                           "      ,[CreatedBy]" & vbCrLf &
                           "      ,[CreatedDate]" & vbCrLf &
                           "      ,[LogBy]" & vbCrLf &
                           "      ,[LogDate]" & vbCrLf &
                           "      ,[LogInc]" & vbCrLf &
                           "  FROM [dbo].[mstPaymentTypeCategory]" & vbCrLf
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

    End Function
    ''' <summary>
    ''' Unlike SaveData, this insert keeps the audit values from the source row: CreatedBy,
    ''' CreatedDate, LogBy, LogDate and LogInc. Nothing is stamped with the server time.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.PaymentTypeCategory)

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Writes all nine columns explicitly, including ID and LogInc, so the target row
            ' becomes a copy of the source row, not a new record.
            .CommandText = "INSERT INTO [dbo].[mstPaymentTypeCategory]" & vbCrLf &
                           "           ([ID]" & vbCrLf &
                           "           ,[Code]" & vbCrLf &
                           "           ,[Name]" & vbCrLf &
                           "           ,[StatusID]" & vbCrLf &
                           "           ,[CreatedBy]" & vbCrLf &
                           "           ,[CreatedDate]" & vbCrLf &
                           "           ,[LogBy]" & vbCrLf &
                           "           ,[LogDate]" & vbCrLf &
                           "           ,[LogInc])" & vbCrLf &
                           "     VALUES" & vbCrLf &
                           "           (@ID " & vbCrLf &
                           "           ,@Code " & vbCrLf &
                           "           ,@Name " & vbCrLf &
                           "           ,@StatusID " & vbCrLf &
                           "           ,@CreatedBy " & vbCrLf &
                           "           ,@CreatedDate " & vbCrLf &
                           "           ,@LogBy " & vbCrLf &
                           "           ,@LogDate " & vbCrLf &
                           "           ,@LogInc )" & vbCrLf
            ' IDs are copied as they are. A row whose ID already exists in the target table makes
            ' the insert fail, so DeleteDataAll is expected to run first.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            ' The sizes match those in SaveData, so a value that was accepted there fits here as
            ' well.
            .Parameters.Add("@Code", SqlDbType.VarChar, 100).Value = clsData.Code
            .Parameters.Add("@Name", SqlDbType.VarChar, 100).Value = clsData.Name
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            ' CreatedDate and LogDate are passed as DateTime values from the object rather than
            ' taken from GETDATE(). The copied rows keep their original timestamps.
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            ' LogInc is copied so that the edit count carried over matches the source row.
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Physically removes every row, active or inactive, unlike DeleteData. Running it in the same
    ''' transaction as the SaveDataAll inserts lets a failed insert roll back to the previous rows.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The DELETE has no WHERE clause, so it empties mstPaymentTypeCategory. It runs on
            ' sqlTrans, so nothing is lost until the caller commits, and a rollback restores every
            ' row.
            .CommandText = "DELETE mstPaymentTypeCategory " & vbCrLf
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub
End Class
End Namespace
