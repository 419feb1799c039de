Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' The prices and incentives agreed with a business partner for an item, each valid from DateFrom
''' to DateTo. Every method runs on the caller's connection and transaction.
''' </summary>
Public Class BusinessPartner

    ''' <summary>
    ''' The price valid for the partner and item on dtmDate; when periods overlap, the one that
    ''' starts last. An empty VO (ID "") when none is valid.
    ''' </summary>
    Public Shared Function GetDetailPrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intBPID As Integer, ByVal dtmDate As Date, ByVal intItemID As Integer) As VO.BusinessPartnerPrice
        ' Created before the query, so the no-match case returns it with no field set from the
        ' database.
        Dim clsData As New VO.BusinessPartnerPrice
        ' ValidOn supplies the shared selection; only the table and the amount columns differ from
        ' GetDetailIncentive.
        Dim cmd As SqlCommand = ValidOn("mstBusinessPartnerPrice", "A.PurchasePrice, A.SalesPrice", sqlCon, sqlTrans, intBPID, dtmDate, intItemID)
        Using sdr As SqlDataReader = SQL.ExecuteReader(sqlCon, cmd, 300)
            ' TOP 1 leaves at most one row, so a single Read takes the chosen period.
            If sdr.HasRows Then
                sdr.Read()
                clsData.ID = sdr.Item("ID")
                clsData.BPID = sdr.Item("BPID")
                clsData.ItemID = sdr.Item("ItemID")
                clsData.DateFrom = sdr.Item("DateFrom")
                clsData.DateTo = sdr.Item("DateTo")
                clsData.PurchasePrice = sdr.Item("PurchasePrice")
                clsData.SalesPrice = sdr.Item("SalesPrice")
                clsData.PPN = sdr.Item("PPN")
                ' PPN and PPH come from the same row as the prices.
                clsData.PPH = sdr.Item("PPH")
                clsData.Remarks = sdr.Item("Remarks")
            End If
        End Using
        Return clsData
    End Function

    ''' <summary>
    ''' The incentive valid for the partner and item on dtmDate, chosen as GetDetailPrice chooses.
    ''' </summary>
    Public Shared Function GetDetailIncentive(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intBPID As Integer, ByVal dtmDate As Date, ByVal intItemID As Integer) As VO.BusinessPartnerIncentive
        Dim clsData As New VO.BusinessPartnerIncentive
        ' Same selection as the price lookup, reading the Incentive column instead of the two
        ' prices.
        Dim cmd As SqlCommand = ValidOn("mstBusinessPartnerIncentive", "A.Incentive", sqlCon, sqlTrans, intBPID, dtmDate, intItemID)
        Using sdr As SqlDataReader = SQL.ExecuteReader(sqlCon, cmd, 300)
            If sdr.HasRows Then
                sdr.Read()
                clsData.ID = sdr.Item("ID")
                clsData.BPID = sdr.Item("BPID")
                clsData.ItemID = sdr.Item("ItemID")
                clsData.DateFrom = sdr.Item("DateFrom")
                clsData.DateTo = sdr.Item("DateTo")
                clsData.Incentive = sdr.Item("Incentive")
                clsData.PPN = sdr.Item("PPN")
                clsData.PPH = sdr.Item("PPH")
                clsData.Remarks = sdr.Item("Remarks")
            End If
        End Using
        Return clsData
    End Function

    ''' <summary>
    ''' Builds but does not run the query; the caller executes it and reads the row. The table name
    ''' and column list are joined into the SQL text, not passed as parameters, and both callers
    ''' give fixed literals.
    ''' </summary>
    Private Shared Function ValidOn(ByVal strTable As String, ByVal strAmounts As String, ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                    ByVal intBPID As Integer, ByVal dtmDate As Date, ByVal intItemID As Integer) As SqlCommand
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Both bounds are inclusive, so a period that starts or ends on dtmDate still counts.
            ' When a year-long period and a one-month period inside it both cover dtmDate, ORDER
            ' BY DateFrom DESC with TOP 1 returns the one-month period, since it starts later.
            ' Periods with the same DateFrom leave the choice to the server.
            .CommandText = "SELECT TOP 1 " & vbCrLf &
                "    A.ID, A.BPID, A.ItemID, A.DateFrom, A.DateTo, " & strAmounts & ", A.PPN, A.PPH, A.Remarks " & vbCrLf &
                "FROM " & strTable & " A " & vbCrLf &
                "WHERE " & vbCrLf &
                "    A.BPID=@BPID " & vbCrLf &
                "    AND A.ItemID=@ItemID " & vbCrLf &
                "    AND A.DateFrom<=@Date AND A.DateTo>=@Date " & vbCrLf &
                "ORDER BY A.DateFrom DESC " & vbCrLf
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID
            .Parameters.Add("@Date", SqlDbType.DateTime).Value = dtmDate
        End With
        Return cmd
    End Function

End Class
End Namespace
