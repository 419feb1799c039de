Imports ERPSLib

''' <summary>
''' Sales contracts (DL calls), deliveries against a contract line, temporary deliveries, and the
''' sales journal.
''' </summary>
Public Class DeliveryTests
    Implements IClassFixture(Of TradeDatabase)

    ''' <summary>
    ''' Fixture shared by every test in this class; the journal test reads its totals back through
    ''' JournalTotals.
    ''' </summary>
    Private ReadOnly db As TradeDatabase

    ''' <summary>
    ''' xUnit builds a new instance for each test, so Use and UseJournalPost run again before every
    ''' test method.
    ''' </summary>
    Public Sub New(db As TradeDatabase)
        Me.db = db
        db.Use()
        TradeDatabase.UseJournalPost()
    End Sub

    ''' <summary>
    ''' Calls BL.Server.ServerDefault before each DL.SQL.OpenConnection; callers own the returned
    ''' connection and close it with Using.
    ''' </summary>
    Private Shared Function Connect() As SqlConnection
        BL.Server.ServerDefault()
        Return ERPSLib.DL.SQL.OpenConnection()
    End Function

    ''' <summary>An approved contract for 50,000 kg at 2,000 with one line; returns the line's ID.</summary>
    Friend Shared Function ApprovedContractLine(strID As String) As String
        ' Every step runs in one transaction that is committed only at the end, so an exception
        ' leaves the Using without committing.
        Using sqlCon As SqlConnection = Connect()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            ' The header totals match the single line: 50,000 kg × 2,000 = 100,000,000 DPP, and
            ' 11% PPN on that is 11,000,000.
            DL.SalesContract.SaveData(sqlCon, sqlTrans, True, New VO.SalesContract With {.ID = strID, .ProgramID = 1, .CompanyID = 2, .SCNumber = strID, .SCDate = Today.AddDays(-30),
                .BPID = 1, .ReferencesNumber = "", .PPN = 11, .PPH = 0, .TotalDPP = 100000000, .TotalPPN = 11000000, .Remarks = "", .StatusID = VO.Status.Values.Draft, .LogBy = "TESTER"})
            DL.SalesContract.SaveDataDetail(sqlCon, sqlTrans, New VO.SalesContractDet With {.ID = strID & "-001", .SCID = strID, .ItemID = 1, .Quantity = 50000, .UnitPrice = 2000,
                .TotalPrice = 100000000, .Remarks = ""})
            ' Submit has to come before Approve, moving the contract from Draft to submitted to
            ' approved.
            DL.SalesContract.Submit(sqlCon, sqlTrans, strID)
            DL.SalesContract.Approve(sqlCon, sqlTrans, strID)
            sqlTrans.Commit()
        End Using
        ' The line ID is the contract ID plus "-001"; NewDelivery depends on that four-character
        ' suffix.
        Return strID & "-001"
    End Function

    ''' <summary>
    ''' SCID is the line ID with its last four characters removed, so "SC-B-001" gives "SC-B".
    ''' Brutto 12,000 minus tarra 2,000 gives 10,000 netto. 10,000 × 2,000 = 20,000,000 DPP, 11% PPN
    ''' is 2,200,000 and 0.5% PPH is 100,000.
    ''' </summary>
    Friend Shared Function NewDelivery(strSCDetailID As String, dtmDate As Date) As VO.Delivery
        Return New VO.Delivery With {.ProgramID = 1, .CompanyID = 2, .SCID = strSCDetailID.Substring(0, strSCDetailID.Length - 4), .SCDetailID = strSCDetailID, .ReferencesID = "",
            .BPID = 1, .TransporterID = 2, .ItemID = 1, .CheckInDate = dtmDate.AddHours(8), .CheckOutDate = dtmDate.AddHours(9), .PaymentTerm = 1, .DueDate = dtmDate, .DONumber = "",
            .SPBNumber = "", .DriverName = "", .PlatNumber = "", .SegelNumber = "", .Specification = "", .Remarks = "", .ArrivalBrutto = 12000, .ArrivalTarra = 2000,
            .ArrivalNettoBefore = 10000, .ArrivalNettoAfter = 10000, .ArrivalFinalWeight = 10000, .Price = 2000, .PPN = 11, .PPH = 0.5D, .TotalDPP = 20000000, .TotalPPN = 2200000,
            .TotalPPH = 100000, .TransporterPrice = 100, .StatusID = VO.Status.Values.Draft, .LogBy = "TESTER", .Save = VO.Save.Action.SaveAsDraft}
    End Function

    <Fact>
    Public Sub SalesContract_IsSubmittedApprovedDoneAndDeleted_ThroughItsDataAccess()
        Dim strLineID As String = ApprovedContractLine("SC-A")
        Using sqlCon As SqlConnection = Connect()
            ' An approved contract reads back with status ID 5.
            Assert.Equal(5, DL.SalesContract.GetStatusID(sqlCon, Nothing, "SC-A"))
            Assert.Equal(50000D, DL.SalesContract.GetDetailItem(sqlCon, Nothing, "SC-A", 1).Quantity)
            ' The last argument excludes a row with that ID, so passing the contract's own ID
            ' finds no other match.
            Assert.True(DL.SalesContract.DataExists(sqlCon, Nothing, "SC-A", ""))
            Assert.False(DL.SalesContract.DataExists(sqlCon, Nothing, "SC-A", "SC-A"))
            DL.SalesContract.Done(sqlCon, Nothing, "SC-A")
            Assert.Equal(CInt(VO.Status.Values.Done), DL.SalesContract.GetStatusID(sqlCon, Nothing, "SC-A"))
            ' CancelDone returns the contract to the approved status 5.
            DL.SalesContract.CancelDone(sqlCon, Nothing, "SC-A")
            Assert.Equal(5, DL.SalesContract.GetDetail(sqlCon, Nothing, "SC-A").StatusID)
            ' Approval is undone in reverse order, Unapprove then Unsubmit, before the contract
            ' can be deleted.
            DL.SalesContract.Unapprove(sqlCon, Nothing, "SC-A")
            DL.SalesContract.Unsubmit(sqlCon, Nothing, "SC-A")
            DL.SalesContract.DeleteData(sqlCon, Nothing, "SC-A")
            ' Deletion only flags the header, and its detail line is still listed afterwards.
            Assert.True(DL.SalesContract.IsDeleted(sqlCon, Nothing, "SC-A"))
            Assert.Equal(strLineID, CStr(DL.SalesContract.ListDataDetail(sqlCon, Nothing, "SC-A").Rows(0)("ID")))
            ' A status row is written and then every status row for SC-A is removed, leaving an
            ' empty list.
            DL.SalesContract.SaveDataStatus(sqlCon, Nothing, New VO.SalesContractStatus With {.ID = "SC-A-001", .SCID = "SC-A", .Status = "HAPUS", .StatusBy = "TESTER", .StatusDate = Now, .Remarks = ""})
            DL.SalesContract.DeleteDataStatus(sqlCon, Nothing, "SC-A")
            Assert.Empty(DL.SalesContract.ListDataStatus(sqlCon, Nothing, "SC-A").Rows)
        End Using
    End Sub

    <Fact>
    Public Sub Delivery_CountsAgainstItsContractLine_AndFollowsTheApprovalRules()
        Dim strLineID As String = ApprovedContractLine("SC-B")
        ' The delivery is first saved against a second contract, SC-B2, so that the edit below can
        ' move it to SC-B.
        Dim clsData As VO.Delivery = NewDelivery(ApprovedContractLine("SC-B2"), Today.AddDays(-3))
        Dim strID As String = BL.Delivery.SaveData(True, clsData)
        ' The ID prefix comes from the delivery date three days back, not from today.
        Assert.StartsWith("SD" & Format(Today.AddDays(-3), "yyyyMMdd") & "-SJ-01-", strID)
        ' Both the header and the line have to change together to move the delivery to the other
        ' contract.
        clsData.SCID = "SC-B"
        clsData.SCDetailID = strLineID
        BL.Delivery.SaveData(False, clsData)
        Using sqlCon As SqlConnection = Connect()
            ' The 10,000 kg netto is counted on the new line only, and the old line drops back to
            ' zero.
            Assert.Equal(10000D, DL.SalesContract.GetDetailItem(sqlCon, Nothing, "SC-B", 1).DeliveryQuantity)
            Assert.Equal(0D, DL.SalesContract.GetDetailItem(sqlCon, Nothing, "SC-B2", 1).DeliveryQuantity)
        End Using
        ' Approval is refused while the delivery is still a draft.
        Assert.Contains("masih DRAFT", Assert.ThrowsAny(Of Exception)(Function() BL.Delivery.Approve(strID, "")).Message)

        BL.Delivery.Submit(strID, "")
        ' After submit, a second submit and an edit are both refused.
        Assert.Contains("telah SUBMIT", Assert.ThrowsAny(Of Exception)(Function() BL.Delivery.Submit(strID, "")).Message)
        Assert.Contains("telah di submit", Assert.ThrowsAny(Of Exception)(Function() BL.Delivery.SaveData(False, clsData)).Message)
        Assert.True(BL.Delivery.Approve(strID, ""))
        ' Deletion is refused once the delivery is approved, but printing still returns one row.
        Assert.Contains("telah di Approve", Assert.ThrowsAny(Of Exception)(Sub() BL.Delivery.DeleteData(strID, "", False)).Message)
        Assert.Single(BL.Delivery.PrintBonPengirimanVer00(strID).Rows)

        ' Approval is unwound in reverse order so that DeleteData is allowed.
        Assert.True(BL.Delivery.Unapprove(strID, ""))
        Assert.True(BL.Delivery.Unsubmit(strID, ""))
        BL.Delivery.DeleteData(strID, "", False)
        Using sqlCon As SqlConnection = Connect()
            ' Deleting the delivery releases its 10,000 kg from the contract line.
            Assert.Equal(0D, DL.SalesContract.GetDetailItem(sqlCon, Nothing, "SC-B", 1).DeliveryQuantity)
        End Using
        ' A deleted delivery cannot be submitted again.
        Assert.Contains("dihapus", Assert.ThrowsAny(Of Exception)(Function() BL.Delivery.Submit(strID, "")).Message)
        ' Each action above appends one status row, in this order; the edit that moved the
        ' contract wrote "EDIT".
        Assert.Equal({"BARU", "EDIT", "SUBMIT", "APPROVE", "BATAL APPROVE", "BATAL SUBMIT", "HAPUS"},
                     BL.Delivery.ListDataStatus(strID).Rows.Cast(Of DataRow)().Select(Function(dr) CStr(dr("Status"))))
    End Sub

    <Fact>
    Public Sub Delivery_GenerateJournal_WritesABalancedSalesJournal_AndMarksThemPosted()
        Dim strLineID As String = ApprovedContractLine("SC-C")
        ' The same date is used for the deliveries and for both ends of the journal range.
        Dim dtmDate As Date = Today.AddDays(-40)
        Dim lstIDs As New List(Of String)
        For i = 1 To 2
            Dim clsData As VO.Delivery = NewDelivery(strLineID, dtmDate)
            clsData.TotalPriceDeduction = 1000000
            ' SaveAndSubmit saves and submits in one call, so Approve can follow straight after.
            clsData.Save = VO.Save.Action.SaveAndSubmit
            lstIDs.Add(BL.Delivery.SaveData(True, clsData))
            BL.Delivery.Approve(lstIDs.Last(), "")
        Next

        Using sqlCon As SqlConnection = Connect()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            ' Program 1 and company 2 match NewDelivery. "GEN-DO" is the string that JournalTotals
            ' later uses to find the journal.
            BL.Delivery.GenerateJournal(sqlCon, sqlTrans, 1, 2, dtmDate, dtmDate, "GEN-DO")
            sqlTrans.Commit()
        End Using
        Dim dtJournal As DataTable = db.JournalTotals("GEN-DO")
        ' Both deliveries land in a single journal, so exactly one row of totals comes back.
        Assert.Single(dtJournal.Rows)
        Assert.Equal(CDec(dtJournal.Rows(0)("Debit")), CDec(dtJournal.Rows(0)("Credit")))
        ' Per delivery, 20,000,000 DPP − 1,000,000 deduction + 2,200,000 PPN = 21,200,000; two
        ' deliveries give 42,400,000.
        Assert.Equal(2D * (20000000D - 1000000D + 2200000D), CDec(dtJournal.Rows(0)("Debit")))
        Assert.True(BL.Delivery.GetDetail(lstIDs(0)).IsPostedGL)
        ' Once the journal has been generated, unapproving a posted delivery is refused.
        Assert.Contains("generate jurnal", Assert.ThrowsAny(Of Exception)(Function() BL.Delivery.Unapprove(lstIDs(1), "")).Message)
    End Sub

    <Fact>
    Public Sub TemporaryDelivery_IsWeighedInAndOut_ThenSubmittedApprovedAndProtected()
        ' Check-in records only the tarra; the brutto is supplied later at check-out.
        Dim clsData As New VO.TemporaryDelivery With {.ProgramID = 1, .CompanyID = 2, .SCNumber = "", .ReferencesID = "", .BPID = 1, .TransporterID = 2, .ItemID = 1,
            .CheckInDate = Today.AddDays(-2).AddHours(7), .CheckOutDate = Today.AddDays(-2).AddHours(8), .PaymentTerm = 1, .DueDate = Today, .DONumber = "", .SPBNumber = "",
            .DriverName = "", .PlatNumber = "", .SegelNumber = "", .Specification = "", .Remarks = "", .ArrivalTarra = 2000, .LogBy = "TESTER", .Process = VO.Save.Process.CheckIn}
        Dim strID As String = BL.TemporaryDelivery.SaveData(True, clsData)
        ' Temporary delivery IDs start with "TSD".
        Assert.StartsWith("TSD", strID)
        clsData.Process = VO.Save.Process.Deduction
        ' A deduction is refused before check-out.
        Assert.Contains("Timbang Keluar terlebih dahulu", Assert.ThrowsAny(Of Exception)(Function() BL.TemporaryDelivery.SaveData(False, clsData)).Message)
        clsData.Process = VO.Save.Process.CheckOut
        clsData.ArrivalBrutto = 12000
        BL.TemporaryDelivery.SaveData(False, clsData)
        ' After check-out the status ID is 12, and a second check-out is refused.
        Assert.Equal(12, BL.TemporaryDelivery.GetDetail(strID).StatusID)
        Assert.Contains("telah Timbang Keluar", Assert.ThrowsAny(Of Exception)(Function() BL.TemporaryDelivery.SaveData(False, clsData)).Message)

        ' Approval is refused before submit.
        Assert.Contains("belum SUBMIT", Assert.ThrowsAny(Of Exception)(Function() BL.TemporaryDelivery.Approve(strID, "")).Message)
        BL.TemporaryDelivery.Submit(strID, "")
        Assert.True(BL.TemporaryDelivery.Approve(strID, ""))
        Assert.Contains("telah APPROVED", Assert.ThrowsAny(Of Exception)(Function() BL.TemporaryDelivery.Approve(strID, "")).Message)
        ' Once approved, a second approve, an unsubmit and a delete are all refused.
        Assert.Contains("telah APPROVED", Assert.ThrowsAny(Of Exception)(Function() BL.TemporaryDelivery.Unsubmit(strID, "")).Message)
        Assert.Contains("telah di Approve", Assert.ThrowsAny(Of Exception)(Sub() BL.TemporaryDelivery.DeleteData(strID, "", False)).Message)
        BL.TemporaryDelivery.Unapprove(strID, "")
        BL.TemporaryDelivery.Unsubmit(strID, "")
        ' Unapprove and Unsubmit bring the status back to 12, the check-out status.
        Assert.Equal(12, BL.TemporaryDelivery.GetDetail(strID).StatusID)
        BL.TemporaryDelivery.DeleteData(strID, "", False)
        ' A second delete is refused, yet printing still returns one row for the deleted record.
        Assert.Contains("sudah pernah dihapus", Assert.ThrowsAny(Of Exception)(Sub() BL.TemporaryDelivery.DeleteData(strID, "", False)).Message)
        Assert.Single(BL.TemporaryDelivery.PrintBonPengirimanVer00(strID).Rows)
    End Sub
End Class
