Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' The down payments that payables use (traARAPDP). Every method runs on the caller's connection
''' and transaction.
''' </summary>
Public Class ARAP

    ''' <summary>
    ''' Only the lines go; the TotalAmountUsed stored on each down payment they drew from stays as
    ''' it was until CalculateAPTotalAmountUsed runs for it.
    ''' </summary>
    Public Shared Sub DeleteDataDP(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strParentID As String)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE FROM traARAPDP WHERE ParentID=@ParentID"
            .Parameters.Add("@ParentID", SqlDbType.VarChar, 100).Value = strParentID
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' One line records that ParentID takes DPAmount from the down payment DPID.
    ''' </summary>
    Public Shared Sub SaveDataDP(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.ARAPDP)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO traARAPDP (ID, ParentID, DPID, DPAmount) VALUES (@ID, @ParentID, @DPID, @DPAmount)"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ParentID", SqlDbType.VarChar, 100).Value = clsData.ParentID
            .Parameters.Add("@DPID", SqlDbType.VarChar, 100).Value = clsData.DPID
            .Parameters.Add("@DPAmount", SqlDbType.Decimal).Value = clsData.DPAmount
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' Recomputes how much of the down payment strDPID the payables that are not deleted use.
    ''' </summary>
    Public Shared Sub CalculateAPTotalAmountUsed(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strDPID As String)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The down payment is itself a row of traAccountPayable, so its own row is updated
            ' with a total summed afresh from the lines. Lines of deleted payables drop out, and
            ' no lines give 0. E.g. lines of 300 and 200, the 200 from a deleted payable, set
            ' TotalAmountUsed to 300.
            .CommandText = "UPDATE traAccountPayable SET " & vbCrLf &
                "    TotalAmountUsed= " & vbCrLf &
                "    ( " & vbCrLf &
                "        SELECT ISNULL(SUM(DP.DPAmount),0) " & vbCrLf &
                "        FROM traARAPDP DP " & vbCrLf &
                "        INNER JOIN traAccountPayable AP ON DP.ParentID=AP.ID " & vbCrLf &
                "        WHERE DP.DPID=@DPID AND AP.IsDeleted=0 " & vbCrLf &
                "    ) " & vbCrLf &
                "WHERE ID=@DPID " & vbCrLf
            ' Because the total is recomputed rather than adjusted, running this again after any
            ' insert or delete of lines gives the same result.
            .Parameters.Add("@DPID", SqlDbType.VarChar, 100).Value = strDPID
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

End Class
End Namespace
