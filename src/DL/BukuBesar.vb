Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' The general ledger (traBukuBesar). Every method runs on the caller's connection and
''' transaction.
''' </summary>
Public Class BukuBesar

    ''' <summary>
    ''' The company's and program's ledger lines of the range with their account, oldest first.
    ''' intCOAIDParent narrows them to one account; 0 takes every account.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                    ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal intCOAIDParent As Integer) As DataTable
        ' ListData builds one parameterized query on the caller's connection and transaction and
        ' returns the whole result as a DataTable, so all matching lines are read at once.
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The LEFT JOIN keeps a ledger line whose CoAID has no account row, and ISNULL then
            ' gives '' for its Code and Name. Both date bounds are inclusive and compared as
            ' passed, without rounding to whole days. ID breaks ties between lines of the same
            ' TransactionDate, in the string order of ID.
            .CommandText = "SELECT " & vbCrLf &
                "    A.ID, A.CompanyID, A.ProgramID, A.TransactionDate, A.CoAID, ISNULL(B.Code,'') AS Code, ISNULL(B.Name,'') AS Name, A.DebitAmount, A.CreditAmount, " & vbCrLf &
                "    A.ReferencesID, A.Remarks, A.CreatedBy, A.CreatedDate " & vbCrLf &
                "FROM traBukuBesar A " & vbCrLf &
                "LEFT JOIN mstChartOfAccount B ON A.CoAID=B.ID " & vbCrLf &
                "WHERE A.CompanyID=@CompanyID AND A.ProgramID=@ProgramID AND A.TransactionDate>=@DateFrom AND A.TransactionDate<=@DateTo " & vbCrLf &
                "    AND (@CoAID=0 OR A.CoAID=@CoAID) " & vbCrLf &
                "ORDER BY A.TransactionDate, A.ID " & vbCrLf
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo
            ' With 0, the test @CoAID=0 is true for every row, so the OR drops the account filter;
            ' any other value keeps only lines of that CoAID.
            .Parameters.Add("@CoAID", SqlDbType.Int).Value = intCOAIDParent
        End With
        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' The next five-digit sequence under the prefix: the highest one plus 1, or 1.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strPrefix As String) As Integer
        Dim cmd As New SqlCommand
        ' Stays 1 when no ID under the prefix exists yet.
        Dim intID As Integer = 1
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' LEFT(ID,@Length) matches IDs that begin with the prefix, and the descending string
            ' sort puts the greatest first. For example, with IDs ending 00041 and 00042 under the
            ' same prefix, RIGHT gives 00042, CInt makes it 42 and 43 is returned. String order
            ' equals numeric order only while every ID under the prefix has the same length.
            .CommandText = "SELECT TOP 1 RIGHT(ID,5) AS ID FROM traBukuBesar WHERE LEFT(ID,@Length)=@ID ORDER BY ID DESC"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strPrefix
            .Parameters.Add("@Length", SqlDbType.Int).Value = strPrefix.Length
        End With
        ' Using closes the reader before returning, so sqlCon can run the caller's next command.
        Using sdr As SqlDataReader = SQL.ExecuteReader(sqlCon, cmd, 300)
            ' CInt throws when the last five characters are not a number.
            If sdr.Read() Then intID = CInt(sdr.Item("ID")) + 1
        End Using
        Return intID
    End Function

    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.BukuBesar)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' CreatedBy and LogBy both take @LogBy, and CreatedDate and LogDate both take the
            ' server's GETDATE(), so a new line starts with its creation and log fields equal and
            ' the client clock is not used.
            .CommandText = "INSERT INTO traBukuBesar " & vbCrLf &
                "    (ID, CompanyID, ProgramID, TransactionDate, CoAID, DebitAmount, CreditAmount, ReferencesID, Remarks, CreatedBy, CreatedDate, LogBy, LogDate) " & vbCrLf &
                "VALUES " & vbCrLf &
                "    (@ID, @CompanyID, @ProgramID, @TransactionDate, @CoAID, @DebitAmount, @CreditAmount, @ReferencesID, @Remarks, @LogBy, GETDATE(), @LogBy, GETDATE()) " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@TransactionDate", SqlDbType.DateTime).Value = clsData.TransactionDate
            .Parameters.Add("@CoAID", SqlDbType.Int).Value = clsData.CoAID
            .Parameters.Add("@DebitAmount", SqlDbType.Decimal).Value = clsData.DebitAmount
            .Parameters.Add("@CreditAmount", SqlDbType.Decimal).Value = clsData.CreditAmount
            .Parameters.Add("@ReferencesID", SqlDbType.VarChar, 100).Value = clsData.ReferencesID
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' A hard delete of one line; an ID with no row deletes nothing and raises no error.
            .CommandText = "DELETE FROM traBukuBesar WHERE ID=@ID"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>Removes the ledger lines that came from the journal strReferencesID.</summary>
    Public Shared Sub DeleteDataByRefrencesID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                              ByVal strReferencesID As String)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Company and program narrow the match, so lines with the same ReferencesID under
            ' another company or program are kept. Every matching line goes, debit and credit
            ' alike.
            .CommandText = "DELETE FROM traBukuBesar WHERE CompanyID=@CompanyID AND ProgramID=@ProgramID AND ReferencesID=@ReferencesID"
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@ReferencesID", SqlDbType.VarChar, 100).Value = strReferencesID
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

End Class
End Namespace
