' Salary type records pass through static methods that call Server.ServerDefault, open their own
' connection, run data-layer calls without a transaction and dispose that connection when the
' Using block exits. A new record receives its ID from the data layer before it is written. A
' delete is blocked by status. The last three methods rely on a connection and transaction that
' the caller opens and finishes.
Imports System.Data.SqlClient

Namespace BL
    Public Class SalaryType
        Public Shared Function ListData() As DataTable
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return ERPSLib.DL.SalaryType.ListData(sqlCon, Nothing)
            End Using
        End Function
        Public Shared Function ListDataForCombo() As DataTable
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return ERPSLib.DL.SalaryType.ListDataForCombo(sqlCon, Nothing)
            End Using
        End Function
        ''' <summary>
        ''' The Boolean result is set only once DL.SalaryType.SaveData has returned. Errors are
        ''' rethrown and skip the Return, so the caller gets True or an exception. For a new record,
        ''' GetMaxID supplies the ID, and error 515 is raised if DataExists reports it as already
        ''' used.
        ''' </summary>
        Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.SalaryType) As Boolean
            Dim bolSuccess As Boolean = False
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Try
                    If bolNew Then
                        clsData.ID = DL.SalaryType.GetMaxID(sqlCon, Nothing)
                        If DL.SalaryType.DataExists(sqlCon, Nothing, clsData.ID) = True Then
                            Err.Raise(515, , "ID sudah ada sebelumnya")
                        End If
                    End If
                    DL.SalaryType.SaveData(sqlCon, Nothing, bolNew, clsData)
                    bolSuccess = True
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
            Return bolSuccess
        End Function
        Public Shared Function GetDetail(ByVal intID As Integer) As VO.SalaryType
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Return DL.SalaryType.GetDetail(sqlCon, Nothing, intID)
            End Using
        End Function
        ''' <summary>
        ''' GetStatusID receives the ID as a string, while DeleteData gets the integer. A status of
        ''' 2 stops the delete with error 515, and any other status deletes. Raised errors reach the
        ''' caller through the Catch.
        ''' </summary>
        Public Shared Sub DeleteData(ByVal intID As Integer)
            Server.ServerDefault()
            Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection
                Try
                    'CEK apakah datanya exists, jika sudah dihapus error saja
                    If DL.SalaryType.GetStatusID(sqlCon, Nothing, CStr(intID)) = 2 Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                    Else
                        DL.SalaryType.DeleteData(sqlCon, Nothing, intID)
                    End If
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
        End Sub
        ''' <summary>
        ''' These three neither call Server.ServerDefault nor open a connection. Each call joins the
        ''' caller's transaction, so the caller decides when to commit or roll back.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Return DL.SalaryType.CollectDataForPostToHO(sqlCon, sqlTrans)
        End Function
        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            DL.SalaryType.DeleteDataAll(sqlCon, sqlTrans)
        End Sub
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.SalaryType)
            DL.SalaryType.SaveDataAll(sqlCon, sqlTrans, clsData)
        End Sub
    End Class
End Namespace
