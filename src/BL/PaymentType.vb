' Payment type records are read and written through static methods that each call
' Server.ServerDefault, open their own connection, make data-layer calls with no transaction
' (Nothing is passed) and dispose the connection when the Using block ends. Saving and deleting
' run checks before writing. A new record gets its ID from the data layer, and a delete is refused
' by status. The last three methods instead run on a connection and transaction supplied by the
' caller.
Imports System.Data.SqlClient
Namespace BL
    Public Class PaymentType
        ''' <summary>
        ''' The table is fully returned before the Using block disposes the connection, so callers
        ''' never see an open connection.
        ''' </summary>
        Public Shared Function ListData() As DataTable
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return ERPSLib.DL.PaymentType.ListData(sqlCon, Nothing)
            End Using
        End Function
        Public Shared Function ListDataForCombo() As DataTable
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return ERPSLib.DL.PaymentType.ListDataForCombo(sqlCon, Nothing)
            End Using
        End Function
        ''' <summary>
        ''' For a new record, any ID the caller set is replaced by GetMaxID's result and checked
        ''' with DataExists. If that ID is taken, Err.Raise throws, the Catch passes the error on
        ''' and nothing is written. An edit keeps the ID already in clsData. The method returns
        ''' clsData.ID, which for a new record is the newly assigned ID.
        ''' </summary>
        Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.PaymentType) As Integer
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Try
                    If bolNew Then
                        clsData.ID = DL.PaymentType.GetMaxID(sqlCon, Nothing)
                        If DL.PaymentType.DataExists(sqlCon, Nothing, clsData.ID) = True Then
                            Err.Raise(515, , "ID sudah ada sebelumnya")
                        End If
                    End If
                    DL.PaymentType.SaveData(sqlCon, Nothing, bolNew, clsData)
                Catch ex As Exception
                    Throw ex
                End Try
                Return clsData.ID
            End Using
        End Function
        Public Shared Function GetDetail(ByVal intID As Integer) As VO.PaymentType
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return DL.PaymentType.GetDetail(sqlCon, Nothing, intID)
            End Using
        End Function
        ''' <summary>
        ''' When GetStatusID returns 2, error 515 is raised instead of deleting. Any other status
        ''' goes on to DeleteData. The raised error leaves through the Catch to the caller.
        ''' </summary>
        Public Shared Sub DeleteData(ByVal intID As Integer)
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Try
                    'CEK apakah datanya exists, jika sudah dihapus error saja
                    If DL.PaymentType.GetStatusID(sqlCon, Nothing, intID) = 2 Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                    Else
                        DL.PaymentType.DeleteData(sqlCon, Nothing, intID)
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
        End Sub
        ''' <summary>
        ''' These three methods neither call Server.ServerDefault nor open or dispose a connection.
        ''' They use the caller's connection and transaction, so committing, rolling back and
        ''' closing stay with the caller.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Return DL.PaymentType.CollectDataForPostToHO(sqlCon, sqlTrans)
        End Function
        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            DL.PaymentType.DeleteDataAll(sqlCon, sqlTrans)
        End Sub
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.PaymentType)
            DL.PaymentType.SaveDataAll(sqlCon, sqlTrans, clsData)
        End Sub
    End Class
End Namespace
