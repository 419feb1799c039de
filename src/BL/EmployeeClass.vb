' Wraps the DL.EmployeeClass calls for listing, saving, reading and deleting employee-class
' records. Each public method opens its own connection and passes Nothing as the transaction. Save
' and delete check the data first and stop it with error 515.
Namespace BL
Public Class EmployeeClass
    Public Shared Function ListData() As DataTable
        Server.ServerDefault()

        Using sqlCon = DL.SQL.OpenConnection
            Return DL.EmployeeClass.ListData(sqlCon, Nothing)
        End Using
    End Function
    Public Shared Function ListDataForCombo() As DataTable
        Server.ServerDefault()

        Using sqlCon = DL.SQL.OpenConnection
            Return DL.EmployeeClass.ListDataForCombo(sqlCon, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' For a new record the incoming ID is replaced by the GetMaxID result before any check. The
    ''' function returns True once saved; failures show up only as raised errors.
    ''' </summary>
    Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.EmployeeClass) As Boolean
        SaveData = False
        Server.ServerDefault()

        Using sqlCon = DL.SQL.OpenConnection
            Try
                If bolNew = True Then
                    clsData.ID = DL.EmployeeClass.GetMaxID(sqlCon, Nothing)
                    ' Raises error 515 if the ID that GetMaxID produced is already taken, before
                    ' the name check runs.
                    If DL.EmployeeClass.DataExists(sqlCon, Nothing, clsData.ID) = True Then
                        Err.Raise(515, , "ID sudah ada sebelumnya")
                    End If
                End If

                ' Checks the name together with the record's ID through DataExists, and stops with
                ' error 515 if the check matches.
                If DL.EmployeeClass.DataExists(sqlCon, Nothing, clsData.ID, clsData.Name) = True Then
                    Err.Raise(515, , "Nama sudah ada sebelumnya")
                End If

                DL.EmployeeClass.SaveData(sqlCon, Nothing, bolNew, clsData)
                SaveData = True
            Catch ex As Exception
                Throw ex
            End Try
        End Using
    End Function

    Public Shared Function GetDetail(ByVal intID As Integer) As VO.EmployeeClass
        Server.ServerDefault()
        Using sqlCon = DL.SQL.OpenConnection
            GetDetail = DL.EmployeeClass.GetDetail(sqlCon, Nothing, intID)
        End Using
    End Function

    ''' <summary>
    ''' A record whose status ID is 2 cannot be deleted and raises error 515. The error is caught
    ''' and rethrown, so it reaches the caller like any other failure.
    ''' </summary>
    Public Shared Sub DeleteData(ByVal intID As Integer)
        Server.ServerDefault()
        Using sqlCon = DL.SQL.OpenConnection
            Try

                If DL.EmployeeClass.GetStatusID(sqlCon, Nothing, intID) = 2 Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                Else
                    DL.EmployeeClass.DeleteData(sqlCon, Nothing, intID)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Using
    End Sub
End Class
End Namespace
