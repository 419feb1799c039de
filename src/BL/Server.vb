Namespace BL
''' <summary>
''' Points DL.SQL at a server and database before a connection is opened.
''' </summary>
Public Module Server
    Public Sub ServerDefault()
        SetServer(VO.DefaultServer.Server, VO.DefaultServer.Database, VO.DefaultServer.UserID, VO.DefaultServer.Password)
    End Sub

    ''' <summary>
    ''' The head-office server, with the same database and credentials.
    ''' </summary>
    Public Sub ServerVPS()
        SetServer(VO.DefaultServer.VPS, VO.DefaultServer.Database, VO.DefaultServer.UserID, VO.DefaultServer.Password)
    End Sub

    Public Sub SetServer(strServer As String, strDBMS As String, strUserID As String, strPassword As String)
        DL.SQL.strServer = strServer
        DL.SQL.strDatabase = strDBMS
        DL.SQL.strUserID = strUserID
        DL.SQL.strPassword = strPassword
    End Sub
End Module
End Namespace
