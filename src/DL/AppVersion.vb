' Reads the newest entry of the sysAppVersion table into a VO.AppVersion through the shared SQL
' helper, on the caller's connection and transaction.
Namespace DL
Public Class AppVersion

    ''' <summary>
    ''' The row with the highest ID counts as the current version, since TOP 1 with ORDER BY ID DESC
    ''' returns only that row. On an empty table the object comes back as constructed, with no ID,
    ''' Version or LogDate read.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As ERPSLib.VO.AppVersion
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader = Nothing
        Dim clsData As New ERPSLib.VO.AppVersion

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "    A.ID, A.Version, A.LogDate  " & vbCrLf &
                    "FROM sysAppVersion A " & vbCrLf &
                    "ORDER BY A.ID DESC " & vbCrLf
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    clsData.ID = .Item("ID")
                    clsData.Version = .Item("Version")
                    clsData.LogDate = .Item("LogDate")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the reader whether the read succeeds or throws.
            If sqlDR IsNot Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return clsData
    End Function

End Class
End Namespace
