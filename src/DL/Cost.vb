Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' What the cost journal reads and marks on traCost: a cost of CostDate on the expense account
''' CoAID, paid from CoAIDOfOutgoingPayment. Every method runs on the caller's connection and
''' transaction; date ranges cover whole days.
''' </summary>
Public Class Cost

    Private Shared Function NewCommand(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strSQL As String, ByVal intProgramID As Integer,
                                       ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As SqlCommand
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = strSQL
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' Dropping the time starts the range at midnight of the first day.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            ' Moves the end to 23:59:59 of the last day: a dtmDateTo at any time of a day becomes
            ' that day at 23:59:59, so costs stamped later that day are still included.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return cmd
    End Function

    ''' <summary>The range's costs that are submitted but not yet approved.</summary>
    Public Shared Function ListDataOutstandingApprove(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                                      ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As DataTable
        ' Deleted costs are excluded, and only ID and CostDate are returned.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans,
            "SELECT A.ID, A.CostDate FROM traCost A " & vbCrLf &
            "WHERE A.ProgramID=@ProgramID AND A.CompanyID=@CompanyID AND A.CostDate>=@DateFrom AND A.CostDate<=@DateTo AND A.IsDeleted=0 AND A.StatusID=4",
            intProgramID, intCompanyID, dtmDateFrom, dtmDateTo), sqlTrans, 300)
    End Function

    ''' <summary>
    ''' The approved costs of the range not yet in a journal, totalled per day, expense account and
    ''' paying account.
    ''' </summary>
    Public Shared Function ListDataOutstandingGenerateJournalVer00(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                                                   ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As DataTable
        ' CONVERT(DATE,...) drops the time, so all of a day's costs with the same expense and
        ' paying accounts sum into one row. For example, costs of 100 and 50 on expense A paid
        ' from C and 30 on expense B paid from C, all on one day, give two rows: A with C at 150
        ' and B with C at 30. Rows are ordered by day only, so rows of one day come in no set
        ' order. IsPostedGL=0 leaves out costs already posted.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans,
            "SELECT CONVERT(DATE,A.CostDate) AS TransactionDate, A.CoAID, A.CoAIDOfOutgoingPayment, SUM(A.TotalAmount) AS TotalAmount " & vbCrLf &
            "FROM traCost A " & vbCrLf &
            "WHERE A.ProgramID=@ProgramID AND A.CompanyID=@CompanyID AND A.CostDate>=@DateFrom AND A.CostDate<=@DateTo " & vbCrLf &
            "    AND A.StatusID=5 AND A.IsDeleted=0 AND A.IsPostedGL=0 " & vbCrLf &
            "GROUP BY CONVERT(DATE,A.CostDate), A.CoAID, A.CoAIDOfOutgoingPayment " & vbCrLf &
            "ORDER BY CONVERT(DATE,A.CostDate) ", intProgramID, intCompanyID, dtmDateFrom, dtmDateTo), sqlTrans, 300)
    End Function

    ''' <summary>The journal of the range's approved costs; blank clears it.</summary>
    Public Shared Sub UpdateJournalID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                      ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal strJournalID As String)
        ' The filter matches the journal query's but without IsPostedGL, so the JournalID is
        ' written on every approved, not-deleted cost in the range, posted or not.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "UPDATE traCost SET JournalID=@JournalID " & vbCrLf &
            "WHERE ProgramID=@ProgramID AND CompanyID=@CompanyID AND CostDate>=@DateFrom AND CostDate<=@DateTo AND StatusID=5 AND IsDeleted=0",
            intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        ' Added after NewCommand; SqlClient binds parameters by name, so their order does not
        ' matter.
        cmd.Parameters.Add("@JournalID", SqlDbType.VarChar, 100).Value = strJournalID
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>Marks the range's approved costs posted to the ledger, or not.</summary>
    Public Shared Sub SetIsPostedGL(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                    ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolIsPostedGL As Boolean, ByVal strPostedBy As String, ByVal dtmPostedDate As Date)
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "UPDATE traCost SET IsPostedGL=@IsPostedGL, PostedBy=@PostedBy, PostedDate=@PostedDate " & vbCrLf &
            "WHERE ProgramID=@ProgramID AND CompanyID=@CompanyID AND CostDate>=@DateFrom AND CostDate<=@DateTo AND StatusID=5 AND IsDeleted=0",
            intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        ' PostedBy and PostedDate are written along with the flag in both directions, so unposting
        ' with False also overwrites them with the values passed.
        cmd.Parameters.Add("@IsPostedGL", SqlDbType.Bit).Value = bolIsPostedGL
        cmd.Parameters.Add("@PostedBy", SqlDbType.VarChar, 20).Value = strPostedBy
        ' The date comes from the caller, not from the server's GETDATE() as in the ledger insert.
        cmd.Parameters.Add("@PostedDate", SqlDbType.DateTime).Value = dtmPostedDate
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

End Class
End Namespace
