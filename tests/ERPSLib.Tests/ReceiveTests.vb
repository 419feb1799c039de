Imports ERPSLib

''' <summary>
''' Goods receipt: weighed in and out, priced from the partner's price at submit, approved, and
''' journaled.
''' </summary>
Public Class ReceiveTests
    Implements IClassFixture(Of TradeDatabase)

    ''' <summary>
    ''' The fixture is shared by every test of this class, so rows written by one test stay visible
    ''' to the others; each test therefore works on dates no other test uses.
    ''' </summary>
    Private ReadOnly db As TradeDatabase
    ''' <summary>
    ''' Each test uses its own fixed past days (Day1, Day1 less two, Day2, six days back, and twenty
    ''' and nineteen days back), so the date ranges that pricing, flagging and journal generation
    ''' act on never take another test's receipts.
    ''' </summary>
    Private Shared ReadOnly dtmDay1 As Date = Today.AddDays(-5)
    Private Shared ReadOnly dtmDay2 As Date = Today.AddDays(-4)

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Use and UseJournalPost run before every test
    ''' and reset the shared UI.usUserApp.JournalPost accounts to those TradeDatabase defines.
    ''' </summary>
    Public Sub New(db As TradeDatabase)
        Me.db = db
        db.Use()
        TradeDatabase.UseJournalPost()
    End Sub

    ''' <summary>A receipt weighed in (brutto 12,000) and out (tarra 2,000), 10,000 net.</summary>
    Friend Shared Function WeighedReceipt(dtmDate As Date) As VO.Receive
        ' Check-in saves a new draft carrying only the brutto weight of 12,000.
        Dim clsData As New VO.Receive With {.ProgramID = 1, .CompanyID = 2, .BPID = 1, .ItemID = 1, .CheckInDate = dtmDate.AddHours(8), .CheckOutDate = dtmDate.AddHours(9),
            .PaymentTerm = 1, .DueDate = dtmDate, .ReferencesID = "", .DONumber = "DO1", .SPBNumber = "", .DriverName = "UJANG", .PlatNumber = "BK1234", .SegelNumber = "", .Specification = "",
            .Remarks = "", .ArrivalBrutto = 12000, .LogBy = "TESTER", .Process = VO.Save.Process.CheckIn, .Save = VO.Save.Action.SaveAsDraft}
        ' True inserts the receipt; every later step reads clsData.ID as this insert leaves it.
        BL.Receive.SaveData(True, clsData)
        ' Check-out updates the same receipt. The test itself sets tarra 2,000 and the net and
        ' final weights of 12,000 less 2,000, so every price figure below is computed on 10,000.
        clsData.Process = VO.Save.Process.CheckOut
        clsData.ArrivalTarra = 2000
        clsData.ArrivalNettoBefore = 10000
        clsData.ArrivalNettoAfter = 10000
        clsData.ArrivalFinalWeight = 10000
        BL.Receive.SaveData(False, clsData)
        Return clsData
    End Function

    ''' <summary>
    ''' One receipt is walked through every state change. Each refused call is checked by a fragment
    ''' of its message, and the status history at the end shows that no refused call was recorded.
    ''' </summary>
    <Fact>
    Public Sub Receive_IsWeighedPricedAtSubmitApproved_AndEachStepRefusesTheWrongState()
        ' Partner price P1 for partner 1 and item 1 is valid from thirty days before Day1, with
        ' price 2500, PPN 11 and PPH 0.25.
        db.Execute("INSERT INTO mstBusinessPartnerPrice (ID, BPID, ItemID, DateFrom, DateTo, PurchasePrice, PPN, PPH) VALUES ('P1', 1, 1, '" & dtmDay1.AddDays(-30).ToString("yyyy-MM-dd") & "', '3000-01-01', 2500, 11, 0.25)")
        Dim clsData As VO.Receive = WeighedReceipt(dtmDay1)
        ' The ID joins RCV, the receipt date and SJ, the initial of company 2 in TradeDatabase,
        ' then a running number.
        Assert.StartsWith("RCV" & Format(dtmDay1, "yyyyMMdd") & "-SJ-01-", clsData.ID)
        ' A weighed, unsubmitted receipt has status 9, and it returns to 9 after the unapprove and
        ' unsubmit below.
        Assert.Equal(9, BL.Receive.GetDetail(clsData.ID).StatusID)
        Assert.Contains("telah Timbang Tarra", Assert.ThrowsAny(Of Exception)(Function() BL.Receive.SaveData(False, clsData)).Message)
        Assert.Contains("belum SUBMIT", Assert.ThrowsAny(Of Exception)(Function() BL.Receive.Approve(clsData.ID, "")).Message)

        ' Submit prices the receipt: 10,000 × 2500 = 25,000,000 DPP, 11% of that is 2,750,000 PPN,
        ' and 0.25% is 62,500 PPH.
        BL.Receive.Submit(clsData.ID, "")
        Dim clsSubmitted As VO.Receive = BL.Receive.GetDetail(clsData.ID)
        Assert.Equal(4, clsSubmitted.StatusID)
        Assert.Equal(2500D, clsSubmitted.Price)
        Assert.Equal(25000000D, clsSubmitted.TotalDPP)
        Assert.Equal(2750000D, clsSubmitted.TotalPPN)
        Assert.Equal(62500D, clsSubmitted.TotalPPH)
        Assert.Contains("telah di submit", Assert.ThrowsAny(Of Exception)(Sub() BL.Receive.DeleteData(clsData.ID, "")).Message)

        Assert.True(BL.Receive.Approve(clsData.ID, ""))
        Assert.Contains("telah APPROVED", Assert.ThrowsAny(Of Exception)(Function() BL.Receive.Approve(clsData.ID, "")).Message)
        clsData.Process = VO.Save.Process.Deduction
        ' Only the process changes here, so the deduction save is refused on the approved status
        ' alone.
        Assert.Contains("telah di approve", Assert.ThrowsAny(Of Exception)(Function() BL.Receive.SaveData(False, clsData)).Message)

        Assert.True(BL.Receive.Unapprove(clsData.ID, ""))
        Assert.True(BL.Receive.Unsubmit(clsData.ID, ""))
        Assert.Equal(9, BL.Receive.GetDetail(clsData.ID).StatusID)
        ' Once the receipt is unsubmitted, delete is allowed again, and any save after it is
        ' refused.
        BL.Receive.DeleteData(clsData.ID, "")
        Assert.Contains("sudah pernah dihapus", Assert.ThrowsAny(Of Exception)(Function() BL.Receive.SaveData(False, clsData)).Message)
        ' There are seven entries, one per successful step in call order, and unsubmit is recorded
        ' as BATAL SETUP POTONGAN.
        Assert.Equal({"PROSES TIMBANG BRUTTO", "PROSES TIMBANG TARRA", "SUBMIT", "APPROVE", "BATAL APPROVE", "BATAL SETUP POTONGAN", "HAPUS"},
                     BL.Receive.ListDataStatus(clsData.ID).Rows.Cast(Of DataRow)().Select(Function(dr) CStr(dr("Status"))))

        ' Rows 0009, with an old CreatedDate, and 0001 are placed under the prefix of Day1 less
        ' two. The new receipt gets 0010, so the next number follows the highest suffix, not the
        ' newest row or the row count.
        Dim strPrefix As String = "RCV" & Format(dtmDay1.AddDays(-2), "yyyyMMdd") & "-SJ-01-"
        db.Execute("INSERT INTO traReceive (ID, CreatedDate) VALUES ('" & strPrefix & "0009', '2000-01-01')" & vbCrLf &
                   "INSERT INTO traReceive (ID) VALUES ('" & strPrefix & "0001')")
        Assert.Equal(strPrefix & "0010", WeighedReceipt(dtmDay1.AddDays(-2)).ID)
    End Sub

    ''' <summary>
    ''' Repricing over Day2 takes the price valid on that date for the approved receipt and keeps it
    ''' approved, while the receipt that is only submitted keeps status 4.
    ''' </summary>
    <Fact>
    Public Sub ReCalculatePrice_TakesThePartnersPriceValidForTheDate_AndKeepsTheApproval()
        Dim clsData As VO.Receive = WeighedReceipt(dtmDay2)
        BL.Receive.Submit(clsData.ID, "")
        BL.Receive.Approve(clsData.ID, "")
        Dim clsSubmitted As VO.Receive = WeighedReceipt(dtmDay2)
        BL.Receive.Submit(clsSubmitted.ID, "")
        ' P2 starts on Day2 with price 3000. P3 starts the next day, so its 9999 must not be taken
        ' for Day2.
        db.Execute("INSERT INTO mstBusinessPartnerPrice (ID, BPID, ItemID, DateFrom, DateTo, PurchasePrice, PPN, PPH) VALUES ('P2', 1, 1, '" & dtmDay2.ToString("yyyy-MM-dd") & "', '3000-01-01', 3000, 0, 0)")
        db.Execute("INSERT INTO mstBusinessPartnerPrice (ID, BPID, ItemID, DateFrom, DateTo, PurchasePrice, PPN, PPH) VALUES ('P3', 1, 1, '" & dtmDay2.AddDays(1).ToString("yyyy-MM-dd") & "', '3000-01-01', 9999, 0, 0)")

        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            ' Both forms, with and without the last argument, run in one transaction that is
            ' committed before the checks.
            BL.Receive.ReCalculatePrice(sqlCon, sqlTrans, 1, 2, dtmDay2, dtmDay2, 1, 1)
            BL.Receive.ReCalculatePrice(sqlCon, sqlTrans, 1, 2, dtmDay2, dtmDay2, 1)
            sqlTrans.Commit()
        End Using
        Dim clsPriced As VO.Receive = BL.Receive.GetDetail(clsData.ID)
        ' 3000 × 10,000 = 30,000,000, and P2 adds no PPN or PPH.
        Assert.Equal(3000D, clsPriced.Price)
        Assert.Equal(30000000D, clsPriced.TotalDPP)
        Assert.Equal(5, clsPriced.StatusID)
        Assert.Equal(4, BL.Receive.GetDetail(clsSubmitted.ID).StatusID)
    End Sub

    <Fact>
    Public Sub SetIsEditHO_FlagsAndClearsTheReceiptsOfTheRange()
        Dim dtmDay As Date = Today.AddDays(-6)
        Dim clsData As VO.Receive = WeighedReceipt(dtmDay)
        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            For Each bolValue In {True, False}
                BL.Receive.SetIsEditHO(sqlCon, Nothing, 1, 2, dtmDay, dtmDay, bolValue)
                Assert.Equal(bolValue, DL.Receive.IsEditHO(sqlCon, Nothing, clsData.ID))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Three approved receipts, two on the first day and one on the next, are journaled in one run
    ''' under the reference GEN-RCV.
    ''' </summary>
    <Fact>
    Public Sub GenerateJournal_WritesOneBalancedJournalPerDate_AndMarksTheReceiptsPosted()
        ' Incentive I1 pays 100 per unit with PPN 11 and PPH 2, and it is valid on every date used
        ' here.
        db.Execute("INSERT INTO mstBusinessPartnerIncentive (ID, BPID, ItemID, DateFrom, DateTo, Incentive, PPN, PPH) VALUES ('I1', 1, 1, '2000-01-01', '3000-01-01', 100, 11, 2)")
        Dim dtmFrom As Date = Today.AddDays(-20)
        Dim lstIDs As New List(Of String)
        For Each dtmDate In {dtmFrom, dtmFrom, dtmFrom.AddDays(1)}
            Dim clsData As VO.Receive = WeighedReceipt(dtmDate)
            BL.Receive.Submit(clsData.ID, "")
            BL.Receive.Approve(clsData.ID, "")
            lstIDs.Add(clsData.ID)
        Next

        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            BL.Receive.GenerateJournal(sqlCon, sqlTrans, 1, 2, dtmFrom, dtmFrom.AddDays(1), "GEN-RCV")
            sqlTrans.Commit()
        End Using

        ' The query returns one row per journal, ordered by date, so two dates give two rows.
        Dim dtJournal As DataTable = db.JournalTotals("GEN-RCV")
        Assert.Equal({dtmFrom, dtmFrom.AddDays(1)}, dtJournal.Rows.Cast(Of DataRow)().Select(Function(dr) CDate(dr("JournalDate"))))
        For Each dr As DataRow In dtJournal.Rows
            Assert.Equal(CDec(dr("Debit")), CDec(dr("Credit")))
            Assert.Equal(5, CInt(dr("StatusID")))
        Next
        ' Per receipt at P1's rates: 25,000,000 + 2,750,000 − 62,500, plus the incentive of 100 ×
        ' 10,000 = 1,000,000, plus its PPN of 110,000, less its PPH of 20,000. Two receipts share
        ' the first date, hence the factor 2.
        Assert.Equal(2D * (25000000D + 2750000D - 62500D + 1000000D + 110000D - 20000D), CDec(dtJournal.Rows(0)("TotalAmount")))
        ' The third receipt is on the second day, so it links to the second journal row.
        Dim clsPosted As VO.Receive = BL.Receive.GetDetail(lstIDs(2))
        Assert.True(clsPosted.IsPostedGL)
        Assert.Equal(CStr(dtJournal.Rows(1)("ID")), clsPosted.JournalID)
        ' Once a receipt is journaled, unapprove is refused.
        Assert.Contains("Generate Jurnal", Assert.ThrowsAny(Of Exception)(Function() BL.Receive.Unapprove(lstIDs(0), "")).Message)
    End Sub
End Class
