''' <summary>
''' A fresh database in its own temporary folder, made as the desktop program makes it: the
''' schema, then the migrations, beside the attendance machine's database. The library's server
''' settings are Shared, so test classes run one at a time and each test points them at its
''' class's database again.
''' </summary>
Public Class Database
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly Name As String
    ''' <summary>The head-office server (VO.DefaultServer.VPS): this database's own folder unless set.</summary>
    Public VPS As String

    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>
    ''' strFolder puts a second database beside another one; only the first one's Dispose clears the
    ''' folder.
    ''' </summary>
    Friend Sub New(bolMigrate As Boolean, Optional strFolder As String = Nothing, Optional strName As String = "ERPS")
        Folder = If(strFolder, Path.Combine(Path.GetTempPath(), "erpslib-tests", Guid.NewGuid().ToString("N")))
        Name = strName
        VPS = Folder
        Use()
        If Not File.Exists(Path.Combine(Folder, "solution_x100c.db")) Then
            ERPSLib.BL.Server.SetServer(Folder, "solution_x100c", "", "")
            Run(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Database", "AttendanceMachine.sql")))
        End If
        Execute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Database", "Schema.sql")))
        If bolMigrate Then ERPSLib.BL.Migration.Migrate()
    End Sub

    Public Sub Use()
        ERPSLib.VO.DefaultServer.Server = Folder
        ERPSLib.VO.DefaultServer.Database = Name
        ERPSLib.VO.DefaultServer.VPS = VPS
        ERPSLib.VO.DefaultServer.DatabaseAttendanceMachine = "solution_x100c"
        ERPSLib.UI.usUserApp.UserID = "TESTER"
        ERPSLib.UI.usUserApp.CompanyID = 2
        ERPSLib.UI.usUserApp.ProgramID = 1
    End Sub

    Private Shared Sub Run(strSQL As String)
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Call New SqlCommand(strSQL, sqlCon).ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Execute(strSQL As String)
        ERPSLib.BL.Server.SetServer(Folder, Name, "", "")
        Run(strSQL)
    End Sub

    Public Function Scalar(strSQL As String) As Object
        ERPSLib.BL.Server.SetServer(Folder, Name, "", "")
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Return New SqlCommand(strSQL, sqlCon).ExecuteScalar()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
