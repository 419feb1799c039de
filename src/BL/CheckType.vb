' Provides business-layer access to check-type lookup data: a combo-box list read on its own
' connection, plus pass-through methods for syncing. The sync methods reuse the caller's
' connection and transaction and delegate to DL.CheckType. DeleteDataAll followed by SaveDataAll
' per row lets a caller replace the whole set within one transaction.
Imports System.Data.SqlClient
Imports ERPSLib.DL.SQL
Namespace BL
Public Class CheckType

    Public Shared Function ListDataForCombo() As DataTable

        Server.ServerDefault()
        Using sqlCon As SqlConnection = OpenConnection()

            Dim sqlTransaction As SqlTransaction = Nothing
            ListDataForCombo = DL.CheckType.ListDataForCombo(sqlCon, sqlTransaction)
        End Using

    End Function

    ''' <summary>
    ''' Uses the caller's connection and transaction and does not commit.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, _
                                        ByRef sqlTrans As SqlTransaction) As DataTable

        CollectDataForPostToHO = DL.CheckType.CollectDataForPostToHO(sqlCon, sqlTrans)
    End Function

    ''' <summary>
    ''' Only the caller's transaction can undo this, so it should run together with the subsequent
    ''' SaveDataAll calls.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, _
                                    ByRef sqlTrans As SqlTransaction)

        DL.CheckType.DeleteDataAll(sqlCon, sqlTrans)
    End Sub

    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, _
                                  ByRef sqlTrans As SqlTransaction, _
                                  ByVal clsData As VO.CheckType)

        DL.CheckType.SaveDataAll(sqlCon, sqlTrans, clsData)
    End Sub

End Class
End Namespace
