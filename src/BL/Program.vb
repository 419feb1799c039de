' Program records are handled through static methods that call Server.ServerDefault, open their
' own connection, run data-layer calls without a transaction and dispose the connection at the end
' of the Using block. Both saving and deleting consult IsDeleted. An edit or delete of a record
' reported as deleted raises error 515 instead of writing. The last three methods work on a
' connection and transaction owned by the caller.
Imports System.Data.SqlClient
Namespace BL
    Public Class Program
        Public Shared Function ListData() As DataTable
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return ERPSLib.DL.Program.ListData(sqlCon, Nothing)
            End Using
        End Function
        ''' <summary>
        ''' A new record takes its ID from GetMaxID and is rejected if DataExists reports that ID.
        ''' An edit keeps the ID in clsData but is refused when IsDeleted returns True. Either
        ''' raised error passes through the Catch to the caller before DL.Program.SaveData runs. The
        ''' result is clsData.ID, the freshly assigned ID for a new record.
        ''' </summary>
        Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.Program) As Integer
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Try
                    If bolNew Then
                        clsData.ID = DL.Program.GetMaxID(sqlCon, Nothing)
                        If DL.Program.DataExists(sqlCon, Nothing, clsData.ID) = True Then
                            Err.Raise(515, , "ID sudah ada sebelumnya")
                        End If
                    Else
                        'Jika sudah dihapus data tidak dapat diedit
                        If DL.Program.IsDeleted(sqlCon, Nothing, clsData.ID) = True Then
                            Err.Raise(515, , "Data tidak diedit. Data telah dihapus sebelumnya")
                        End If
                    End If
                    DL.Program.SaveData(sqlCon, Nothing, bolNew, clsData)
                Catch ex As Exception
                    Throw ex
                End Try
                Return clsData.ID
            End Using
        End Function
        Public Shared Function GetDetail(ByVal intID As Integer) As VO.Program
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return DL.Program.GetDetail(sqlCon, Nothing, intID)
            End Using
        End Function
        ''' <summary>
        ''' Deletes only when IsDeleted returns False. Otherwise it raises error 515, which the
        ''' Catch hands back to the caller.
        ''' </summary>
        Public Shared Sub DeleteData(ByVal intID As Integer)
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Try
                    'CEK apakah datanya exists, jika sudah dihapus error saja
                    If DL.Program.IsDeleted(sqlCon, Nothing, intID) = True Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                    Else
                        DL.Program.DeleteData(sqlCon, Nothing, intID)
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
        End Sub
        ''' <summary>
        ''' These run on the caller's connection and transaction, with no Server.ServerDefault call
        ''' and no Using block, so the caller opens, commits or rolls back, and closes.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Return DL.Program.CollectDataForPostToHO(sqlCon, sqlTrans)
        End Function
        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            DL.Program.DeleteDataAll(sqlCon, sqlTrans)
        End Sub
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Program)
            DL.Program.SaveDataAll(sqlCon, sqlTrans, clsData)
        End Sub
    End Class
End Namespace
