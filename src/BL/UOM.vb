' Business-layer operations for unit-of-measure records, shaped like the status operations. The
' interactive members call ServerDefault, open their own connection and pass no transaction. The
' PostToHO-style members reuse the caller's connection and transaction so bulk collect, wipe and
' reload steps can run as one unit. Deletion is guarded by a status ID value rather than a deleted
' flag.
Imports ERPSLib.DL
Imports ERPSLib.VO

Namespace BL
Public Class UOM

    Public Shared Function ListData() As DataTable
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.UOM.ListData(sqlCon, Nothing)
        End Using
    End Function
    ''' <summary>
    ''' Returns the rows from the data layer's combo-box listing, on its own connection like
    ''' ListData.
    ''' </summary>
    Public Shared Function ListDataForCombo() As DataTable
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.UOM.ListDataForCombo(sqlCon, Nothing)
        End Using
    End Function
    Public Shared Function SaveData(bolNew As Boolean, clsData As VO.UOM) As Boolean
        Dim bolVoid As Boolean = False
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Try
                If bolNew = True Then
                    ' A new record's ID comes from GetMaxID and replaces whatever the caller set.
                    ' An existing ID raises error 515 before the save. Unlike the status save,
                    ' edits are not checked for a deleted record.
                    clsData.ID = DL.UOM.GetMaxID(sqlCon, Nothing)
                    If DL.UOM.DataExists(sqlCon, Nothing, clsData.ID) = True Then Err.Raise(515, "", "ID sudah ada sebelumnya")
                End If
                DL.UOM.SaveData(sqlCon, Nothing, bolNew, clsData)
            Catch ex As Exception
                Throw ex
            End Try
            Return bolVoid
        End Using
    End Function
    Public Shared Function GetDetail(intID As Integer) As VO.UOM
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.UOM.GetDetail(sqlCon, Nothing, intID)
        End Using
    End Function
    Public Shared Sub DeleteData(intID As Integer)
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Try
                ' Deletion is refused with error 515 only when GetStatusID returns exactly 2. Any
                ' other value, for example 1, lets DeleteData run.
                If DL.UOM.GetStatusID(sqlCon, Nothing, intID) = 2 Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                Else
                    DL.UOM.DeleteData(sqlCon, Nothing, intID)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Using
    End Sub

    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Return DL.UOM.CollectDataForPostToHO(sqlCon, sqlTrans)
    End Function

    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction)
        DL.UOM.DeleteDataAll(sqlCon, sqlTrans)
    End Sub

    ''' <summary>
    ''' Saves each row on the caller's transaction; the data layer decides how the row is written.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.UOM)
        DL.UOM.SaveDataAll(sqlCon, sqlTrans, clsData)
    End Sub

End Class
End Namespace
