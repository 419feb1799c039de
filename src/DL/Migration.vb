Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' The sysMigration log: one row for each migration script that has run. Every method runs on the
''' caller's connection and transaction.
''' </summary>
Public Class Migration

    ''' <summary>
    ''' Reports whether a migration with this ID is already logged in sysMigration.
    ''' </summary>
    Public Shared Function IsIDExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean
        Dim cmd As New SqlCommand
        Dim sdr As SqlDataReader = Nothing
        Dim bolRes As Boolean = False

        Try
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "   ID " & vbCrLf &
                    "FROM sysMigration " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            sdr = SQL.ExecuteReader(sqlCon, cmd, 300)
            ' HasRows is enough to answer without calling Read. The Finally block closes the
            ' reader, so the connection is ready for the script or insert that follows.
            bolRes = sdr.HasRows
        Catch ex As Exception
            Throw ex
        Finally
            If Not sdr Is Nothing Then
                sdr.Close()
            End If
        End Try

        Return bolRes
    End Function

    ''' <summary>
    ''' Runs the scripts as one command.
    ''' </summary>
    Public Shared Sub ExecuteScripts(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strScripts As String)
        Dim cmd As New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The text goes to the server as a single batch, so it cannot rely on GO separators,
            ' which are a client-tool convention rather than T-SQL.
            .CommandText = strScripts
        End With

        ' A failing script raises an exception here; the earlier statements are undone only if the
        ' caller rolls back sqlTrans.
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' Writes the log row with the ID given by the caller and the full script text; LogDate comes
    ''' from the server clock.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Migration)
        Dim cmd As New SqlCommand

        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            .CommandText = "INSERT INTO sysMigration " & vbCrLf &
                "    (ID, Name, Scripts, LogBy, LogDate)   " & vbCrLf &
                "VALUES " & vbCrLf &
                "    (@ID, @Name, @Scripts, @LogBy, GETDATE())  " & vbCrLf

            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Name", SqlDbType.VarChar, 250).Value = clsData.Name
            .Parameters.Add("@Scripts", SqlDbType.VarChar).Value = clsData.Scripts
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With

        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

End Class
End Namespace
