Imports ERPSLib

''' <summary>
''' Items and their purchase-price periods, through BL.Item.
''' </summary>
Public Class ItemTests
    Implements IClassFixture(Of TradeDatabase)

    ''' <summary>
    ''' Switches to the fixture database before each test.
    ''' </summary>
    Public Sub New(db As TradeDatabase)
        db.Use()
    End Sub

    Private Shared Function NewPrice(intItemID As Integer, dtmFrom As Date, decPrice As Decimal) As VO.ItemPurchasePrice
        ' DateTo of 1/1/3000 leaves the period open-ended until a later one closes it.
        Return New VO.ItemPurchasePrice With {.ProgramID = 1, .CompanyID = 2, .ItemID = intItemID, .DateFrom = dtmFrom, .DateTo = #1/1/3000#, .Price = decPrice,
                                              .Remarks = "", .LogBy = "TESTER"}
    End Function

    <Fact>
    Public Sub Item_IsCodedSavedAndMadeInactive_AndAKnownCodeAndNameIsRefused()
        Dim clsData As New VO.Item With {.Code = "", .Name = "BRONDOLAN", .UomID = 1, .CoAIDReceive = 10, .CoAIDSales = 20, .StatusID = VO.Status.Values.Active, .Remarks = "", .LogBy = "TESTER"}
        ' An empty code is replaced by the generated "001-0000001".
        Assert.Equal("001-0000001", BL.Item.SaveData(True, clsData))
        Assert.Equal("BRONDOLAN", BL.Item.GetDetail(clsData.ID).Name)
        Assert.Single(ReferenceMasterTests.Rows(BL.Item.ListData(), "ID", clsData.ID))
        ' A row with code "BRD" exists, so a twin with the same code and name is refused. A twin
        ' using the generated code is refused too.
        BL.Item.SaveData(True, New VO.Item With {.Code = "BRD", .Name = "BRONDOLAN", .UomID = 1, .StatusID = VO.Status.Values.Active, .Remarks = "", .LogBy = "TESTER"})
        Dim clsTwin As New VO.Item With {.Code = "BRD", .Name = "BRONDOLAN", .UomID = 1, .StatusID = VO.Status.Values.Active, .Remarks = "", .LogBy = "TESTER"}
        Assert.Contains("sudah ada", Assert.ThrowsAny(Of Exception)(Function() BL.Item.SaveData(True, clsTwin)).Message)
        clsTwin.Code = clsData.Code
        Assert.Contains("sudah ada", Assert.ThrowsAny(Of Exception)(Function() BL.Item.SaveData(True, clsTwin)).Message)

        BL.Item.DeleteData(clsData.ID)
        ' Deletion sets status 2, and a second delete is refused as inactive.
        Assert.Equal(2, BL.Item.GetDetail(clsData.ID).StatusID)
        Assert.Contains("tidak aktif", Assert.ThrowsAny(Of Exception)(Sub() BL.Item.DeleteData(clsData.ID)).Message)
    End Sub

    <Fact>
    Public Sub PurchasePrices_CloseThePreviousPeriod_AndOnlyTheLastCanBeDeleted()
        Dim clsFirst As VO.ItemPurchasePrice = NewPrice(1, #1/1/2026#, 2000)
        BL.Item.SaveDataPurchasePrice(True, clsFirst)
        ' The price ID prefix uses today's date, not DateFrom.
        Assert.StartsWith("IPP" & Format(Now, "yyyyMMdd") & "-SJ-01-", clsFirst.ID)
        Dim clsSecond As VO.ItemPurchasePrice = NewPrice(1, #2/1/2026#, 2100)
        BL.Item.SaveDataPurchasePrice(True, clsSecond)
        ' A period from 2/1 closes the previous one on 1/31, the day before.
        Assert.Equal(#1/31/2026#, BL.Item.GetDetailPurchasePrice(clsFirst.ID).DateTo)
        ' A second period with the same DateFrom is refused.
        Assert.Contains("telah ada sebelumnya", Assert.ThrowsAny(Of Exception)(Function() BL.Item.SaveDataPurchasePrice(True, NewPrice(1, #2/1/2026#, 9))).Message)
        Assert.Equal(2, BL.Item.ListDataPurchasePrice(1, 2, 1, #1/1/2026#, #1/1/3000#).Rows.Count)
        ' The range ending 12/31/2026 returns only the first period, which closes inside it.
        Assert.Single(BL.Item.ListDataPurchasePrice(1, 2, 1, #1/1/2026#, #12/31/2026#).Rows)

        ' Only the newest period can be deleted.
        Assert.Contains("data terakhir", Assert.ThrowsAny(Of Exception)(Sub() BL.Item.DeleteDataPurchasePrice(1, 2, clsFirst.ID, 1)).Message)
        BL.Item.DeleteDataPurchasePrice(1, 2, clsSecond.ID, 1)
        ' Deleting the newest period reopens the previous one to 1/1/3000, and the removed ID
        ' reads back as "".
        Assert.Equal(#1/1/3000#, BL.Item.GetDetailPurchasePrice(clsFirst.ID).DateTo)
        Assert.Equal("", BL.Item.GetDetailPurchasePrice(clsSecond.ID).ID)
    End Sub
End Class
