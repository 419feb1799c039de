''' <summary>
''' A fresh database in its own temporary folder, made as the desktop program makes it: the schema, then the migrations. The
''' library's server settings are Shared, so test classes run one at a time and each test points
''' them at its class's database again.
''' </summary>
Public Class Database
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly Name As String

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
        Use()
        Execute(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Database", "Schema.sql")))
        If bolMigrate Then ERPSLib.BL.Migration.Migrate()
    End Sub

    Public Sub Use()
        ERPSLib.VO.DefaultServer.Server = Folder
        ERPSLib.VO.DefaultServer.Database = Name
        ERPSLib.UI.usUserApp.UserID = "TESTER"
        ERPSLib.UI.usUserApp.CompanyID = 2
        ERPSLib.UI.usUserApp.ProgramID = 1
    End Sub

    Public Sub Execute(strSQL As String)
        ERPSLib.BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Call New SqlCommand(strSQL, sqlCon).ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(strSQL As String) As Object
        ERPSLib.BL.Server.ServerDefault()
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
