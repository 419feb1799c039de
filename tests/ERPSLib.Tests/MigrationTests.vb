Imports ERPSLib

''' <summary>
''' BL.Migration.Migrate as the desktop program runs it at start, and BL.AppVersion.
''' </summary>
Public Class MigrationTests
    Implements IClassFixture(Of Database)

    ''' <summary>
    ''' Fixture database, already migrated once.
    ''' </summary>
    Private ReadOnly db As Database

    Public Sub New(db As Database)
        Me.db = db
        db.Use()
    End Sub

    <Fact>
    Public Sub Migrate_AppliesAllFifteenOnce_AndASecondRunChangesNothing()
        Assert.Equal(15D, db.Scalar("SELECT COUNT(ID) FROM sysMigration"))
        ' 15 rows whose IDs sum to 120, which is 1 through 15. COUNT over TotalPriceDeduction is 0
        ' because the column exists but holds no non-null values.
        Assert.Equal(120D, db.Scalar("SELECT SUM(ID) FROM sysMigration"))
        Assert.Equal(6D, db.Scalar("SELECT COUNT(ID) FROM mstGenerateType"))
        Assert.Equal(0D, db.Scalar("SELECT COUNT(TotalPriceDeduction) FROM traDelivery"))

        ' A second run adds no migration rows and no generate types.
        BL.Migration.Migrate()
        Assert.Equal(15D, db.Scalar("SELECT COUNT(ID) FROM sysMigration"))
        Assert.Equal(6D, db.Scalar("SELECT COUNT(ID) FROM mstGenerateType"))
    End Sub

    <Fact>
    Public Sub Migrate_RollsBackTheWholeRun_WhenAScriptFails()
        Using dbBroken As New Database(False)
            ' Dropping traDelivery makes a script fail partway through the run.
            dbBroken.Execute("DROP TABLE traDelivery")
            Assert.ThrowsAny(Of SqlException)(Sub() BL.Migration.Migrate())
            ' Nothing is recorded, and the objects created by the earlier scripts are absent, so
            ' the whole run was rolled back.
            Assert.Equal(0D, dbBroken.Scalar("SELECT COUNT(ID) FROM sysMigration"))
            Assert.ThrowsAny(Of SqlException)(Function() dbBroken.Scalar("SELECT IsSync FROM mstAccess"))
            Assert.ThrowsAny(Of SqlException)(Function() dbBroken.Scalar("SELECT ID FROM mstGenerateType"))
        End Using
    End Sub

    <Fact>
    Public Sub AppVersion_IsTheMigratedOne_EmptyOnAnEmptyTable_ThenTheNewestRow()
        Assert.Equal("1.0.0.24", BL.AppVersion.GetDetail().Version)

        db.Execute("DELETE FROM sysAppVersion")
        ' An empty table gives ID 0 and a null Version.
        Assert.Equal(0, BL.AppVersion.GetDetail().ID)
        Assert.Null(BL.AppVersion.GetDetail().Version)

        db.Execute("INSERT INTO sysAppVersion (ID, Version) VALUES (1, '1.0.0.23')" & vbCrLf &
                   "INSERT INTO sysAppVersion (ID, Version) VALUES (2, '1.0.0.24')")
        ' With two rows, the one with the higher ID is returned, and its LogDate is today.
        Dim clsData As VO.AppVersion = BL.AppVersion.GetDetail()
        Assert.Equal(2, clsData.ID)
        Assert.Equal("1.0.0.24", clsData.Version)
        Assert.Equal(Date.Today, clsData.LogDate.Date)
    End Sub
End Class
