Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' What the receivables journal reads and marks on traAccountReceivable: receivables paid on
''' PaymentDate into the account CoAIDOfIncomingPayment. Every method runs on the caller's
''' connection and transaction; date ranges cover whole days.
''' </summary>
Public Class AccountReceivable

    Private Shared Function NewCommand(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strSQL As String, ByVal intProgramID As Integer,
                                       ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As SqlCommand
        ' Every command shares one connection and transaction with the caller, so the reads and
        ' updates here commit or roll back together with whatever the caller does in that
        ' transaction.
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = strSQL
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' Truncating to midnight makes a start value given with a time still cover that whole
            ' first day.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            ' The end moves to 23:59:59 of its own day, so a range from a day to the same day
            ' covers that day from 00:00:00 to 23:59:59.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return cmd
    End Function

    ''' <summary>
    ''' The range's receivables (by ARDate) that are submitted but not yet approved; blank
    ''' strModules takes every module.
    ''' </summary>
    Public Shared Function ListDataOutstandingApprove(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                                      ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal strModules As String) As DataTable
        ' This method takes company before program, but NewCommand expects program first; the
        ' arguments here are passed in NewCommand's order.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "SELECT A.ID, A.ARNumber, A.ARDate, A.Modules FROM traAccountReceivable A " & vbCrLf &
            "WHERE A.ProgramID=@ProgramID AND A.CompanyID=@CompanyID AND A.ARDate>=@DateFrom AND A.ARDate<=@DateTo AND A.IsDeleted=0 AND A.StatusID=4 " & vbCrLf &
            "    AND (@Modules='' OR A.Modules=@Modules)", intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        ' @Modules is added after NewCommand because only this query uses it, and the text refers
        ' to it, so it must be set before the command runs; a blank value makes the first OR
        ' branch true for every row.
        cmd.Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = strModules
        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' The paid receivables of the range (by PaymentDate) not yet in a journal, totalled per
    ''' payment day, receiving account and module.
    ''' </summary>
    Public Shared Function ListDataOutstandingGenerateJournalVer00(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                                                   ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As DataTable
        ' The sum nets each receivable as DPP plus PPN minus PPH plus manual rounding (for example
        ' 1000 + 110 - 20 + 0 = 1090), despite being aliased TotalDPP; rows already posted
        ' (IsPostedGL=1) are left out, so marking them with SetIsPostedGL drops them from later
        ' calls.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans,
            "SELECT CONVERT(DATE,A.PaymentDate) AS TransactionDate, A.CoAIDOfIncomingPayment, A.Modules, SUM(A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual) AS TotalDPP " & vbCrLf &
            "FROM traAccountReceivable A " & vbCrLf &
            "WHERE A.ProgramID=@ProgramID AND A.CompanyID=@CompanyID AND A.PaymentDate>=@DateFrom AND A.PaymentDate<=@DateTo " & vbCrLf &
            "    AND A.StatusID=6 AND A.IsDeleted=0 AND A.IsPostedGL=0 " & vbCrLf &
            "GROUP BY CONVERT(DATE,A.PaymentDate), A.CoAIDOfIncomingPayment, A.Modules " & vbCrLf &
            "ORDER BY CONVERT(DATE,A.PaymentDate) ", intProgramID, intCompanyID, dtmDateFrom, dtmDateTo), sqlTrans, 300)
    End Function

    ''' <summary>The journal of the range's paid receivables (by PaymentDate); blank clears it.</summary>
    Public Shared Sub UpdateJournalID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                      ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal strJournalID As String)
        ' Unlike the listing, this filter has no IsPostedGL condition, so paid rows in the range
        ' that are already posted also get the new JournalID.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "UPDATE traAccountReceivable SET JournalID=@JournalID " & vbCrLf &
            "WHERE ProgramID=@ProgramID AND CompanyID=@CompanyID AND PaymentDate>=@DateFrom AND PaymentDate<=@DateTo AND StatusID=6 AND IsDeleted=0",
            intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        ' The journal ID is bound as text up to 100 characters.
        cmd.Parameters.Add("@JournalID", SqlDbType.VarChar, 100).Value = strJournalID
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>Marks the range's paid receivables (by PaymentDate) posted to the ledger, or not.</summary>
    Public Shared Sub SetIsPostedGL(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                    ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolIsPostedGL As Boolean, ByVal strPostedBy As String, ByVal dtmPostedDate As Date)
        ' The WHERE clause matches UpdateJournalID's exactly, so both updates touch the same set
        ' of rows for the same range and transaction.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "UPDATE traAccountReceivable SET IsPostedGL=@IsPostedGL, PostedBy=@PostedBy, PostedDate=@PostedDate " & vbCrLf &
            "WHERE ProgramID=@ProgramID AND CompanyID=@CompanyID AND PaymentDate>=@DateFrom AND PaymentDate<=@DateTo AND StatusID=6 AND IsDeleted=0",
            intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        ' Passing False uses the same statement to unmark the rows, which makes them appear again
        ' in ListDataOutstandingGenerateJournalVer00.
        cmd.Parameters.Add("@IsPostedGL", SqlDbType.Bit).Value = bolIsPostedGL
        ' PostedBy and PostedDate are overwritten together with the flag, including when the flag
        ' is cleared.
        cmd.Parameters.Add("@PostedBy", SqlDbType.VarChar, 20).Value = strPostedBy
        cmd.Parameters.Add("@PostedDate", SqlDbType.DateTime).Value = dtmPostedDate
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

End Class
End Namespace
