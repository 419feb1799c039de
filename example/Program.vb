' The library's one example: a new database, two units of measure saved and listed.
Module Program
    Sub Main()
        ' DL.SQL does not read these settings itself: BL.Server.ServerDefault below copies them
        ' across, so they must be set before it runs.
        ERPSLib.VO.DefaultServer.Server = Path.Combine(Path.GetTempPath(), "erpslib-example")
        ERPSLib.VO.DefaultServer.Database = "ERPS"
        ' UserID is also written as LogBy on each unit saved below.
        ERPSLib.UI.usUserApp.UserID = "ADMIN"
        ERPSLib.UI.usUserApp.CompanyID = 1
        ERPSLib.UI.usUserApp.ProgramID = 1

        ' Removing the folder makes each run start without anything a previous run left there.
        If Directory.Exists(ERPSLib.VO.DefaultServer.Server) Then Directory.Delete(ERPSLib.VO.DefaultServer.Server, True)
        ' Copies the settings above into DL.SQL, so it has to come before OpenConnection.
        ERPSLib.BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim cmd As New SqlCommand(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Database", "Schema.sql")), sqlCon)
            cmd.ExecuteNonQuery()
        End Using
        ERPSLib.BL.Migration.Migrate()

        For Each strCode In {"KG", "TON"}
            ' KG is named KILOGRAM and any other code METRIC TON.
            Dim clsUOM As New ERPSLib.VO.UOM With {.Code = strCode, .Name = If(strCode = "KG", "KILOGRAM", "METRIC TON"), .StatusID = ERPSLib.VO.Status.Values.Active, .LogBy = ERPSLib.UI.usUserApp.UserID}
            ERPSLib.BL.UOM.SaveData(True, clsUOM)
        Next

        For Each dr As DataRow In ERPSLib.BL.UOM.ListData().Rows
            Console.WriteLine("{0}  {1,-4} {2,-12} {3}", dr("ID"), dr("Code"), dr("Name"), dr("StatusInfo"))
        Next
    End Sub
End Module
