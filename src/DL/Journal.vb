Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' Data access for traJournal, traJournalDet and traJournalStatus. Every method runs on the
''' caller's connection and transaction.
''' </summary>
Public Class Journal

    ''' <summary>
    ''' The journals that a generate run (its ID in ReferencesID) created for the company and
    ''' program.
    ''' </summary>
    Public Shared Function ListDataByReferenceID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer,
                                                 ByVal intProgramID As Integer, ByVal strReferencesID As String) As DataTable
        ' Returns an empty table when no journal matches all three filters, and journals on the
        ' same JournalDate come back in ID order.
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT " & vbCrLf &
                "    A.ID, A.CompanyID, A.ProgramID, A.JournalNo, A.JournalDate, A.ReferencesID, A.TotalAmount, A.StatusID, A.Remarks " & vbCrLf &
                "FROM traJournal A " & vbCrLf &
                "WHERE " & vbCrLf &
                "    A.CompanyID=@CompanyID " & vbCrLf &
                "    AND A.ProgramID=@ProgramID " & vbCrLf &
                "    AND A.ReferencesID=@ReferencesID " & vbCrLf &
                "ORDER BY A.JournalDate, A.ID " & vbCrLf
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@ReferencesID", SqlDbType.VarChar, 100).Value = strReferencesID
        End With
        ' QueryDataTable sets a 300-second timeout and loads the whole result before its reader
        ' closes, so the connection is free for the next command in the transaction.
        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' The journal's lines, each with the journal's company, program and date.
    ''' </summary>
    Public Shared Function ListDataDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strJournalID As String) As DataTable
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The inner join leaves out a journal that has no detail rows, so such a journal gives
            ' an empty table, and each line repeats the header's CompanyID, ProgramID and
            ' JournalDate; lines come back in the order of their IDs.
            .CommandText = "SELECT " & vbCrLf &
                "    A.CompanyID, A.ProgramID, A.JournalDate, B.CoAID, B.DebitAmount, B.CreditAmount, B.Remarks " & vbCrLf &
                "FROM traJournal A " & vbCrLf &
                "INNER JOIN traJournalDet B ON A.ID=B.JournalID " & vbCrLf &
                "WHERE " & vbCrLf &
                "    A.ID=@ID " & vbCrLf &
                "ORDER BY B.ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strJournalID
        End With
        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' A new row takes @LogBy as CreatedBy and LogBy; an edit counts up LogInc.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.Journal)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' bolNew chooses the statement. The insert fills CreatedBy and LogBy from the same
            ' @LogBy and both dates from the server clock, leaving LogInc out of the column list.
            ' The update never changes ID, ProgramID or CompanyID, and a missing ID changes zero
            ' rows without an error.
            If bolNew Then
                .CommandText = "INSERT INTO traJournal " & vbCrLf &
                    "    (ID, ProgramID, CompanyID, JournalNo, JournalDate, ReferencesID, TotalAmount, IsAutoGenerate, Initial, StatusID, Remarks, " & vbCrLf &
                    "     CreatedBy, CreatedDate, LogBy, LogDate) " & vbCrLf &
                    "VALUES " & vbCrLf &
                    "    (@ID, @ProgramID, @CompanyID, @JournalNo, @JournalDate, @ReferencesID, @TotalAmount, @IsAutoGenerate, @Initial, @StatusID, @Remarks, " & vbCrLf &
                    "     @LogBy, GETDATE(), @LogBy, GETDATE()) " & vbCrLf
            Else
                .CommandText = "UPDATE traJournal SET " & vbCrLf &
                    "    JournalNo=@JournalNo, " & vbCrLf &
                    "    JournalDate=@JournalDate, " & vbCrLf &
                    "    ReferencesID=@ReferencesID, " & vbCrLf &
                    "    TotalAmount=@TotalAmount, " & vbCrLf &
                    "    IsAutoGenerate=@IsAutoGenerate, " & vbCrLf &
                    "    Initial=@Initial, " & vbCrLf &
                    "    StatusID=@StatusID, " & vbCrLf &
                    "    Remarks=@Remarks, " & vbCrLf &
                    "    LogInc=LogInc+1, " & vbCrLf &
                    "    LogBy=@LogBy, " & vbCrLf &
                    "    LogDate=GETDATE() " & vbCrLf &
                    "WHERE " & vbCrLf &
                    "    ID=@ID " & vbCrLf
            End If
            ' All twelve parameters are bound for both branches, although the update text never
            ' reads @ProgramID or @CompanyID.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@JournalNo", SqlDbType.VarChar, 100).Value = clsData.JournalNo
            .Parameters.Add("@JournalDate", SqlDbType.DateTime).Value = clsData.JournalDate
            .Parameters.Add("@ReferencesID", SqlDbType.VarChar, 100).Value = clsData.ReferencesID
            .Parameters.Add("@TotalAmount", SqlDbType.Decimal).Value = clsData.TotalAmount
            .Parameters.Add("@IsAutoGenerate", SqlDbType.Bit).Value = clsData.IsAutoGenerate
            .Parameters.Add("@Initial", SqlDbType.VarChar, 10).Value = clsData.Initial
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' There is no update path for lines, so replacing a journal's lines means calling
    ''' DeleteDataDetail and then this method once for each new line, all in one transaction.
    ''' </summary>
    Public Shared Sub SaveDataDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.JournalDet)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO traJournalDet " & vbCrLf &
                "    (ID, JournalID, CoAID, DebitAmount, CreditAmount, Remarks, GroupID) " & vbCrLf &
                "VALUES " & vbCrLf &
                "    (@ID, @JournalID, @CoAID, @DebitAmount, @CreditAmount, @Remarks, @GroupID) " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@JournalID", SqlDbType.VarChar, 100).Value = clsData.JournalID
            .Parameters.Add("@CoAID", SqlDbType.Int).Value = clsData.CoAID
            .Parameters.Add("@DebitAmount", SqlDbType.Decimal).Value = clsData.DebitAmount
            .Parameters.Add("@CreditAmount", SqlDbType.Decimal).Value = clsData.CreditAmount
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            ' A GroupID of Nothing is stored as an empty string, so this method never writes NULL
            ' to that column; for example, Nothing becomes "" and "G1" stays "G1".
            .Parameters.Add("@GroupID", SqlDbType.VarChar, 100).Value = If(clsData.GroupID, "")
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' Appends one history row; StatusDate comes from the caller rather than from GETDATE(), and
    ''' the row ID is the caller's, with GetMaxIDStatus giving the highest three-digit suffix
    ''' already used for the journal.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.JournalStatus)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO traJournalStatus " & vbCrLf &
                "    (ID, JournalID, Status, StatusBy, StatusDate, Remarks) " & vbCrLf &
                "VALUES " & vbCrLf &
                "    (@ID, @JournalID, @Status, @StatusBy, @StatusDate, @Remarks) " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@JournalID", SqlDbType.VarChar, 100).Value = clsData.JournalID
            .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
            .Parameters.Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
            .Parameters.Add("@StatusDate", SqlDbType.DateTime).Value = clsData.StatusDate
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' Status 4 (submitted), with who and when.
    ''' </summary>
    Public Shared Sub Submit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        ' The user recorded in SubmitBy is read inside SetStatus from UI.usUserApp.UserID, not
        ' passed in by the caller.
        SetStatus(sqlCon, sqlTrans, strID, "StatusID=@StatusID, SubmitBy=@LogBy, SubmitDate=GETDATE()", VO.Status.Values.Submit)
    End Sub

    ''' <summary>
    ''' Status 5 (approved), with who and when.
    ''' </summary>
    Public Shared Sub Approve(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        SetStatus(sqlCon, sqlTrans, strID, "StatusID=@StatusID, ApprovedBy=@LogBy, ApprovedDate=GETDATE()", VO.Status.Values.Approved)
    End Sub

    Private Shared Sub SetStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal strSet As String, ByVal intStatusID As Integer)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traJournal SET " & strSet & " WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = intStatusID
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' Hard deletes of a journal, its details and its status history, by journal ID.
    ''' </summary>
    Public Shared Sub DeleteDataPure(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        ' Each of the three deletes clears a single table, so removing a whole journal takes all
        ' three calls under the caller's transaction.
        Delete(sqlCon, sqlTrans, "DELETE FROM traJournal WHERE ID=@ID", strID)
    End Sub

    Public Shared Sub DeleteDataDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strJournalID As String)
        Delete(sqlCon, sqlTrans, "DELETE FROM traJournalDet WHERE JournalID=@ID", strJournalID)
    End Sub

    Public Shared Sub DeleteDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strJournalID As String)
        Delete(sqlCon, sqlTrans, "DELETE FROM traJournalStatus WHERE JournalID=@ID", strJournalID)
    End Sub

    Private Shared Sub Delete(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strSQL As String, ByVal strID As String)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = strSQL
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' The highest four-digit sequence under the prefix, 0 when there is none.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strPrefix As String) As Integer
        ' LEFT(ID,@Length) keeps only IDs that start with the prefix, and ORDER BY ID DESC is a
        ' string sort that matches numeric order because the suffix has a fixed width of four
        ' digits. For example, prefix "ABC" with IDs "ABC0007" and "ABC0012" gives "0012", which
        ' becomes 12.
        Return MaxSuffix(sqlCon, sqlTrans, "SELECT TOP 1 RIGHT(ID,4) AS ID FROM traJournal WHERE LEFT(ID,@Length)=@ID ORDER BY ID DESC", strPrefix)
    End Function

    ''' <summary>
    ''' The highest three-digit status sequence of the journal, 0 when there is none.
    ''' </summary>
    Public Shared Function GetMaxIDStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strJournalID As String) As Integer
        ' Rows are filtered by JournalID rather than by prefix, so the @Length that MaxSuffix
        ' binds is not used by this query.
        Return MaxSuffix(sqlCon, sqlTrans, "SELECT TOP 1 RIGHT(ID,3) AS ID FROM traJournalStatus WHERE JournalID=@ID ORDER BY ID DESC", strJournalID)
    End Function

    Private Shared Function MaxSuffix(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strSQL As String, ByVal strID As String) As Integer
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = strSQL
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@Length", SqlDbType.Int).Value = strID.Length
        End With
        ' The Using block closes the reader on return or on an exception, which frees the
        ' connection for the next command in the transaction.
        Using sdr As SqlDataReader = SQL.ExecuteReader(sqlCon, cmd, 300)
            ' CInt turns the text suffix "0012" into 12; a suffix that is not numeric throws
            ' instead of returning.
            If sdr.Read() Then Return CInt(sdr.Item("ID"))
        End Using
        ' No matching row gives 0.
        Return 0
    End Function

End Class
End Namespace
