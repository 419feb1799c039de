Imports System.Data.SqlClient

Namespace BL
''' <summary>
''' The receivables journal, written as BL.AccountPayable writes the payables journal.
''' </summary>
Public Class AccountReceivable

    ''' <summary>
    ''' One journal per payment day of the range's paid receivables: the receiving account is
    ''' debited and accounts receivable credited. Refused while a receivable of the range waits for
    ''' approval or has no receiving account. Runs on the caller's transaction.
    ''' </summary>
    Public Shared Sub GenerateJournal(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer, ByVal dtmDateFrom As Date,
                                      ByVal dtmDateTo As Date, ByVal strGenerateID As String)
        ' Every credit line below goes to this account, so it is checked before anything is read
        ' or written.
        If UI.usUserApp.JournalPost.CoAofAccountReceivable = 0 Then
            Err.Raise(515, , "Setup Akun Piutang Usaha terlebih dahulu")
        End If
        ' One waiting receivable anywhere in the range stops the whole run, so no day of it gets a
        ' journal.
        If DL.AccountReceivable.ListDataOutstandingApprove(sqlCon, sqlTrans, intCompanyID, intProgramID, dtmDateFrom, dtmDateTo, "").Rows.Count > 0 Then
            Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan terdapat data yang belum disetujui untuk periode yang dipilih")
        End If
        ' The loops below read TransactionDate, CoAIDOfIncomingPayment, Modules and TotalDPP from
        ' these rows.
        Dim dtData As DataTable = DL.AccountReceivable.ListDataOutstandingGenerateJournalVer00(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        ' Checked across the whole range first, so a missing account raises before any journal is
        ' saved.
        If dtData.Select("CoAIDOfIncomingPayment=0").Count > 0 Then
            Err.Raise(515, , "Setup Akun Penerimaan Penjualan terlebih dahulu")
        End If

        Dim ds As New DataSetHelper
        ' One group row per distinct TransactionDate; each group becomes at most one journal.
        For Each drGroup As DataRow In ds.SelectGroupByInto("GroupTransactionDate", dtData, "TransactionDate", "", "TransactionDate").Rows
            Dim arrDet As New List(Of VO.JournalDet)
            Dim ctrAmount As Decimal = 0
            ' Each row adds a balanced pair: a debit to the receiving account and a credit to
            ' receivables, both for the same TotalDPP. E.g. rows of 100 and 250 on one day give
            ' four lines, debits 350, credits 350 and a TotalAmount of 350.
            For Each drOld As DataRow In dtData.Select("TransactionDate='" & drGroup("TransactionDate") & "'")
                Dim strRemarks As String = "PELUNASAN PIUTANG " & drOld("Modules") & " - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                ' Both lines of a pair share this GroupID, built from the module and the receiving
                ' account.
                Dim strGroupID As String = drOld("Modules") & "-" & drOld("CoAIDOfIncomingPayment")
                arrDet.Add(New VO.JournalDet With {.CoAID = CInt(drOld("CoAIDOfIncomingPayment")), .DebitAmount = CDec(drOld("TotalDPP")), .CreditAmount = 0, .Remarks = strRemarks, .GroupID = strGroupID})
                arrDet.Add(New VO.JournalDet With {.CoAID = UI.usUserApp.JournalPost.CoAofAccountReceivable, .DebitAmount = 0, .CreditAmount = CDec(drOld("TotalDPP")), .Remarks = strRemarks, .GroupID = strGroupID})
                ctrAmount += CDec(drOld("TotalDPP"))
            Next
            ' A day whose amounts sum to zero or less gets no journal, and its rows are not
            ' marked.
            If ctrAmount > 0 Then
                Dim dtmDate As Date = CDate(drGroup("TransactionDate"))
                Dim clsJournal As New VO.Journal With {.ProgramID = intProgramID, .CompanyID = intCompanyID, .ID = "", .JournalNo = "", .ReferencesID = strGenerateID, .JournalDate = dtmDate,
                    .TotalAmount = ctrAmount, .IsAutoGenerate = True, .StatusID = VO.Status.Values.Draft, .Remarks = "PELUNASAN PIUTANG - " & Format(dtmDate, "dd/MM/yyyy"),
                    .LogBy = UI.usUserApp.UserID, .Initial = "", .Detail = arrDet, .Save = VO.Save.Action.SaveAndSubmit}
                ' Saved as new and submitted, then approved at once; Journal.Approve writes each
                ' line to the ledger.
                Dim strJournalID As String = Journal.SaveData(sqlCon, sqlTrans, True, clsJournal)
                Journal.Approve(sqlCon, sqlTrans, strJournalID, "")
                ' The day is passed as both ends of the range, so the marking is asked for that
                ' day alone.
                DL.AccountReceivable.UpdateJournalID(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDate, dtmDate, strJournalID)
                DL.AccountReceivable.SetIsPostedGL(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDate, dtmDate, True, UI.usUserApp.UserID, Now)
            End If
        Next
    End Sub

End Class
End Namespace
