' Loads the application version details over a new connection after resetting server settings to
' their defaults.
Namespace BL
Public Class AppVersion
    Public Shared Function GetDetail() As VO.AppVersion
        Server.ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection()
            Return DL.AppVersion.GetDetail(sqlCon, Nothing)
        End Using
    End Function

End Class
End Namespace
