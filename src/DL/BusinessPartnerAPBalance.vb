Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' A partner's opening payable balances (mstBusinessPartnerAPBalance), which payables of module PB
''' pay.
''' </summary>
Public Class BusinessPartnerAPBalance

    ''' <summary>
    ''' Recomputes how much of the balance strID the PB payables that are not deleted pay.
    ''' </summary>
    Public Shared Sub CalculateTotalUsed(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE mstBusinessPartnerAPBalance SET " & vbCrLf &
                "    TotalAmountUsed= " & vbCrLf &
                "    ( " & vbCrLf &
                "        SELECT ISNULL(SUM(ARD.Amount),0) " & vbCrLf &
                "        FROM traAccountPayableDet ARD " & vbCrLf &
                "        INNER JOIN traAccountPayable ARH ON ARD.APID=ARH.ID AND ARH.Modules='PB' " & vbCrLf &
                "        WHERE ARD.PurchaseID=@ID AND ARH.IsDeleted=0 " & vbCrLf &
                "    ) " & vbCrLf &
                "WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

End Class
End Namespace
