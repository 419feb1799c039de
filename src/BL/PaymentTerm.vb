' Business-layer entry points for payment terms, following the same pattern as PaymentReferences.
' Each method calls ServerDefault, opens a connection with SQL.OpenConnection and forwards to
' DL.PaymentTerm. Saving and deleting run inside a transaction begun here, which is committed only
' after the last DL call returns. CollectDataForPostToHO, DeleteDataAll and SaveDataAll skip
' ServerDefault and connection handling, and run on the caller's connection and transaction.
Imports ERPSLib.DL
Imports ERPSLib.VO
Imports System.Data
Imports System.Data.SqlClient
Namespace BL
    Public Class PaymentTerm
        Public Shared Function ListData() As DataTable
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection()
                Return DL.PaymentTerm.ListData(sqlcon, Nothing)
            End Using
        End Function

        Public Shared Function ListDataForCombo() As DataTable
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection()
                Return DL.PaymentTerm.ListDataForCombo(sqlcon, Nothing)
            End Using
        End Function

        ''' <summary>
        ''' bolNew chooses between inserting and updating. On update, clsData.ID must already name
        ''' the existing row, because only new records get an ID from GetMaxID.
        ''' </summary>
        Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.PaymentTerm) As Integer
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection
                Dim sqlTrans As SqlTransaction = sqlcon.BeginTransaction
                Try
                    If bolNew Then
                        clsData.ID = DL.PaymentTerm.GetMaxID(sqlcon, sqlTrans)
                    End If
                    ' Error 515 stops a new save when the ID is already present.
                    If bolNew AndAlso DL.PaymentTerm.DataExists(sqlcon, sqlTrans, clsData.ID) Then Err.Raise(515, , "ID yang diinput sudah ada")
                    ERPSLib.DL.PaymentTerm.SaveData(sqlcon, sqlTrans, bolNew, clsData)
                    ' Commit happens only after SaveData returns. Any earlier exception, such as
                    ' the 515 duplicate-ID error, reaches the Catch, which rolls back every
                    ' statement run in this transaction.
                    sqlTrans.Commit()
                Catch ex As Exception
                    sqlTrans.Rollback()
                    Throw ex
                End Try
            End Using
            ' Returns the generated ID for new records and the caller's ID for updates.
            Return clsData.ID
        End Function

        Public Shared Function GetDetail(ByVal intID As Integer) As VO.PaymentTerm
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection
                Return DL.PaymentTerm.GetDetail(sqlcon, Nothing, intID)
            End Using
        End Function

        Public Shared Sub DeleteData(ByVal intID As Integer)
            ServerDefault()

            Using sqlcon As SqlConnection = SQL.OpenConnection
                Dim sqlTrans As SqlTransaction = sqlcon.BeginTransaction
                Try
                    ' A status of 2 raises error 515 before DeleteData runs, so the rollback in
                    ' the Catch leaves the row in place.
                    If DL.PaymentTerm.GetStatusID(sqlcon, sqlTrans, intID) = 2 Then Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                    ERPSLib.DL.PaymentTerm.DeleteData(sqlcon, sqlTrans, intID)
                    sqlTrans.Commit()
                Catch ex As Exception
                    sqlTrans.Rollback()
                    Throw ex
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' Uses the caller's open connection and transaction as given; nothing here commits, rolls
        ''' back or closes them.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Return DL.PaymentTerm.CollectDataForPostToHO(sqlCon, sqlTrans)
        End Function

        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            DL.PaymentTerm.DeleteDataAll(sqlCon, sqlTrans)
        End Sub

        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.PaymentTerm)
            DL.PaymentTerm.SaveDataAll(sqlCon, sqlTrans, clsData)
        End Sub
    End Class
End Namespace
