' Religion records are offered through static methods that call Server.ServerDefault, open a
' connection, make data-layer calls with no transaction and dispose the connection when the Using
' block ends. A save assigns the ID for a new record and reports success as a Boolean rather than
' an ID. A delete is refused by status. The final three methods share the caller's connection and
' transaction instead of opening their own.
Imports System.Data.SqlClient
Namespace BL
    Public Class Religion
        Public Shared Function ListData() As DataTable
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return ERPSLib.DL.Religion.ListData(sqlCon, Nothing)
            End Using
        End Function
        Public Shared Function ListDataForCombo() As DataTable
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return ERPSLib.DL.Religion.ListDataForCombo(sqlCon, Nothing)
            End Using
        End Function
        ''' <summary>
        ''' bolSuccess becomes True only after DL.Religion.SaveData returns, and any failure is
        ''' rethrown past the Return, so a caller receives either True or an exception. For a new
        ''' record, the ID comes from GetMaxID and is rejected through Err.Raise when DataExists
        ''' already finds it.
        ''' </summary>
        Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.Religion) As Boolean
            Dim bolSuccess As Boolean = False
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Try
                    If bolNew Then
                        clsData.ID = DL.Religion.GetMaxID(sqlCon, Nothing)
                        If DL.Religion.DataExists(sqlCon, Nothing, clsData.ID) = True Then
                            Err.Raise(515, , "ID sudah ada sebelumnya")
                        End If
                    End If
                    DL.Religion.SaveData(sqlCon, Nothing, bolNew, clsData)
                    bolSuccess = True
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
            Return bolSuccess
        End Function
        Public Shared Function GetDetail(ByVal intID As Integer) As VO.Religion
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return DL.Religion.GetDetail(sqlCon, Nothing, intID)
            End Using
        End Function
        ''' <summary>
        ''' The ID is converted to a string for GetStatusID but passed as an integer to DeleteData.
        ''' A status of 2 raises error 515 instead of deleting, and that error leaves through the
        ''' Catch to the caller.
        ''' </summary>
        Public Shared Sub DeleteData(ByVal intID As Integer)
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Try
                    'CEK apakah datanya exists, jika sudah dihapus error saja
                    If DL.Religion.GetStatusID(sqlCon, Nothing, CStr(intID)) = 2 Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                    Else
                        DL.Religion.DeleteData(sqlCon, Nothing, intID)
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
        End Sub
        ''' <summary>
        ''' No Server.ServerDefault call and no Using block here, so the connection and transaction
        ''' stay open and under the caller's control after each call.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Return DL.Religion.CollectDataForPostToHO(sqlCon, sqlTrans)
        End Function
        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            DL.Religion.DeleteDataAll(sqlCon, sqlTrans)
        End Sub
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Religion)
            DL.Religion.SaveDataAll(sqlCon, sqlTrans, clsData)
        End Sub
    End Class
End Namespace
