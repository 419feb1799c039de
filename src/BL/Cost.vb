Imports System.Data.SqlClient

Namespace BL
''' <summary>
''' The cost journal, written as BL.AccountPayable writes the payables journal.
''' </summary>
Public Class Cost

    ''' <summary>
    ''' One journal per day of the range's approved costs: each expense account is debited and the
    ''' paying account credited. Refused while a cost of the range waits for approval or lacks an
    ''' account. Runs on the caller's transaction.
    ''' </summary>
    Public Shared Sub GenerateJournal(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer, ByVal dtmDateFrom As Date,
                                      ByVal dtmDateTo As Date, ByVal strGenerateID As String)
        ' A single cost still waiting for approval in the range stops the run before any journal
        ' is made.
        If DL.Cost.ListDataOutstandingApprove(sqlCon, sqlTrans, intCompanyID, intProgramID, dtmDateFrom, dtmDateTo).Rows.Count > 0 Then
            Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan terdapat data yang belum disetujui untuk periode yang dipilih")
        End If
        ' Each row carries TransactionDate, CoAID, CoAIDOfOutgoingPayment and TotalAmount, which
        ' the loops below read.
        Dim dtData As DataTable = DL.Cost.ListDataOutstandingGenerateJournalVer00(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        ' A row missing either account raises here, before anything is written.
        If dtData.Select("CoAID=0 OR CoAIDOfOutgoingPayment=0").Count > 0 Then
            Err.Raise(515, , "Setup Akun Biaya dan Akun Pembayaran terlebih dahulu")
        End If

        Dim ds As New DataSetHelper
        ' Rows are grouped by TransactionDate; each day gives at most one journal.
        For Each drGroup As DataRow In ds.SelectGroupByInto("GroupTransactionDate", dtData, "TransactionDate", "", "TransactionDate").Rows
            Dim arrDet As New List(Of VO.JournalDet)
            Dim ctrAmount As Decimal = 0
            ' Each row adds a debit to its expense account and an equal credit to its paying
            ' account. E.g. rows of 40 and 60 give four lines and a journal total of 100.
            For Each drOld As DataRow In dtData.Select("TransactionDate='" & drGroup("TransactionDate") & "'")
                Dim strRemarks As String = "BIAYA - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                ' The pair's GroupID joins the expense and paying account IDs.
                Dim strGroupID As String = drOld("CoAID") & "-" & drOld("CoAIDOfOutgoingPayment")
                arrDet.Add(New VO.JournalDet With {.CoAID = CInt(drOld("CoAID")), .DebitAmount = CDec(drOld("TotalAmount")), .CreditAmount = 0, .Remarks = strRemarks, .GroupID = strGroupID})
                arrDet.Add(New VO.JournalDet With {.CoAID = CInt(drOld("CoAIDOfOutgoingPayment")), .DebitAmount = 0, .CreditAmount = CDec(drOld("TotalAmount")), .Remarks = strRemarks, .GroupID = strGroupID})
                ctrAmount += CDec(drOld("TotalAmount"))
            Next
            ' Days that total zero or less are skipped and stay unmarked.
            If ctrAmount > 0 Then
                Dim dtmDate As Date = CDate(drGroup("TransactionDate"))
                Dim clsJournal As New VO.Journal With {.ProgramID = intProgramID, .CompanyID = intCompanyID, .ID = "", .JournalNo = "", .ReferencesID = strGenerateID, .JournalDate = dtmDate,
                    .TotalAmount = ctrAmount, .IsAutoGenerate = True, .StatusID = VO.Status.Values.Draft, .Remarks = "BIAYA - " & Format(dtmDate, "dd/MM/yyyy"),
                    .LogBy = UI.usUserApp.UserID, .Initial = "", .Detail = arrDet, .Save = VO.Save.Action.SaveAndSubmit}
                ' The journal is saved as new, submitted and approved in this transaction, and
                ' approval writes its lines to the ledger.
                Dim strJournalID As String = Journal.SaveData(sqlCon, sqlTrans, True, clsJournal)
                Journal.Approve(sqlCon, sqlTrans, strJournalID, "")
                ' From and to are the same day, so only that day's costs are asked to take this
                ' journal ID and the posted mark.
                DL.Cost.UpdateJournalID(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDate, dtmDate, strJournalID)
                DL.Cost.SetIsPostedGL(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDate, dtmDate, True, UI.usUserApp.UserID, Now)
            End If
        Next
    End Sub

End Class
End Namespace
