' Business-layer entry points for nationality records, with each database step handed to the
' matching DL.Nationality method. Every single-record method calls ServerDefault, opens its own
' connection through SQL.OpenConnection, and passes Nothing as the transaction argument. The last
' three methods do not open connections. They run on a connection and transaction supplied by the
' caller, so that caller decides whether to commit or roll back.
Imports ERPSLib.DL
Imports ERPSLib.VO
Imports System.Data
Imports System.Data.SqlClient
Namespace BL
    Public Class Nationality
        Public Shared Function ListData() As DataTable
            ServerDefault()

            ' The connection is disposed as Return leaves the Using block, after
            ' DL.Nationality.ListData has produced the table.
            Using sqlcon As SqlConnection = SQL.OpenConnection()
                Return DL.Nationality.ListData(sqlcon, Nothing)
            End Using
        End Function

        Public Shared Function ListDataForCombo() As DataTable
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection()
                Return DL.Nationality.ListDataForCombo(sqlcon, Nothing)
            End Using
        End Function

        Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.Nationality) As Boolean
            Dim bolResult As Boolean = False
            ServerDefault()
            Using sqlcon As SqlConnection = SQL.OpenConnection
                Try
                    'Create ID
                    If bolNew Then
                        ' For a new record the ID comes from GetMaxID, and DataExists raises error
                        ' 515 if a row with that ID is already stored; updates keep the ID the
                        ' caller put in clsData. No transaction is opened here, so the ID lookup,
                        ' the check and the save run as separate statements.
                        clsData.ID = DL.Nationality.GetMaxID(sqlcon, Nothing)

                        If DL.Nationality.DataExists(sqlcon, Nothing, clsData.ID) Then Err.Raise(515, , "ID sudah ada sebelumnya")
                    End If

                    ERPSLib.DL.Nationality.SaveData(sqlcon, Nothing, bolNew, clsData)
                    ' bolResult becomes True only once the DL save returns; any failure is
                    ' rethrown from the Catch, so a caller gets either True or an exception.
                    bolResult = True
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
            Return bolResult
        End Function

        Public Shared Function GetDetail(ByVal intID As Integer) As VO.Nationality
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection
                Return DL.Nationality.GetDetail(sqlcon, Nothing, intID)
            End Using
        End Function

        Public Shared Sub DeleteData(ByVal intID As Integer)
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection
                Try
                    ' Deletion is refused with error 515 when GetStatusID returns 2, the state the
                    ' message describes as inactive.
                    If DL.Nationality.GetStatusID(sqlcon, Nothing, intID) = 2 Then Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")

                    ERPSLib.DL.Nationality.DeleteData(sqlcon, Nothing, intID)
                Catch ex As Exception
                    Throw ex
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' Unlike the methods above, this one skips ServerDefault and works on the caller's
        ''' connection and transaction, as DeleteDataAll and SaveDataAll do.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Return DL.Nationality.CollectDataForPostToHO(sqlCon, sqlTrans)
        End Function

        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            DL.Nationality.DeleteDataAll(sqlCon, sqlTrans)
        End Sub

        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Nationality)
            DL.Nationality.SaveDataAll(sqlCon, sqlTrans, clsData)
        End Sub
    End Class
End Namespace
