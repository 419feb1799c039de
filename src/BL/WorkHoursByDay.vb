' Wraps DL.WorkHoursByDay calls. Each method opens its own connection and passes Nothing as the
' transaction. Every method except DeleteDataAll first selects the default server with
' Server.ServerDefault. DeleteDataAll instead points Server at the server, database and
' credentials passed in. SaveData and DeleteData check the data layer before writing.
Imports System.Data.SqlClient
Imports ERPSLib.DL

Namespace BL
    Public Class WorkHoursByDay
        Public Shared Function ListData() As DataTable
            Server.ServerDefault()

            Using sqlCon As SqlConnection = SQL.OpenConnection
                Return DL.WorkHoursByDay.ListData(sqlCon, Nothing)
            End Using
        End Function

        Public Shared Function SaveData(bolNew As Boolean, clsData As VO.WorkHoursByDay) As Boolean
            Dim bolResult As Boolean = False

            Server.ServerDefault()
            Using sqlCon As SqlConnection = SQL.OpenConnection
                Try
                    If bolNew = True Then
                        ' For a new record, the ID comes from GetMaxID and is checked with
                        ' DataExists. If it is already taken, error 515 (ID already exists) is
                        ' raised and nothing is saved.
                        clsData.ID = DL.WorkHoursByDay.GetMaxID(sqlCon, Nothing)

                        If DL.WorkHoursByDay.DataExists(sqlCon, Nothing, clsData.ID) = True Then Err.Raise(515, "", "ID sudah ada sebelumnya")
                    End If
                    ' bolNew is passed through, so the data layer chooses between insert and
                    ' update. The result is True only when this call returns without throwing.
                    DL.WorkHoursByDay.SaveData(sqlCon, Nothing, bolNew, clsData)
                    bolResult = True
                Catch ex As Exception
                    Throw ex
                End Try
                Return bolResult
            End Using
        End Function

        Public Shared Function GetDetail(intID As Integer) As VO.WorkHoursByDay
            Server.ServerDefault()

            Using sqlCon As SqlConnection = SQL.OpenConnection
                Return DL.WorkHoursByDay.GetDetail(sqlCon, Nothing, intID)
            End Using
        End Function

        Public Shared Sub DeleteData(intID As Integer)
            Server.ServerDefault()

            Using sqlCon As SqlConnection = SQL.OpenConnection
                Try
                    ' The ID is passed to GetStatusID as a string. A status of 2 blocks deletion
                    ' with error 515, whose message says the data is no longer active.
                    If DL.WorkHoursByDay.GetStatusID(sqlCon, Nothing, CStr(intID)) = 2 Then
                        Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                    Else
                        DL.WorkHoursByDay.DeleteData(sqlCon, Nothing, intID)
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
        End Sub

        Public Shared Sub DeleteDataAll(strServer As String, strDBMS As String, strUserID As String, strPassword As String)
            ' Unlike the other methods, the connection target here comes from the arguments rather
            ' than from ServerDefault.
            Server.SetServer(strServer, strDBMS, strUserID, strPassword)

            Using sqlCon As SqlConnection = SQL.OpenConnection
                DL.WorkHoursByDay.DeleteDataAll(sqlCon, Nothing)
            End Using
        End Sub
    End Class
End Namespace
