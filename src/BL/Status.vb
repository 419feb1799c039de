' Business-layer operations for status records. ListData, GetDetail, SaveData and DeleteData each
' call ServerDefault and then open their own connection, passing Nothing as the transaction, so
' each call stands alone. The three PostToHO-style members instead work on a connection and
' transaction the caller supplies, so a caller can group collecting, wiping and re-saving rows
' into one transaction.
Imports ERPSLib.DL
Imports ERPSLib.VO

Namespace BL
Public Class Status

    Public Shared Function ListData() As DataTable
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Status.ListData(sqlCon, Nothing)
        End Using
    End Function
    Public Shared Function SaveData(bolNew As Boolean, clsData As VO.Status) As Integer
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Try
                If bolNew = True Then
                    ' A new record takes its ID from GetMaxID, overwriting any ID the caller set.
                    ' DataExists then guards against a clash before anything is written, and a
                    ' clash raises error 515.
                    clsData.ID = DL.Status.GetMaxID(sqlCon, Nothing)
                    If DL.Status.DataExists(sqlCon, Nothing, clsData.ID) = True Then Err.Raise(515, "", "ID sudah ada sebelumnya")
                Else
                    ' An edit is refused with error 515 when the record is already marked deleted,
                    ' so deleted rows cannot be changed.
                    If DL.Status.IsDeleted(sqlCon, Nothing, clsData.ID) = True Then Err.Raise(515, "", "Data tidak diedit. Data telah dihapus sebelumnya")
                End If
                DL.Status.SaveData(sqlCon, Nothing, bolNew, clsData)
            Catch ex As Exception
                Throw ex
            End Try
            ' For a new record this is the ID assigned above; for an edit it is the caller's own
            ' ID, returned unchanged.
            Return clsData.ID
        End Using
    End Function
    Public Shared Function GetDetail(intID As Integer) As VO.Status
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Status.GetDetail(sqlCon, Nothing, intID)
        End Using
    End Function
    Public Shared Sub DeleteData(intID As Integer)
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Try
                ' A record that is already deleted cannot be deleted again; error 515 is raised
                ' instead.
                If DL.Status.IsDeleted(sqlCon, Nothing, intID) = True Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                Else
                    DL.Status.DeleteData(sqlCon, Nothing, intID)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Using
    End Sub

    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Return DL.Status.CollectDataForPostToHO(sqlCon, sqlTrans)
    End Function

    ''' <summary>
    ''' Runs on the caller's transaction, so the removal takes effect or rolls back together with
    ''' the caller's other steps.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction)
        DL.Status.DeleteDataAll(sqlCon, sqlTrans)
    End Sub

    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.Status)
        DL.Status.SaveDataAll(sqlCon, sqlTrans, clsData)
    End Sub

End Class
End Namespace
