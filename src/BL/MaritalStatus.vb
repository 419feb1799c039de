' Wraps the data-layer marital status calls in the same way as Gender. Most methods call
' Server.ServerDefault, open their own connection and pass it to DL.MaritalStatus with no
' transaction. One DeleteDataAll overload first points Server at a server, database and login
' given by the caller. The other DeleteDataAll overload, along with SaveDataAll and
' CollectDataForPostToHO, works on a connection and transaction that the caller owns.
Imports System.Data.SqlClient

Namespace BL
Public Class MaritalStatus
    Shared Function ListData() As DataTable
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.MaritalStatus.ListData(sqlCon, Nothing)
        End Using
    End Function

    Shared Function ListDataForCombo() As DataTable
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.MaritalStatus.ListDataForCombo(sqlCon, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' A new record gets its ID from GetMaxID and is rejected with error 515 if DataExists finds
    ''' that ID. An update keeps the ID already set on clsData. True comes back only when the save
    ''' succeeds, and failures are rethrown.
    ''' </summary>
    Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.MaritalStatus) As Boolean
        Dim bolResult As Boolean = False
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Try

                If bolNew = True Then
                    clsData.ID = DL.MaritalStatus.GetMaxID(sqlCon, Nothing)
                    If DL.MaritalStatus.DataExists(sqlCon, Nothing, clsData.ID) = True Then
                        Err.Raise(515, , "ID sudah ada sebelumnya")
                    End If
                End If

                DL.MaritalStatus.SaveData(sqlCon, Nothing, bolNew, clsData)
                bolResult = True

            Catch ex As Exception
                Throw ex
            End Try

            Return bolResult
        End Using

    End Function

    Shared Function GetDetail(ByVal intID As Integer) As VO.MaritalStatus
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.MaritalStatus.GetDetail(sqlCon, Nothing, intID)
        End Using

    End Function

    Shared Sub DeleteData(ByVal intID As Integer)
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Try
                ' A status ID of 2 blocks the delete with error 515. The ID is looked up as a
                ' string.
                If DL.MaritalStatus.GetStatusID(sqlCon, Nothing, CStr(intID)) = 2 Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                End If

                DL.MaritalStatus.DeleteData(sqlCon, Nothing, intID)

            Catch ex As Exception
                Throw ex
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Server.SetServer replaces ServerDefault here, so the delete runs against the server,
    ''' database and credentials passed in, with no transaction. Methods above that call
    ''' ServerDefault set the server again before they open a connection.
    ''' </summary>
    Shared Sub DeleteDataAll(ByVal strServer As String, ByVal strDBMS As String, ByVal strUserID As String, ByVal strPassword As String)
        Server.SetServer(strServer, strDBMS, strUserID, strPassword)

        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            DL.MaritalStatus.DeleteDataAll(sqlCon, Nothing)
        End Using
    End Sub

    ''' <summary>
    ''' These take the caller's connection and transaction and open nothing themselves. Commit or
    ''' rollback stays with the caller.
    ''' </summary>
    Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Return DL.MaritalStatus.CollectDataForPostToHO(sqlCon, sqlTrans)
    End Function
    ''' <summary>
    ''' The overloads are told apart by their parameter types. This one joins the caller's
    ''' transaction instead of naming a server.
    ''' </summary>
    Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        DL.MaritalStatus.DeleteDataAll(sqlCon, sqlTrans)
    End Sub
    Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.MaritalStatus)
        DL.MaritalStatus.SaveDataAll(sqlCon, sqlTrans, clsData)
    End Sub
End Class
End Namespace
