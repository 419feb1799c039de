' Business-layer entry points for payment reference records, with each database step delegated to
' DL.PaymentReferences. Read methods open a connection per call and pass Nothing as the
' transaction. SaveData and DeleteData open a connection, begin a transaction, run every DL step
' inside it, and commit only when all steps succeed. The last three methods work on a connection
' and transaction the caller supplies, and leave commit or rollback to that caller.
Imports ERPSLib.DL
Imports ERPSLib.VO
Imports System.Data
Imports System.Data.SqlClient
Namespace BL
    Public Class PaymentReferences
        Public Shared Function ListData() As DataTable
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection
                Return DL.PaymentReferences.ListData(sqlcon, Nothing)
            End Using
        End Function

        Public Shared Function ListDataForCombo() As DataTable
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection
                Return DL.PaymentReferences.ListDataForCombo(sqlcon, Nothing)
            End Using
        End Function

        Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.PaymentReferences) As Integer
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection()
                ' The transaction covers ID generation, the duplicate check and the save. An
                ' exception from any of them, including error 515, is rolled back before being
                ' rethrown.
                Dim sqlTrans As SqlTransaction = sqlcon.BeginTransaction
                Try
                    If bolNew Then
                        clsData.ID = DL.PaymentReferences.GetMaxID(sqlcon, sqlTrans)
                    End If
                    ' Error 515 stops a new save when the ID already exists.
                    If bolNew AndAlso DL.PaymentReferences.DataExists(sqlcon, sqlTrans, clsData.ID) Then Err.Raise(515, , "ID yang diinput sudah ada")
                    ERPSLib.DL.PaymentReferences.SaveData(sqlcon, sqlTrans, bolNew, clsData)
                    sqlTrans.Commit()
                Catch ex As Exception
                    sqlTrans.Rollback()
                    Throw ex
                End Try
            End Using
            ' Returns the ID the record was saved under. For a new record this is the value
            ' GetMaxID produced, so if GetMaxID returns 7, then 7 is returned. For an update it is
            ' the ID the caller supplied.
            Return clsData.ID
        End Function

        Public Shared Function GetDetail(ByVal intID As Integer) As VO.PaymentReferences
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection
                Return DL.PaymentReferences.GetDetail(sqlcon, Nothing, intID)
            End Using
        End Function

        Public Shared Sub DeleteData(ByVal intID As Integer)
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection()
                Dim sqlTrans As SqlTransaction = sqlcon.BeginTransaction()
                Try
                    ' The status check runs in the same transaction as the delete. A status of 2,
                    ' which the message describes as inactive, raises error 515, and the Catch
                    ' rolls the transaction back.
                    If DL.PaymentReferences.GetStatusID(sqlcon, sqlTrans, intID) = 2 Then Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")

                    ERPSLib.DL.PaymentReferences.DeleteData(sqlcon, sqlTrans, intID)
                    sqlTrans.Commit()
                Catch ex As Exception
                    sqlTrans.Rollback()
                    Throw ex
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' Runs on the caller's connection and transaction without calling ServerDefault, so it can
        ''' share one unit of work with DeleteDataAll and SaveDataAll.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Return DL.PaymentReferences.CollectDataForPostToHO(sqlCon, sqlTrans)
        End Function

        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            DL.PaymentReferences.DeleteDataAll(sqlCon, sqlTrans)
        End Sub

        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.PaymentReferences)
            DL.PaymentReferences.SaveDataAll(sqlCon, sqlTrans, clsData)
        End Sub
    End Class
End Namespace
