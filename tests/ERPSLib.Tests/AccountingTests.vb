Imports ERPSLib

''' <summary>
''' Payables, the general ledger and the journal generation for the five document types, with a
''' company ID (2) that differs from the program ID (1).
''' </summary>
Public Class AccountingTests
    Implements IClassFixture(Of TradeDatabase)

    ''' <summary>
    ''' IClassFixture makes xUnit hand the same TradeDatabase to every test in this class, so rows
    ''' one test writes stay visible to the others, and each test works on its own day offset to
    ''' keep the date-filtered lists apart.
    ''' </summary>
    Private ReadOnly db As TradeDatabase

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so Use and UseJournalPost run again
    ''' before every test.
    ''' </summary>
    Public Sub New(db As TradeDatabase)
        Me.db = db
        db.Use()
        TradeDatabase.UseJournalPost()
    End Sub

    ''' <summary>An approved receipt of dtmDate priced 2,500 a kg: 25,000,000 for 10,000 kg.</summary>
    Private Function ApprovedReceipt(dtmDate As Date) As VO.Receive
        ' The NOT EXISTS guard makes the insert run only once in the shared database, and the
        ' range from year 2000 to 3000 covers every receipt date the tests use.
        db.Execute("INSERT INTO mstBusinessPartnerPrice (ID, BPID, ItemID, DateFrom, DateTo, PurchasePrice, PPN, PPH) " &
                   "SELECT 'P-ALL', 1, 1, '2000-01-01', '3000-01-01', 2500, 0, 0 WHERE NOT EXISTS (SELECT ID FROM mstBusinessPartnerPrice WHERE ID='P-ALL')")
        ' The receipt goes through Submit and then Approve, so what the helper returns is an
        ' approved receipt whose price came from the row above.
        Dim clsData As VO.Receive = ReceiveTests.WeighedReceipt(dtmDate)
        BL.Receive.Submit(clsData.ID, "")
        BL.Receive.Approve(clsData.ID, "")
        Return clsData
    End Function

    ''' <summary>
    ''' Each purchase ID becomes a detail line carrying the full decAmount. With two IDs the detail
    ''' would total twice TotalDPP, and with none (the down payment and PB payables below) there is
    ''' no detail at all.
    ''' </summary>
    Private Shared Function NewPayable(strModules As String, dtmDate As Date, decAmount As Decimal, ParamArray arrPurchaseIDs() As String) As VO.AccountPayable
        Dim clsData As New VO.AccountPayable With {.ProgramID = 1, .CompanyID = 2, .APDate = dtmDate, .BPID = 1, .CoAIDOfOutgoingPayment = 50, .Modules = strModules,
                                                   .TotalDPP = decAmount, .Remarks = "", .LogBy = "TESTER", .Save = VO.Save.Action.SaveAsDraft}
        For Each strID In arrPurchaseIDs
            clsData.Detail.Add(New VO.AccountPayableDet With {.PurchaseID = strID, .Amount = decAmount})
        Next
        Return clsData
    End Function

    ''' <summary>
    ''' The history rows are taken in the order the list returns them, and the first test compares
    ''' that order against the expected sequence of steps.
    ''' </summary>
    Private Shared Function Status(strID As String) As String()
        Return BL.AccountPayable.ListDataStatus(strID).Rows.Cast(Of DataRow)().Select(Function(dr) CStr(dr("Status"))).ToArray()
    End Function

    <Fact>
    Public Sub Payable_PaysAReceipt_ThroughItsLife_AndEachStepRefusesTheWrongState()
        Dim clsReceipt As VO.Receive = ApprovedReceipt(Today.AddDays(-60))
        Dim clsData As VO.AccountPayable = NewPayable("PI", Today.AddDays(-59), 25000000, clsReceipt.ID)
        ' The ID must start with "AP", the AP date as yyyyMMdd, then "-SJ-01-" and the module, so
        ' it changes with the payable's date and module.
        Dim strID As String = BL.AccountPayable.SaveData(True, clsData)
        Assert.StartsWith("AP" & Format(Today.AddDays(-59), "yyyyMMdd") & "-SJ-01-PI-", strID)
        ' A payable still in draft already counts against the receipt: its TotalPayment is
        ' 25,000,000 of the 25,000,000 receipt.
        Assert.Equal(25000000D, BL.Receive.GetDetail(clsReceipt.ID).TotalPayment)
        ' With no AP ID the receipt is fully paid and drops out of the list. Passing the payable's
        ' own ID leaves that payable's claim out, so the receipt comes back as one row.
        Assert.Empty(BL.AccountPayable.ListDataDetailWithOutstanding(2, 1, 1, "", "PI").Rows)
        Assert.Single(BL.AccountPayable.ListDataDetailWithOutstanding(2, 1, 1, strID, "PI").Rows)

        ' Approve on a draft is refused with a message containing that text; the payable must be
        ' submitted first.
        Assert.Contains("masih DRAFT", Assert.ThrowsAny(Of Exception)(Function() BL.AccountPayable.Approve(strID, "")).Message)
        BL.AccountPayable.Submit(strID, "")
        ' SetupPayment is refused until the payable is approved.
        Assert.Contains("harus disetujui", Assert.ThrowsAny(Of Exception)(Function() BL.AccountPayable.SetupPayment(strID, Today, "")).Message)
        Assert.True(BL.AccountPayable.Approve(strID, ""))
        Assert.True(BL.AccountPayable.SetupPayment(strID, Today.AddDays(-58), ""))
        Assert.Equal(CInt(VO.Status.Values.Paid), BL.AccountPayable.GetDetail(strID).StatusID)
        ' Once paid, both Submit and DeleteData are refused, yet the tax invoice number below can
        ' still be changed.
        Assert.Contains("DIBAYAR", Assert.ThrowsAny(Of Exception)(Function() BL.AccountPayable.Submit(strID, "")).Message)
        Assert.Contains("DIBAYAR", Assert.ThrowsAny(Of Exception)(Sub() BL.AccountPayable.DeleteData(strID, "PI", "")).Message)
        Assert.True(BL.AccountPayable.UpdateTaxInvoiceNumber(strID, "010.000-26.00000001", ""))
        Assert.Equal("010.000-26.00000001", BL.AccountPayable.GetDetail(strID).TaxInvoiceNumber)
        ' ListData takes the program before the company, while the outstanding lists above and the
        ' GL lists below take the company first.
        Assert.Single(ReferenceMasterTests.Rows(BL.AccountPayable.ListData(1, 2, Today.AddDays(-59), Today.AddDays(-59), CInt(VO.Status.Values.Paid), "PI"), "ID", strID))

        ' The undo runs in reverse: cancel payment, unapprove, unsubmit, delete. A second cancel
        ' is refused because no payment is left to cancel.
        Assert.True(BL.AccountPayable.SetupCancelPayment(strID, ""))
        Assert.Contains("belum pernah diproses", Assert.ThrowsAny(Of Exception)(Function() BL.AccountPayable.SetupCancelPayment(strID, "")).Message)
        Assert.True(BL.AccountPayable.Unapprove(strID, ""))
        Assert.True(BL.AccountPayable.Unsubmit(strID, ""))
        BL.AccountPayable.DeleteData(strID, "PI", "")
        ' Deleting the payable gives its 25,000,000 back, so the receipt's TotalPayment returns to
        ' 0.
        Assert.Equal(0D, BL.Receive.GetDetail(clsReceipt.ID).TotalPayment)
        ' Saving the same object again as an edit is refused once the payable is deleted.
        Assert.Contains("dihapus", Assert.ThrowsAny(Of Exception)(Function() BL.AccountPayable.SaveData(False, clsData)).Message)
        ' The history holds one row per step, nine in all, including the tax number update and the
        ' delete.
        Assert.Equal({"BARU", "SUBMIT", "APPROVE", "PROSES PEMBAYARAN", "UPDATE NOMOR FAKTUR PAJAK", "BATAL PROSES PEMBAYARAN", "BATAL APPROVE", "BATAL SUBMIT", "HAPUS"}, Status(strID))
    End Sub

    <Fact>
    Public Sub DownPayment_UsedByAPayable_CountsItsAmountUsed_UntilThatPayableIsDeleted()
        ' A down payment has a zero amount and no detail. SaveAndSubmit means only Approve is left
        ' before it can be used.
        Dim clsDP As VO.AccountPayable = NewPayable("PDM", Today.AddDays(-50), 0)
        clsDP.IsDP = True
        clsDP.DPAmount = 5000000
        clsDP.Save = VO.Save.Action.SaveAndSubmit
        Dim strDPID As String = BL.AccountPayable.SaveDataDPVer1(True, clsDP)
        BL.AccountPayable.Approve(strDPID, "")
        Assert.Equal(5000000D, CDec(BL.AccountPayable.ListDataDPWithOutstanding(2, 1, 1, "").Rows(0)("MaxAmount")))

        Dim clsReceipt As VO.Receive = ApprovedReceipt(Today.AddDays(-49))
        Dim clsData As VO.AccountPayable = NewPayable("PI", Today.AddDays(-49), 25000000, clsReceipt.ID)
        ' The payable claims 2,000,000 of the 5,000,000 down payment. This leaves 3,000,000 for
        ' other payables, while for this payable its own claim is left out, so it still sees
        ' 5,000,000.
        clsData.DPItem.Add(New VO.ARAPDP With {.DPID = strDPID, .DPAmount = 2000000})
        Dim strID As String = BL.AccountPayable.SaveDataReceiveVer1(True, clsData)
        Assert.Equal(strDPID, CStr(BL.AccountPayable.ListDataDP(strID).Rows(0)("DPID")))
        Assert.Equal(2000000D, CDec(db.Scalar("SELECT TotalAmountUsed FROM traAccountPayable WHERE ID='" & strDPID & "'")))
        Assert.Equal(3000000D, CDec(BL.AccountPayable.ListDataDPWithOutstanding(2, 1, 1, "").Rows(0)("MaxAmount")))
        Assert.Equal(5000000D, CDec(BL.AccountPayable.ListDataDPWithOutstanding(2, 1, 1, strID).Rows(0)("MaxAmount")))

        ' Deleting the payable that used the down payment resets TotalAmountUsed to 0.
        BL.AccountPayable.DeleteData(strID, "PI", "")
        Assert.Equal(0D, CDec(db.Scalar("SELECT TotalAmountUsed FROM traAccountPayable WHERE ID='" & strDPID & "'")))
    End Sub

    <Fact>
    Public Sub DownPaymentPayables_MovedToAnotherReceiptOrDeleted_ReleaseTheReceiptTheyClaimed()
        ' Both receipts are only weighed, not approved, and the two modules below reuse them. PDP
        ' writes TotalDownPayment and FDP writes TotalDownPaymentFee, so the passes do not touch
        ' each other's column.
        Dim arrReceipts() As String = {ReceiveTests.WeighedReceipt(Today.AddDays(-70)).ID, ReceiveTests.WeighedReceipt(Today.AddDays(-70)).ID}
        For Each strModules In {"PDP", "FDP"}
            Dim strColumn As String = If(strModules = "PDP", "TotalDownPayment", "TotalDownPaymentFee")
            Dim Claimed = Function(intReceipt As Integer) CDec(db.Scalar("SELECT " & strColumn & " FROM traReceive WHERE ID='" & arrReceipts(intReceipt) & "'"))
            Dim clsData As VO.AccountPayable = NewPayable(strModules, Today.AddDays(-69), 1000000, arrReceipts(0))
            Dim strID As String = BL.AccountPayable.SaveData(True, clsData)
            Assert.Equal(1000000D, Claimed(0))
            ' Moving the detail to the second receipt through SaveDataReceiveVer1 must release the
            ' first. Moving it back through SaveData must claim the first again and leave the
            ' second at 0.
            clsData.Detail(0).PurchaseID = arrReceipts(1)
            BL.AccountPayable.SaveDataReceiveVer1(False, clsData)
            Assert.Equal(0D, Claimed(0))
            clsData.Detail(0).PurchaseID = arrReceipts(0)
            BL.AccountPayable.SaveData(False, clsData)
            Assert.Equal({1000000D, 0D}, {Claimed(0), Claimed(1)})
            BL.AccountPayable.DeleteData(strID, strModules, "")
            Assert.Equal(0D, Claimed(0))
        Next
    End Sub

    <Fact>
    Public Sub GenerateJournal_ForEveryType_BalancesMarksPostedRefusesARerun_AndCancelUndoesIt()
        Dim dtmDay As Date = Today.AddDays(-100)
        Dim clsReceipt As VO.Receive = ApprovedReceipt(dtmDay)
        Dim clsDelivery As VO.Delivery = DeliveryTests.NewDelivery(DeliveryTests.ApprovedContractLine("SC-GL"), dtmDay)
        clsDelivery.Save = VO.Save.Action.SaveAndSubmit
        Dim strDeliveryID As String = BL.Delivery.SaveData(True, clsDelivery)
        BL.Delivery.Approve(strDeliveryID, "")
        ' A PB payable has no detail. It is submitted, approved and paid before the journal is
        ' generated for that day.
        Dim clsPayable As VO.AccountPayable = NewPayable("PB", dtmDay, 1500000)
        clsPayable.Save = VO.Save.Action.SaveAndSubmit
        Dim strPayableID As String = BL.AccountPayable.SaveData(True, clsPayable)
        BL.AccountPayable.Approve(strPayableID, "")
        BL.AccountPayable.SetupPayment(strPayableID, dtmDay, "")
        Dim strDay As String = dtmDay.ToString("yyyy-MM-dd HH:mm:ss.fff")
        db.Execute("INSERT INTO traAccountReceivable (ID, ProgramID, CompanyID, ARNumber, ARDate, BPID, CoAIDOfIncomingPayment, Modules, TotalDPP, StatusID, PaymentDate) " &
                   "VALUES ('AR-1', 1, 2, 'AR-1', '" & strDay & "', 1, 51, 'SI', 7000000, 6, '" & strDay & "')" & vbCrLf &
                   "INSERT INTO traCost (ID, ProgramID, CompanyID, CostDate, CoAID, CoAIDOfOutgoingPayment, TotalAmount, StatusID) " &
                   "VALUES ('CO-1', 1, 2, '" & strDay & "', 60, 50, 300000, 5)")

        ' The order of the types matches arrAmounts below, which is checked run by run.
        Dim arrTypes() As VO.GenerateGL.TypeValue = {VO.GenerateGL.TypeValue.Receive, VO.GenerateGL.TypeValue.Sales, VO.GenerateGL.TypeValue.AccountPayable,
                                                     VO.GenerateGL.TypeValue.AccountReceivable, VO.GenerateGL.TypeValue.Cost}
        Dim lstRuns As List(Of VO.GenerateGL) = arrTypes.Select(Function(t) New VO.GenerateGL With {.ProgramID = 1, .CompanyID = 2, .TypeID = t, .DateFrom = dtmDay, .DateTo = dtmDay, .LogBy = "TESTER"}).ToList()
        Assert.True(BL.GenerateGL.GenerateJournal(lstRuns))
        ' After the run, the last generated date for Cost is the day just posted.
        Assert.Equal(dtmDay, BL.GenerateGL.LastGeneratedDate(2, 1, VO.GenerateGL.TypeValue.Cost))
        Assert.Equal(5, BL.GenerateGL.ListData(2, 1, VO.GenerateGL.TypeValue.All, dtmDay, dtmDay).Rows.Count)
        ' The total for each run is receipt 25,000,000, sales 22,200,000, payable 1,500,000,
        ' receivable 7,000,000 and cost 300,000, which sums to 56,000,000. Each journal must total
        ' one row with debit equal to credit.
        Dim arrAmounts() As Decimal = {25000000D, 22200000D, 1500000D, 7000000D, 300000D}
        For i = 0 To lstRuns.Count - 1
            ' The run's ID is read back from the object passed to GenerateJournal, so that call
            ' fills it in.
            Dim dtJournal As DataTable = db.JournalTotals(lstRuns(i).ID)
            Assert.Equal(arrAmounts(i), CDec(dtJournal.Rows.Cast(Of DataRow)().Single()("Debit")))
            Assert.Equal(arrAmounts(i), CDec(dtJournal.Rows(0)("Credit")))
        Next
        Dim dtLedger As DataTable = BL.BukuBesar.ListData(2, 1, dtmDay, dtmDay)
        ' The ledger for the day must hold all five journals: 56,000,000 on each side.
        Assert.Equal(arrAmounts.Sum(), dtLedger.Rows.Cast(Of DataRow)().Sum(Function(dr) CDec(dr("DebitAmount"))))
        Assert.Equal(arrAmounts.Sum(), dtLedger.Rows.Cast(Of DataRow)().Sum(Function(dr) CDec(dr("CreditAmount"))))
        Assert.True(BL.Receive.GetDetail(clsReceipt.ID).IsPostedGL)
        Assert.True(BL.Delivery.GetDetail(strDeliveryID).IsPostedGL)
        Assert.True(BL.AccountPayable.GetDetail(strPayableID).IsPostedGL)
        Assert.Equal(1D, db.Scalar("SELECT COUNT(ID) FROM traCost WHERE IsPostedGL=1 AND JournalID<>''"))
        ' A second Cost run for a day not after the last generated date is refused.
        Assert.Contains("lebih besar dari tanggal terakhir", Assert.ThrowsAny(Of Exception)(Function() BL.GenerateGL.GenerateJournal(New List(Of VO.GenerateGL) From {
            New VO.GenerateGL With {.ProgramID = 1, .CompanyID = 2, .TypeID = VO.GenerateGL.TypeValue.Cost, .DateFrom = dtmDay, .DateTo = dtmDay, .LogBy = "TESTER"}})).Message)
        BL.AccountPayable.SetupCancelPayment(strPayableID, "")
        ' Cancelling the payment is allowed while the journal is posted, but Unapprove is refused.
        ' Paying again restores the state before the journals are cancelled.
        Assert.Contains("Generate Jurnal", Assert.ThrowsAny(Of Exception)(Function() BL.AccountPayable.Unapprove(strPayableID, "")).Message)
        BL.AccountPayable.SetupPayment(strPayableID, dtmDay, "")

        For Each clsRun In lstRuns
            ' Cancelling each run removes its journal lines. The checks below then expect every
            ' posted flag and JournalID cleared, and the GL list and ledger empty.
            Assert.True(BL.GenerateGL.CancelGenerateJournal(clsRun))
            Assert.Empty(db.JournalTotals(clsRun.ID).Rows)
        Next
        Assert.False(BL.Receive.GetDetail(clsReceipt.ID).IsPostedGL)
        Assert.Equal("", BL.Delivery.GetDetail(strDeliveryID).JournalID)
        Assert.False(BL.AccountPayable.GetDetail(strPayableID).IsPostedGL)
        Assert.Equal(0D, db.Scalar("SELECT COUNT(ID) FROM traAccountReceivable WHERE IsPostedGL=1 OR JournalID<>''"))
        Assert.Equal(0D, db.Scalar("SELECT COUNT(ID) FROM traCost WHERE IsPostedGL=1"))
        Assert.Empty(BL.GenerateGL.ListData(2, 1, VO.GenerateGL.TypeValue.All, dtmDay, dtmDay).Rows)
        Assert.Empty(BL.BukuBesar.ListData(2, 1, dtmDay, dtmDay).Rows)
    End Sub

    <Fact>
    Public Sub BukuBesar_LinesAreNumberedListedPerAccountAndDeleted()
        Dim clsData As New VO.BukuBesar With {.CompanyID = 2, .ProgramID = 1, .TransactionDate = #3/5/2026#, .CoAID = 10, .DebitAmount = 1000, .LogBy = "TESTER"}
        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            ' Both lines are saved in one transaction, and the second gets counter 00002. The
            ' number is BB, the two-digit year, month and day of TransactionDate, then -SJ-01- and
            ' a five-digit counter.
            Assert.Equal("BB260305-SJ-01-00001", BL.BukuBesar.SaveData(sqlCon, sqlTrans, clsData))
            Assert.Equal("BB260305-SJ-01-00002", BL.BukuBesar.SaveData(sqlCon, sqlTrans, New VO.BukuBesar With {.CompanyID = 2, .ProgramID = 1, .TransactionDate = #3/5/2026#, .CoAID = 20, .CreditAmount = 1000, .LogBy = "TESTER"}))
            sqlTrans.Commit()
        End Using
        Assert.Equal(2, BL.BukuBesar.ListData(2, 1, #3/1/2026#, #3/31/2026#).Rows.Count)
        ' Filtering by CoAID 10 leaves only the debit line, with that account's name.
        Assert.Equal("PEMBELIAN TBS", CStr(BL.BukuBesar.ListData(2, 1, #3/1/2026#, #3/31/2026#, 10).Rows.Cast(Of DataRow)().Single()("Name")))

        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            ' DeleteData is given no transaction here; after it, account 10 has no lines in March.
            BL.BukuBesar.DeleteData(sqlCon, Nothing, clsData)
        End Using
        Assert.Empty(BL.BukuBesar.ListData(2, 1, #3/1/2026#, #3/31/2026#, 10).Rows)
    End Sub

    <Fact>
    Public Sub Documents_ArePostedToHeadOffice_AndMarkedPostedAtTheLocation()
        Dim dtmDay As Date = Today.AddDays(-150)
        Dim clsReceipt As VO.Receive = ApprovedReceipt(dtmDay)
        Dim clsPayable As VO.AccountPayable = NewPayable("PI", dtmDay, 25000000, clsReceipt.ID)
        Dim strPayableID As String = BL.AccountPayable.SaveData(True, clsPayable)
        ' The HO database is made in the same folder and filled with reference rows. Calling
        ' db.Use() afterwards makes the location database the one in use for the collection below.
        Dim dbHO As New Database(True, db.Folder, "HO")
        dbHO.Execute(TradeDatabase.ReferenceRows)
        db.Use()

        BL.Server.ServerDefault()
        Dim dtReceive, dtReceiveStatus, dtPayable, dtPayableDet As DataTable
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            ' All four tables are read from the location before the connection is switched to HO.
            dtReceive = BL.Receive.CollectDataForPost(sqlCon, Nothing, 1, 2, dtmDay, dtmDay, VO.PostData.SyncType.LocationToHO)
            dtReceiveStatus = BL.Receive.CollectDataStatusForPost(sqlCon, Nothing, 1, 2, dtmDay, dtmDay, VO.PostData.SyncType.LocationToHO)
            dtPayable = BL.AccountPayable.CollectDataForPost(sqlCon, Nothing, 1, 2, dtmDay, dtmDay, VO.PostData.SyncType.LocationToHO)
            dtPayableDet = BL.AccountPayable.CollectDataDetForPost(sqlCon, Nothing, 1, 2, dtmDay, dtmDay, VO.PostData.SyncType.LocationToHO)
        End Using
        ' SetServer points DL.SQL at the HO database until ServerDefault switches it back.
        ERPSLib.BL.Server.SetServer(db.Folder, dbHO.Name, "", "")
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            ' Rows for the range not edited at HO are deleted first, so saving the collected rows
            ' replaces them.
            BL.Receive.DeleteDataAllIsNotEditHO(sqlCon, sqlTrans, 1, 2, dtmDay, dtmDay)
            For Each dr As DataRow In dtReceive.Rows
                Dim clsData As VO.Receive = HeadOfficeCopyTests.ToVO("Receive", dr)
                ' The whole status table goes onto each receipt, which matches only while the
                ' range holds one receipt, as it does for this day.
                clsData.StatusHistory = dtReceiveStatus.Rows.Cast(Of DataRow)().Select(Function(r) CType(HeadOfficeCopyTests.ToVO("ReceiveStatus", r), VO.ReceiveStatus)).ToList()
                BL.Receive.SaveDataAll(sqlCon, sqlTrans, clsData)
            Next
            BL.AccountPayable.DeleteDataAllIsNotEditHO(sqlCon, sqlTrans, 1, 2, dtmDay, dtmDay)
            For Each dr As DataRow In dtPayable.Rows
                Dim clsData As VO.AccountPayable = HeadOfficeCopyTests.ToVO("AccountPayable", dr)
                clsData.Detail = dtPayableDet.Rows.Cast(Of DataRow)().Select(Function(r) CType(HeadOfficeCopyTests.ToVO("AccountPayableDet", r), VO.AccountPayableDet)).ToList()
                BL.AccountPayable.SaveDataAll(sqlCon, sqlTrans, clsData)
            Next
            sqlTrans.Commit()
        End Using
        BL.Server.ServerDefault()
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()
            ' Once both documents are marked posted at the location, collecting the same range
            ' gives no rows.
            BL.Receive.SetIsPostedHO(sqlCon, sqlTrans, 1, 2, dtmDay, dtmDay, True)
            BL.AccountPayable.SetIsPostedHO(sqlCon, sqlTrans, strPayableID, True)
            Assert.Empty(BL.Receive.CollectDataForPost(sqlCon, sqlTrans, 1, 2, dtmDay, dtmDay, VO.PostData.SyncType.LocationToHO).Rows)
            Assert.Empty(BL.AccountPayable.CollectDataForPost(sqlCon, sqlTrans, 1, 2, dtmDay, dtmDay, VO.PostData.SyncType.LocationToHO).Rows)
            sqlTrans.Commit()
        End Using

        ' The HO copy must carry the status, the full status history and the payable's detail line
        ' pointing at the receipt.
        dbHO.Use()
        Assert.Equal(5, BL.Receive.GetDetail(clsReceipt.ID).StatusID)
        Assert.Equal(dtReceiveStatus.Rows.Count, BL.Receive.ListDataStatus(clsReceipt.ID).Rows.Count)
        Assert.Equal(clsReceipt.ID, BL.AccountPayable.GetDetail(strPayableID).Detail.Single().PurchaseID)
    End Sub
End Class
