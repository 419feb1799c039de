' Manages the records that link a salary type to an employee class, passing the work to
' DL.EmployeeSalaryTypeClass. Each method opens its own connection and works without a
' transaction. Saves are checked by ID and by the pair of salary type and employee class, and
' deletes are checked by status, with error 515 raised when a check fails.
Namespace BL

Public Class EmployeeSalaryTypeClass
    Public Shared Function ListData() As DataTable
        Server.ServerDefault()

        Using sqlCon = DL.SQL.OpenConnection
            Return DL.EmployeeSalaryTypeClass.ListData(sqlCon, Nothing)
        End Using
    End Function
    ''' <summary>
    ''' For a new record the incoming ID is replaced by GetMaxID, and the function returns True once
    ''' saved. Errors are raised, not returned.
    ''' </summary>
    Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.EmployeeSalaryTypeClass) As Boolean
        SaveData = False
        Server.ServerDefault()

        Using sqlCon = DL.SQL.OpenConnection
            Try
                If bolNew = True Then
                    clsData.ID = DL.EmployeeSalaryTypeClass.GetMaxID(sqlCon, Nothing)
                    If DL.EmployeeSalaryTypeClass.DataExists(sqlCon, Nothing, clsData.ID) = True Then
                        Err.Raise(515, , "ID sudah ada sebelumnya")
                    End If
                End If

                ' The salary type and employee class pair must be unique. DataExists also gets the
                ' record's ID, and a match stops the save with error 515.
                If DL.EmployeeSalaryTypeClass.DataExists(sqlCon, Nothing, clsData.ID, clsData.SalaryTypeID, clsData.EmployeeClassID) = True Then
                    Err.Raise(515, , "Jenis Gaji dan Golongan yang ingin disimpan sudah ada sebelumnya")
                End If

                DL.EmployeeSalaryTypeClass.SaveData(sqlCon, Nothing, bolNew, clsData)
                SaveData = True
            Catch ex As Exception
                Throw ex
            End Try
        End Using
    End Function

    Public Shared Function GetDetail(ByVal intID As Integer) As VO.EmployeeSalaryTypeClass
        Server.ServerDefault()
        Using sqlCon = DL.SQL.OpenConnection
            GetDetail = DL.EmployeeSalaryTypeClass.GetDetail(sqlCon, Nothing, intID)
        End Using
    End Function

    ''' <summary>
    ''' Looks up a record by its salary type and employee class pair, not by ID.
    ''' </summary>
    Public Shared Function GetDetail(ByVal intSalaryTypeID As Integer, ByVal intEmployeeClassID As Integer) As VO.EmployeeSalaryTypeClass
        Server.ServerDefault()
        Using sqlCon = DL.SQL.OpenConnection
            GetDetail = DL.EmployeeSalaryTypeClass.GetDetail(sqlCon, Nothing, intSalaryTypeID, intEmployeeClassID)
        End Using
    End Function

    ''' <summary>
    ''' Deleting a record with status ID 2 raises error 515. Every error is caught and passed on to
    ''' the caller.
    ''' </summary>
    Public Shared Sub DeleteData(ByVal intID As Integer)
        Server.ServerDefault()
        Using sqlCon = DL.SQL.OpenConnection
            Try

                If DL.EmployeeSalaryTypeClass.GetStatusID(sqlCon, Nothing, intID) = 2 Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                Else
                    DL.EmployeeSalaryTypeClass.DeleteData(sqlCon, Nothing, intID)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Using
    End Sub
End Class
End Namespace
