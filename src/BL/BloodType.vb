' Business-layer operations for blood type records that delegate to DL.BloodType. The
' parameterless calls reset the server settings to their defaults, open their own connection and
' pass no transaction. DeleteDataAll with credentials first points the server settings at the
' given server. The overloads that take a connection and transaction by reference let a caller
' chain the collect, delete-all and save-all steps inside one transaction of its own.
Namespace BL
Public Class BloodType
    Public Shared Function ListData() As DataTable
        Server.ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection()
            Return DL.BloodType.ListData(sqlCon, Nothing)
        End Using
    End Function

    Public Shared Function ListDataForCombo() As DataTable
        Server.ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection()
            Return DL.BloodType.ListDataForCombo(sqlCon, Nothing)
        End Using
    End Function

    Public Shared Function SaveData(bolNew As Boolean, clsData As VO.BloodType) As Boolean
        Dim bolRetVal As Boolean
        Server.ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection()
            Try
                If bolNew Then
                    ' For new records, any ID the caller set is replaced with the value from
                    ' GetMaxID. If that ID already exists, error 515 is raised and the save is
                    ' skipped.
                    clsData.ID = DL.BloodType.GetMaxID(sqlCon, Nothing)

                    If DL.BloodType.DataExists(sqlCon, Nothing, clsData.ID) Then
                        Err.Raise(515, "", "ID sudah ada sebelumnya")
                    End If
                End If

                DL.BloodType.SaveData(sqlCon, Nothing, bolNew, clsData)
                ' This is reached only when the save does not throw, so the function either
                ' returns True or raises an exception.
                bolRetVal = True
            Catch ex As Exception
                Throw ex
            End Try
            Return bolRetVal
        End Using
    End Function

    Public Shared Function GetDetail(intID As Integer) As VO.BloodType
        Server.ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection()
            Return DL.BloodType.GetDetail(sqlCon, Nothing, intID)
        End Using
    End Function

    Public Shared Sub DeleteData(intID As Integer)
        Server.ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection()
            Try
                ' A record whose status is 2 cannot be deleted and raises error 515. Any other
                ' status goes on to the delete.
                If DL.BloodType.GetStatusID(sqlCon, Nothing, CStr(intID)) = 2 Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                Else
                    DL.BloodType.DeleteData(sqlCon, Nothing, intID)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Using
    End Sub

    Public Shared Sub DeleteDataAll(strServer As String, strDBMS As String, strUserID As String, strPassword As String)
        ' This overload uses the given server and credentials instead of the defaults, so the
        ' delete runs against that database.
        Server.SetServer(strServer, strDBMS, strUserID, strPassword)
        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection()
            DL.BloodType.DeleteDataAll(sqlCon, Nothing)
        End Using
    End Sub

    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Return DL.BloodType.CollectDataForPostToHO(sqlCon, sqlTrans)
    End Function

    ''' <summary>
    ''' The caller's connection and transaction are used as they are. Opening, committing or rolling
    ''' back and closing them are left to the caller.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction)
        DL.BloodType.DeleteDataAll(sqlCon, sqlTrans)
    End Sub

    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.BloodType)
        DL.BloodType.SaveDataAll(sqlCon, sqlTrans, clsData)
    End Sub

End Class
End Namespace
