' Wraps the data-layer gender calls so that callers need no connection of their own. The first
' five methods each call Server.ServerDefault, open a fresh connection and pass it to the matching
' DL.Gender method with no transaction. Using closes that connection even when the method returns
' from inside it. The last three methods instead take a connection and transaction that the caller
' already holds, so they can join a larger batch.
Imports System.Data.SqlClient

Namespace BL
Public Class Gender
    Shared Function ListData() As DataTable
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.Gender.ListData(sqlCon, Nothing)
        End Using
    End Function

    Shared Function ListDataForCombo() As DataTable
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.Gender.ListDataForCombo(sqlCon, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Returns True only when the save completes. Any failure, including a duplicate ID, leaves as
    ''' a rethrown exception rather than False.
    ''' </summary>
    Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.Gender) As Boolean
        Dim bolResult As Boolean = False
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Try

                If bolNew = True Then
                    ' A new record takes its ID from GetMaxID and is refused with error 515 if
                    ' DataExists reports that ID already present. An update keeps the ID already
                    ' set on clsData.
                    clsData.ID = DL.Gender.GetMaxID(sqlCon, Nothing)
                    If DL.Gender.DataExists(sqlCon, Nothing, clsData.ID) = True Then
                        Err.Raise(515, , "ID sudah ada sebelumnya")
                    End If
                End If

                DL.Gender.SaveData(sqlCon, Nothing, bolNew, clsData)
                bolResult = True

            Catch ex As Exception
                Throw ex
            End Try

            Return bolResult
        End Using

    End Function

    Shared Function GetDetail(ByVal intID As Integer) As VO.Gender
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.Gender.GetDetail(sqlCon, Nothing, intID)
        End Using

    End Function

    Shared Sub DeleteData(ByVal intID As Integer)
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Try
                ' The status lookup takes the ID as a string. A status of 2 stops the delete with
                ' error 515 before DeleteData runs.
                If DL.Gender.GetStatusID(sqlCon, Nothing, CStr(intID)) = 2 Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                End If

                DL.Gender.DeleteData(sqlCon, Nothing, intID)

            Catch ex As Exception
                Throw ex
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' These three skip Server.ServerDefault and open nothing. The connection and transaction
    ''' belong to the caller, which must commit or roll back.
    ''' </summary>
    Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Return DL.Gender.CollectDataForPostToHO(sqlCon, sqlTrans)
    End Function
    Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        DL.Gender.DeleteDataAll(sqlCon, sqlTrans)
    End Sub
    Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Gender)
        DL.Gender.SaveDataAll(sqlCon, sqlTrans, clsData)
    End Sub
End Class
End Namespace
