Imports ERPSLib

''' <summary>
''' Program, Status and UOM through their BL calls: saved new, listed, read back, edited, deleted,
''' and each rule that refuses a call.
''' </summary>
Public Class CoreMasterTests
    Implements IClassFixture(Of Database)

    ''' <summary>
    ''' Points the shared server settings at this class's database before each test.
    ''' </summary>
    Public Sub New(db As Database)
        db.Use()
    End Sub

    ''' <summary>
    ''' Matches with Object.Equals on the boxed value, so objValue must have the column's exact
    ''' type. An Integer never equals a Long, even when the number is the same.
    ''' </summary>
    Private Shared Function Rows(dt As DataTable, strColumn As String, objValue As Object) As DataRow()
        Return dt.Rows.Cast(Of DataRow)().Where(Function(dr) dr(strColumn).Equals(objValue)).ToArray()
    End Function

    <Fact>
    Public Sub Program_IsSavedEditedAndDeleted_AndADeletedOneIsRefused()
        ' A new program gets its ID back from SaveData, and it lists with Pick unset.
        Dim intID As Integer = BL.Program.SaveData(True, New VO.Program With {.Name = "SAWIT", .LogBy = "TESTER"})
        Dim dr As DataRow = Rows(BL.Program.ListData(), "ProgramID", intID).Single()
        Assert.Equal("SAWIT", CStr(dr("ProgramName")))
        Assert.False(CBool(dr("Pick")))

        Dim clsData As VO.Program = BL.Program.GetDetail(intID)
        clsData.Name = "KARET"
        clsData.LogBy = "TESTER"
        ' An edit returns the same ID, and the next new program gets intID + 1.
        Assert.Equal(intID, BL.Program.SaveData(False, clsData))
        Assert.Equal("KARET", BL.Program.GetDetail(intID).Name)
        Assert.Equal(intID + 1, BL.Program.SaveData(True, New VO.Program With {.Name = "KOPI", .LogBy = "TESTER"}))

        ' Delete only flags IsDeleted. After it, an edit is refused as deleted and a second delete
        ' is refused as inactive.
        BL.Program.DeleteData(intID)
        Assert.True(BL.Program.GetDetail(intID).IsDeleted)
        Assert.Contains("telah dihapus", Assert.ThrowsAny(Of Exception)(Sub() BL.Program.SaveData(False, clsData)).Message)
        Assert.Contains("tidak aktif", Assert.ThrowsAny(Of Exception)(Sub() BL.Program.DeleteData(intID)).Message)
    End Sub

    <Fact>
    Public Sub Status_IsSavedEditedAndDeleted_AndADeletedOneIsRefused()
        Dim intID As Integer = BL.Status.SaveData(True, New VO.Status With {.Name = "DITAHAN", .LogBy = "TESTER"})
        ' The fixed 14 holds for the first status saved in this class's database.
        Assert.Equal(14, intID)
        Assert.Equal("DITAHAN", CStr(Rows(BL.Status.ListData(), "ID", intID).Single()("Name")))

        Dim clsData As VO.Status = BL.Status.GetDetail(intID)
        clsData.Name = "DITUNDA"
        clsData.LogBy = "TESTER"
        ' Edit and delete, followed by the same two refusals as for Program.
        BL.Status.SaveData(False, clsData)
        Assert.Equal("DITUNDA", BL.Status.GetDetail(intID).Name)

        BL.Status.DeleteData(intID)
        Assert.Contains("telah dihapus", Assert.ThrowsAny(Of Exception)(Sub() BL.Status.SaveData(False, clsData)).Message)
        Assert.Contains("tidak aktif", Assert.ThrowsAny(Of Exception)(Sub() BL.Status.DeleteData(intID)).Message)
    End Sub

    <Fact>
    Public Sub UOM_IsSavedEditedAndDeleted_AndAnInactiveOneIsRefused()
        Dim clsData As New VO.UOM With {.Code = "KG", .Name = "KILO", .StatusID = VO.Status.Values.Active, .LogBy = "TESTER"}
        BL.UOM.SaveData(True, clsData)
        ' SaveData writes the new ID back into clsData.
        Dim intID As Integer = clsData.ID
        Assert.Equal("AKTIF", CStr(Rows(BL.UOM.ListData(), "ID", intID).Single()("StatusInfo")))
        Assert.Single(Rows(BL.UOM.ListDataForCombo(), "ID", intID))

        clsData = BL.UOM.GetDetail(intID)
        clsData.Name = "KILOGRAM"
        clsData.LogBy = "TESTER"
        BL.UOM.SaveData(False, clsData)
        Assert.Equal("KILOGRAM", BL.UOM.GetDetail(intID).Name)

        ' Delete sets the UOM inactive instead of removing it. That drops it from the combo list
        ' and makes a second delete refused.
        BL.UOM.DeleteData(intID)
        Assert.Equal(CInt(VO.Status.Values.InActive), BL.UOM.GetDetail(intID).StatusID)
        Assert.Empty(Rows(BL.UOM.ListDataForCombo(), "ID", intID))
        Assert.Contains("tidak aktif", Assert.ThrowsAny(Of Exception)(Sub() BL.UOM.DeleteData(intID)).Message)
    End Sub
End Class
