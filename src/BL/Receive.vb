' Applies the business rules for receive records: listing, numbering, saving through the check-in,
' check-out and deduction steps, deleting, submitting with price and incentive totals,
' unsubmitting, approving, unapproving, recalculating, head-office sync and journal generation.
' Public methods that take no connection open their own connection and transaction, call the
' overloads that take sqlCon and sqlTrans, commit on success and roll back on any raised error.
' Those overloads join the caller's transaction, so a failure anywhere undoes the whole call.
' Before writing, most actions read the stored status ID and the deleted, posted-to-GL and payment
' flags, and they record the action as a status-history row through SaveDataStatus in the same
' transaction. Journal generation groups the period's rows by date and purchase account, posts one
' journal per date, and flags those rows as posted, which later guards then refuse to change.
Imports ERPSLib.UI
Imports ERPSLib.VO
Imports ERPSLib.DL

Namespace BL
Public Class Receive
    ''' <summary>
    ''' Read-only query with no transaction (Nothing is passed). The Using block closes the
    ''' connection even though the method returns from inside it.
    ''' </summary>
    Public Shared Function ListData(ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal intStatusID As Integer) As DataTable
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Receive.ListData(sqlCon, Nothing, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, intStatusID)
        End Using
    End Function
    ''' <summary>
    ''' Must run inside the transaction that will insert the record, as SaveData does, so that the
    ''' max read and the insert see the same data.
    ''' </summary>
    Public Shared Function GetNewID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal dtmTransDate As Date, ByVal intCompanyID As Integer, ByVal intProgramID As Integer) As String
        Dim clsPrefix As VO.Company = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)
        ' The prefix is "RCV", the transaction date as yyyyMMdd, the company initial and the
        ' program ID padded to at least two digits, each separated by "-". Program 3 gives "03"
        ' and program 123 gives "123".
        Dim strPrefix As String = "RCV" & Format(dtmTransDate, "yyyyMMdd") & "-" & clsPrefix.CompanyInitial & "-" & Format(intProgramID, "00") & "-"
        ' Numbering restarts for each prefix, so it runs per day, company and program. If GetMaxID
        ' returns 41 for the prefix, the new ID ends in "0042". After 9999 the "0000" format
        ' simply widens to "10000".
        Dim strNewID As String = strPrefix & Format(DL.Receive.GetMaxID(sqlCon, sqlTrans, strPrefix) + 1, "0000")
        Return strNewID
    End Function

    ''' <summary>
    ''' Only a strModules value of "FI" after trimming selects the fee query. Every other value,
    ''' including an empty string, uses the standard outstanding query.
    ''' </summary>
    Public Shared Function ListDataOutstanding(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal intBPID As Integer, ByVal strModules As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            If strModules.Trim = "FI" Then
                Return DL.Receive.ListDataOutstandingFee(sqlCon, Nothing, intCompanyID, intProgramID, intBPID)
            Else
                Return DL.Receive.ListDataOutstanding(sqlCon, Nothing, intCompanyID, intProgramID, intBPID)
            End If
        End Using
    End Function

    ''' <summary>
    ''' Returns the receive number. For a new record, the ID and the number are the same value,
    ''' generated from CheckInDate, company and program.
    ''' </summary>
    Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.Receive) As String
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlClient.SqlTransaction = sqlCon.BeginTransaction
            Try
                If bolNew = True Then
                    ' The ID is generated under sqlTrans before any guard runs, so a refused save
                    ' also discards the number. Nothing is written until DL.Receive.SaveData.
                    clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.CheckInDate, clsData.CompanyID, clsData.ProgramID)
                    clsData.ReceiveNumber = clsData.ID
                End If

                Dim strMessage As String = ""
                ' The process picks the status and the history text: check-in sets 8, while
                ' check-out and deduction both set 9. Any other process leaves StatusID as the
                ' caller set it and logs an empty status text.
                If clsData.Process = Save.Process.CheckIn Then
                    clsData.StatusID = 8
                    strMessage = "PROSES TIMBANG BRUTTO"
                ElseIf clsData.Process = Save.Process.CheckOut Then
                    clsData.StatusID = 9
                    strMessage = "PROSES TIMBANG TARRA"
                ElseIf clsData.Process = Save.Process.Deduction Then
                    clsData.StatusID = 9
                    strMessage = "SETUP DEDUCTION"
                End If

                ' The guards test the status already stored, not the StatusID just assigned. A
                ' stored 8 refuses a deduction, and a stored 9 refuses a second check-out. A
                ' check-in on a record at 9 passes these tests and falls through to the deleted,
                ' duplicate-number and posted checks.
                Dim intStatusID As Integer = DL.Receive.GetStatusID(sqlCon, sqlTrans, clsData.ID)
                If intStatusID = 5 Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di approve")
                ElseIf intStatusID = 4 Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di submit")
                ElseIf intStatusID = 8 And clsData.Process = Save.Process.Deduction Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data harus dilakukan proses Timbang Tarra terlebih dahulu")
                ElseIf intStatusID = 9 And clsData.Process = Save.Process.CheckOut Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah Timbang Tarra")
                Else
                    If DL.Receive.IsDeleted(sqlCon, sqlTrans, clsData.ID) = True Then
                        Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data sudah pernah dihapus")
                    Else
                        ' Both the number and the ID go to DataExists, so the duplicate test can
                        ' tell this record apart from another one carrying the same number.
                        If DL.Receive.DataExists(sqlCon, sqlTrans, clsData.ReceiveNumber, clsData.ID) = True Then
                            Err.Raise(515, , "Tidak dapat disimpan. Nomor " & clsData.ReceiveNumber & " sudah ada.")
                        Else
                            If DL.Receive.IsPostedGL(sqlCon, sqlTrans, clsData.ID) = True Then
                                Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                            End If
                        End If
                    End If
                End If

                ' Reached only when no guard raised. Err.Raise throws, so a refusal jumps to the
                ' Catch block and rolls back the generated ID as well.
                DL.Receive.SaveData(sqlCon, sqlTrans, bolNew, clsData)
                SaveDataStatus(sqlCon, sqlTrans, clsData.ID, strMessage, usUserApp.UserID, clsData.Remarks)

                ' Submitting inside the same transaction and after the save means Submit's guards
                ' and price lookup read the row just written. A failing submit also undoes the
                ' save.
                If clsData.Save = Save.Action.SaveAndSubmit Then
                    Submit(sqlCon, sqlTrans, clsData.ID, clsData.Remarks)
                End If

                sqlTrans.Commit()
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        ' Read after the Using block has closed the connection. On failure the exception
        ' propagates, so this line is reached only after a commit.
        Return clsData.ReceiveNumber
    End Function

    Public Shared Function GetDetail(ByVal strID As String) As VO.Receive
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Receive.GetDetail(sqlCon, Nothing, strID)
        End Using
    End Function

    ''' <summary>
    ''' Refuses a delete when the stored status is 4 or 5, when the record is already deleted, or
    ''' when it has been posted to GL. The deleted and posted checks run only when the status is
    ''' neither 4 nor 5.
    ''' </summary>
    Public Shared Sub DeleteData(ByVal strID As String, ByVal strRemarks As String)
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlClient.SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim intStatusID As Integer = DL.Receive.GetStatusID(sqlCon, sqlTrans, strID)
                If intStatusID = 4 Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah di submit")
                ElseIf intStatusID = 5 Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah di Approve")
                Else
                    If DL.Receive.IsDeleted(sqlCon, sqlTrans, strID) = True Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data sudah pernah dihapus")
                    Else
                        If DL.Receive.IsPostedGL(sqlCon, sqlTrans, strID) = True Then
                            Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                        End If
                    End If
                End If

                ' The delete and its "HAPUS" history row share the transaction, so neither
                ' survives without the other.
                DL.Receive.DeleteData(sqlCon, sqlTrans, strID)
                SaveDataStatus(sqlCon, sqlTrans, strID, "HAPUS", usUserApp.UserID, strRemarks)
                sqlTrans.Commit()
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Every ID is handled in one transaction. The first ID that fails a guard rolls back the flags
    ''' and history rows already written for earlier IDs. An empty list commits without changes.
    ''' </summary>
    Public Shared Sub SetIsNeedUpdate(ByVal strAllID As List(Of String), ByVal strRemarks As String)
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlClient.SqlTransaction = sqlCon.BeginTransaction
            Try

                For Each strID As String In strAllID
                    Dim intStatusID As Integer = DL.Receive.GetStatusID(sqlCon, sqlTrans, strID)
                    If intStatusID = 4 Then
                        Err.Raise(515, , "Data tidak dapat diubah. Dikarenakan data telah di submit")
                    ElseIf intStatusID = 5 Then
                        Err.Raise(515, , "Data tidak dapat diubah. Dikarenakan status data telah APPROVED")
                    Else
                        If DL.Receive.IsDeleted(sqlCon, sqlTrans, strID) = True Then
                            Err.Raise(515, , "Data tidak dapat diubah. Dikarenakan data sudah pernah dihapus")
                        Else
                            If DL.Receive.IsPostedGL(sqlCon, sqlTrans, strID) = True Then
                                Err.Raise(515, , "Data tidak dapat diubah. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                            End If
                        End If
                    End If

                    ' Each ID gets its flag and its own history row before the loop moves on. The
                    ' history number comes from GetMaxIDStatus for that ID inside the transaction.
                    DL.Receive.SetIsNeedUpdate(sqlCon, sqlTrans, strID, True)
                    SaveDataStatus(sqlCon, sqlTrans, strID, "BUKA AKSES EDIT", usUserApp.UserID, strRemarks)
                Next

                sqlTrans.Commit()
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only after the commit. Any refusal or failure is rethrown rather than returned
    ''' as False.
    ''' </summary>
    Public Shared Function Submit(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlClient.SqlTransaction = sqlCon.BeginTransaction
            Try
                Submit(sqlCon, sqlTrans, strID, strRemarks)
                sqlTrans.Commit()
                bolResult = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        Return bolResult
    End Function

    ''' <summary>
    ''' Joins the caller's transaction and is shared by the public Submit, SaveData's
    ''' save-and-submit path and the recalculation methods. It recomputes price and fee totals from
    ''' the current partner price and incentive tables every time it runs.
    ''' </summary>
    Public Shared Sub Submit(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal strID As String, ByVal strRemarks As String)
        Dim bolResult As Boolean = False

        ' Because the checks form one ElseIf chain, IsDeleted and IsPostedGL are queried only when
        ' the status is neither 4 nor 5.
        Dim intStatusID As Integer = DL.Receive.GetStatusID(sqlCon, sqlTrans, strID)
        If intStatusID = 4 Then
            Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan status data telah SUBMIT")
        ElseIf intStatusID = 5 Then
            Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan status data telah APPROVED")
        ElseIf DL.Receive.IsDeleted(sqlCon, sqlTrans, strID) = True Then
            Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan data telah dihapus")
        ElseIf DL.Receive.IsPostedGL(sqlCon, sqlTrans, strID) = True Then
            Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
        End If

        ' The record is reloaded from the database, so values a caller set on its own copy do not
        ' reach the calculation.
        Dim clsData As VO.Receive = DL.Receive.GetDetail(sqlCon, sqlTrans, strID)
        ' The price is looked up by partner, item and check-in date with the time dropped. An
        ' empty price ID means no price was found, and price, PPN and PPH are then all set to
        ' zero.
        Dim clsPrice As VO.BusinessPartnerPrice = DL.BusinessPartner.GetDetailPrice(sqlCon, sqlTrans, clsData.BPID, clsData.CheckInDate.Date, clsData.ItemID)
        If clsPrice.ID <> "" Then
            clsData.Price = clsPrice.PurchasePrice
            clsData.PPN = clsPrice.PPN
            clsData.PPH = clsPrice.PPH
        Else
            clsData.Price = 0
            clsData.PPN = 0
            clsData.PPH = 0
        End If

        ' The incentive follows the same rule: with no matching incentive row, fee, PPNFee and
        ' PPHFee become zero.
        Dim clsIncentive As VO.BusinessPartnerIncentive = DL.BusinessPartner.GetDetailIncentive(sqlCon, sqlTrans, clsData.BPID, clsData.CheckInDate.Date, clsData.ItemID)
        If clsIncentive.ID <> "" Then
            clsData.Fee = clsIncentive.Incentive
            clsData.PPNFee = clsIncentive.PPN
            clsData.PPHFee = clsIncentive.PPH
        Else
            clsData.Fee = 0
            clsData.PPNFee = 0
            clsData.PPHFee = 0
        End If

        ' With a net-after weight of 1000 and other deductions of 50, the final weight is 950. At
        ' a price of 2000 the DPP is 1,900,000. PPN of 11 gives 209,000 and PPH of 0.25 gives
        ' 4,750, each rounded to 2 decimals.
        If clsData.Price > 0 Then
            clsData.ArrivalFinalWeight = clsData.ArrivalNettoAfter - clsData.ArrivalDeductionOthers
            clsData.TotalDPP = clsData.ArrivalFinalWeight * clsData.Price
            ' PPN and PPH are percentages of DPP, rounded to 2 decimals after dividing by 100.
            clsData.TotalPPN = SharedLib.Math.Round(clsData.TotalDPP * clsData.PPN / 100, 2)
            clsData.TotalPPH = SharedLib.Math.Round(clsData.TotalDPP * clsData.PPH / 100, 2)
        Else
            clsData.TotalDPP = 0
            clsData.TotalPPN = 0
            clsData.TotalPPH = 0
        End If

        ' The fee branch recomputes the final weight in the same way. When both price and fee are
        ' zero, neither branch runs and the final weight read from the record is stored back
        ' unchanged.
        If clsData.Fee > 0 Then
            clsData.ArrivalFinalWeight = clsData.ArrivalNettoAfter - clsData.ArrivalDeductionOthers
            clsData.TotalDPPFee = clsData.ArrivalFinalWeight * clsData.Fee
            clsData.TotalPPNFee = SharedLib.Math.Round(clsData.TotalDPPFee * clsData.PPNFee / 100, 2)
            clsData.TotalPPHFee = SharedLib.Math.Round(clsData.TotalDPPFee * clsData.PPHFee / 100, 2)
        Else
            clsData.TotalDPPFee = 0
            clsData.TotalPPNFee = 0
            clsData.TotalPPHFee = 0
        End If

        ' The deduction amounts and percentages are written back exactly as loaded, together with
        ' the recomputed final weight, rates and totals. This keeps the stored totals consistent
        ' with the rates used.
        DL.Receive.UpdateDeduction(sqlCon, sqlTrans, strID, clsData.ArrivalDeduction, clsData.PercentageArrivalDeduction, clsData.ArrivalDeductionOthers, clsData.PercentageArrivalDeductionOthers, clsData.ArrivalFinalWeight, clsData.Price, clsData.PPN, clsData.PPH, clsData.TotalDPP, clsData.TotalPPN, clsData.TotalPPH, clsData.Fee, clsData.PPNFee, clsData.PPHFee, clsData.TotalDPPFee, clsData.TotalPPNFee, clsData.TotalPPHFee)

        ' The record is marked submitted only after the totals are saved, and the "SUBMIT" history
        ' row is written last in the same transaction.
        DL.Receive.Submit(sqlCon, sqlTrans, strID)
        SaveDataStatus(sqlCon, sqlTrans, strID, "SUBMIT", usUserApp.UserID, strRemarks)
    End Sub

    ''' <summary>
    ''' Refuses when the stored status is 3 or 5, when the record is deleted, or when it has been
    ''' posted to GL. Any other status, including 8 and 9, proceeds to DL.Receive.Unsubmit.
    ''' </summary>
    Public Shared Function Unsubmit(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlClient.SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim intStatusID As Integer = DL.Receive.GetStatusID(sqlCon, sqlTrans, strID)
                If intStatusID = 3 Then
                    Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan status data telah TIMBANG TARRA")
                ElseIf intStatusID = 5 Then
                    Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan status data telah APPROVED")
                Else
                    If DL.Receive.IsDeleted(sqlCon, sqlTrans, strID) = True Then
                        Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan data telah dihapus")
                    Else
                        If DL.Receive.IsPostedGL(sqlCon, sqlTrans, strID) = True Then
                            Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                        End If
                    End If
                End If

                ' The unsubmit and its history row are committed together. The totals stored by
                ' Submit are left as they are.
                DL.Receive.Unsubmit(sqlCon, sqlTrans, strID)
                SaveDataStatus(sqlCon, sqlTrans, strID, "BATAL SETUP POTONGAN", usUserApp.UserID, strRemarks)
                sqlTrans.Commit()
                bolResult = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        Return bolResult
    End Function

    ''' <summary>
    ''' Wraps the transactional overload and returns True only after the commit. That overload
    ''' always writes the "APPROVE" history row here, because bolSetStatus keeps its default.
    ''' </summary>
    Public Shared Function Approve(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlClient.SqlTransaction = sqlCon.BeginTransaction
            Try
                Approve(sqlCon, sqlTrans, strID, strRemarks)

                sqlTrans.Commit()
                bolResult = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        Return bolResult
    End Function

    ''' <summary>
    ''' Status 3, 8, 9 or 5, a deleted record or a posted journal raises before approval.
    ''' </summary>
    Public Shared Sub Approve(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal strID As String, ByVal strRemarks As String, Optional ByVal bolSetStatus As Boolean = True)
        ' Status 8 and 9 share one refusal. The deleted and posted checks run only when the status
        ' is not 3, 5, 8 or 9.
        Dim intStatusID As Integer = DL.Receive.GetStatusID(sqlCon, sqlTrans, strID)
        If intStatusID = 3 Then
            Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan status data masih DRAFT")
        ElseIf intStatusID = 8 Or intStatusID = 9 Then
            Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan status data belum SUBMIT")
        ElseIf intStatusID = 5 Then
            Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan status data telah APPROVED")
        ElseIf DL.Receive.IsDeleted(sqlCon, sqlTrans, strID) = True Then
            Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan data telah dihapus")
        ElseIf DL.Receive.IsPostedGL(sqlCon, sqlTrans, strID) = True Then
            Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
        End If

        ' With bolSetStatus False, no history row is written. The recalculation methods use this
        ' when re-approving, since their Submit call has already logged the change.
        DL.Receive.Approve(sqlCon, sqlTrans, strID)
        If bolSetStatus = True Then
            SaveDataStatus(sqlCon, sqlTrans, strID, "APPROVE", usUserApp.UserID, strRemarks)
        End If
    End Sub

    ''' <summary>
    ''' Refuses when the stored status is 3 or 4, when the record is deleted, paid, fee-paid or
    ''' posted to GL. Each check runs only when the previous one passed.
    ''' </summary>
    Public Shared Function Unapprove(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlClient.SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim intStatusID As Integer = DL.Receive.GetStatusID(sqlCon, sqlTrans, strID)
                If intStatusID = 3 Then
                    Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan status data masih DRAFT")
                ElseIf intStatusID = 4 Then
                    Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan status data telah SUBMIT")
                Else
                    If DL.Receive.IsDeleted(sqlCon, sqlTrans, strID) = True Then
                        Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dihapus")
                    Else
                        If DL.Receive.IsAlreadyPayment(sqlCon, sqlTrans, strID) = True Then
                            Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dilanjutkan proses pembayaran")
                        Else
                            If DL.Receive.IsAlreadyPaymentFee(sqlCon, sqlTrans, strID) = True Then
                                Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dilanjutkan proses pembayaran fee")
                            Else
                                If DL.Receive.IsPostedGL(sqlCon, sqlTrans, strID) = True Then
                                    Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                                End If
                            End If
                        End If
                    End If
                End If

                ' The inner overload repeats the GL check and does the update. The "BATAL APPROVE"
                ' history row is written here, because the inner overload writes none.
                Unapprove(sqlCon, sqlTrans, strID, strRemarks)
                SaveDataStatus(sqlCon, sqlTrans, strID, "BATAL APPROVE", usUserApp.UserID, strRemarks)
                sqlTrans.Commit()
                bolResult = True
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        Return bolResult
    End Function

    ''' <summary>
    ''' Checks only the GL flag: no status, deleted or payment checks. The recalculation methods
    ''' call it directly, so they unapprove without the payment checks that the public Unapprove
    ''' applies.
    ''' </summary>
    Public Shared Sub Unapprove(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal strID As String, ByVal strRemarks As String)
        If DL.Receive.IsPostedGL(sqlCon, sqlTrans, strID) = True Then
            Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
        End If

        DL.Receive.Unapprove(sqlCon, sqlTrans, strID)
    End Sub

    ''' <summary>
    ''' Stores the supplied weights, deductions, rates and totals as given, without recomputing
    ''' them. Only the payment, fee-payment and GL checks guard it, not status or deleted state. The
    ''' history row carries empty remarks.
    ''' </summary>
    Public Shared Sub UpdatePriceAndQty(ByVal strID As String, ByVal decArrivalBrutto As Decimal, ByVal decArrivalTarra As Decimal, ByVal decArrivalDeduction As Decimal, ByVal decPercentageArrivalDeduction As Decimal, ByVal decArrivalDeductionOthers As Decimal, ByVal decPercentageArrivalDeductionOthers As Decimal, ByVal decArrivalFinalWeight As Decimal, ByVal decPrice As Decimal, ByVal decPPN As Decimal, ByVal decPPH As Decimal, ByVal decTotalDPP As Decimal, ByVal decTotalPPN As Decimal, ByVal decTotalPPH As Decimal)
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Dim sqlTrans As SqlClient.SqlTransaction = sqlCon.BeginTransaction
            Try
                If DL.Receive.IsAlreadyPayment(sqlCon, sqlTrans, strID) = True Then
                    Err.Raise(515, , "Data tidak dapat setup harga dan jumlah. Dikarenakan data telah dilanjutkan proses pembayaran")
                Else
                    If DL.Receive.IsAlreadyPaymentFee(sqlCon, sqlTrans, strID) = True Then
                        Err.Raise(515, , "Data tidak dapat setup harga dan jumlah. Dikarenakan data telah dilanjutkan proses pembayaran fee")
                    Else
                        If DL.Receive.IsPostedGL(sqlCon, sqlTrans, strID) = True Then
                            Err.Raise(515, , "Data tidak dapat setup harga dan jumlah. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                        End If
                    End If
                End If

                DL.Receive.UpdatePriceAndQty(sqlCon, sqlTrans, strID, decArrivalBrutto, decArrivalTarra, decArrivalDeduction, decPercentageArrivalDeduction, decArrivalDeductionOthers, decPercentageArrivalDeductionOthers, decArrivalFinalWeight, decPrice, decPPN, decPPH, decTotalDPP, decTotalPPN, decTotalPPH)
                SaveDataStatus(sqlCon, sqlTrans, strID, "SETUP HARGA DAN JUMLAH", usUserApp.UserID, "")
                sqlTrans.Commit()
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Re-runs Submit for every row that ListDataForCalculatePrice returns in the caller's
    ''' transaction, so totals follow the current price table. A posted row raises and leaves
    ''' earlier rows' changes pending for the caller to roll back.
    ''' </summary>
    Public Shared Sub ReCalculatePrice(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal intBPID As Integer, ByVal intItemID As Integer)
        Dim dt As DataTable = DL.Receive.ListDataForCalculatePrice(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom.Date, dtmDateTo.Date, intBPID, intItemID)
        For Each dr As DataRow In dt.Rows
            ' dr("ID") is passed as an Object and converted to the String parameter at the call.
            If DL.Receive.IsPostedGL(sqlCon, sqlTrans, dr("ID")) = True Then
                Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
            End If

            ' ApprovedBy is read from the row as it was listed, so the same test decides the
            ' re-approval at the end of the iteration.
            If dr("ApprovedBy") <> "" Then
                Unapprove(sqlCon, sqlTrans, dr("ID"), "")
            End If

            ' Unsubmit goes straight to the data layer, skipping the status guards and the history
            ' row of the public Unsubmit. Submit then recomputes price and fee and logs
            ' "RE-CALCULATE PRICE / FEE".
            DL.Receive.Unsubmit(sqlCon, sqlTrans, dr("ID"))
            Submit(sqlCon, sqlTrans, dr("ID"), "RE-CALCULATE PRICE / FEE")

            If dr("ApprovedBy") <> "" Then
                ' Re-approval skips the history row, because bolSetStatus is False.
                Approve(sqlCon, sqlTrans, dr("ID"), "", False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes its rows from ListDataForCalculateIncentive instead of the price query. The Submit
    ''' call still recomputes both price and fee totals for each row.
    ''' </summary>
    Public Shared Sub ReCalculateIncentive(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal intBPID As Integer, ByVal intItemID As Integer)
        Dim dt As DataTable = DL.Receive.ListDataForCalculateIncentive(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom.Date, dtmDateTo.Date, intBPID, intItemID)
        For Each dr As DataRow In dt.Rows
            If DL.Receive.IsPostedGL(sqlCon, sqlTrans, dr("ID")) = True Then
                Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
            End If

            ' As in ReCalculatePrice, only approved rows are unapproved and re-approved.
            If dr("ApprovedBy") <> "" Then
                Unapprove(sqlCon, sqlTrans, dr("ID"), "")
            End If
            ' Same data-layer unsubmit as in ReCalculatePrice, so no status guard or history row
            ' applies before the resubmit.
            DL.Receive.Unsubmit(sqlCon, sqlTrans, dr("ID"))
            Submit(sqlCon, sqlTrans, dr("ID"), "RE-CALCULATE PRICE / FEE")
            If dr("ApprovedBy") <> "" Then
                Approve(sqlCon, sqlTrans, dr("ID"), "", False)
            End If
        Next
    End Sub

    Public Shared Sub ReCalculatePrice(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal intItemID As Integer)
        ' Passes 0 as the partner filter. As in the overload taking a partner, only approved
        ' rows are unapproved and re-approved around the unsubmit and submit.
        Dim dt As DataTable = DL.Receive.ListDataForCalculatePrice(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom.Date, dtmDateTo.Date, 0, intItemID)
        ' As in the other recalculation methods, the first posted row raises. Rows already
        ' processed stay changed inside the caller's transaction until the caller commits or rolls
        ' back.
        For Each dr As DataRow In dt.Rows
            If DL.Receive.IsPostedGL(sqlCon, sqlTrans, dr("ID")) = True Then
                Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
            End If

            If dr("ApprovedBy") <> "" Then
                Unapprove(sqlCon, sqlTrans, dr("ID"), "")
            End If
            DL.Receive.Unsubmit(sqlCon, sqlTrans, dr("ID"))
            Submit(sqlCon, sqlTrans, dr("ID"), "RE-CALCULATE PRICE / FEE")
            If dr("ApprovedBy") <> "" Then
                Approve(sqlCon, sqlTrans, dr("ID"), "", False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Read-only fetch for the weighing slip, with no transaction.
    ''' </summary>
    Public Shared Function PrintSlipTimbangVer00(ByVal strID As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Receive.PrintSlipTimbangVer00(sqlCon, Nothing, strID)
        End Using
    End Function

    ''' <summary>
    ''' Returns the history rows that SaveDataStatus writes for one receive ID.
    ''' </summary>
    Public Shared Function ListDataStatus(ByVal strReceiveID As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Receive.ListDataStatus(sqlCon, Nothing, strReceiveID)
        End Using
    End Function

    ''' <summary>
    ''' The history ID is the receive ID, "-", and the next sequence number padded to at least three
    ''' digits. If GetMaxIDStatus returns 7, the new ID ends in "-008". Sequence 1000 prints as four
    ''' digits.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal strReceiveID As String, ByVal strStatus As String, ByVal strStatusBy As String, ByVal strRemarks As String)
        Dim strID As String = strReceiveID & "-" & Format(DL.Receive.GetMaxIDStatus(sqlCon, sqlTrans, strReceiveID) + 1, "000")

        Dim clsData As New VO.ReceiveStatus
        clsData.ID = strID
        clsData.ReceiveID = strReceiveID
        clsData.Status = strStatus
        clsData.StatusBy = strStatusBy
        clsData.Remarks = strRemarks
        DL.Receive.SaveDataStatus(sqlCon, sqlTrans, clsData)
    End Sub

    ''' <summary>
    ''' This and the following sync helpers add no checks and no ServerDefault call. They run on the
    ''' caller's connection and transaction.
    ''' </summary>
    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        Return DL.Receive.CollectDataForPost(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, enumSyncType)
    End Function

    Public Shared Function CollectDataStatusForPost(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        Return DL.Receive.CollectDataStatusForPost(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, enumSyncType)
    End Function

    ''' <summary>
    ''' Delegates the range delete to the data layer with the caller's program, company and dates.
    ''' </summary>
    Public Shared Sub DeleteDataAllIsNotEditHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date)
        DL.Receive.DeleteDataAllIsNotEditHO(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
    End Sub

    ''' <summary>
    ''' Replaces the local record and its whole history with the incoming copy. History rows are
    ''' deleted first, then the record, then the record and each history entry are inserted. A
    ''' record flagged by IsEditHO is left untouched.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal clsData As VO.Receive)
        If DL.Receive.IsEditHO(sqlCon, sqlTrans, clsData.ID) = False Then
            DL.Receive.DeleteDataStatus(sqlCon, sqlTrans, clsData.ID)
            DL.Receive.DeleteDataPure(sqlCon, sqlTrans, clsData.ID)
            DL.Receive.SaveDataAll(sqlCon, sqlTrans, clsData)

            For Each clsStatus As VO.ReceiveStatus In clsData.StatusHistory
                DL.Receive.SaveDataAllStatus(sqlCon, sqlTrans, clsStatus)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Single-record form. The overload below sets the same flag for a program, company and date
    ''' range.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal strID As String, ByVal bolValue As Boolean)
        DL.Receive.SetIsPostedHO(sqlCon, sqlTrans, strID, bolValue)
    End Sub

    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolValue As Boolean)
        DL.Receive.SetIsPostedHO(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, bolValue)
    End Sub

    ''' <summary>
    ''' Sets the flag for the whole date range in one call, without any guards.
    ''' </summary>
    Public Shared Sub SetIsEditHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolValue As Boolean)
        DL.Receive.SetIsEditHO(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, bolValue)
    End Sub

    ''' <summary>
    ''' Fails fast when any of the three posting accounts is 0, before reading data. Only the first
    ''' missing account is reported.
    ''' </summary>
    Public Shared Sub GenerateJournal(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal strGenerateID As String)
        If usUserApp.JournalPost.CoAofPurchaseTax = 0 Then
            Err.Raise(515, , "Setup Akun Pajak Pembelian terlebih dahulu")
        ElseIf usUserApp.JournalPost.CoAofPurchaseTaxPPH = 0 Then
            Err.Raise(515, , "Setup Akun PPh Pembelian terlebih dahulu")
        ElseIf usUserApp.JournalPost.CoAofAccountPayable = 0 Then
            Err.Raise(515, , "Setup Akun Hutang Usaha terlebih dahulu")
        End If

        ' Any row returned for the period blocks generation of every date in that period.
        Dim dtOutstandingApprove As DataTable = DL.Receive.ListDataOutstandingApprove(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        If dtOutstandingApprove.Rows.Count > 0 Then
            Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan terdapat data yang belum disetujui untuk periode yang dipilih")
        End If

        Dim dt As DataTable = DL.Receive.ListDataOutstandingGenerateJournalVer00(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)

        ' A row with account 0 has no purchase account.
        Dim adrInvalid() As DataRow = dt.Select("CoAIDReceive=0")
        If adrInvalid.Count > 0 Then
            Dim strResult As String = ""
            ' The names come from ListDataInvalidCoAIDReceive, called without the period. They
            ' therefore list what that query returns, not only the items in the refused rows.
            Dim dtR As DataTable = DL.Item.ListDataInvalidCoAIDReceive(sqlCon, sqlTrans)
            For i As Integer = 0 To dtR.Rows.Count - 1
                strResult += dtR.Rows(i)("Name") & ", "
            Next
            ' Removes the trailing ", ". If the query returns no names, the message is raised with
            ' an empty name list.
            If strResult.Trim <> "" Then
                strResult = strResult.Substring(0, strResult.Length - 2)
            End If
            Err.Raise(515, , "Setup Akun Pembelian untuk Barang " & strResult & " terlebih dahulu")
        End If

        Dim clsDS As New DataSetHelper
        ' One grouped table holds the distinct dates and another the distinct account ID and name
        ' pairs. The loops below cross them, one journal per date.
        Dim dtDate As DataTable = clsDS.SelectGroupByInto("GroupTransactionDate", dt, "TransactionDate", "", "TransactionDate")
        Dim dtCoA As DataTable = clsDS.SelectGroupByInto("GroupCoAIDReceive", dt, "CoAIDReceive, CoANameReceive", "", "CoAIDReceive, CoANameReceive")
        For Each drDate As DataRow In dtDate.Rows
            Dim decTotalDebitAll As Decimal = 0
            Dim decTotalCreditAll As Decimal = 0
            Dim clsJournalDet As New List(Of VO.JournalDet)

            For Each drCoA As DataRow In dtCoA.Rows
                Dim decTotalDebit As Decimal = 0
                Dim decTotalCredit As Decimal = 0
                Dim decTotalDPP As Decimal = 0
                Dim decTotalPPN As Decimal = 0
                Dim decTotalPPH As Decimal = 0
                Dim decTotalRoundingManual As Decimal = 0
                Dim decTotalDPPFee As Decimal = 0
                Dim decTotalPPNFee As Decimal = 0
                Dim decTotalPPHFee As Decimal = 0
                Dim decTotalRoundingManualFee As Decimal = 0

                ' Because the account list spans all dates, some date and account pairs select no
                ' rows. Their sums stay zero and the dr.Count test skips their lines.
                Dim dr() As DataRow = dt.Select("TransactionDate='" & drDate("TransactionDate") & "' AND CoAIDReceive=" & drCoA("CoAIDReceive"))
                For Each drJurnal As DataRow In dr
                    'TOTAL HARGA
                    decTotalDPP += drJurnal("TotalDPP")
                    decTotalPPN += drJurnal("TotalPPN")
                    decTotalPPH += drJurnal("TotalPPH")
                    decTotalRoundingManual += drJurnal("RoundingManual")
                    decTotalDPPFee += drJurnal("TotalDPPFee")
                    decTotalPPNFee += drJurnal("TotalPPNFee")
                    decTotalPPHFee += drJurnal("TotalPPHFee")
                    decTotalRoundingManualFee += drJurnal("RoundingManualFee")
                Next
                ' decTotalDebit is the purchase amount owed for this account: DPP plus PPN minus
                ' PPH plus manual rounding. decTotalCredit is the same figure for the fee columns,
                ' not a credit total.
                decTotalDebit = decTotalDPP + decTotalPPN - decTotalPPH + decTotalRoundingManual
                decTotalCredit = decTotalDPPFee + decTotalPPNFee - decTotalPPHFee + decTotalRoundingManualFee

                decTotalDebitAll += decTotalDebit
                decTotalCreditAll += decTotalCredit

                ' The lines balance. With DPP 1,000,000, PPN 110,000, PPH 2,500 and no fee or
                ' rounding, the debits are 1,000,000 and 110,000, and the credits are 1,107,500
                ' payable and 2,500 PPH. Both sides total 1,110,000.
                If dr.Count > 0 Then
                    Dim strRemarks As String = drCoA("CoANameReceive") & " - " & Format(drDate("TransactionDate"), "dd/MM/yyyy")
                    'JURNAL DEBIT HARGA
                    clsJournalDet.Add(New VO.JournalDet With {.CoAID = drCoA("CoAIDReceive"), .DebitAmount = decTotalDPP + decTotalRoundingManual + decTotalDPPFee + decTotalRoundingManualFee, .CreditAmount = 0, .Remarks = strRemarks, .GroupID = drCoA("CoAIDReceive")})

                    ' The tax line is added only when either PPN sum is positive. The PPH credit
                    ' below follows the same rule.
                    If decTotalPPN > 0 Or decTotalPPNFee > 0 Then
                        'JURNAL DEBIT PPN
                        clsJournalDet.Add(New VO.JournalDet With {.CoAID = usUserApp.JournalPost.CoAofPurchaseTax, .DebitAmount = decTotalPPN + decTotalPPNFee, .CreditAmount = 0, .Remarks = strRemarks, .GroupID = drCoA("CoAIDReceive")})
                    End If

                    'JURNAL CREDIT HUTANG USAHA
                    clsJournalDet.Add(New VO.JournalDet With {.CoAID = usUserApp.JournalPost.CoAofAccountPayable, .DebitAmount = 0, .CreditAmount = decTotalDebit + decTotalCredit, .Remarks = "PPN " & strRemarks, .GroupID = drCoA("CoAIDReceive")})

                    If decTotalPPH > 0 Or decTotalPPHFee > 0 Then
                        'JURNAL CREDIT HUTANG USAHA
                        clsJournalDet.Add(New VO.JournalDet With {.CoAID = usUserApp.JournalPost.CoAofPurchaseTaxPPH, .DebitAmount = 0, .CreditAmount = decTotalPPH + decTotalPPHFee, .Remarks = "PPH " & strRemarks, .GroupID = drCoA("CoAIDReceive")})
                    End If
                End If
            Next

            ' A date whose purchase and fee totals are both zero gets no journal, and its rows are
            ' not flagged as posted.
            If decTotalDebitAll > 0 Or decTotalCreditAll > 0 Then
                Dim clsJournal As New VO.Journal
                clsJournal.ProgramID = intProgramID
                clsJournal.CompanyID = intCompanyID
                ' The journal is passed to Journal.SaveData as new, with an empty ID and number.
                clsJournal.ID = ""
                clsJournal.JournalNo = ""
                clsJournal.ReferencesID = strGenerateID
                clsJournal.JournalDate = drDate("TransactionDate")
                clsJournal.TotalAmount = decTotalDebitAll + decTotalCreditAll
                clsJournal.IsAutoGenerate = True
                clsJournal.StatusID = 3
                clsJournal.Remarks = "PEMBELIAN  - " & Format(drDate("TransactionDate"), "dd/MM/yyyy")
                clsJournal.LogBy = usUserApp.UserID
                clsJournal.Initial = ""
                clsJournal.Detail = clsJournalDet
                clsJournal.Save = Save.Action.SaveAndSubmit
                ' The journal is saved with submit and then approved in the caller's transaction.
                ' The returned ID is stamped on every receive row of that date.
                Dim strNewID As String = Journal.SaveData(sqlCon, sqlTrans, True, clsJournal)
                Journal.Approve(sqlCon, sqlTrans, strNewID, "")
                ' The from and to dates are both this date, so only this date's rows get the
                ' journal ID and the posted flag.
                DL.Receive.UpdateJournalID(sqlCon, sqlTrans, intProgramID, intCompanyID, drDate("TransactionDate"), drDate("TransactionDate"), strNewID)

                'SET HAS POSTED GL
                DL.Receive.SetIsPostedGL(sqlCon, sqlTrans, intProgramID, intCompanyID, drDate("TransactionDate"), drDate("TransactionDate"), True, usUserApp.UserID, Now)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same checks, grouping and per-date posting as GenerateJournal, but only the purchase columns
    ''' are summed: fee DPP, fee taxes and fee rounding are left out of every line.
    ''' </summary>
    Public Shared Sub GenerateJournalVer2(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal strGenerateID As String)
        If usUserApp.JournalPost.CoAofPurchaseTax = 0 Then
            Err.Raise(515, , "Setup Akun Pajak Pembelian terlebih dahulu")
        ElseIf usUserApp.JournalPost.CoAofPurchaseTaxPPH = 0 Then
            Err.Raise(515, , "Setup Akun PPh Pembelian terlebih dahulu")
        ElseIf usUserApp.JournalPost.CoAofAccountPayable = 0 Then
            Err.Raise(515, , "Setup Akun Hutang Usaha terlebih dahulu")
        End If

        Dim dtOutstandingApprove As DataTable = DL.Receive.ListDataOutstandingApprove(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        If dtOutstandingApprove.Rows.Count > 0 Then
            Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan terdapat data yang belum disetujui untuk periode yang dipilih")
        End If

        Dim dt As DataTable = DL.Receive.ListDataOutstandingGenerateJournalVer00(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)

        Dim adrInvalid() As DataRow = dt.Select("CoAIDReceive=0")
        If adrInvalid.Count > 0 Then
            Dim strResult As String = ""
            Dim dtR As DataTable = DL.Item.ListDataInvalidCoAIDReceive(sqlCon, sqlTrans)
            For i As Integer = 0 To dtR.Rows.Count - 1
                strResult += dtR.Rows(i)("Name") & ", "
            Next
            If strResult.Trim <> "" Then
                strResult = strResult.Substring(0, strResult.Length - 2)
            End If
            Err.Raise(515, , "Setup Akun Pembelian untuk Barang " & strResult & " terlebih dahulu")
        End If

        Dim clsDS As New DataSetHelper
        Dim dtDate As DataTable = clsDS.SelectGroupByInto("GroupTransactionDate", dt, "TransactionDate", "", "TransactionDate")
        Dim dtCoA As DataTable = clsDS.SelectGroupByInto("GroupCoAIDReceive", dt, "CoAIDReceive, CoANameReceive", "", "CoAIDReceive, CoANameReceive")
        For Each drDate As DataRow In dtDate.Rows
            Dim decTotalAll As Decimal = 0
            Dim clsJournalDet As New List(Of VO.JournalDet)

            For Each drCoA As DataRow In dtCoA.Rows
                Dim decTotal As Decimal = 0
                Dim decTotalDPP As Decimal = 0
                Dim decTotalPPN As Decimal = 0
                Dim decTotalPPH As Decimal = 0
                Dim decTotalRoundingManual As Decimal = 0

                Dim dr() As DataRow = dt.Select("TransactionDate='" & drDate("TransactionDate") & "' AND CoAIDReceive=" & drCoA("CoAIDReceive"))
                For Each drJurnal As DataRow In dr
                    'TOTAL HARGA
                    decTotalDPP += drJurnal("TotalDPP")
                    decTotalPPN += drJurnal("TotalPPN")
                    decTotalPPH += drJurnal("TotalPPH")
                    decTotalRoundingManual += drJurnal("RoundingManual")
                Next
                ' With DPP 500,000, PPN 55,000, PPH 1,250 and rounding 0, decTotal is 553,750. The
                ' lines are a 500,000 debit, a 55,000 PPN debit, a 553,750 payable credit and a
                ' 1,250 PPH credit.
                decTotal = decTotalDPP + decTotalPPN - decTotalPPH + decTotalRoundingManual

                decTotalAll += decTotal

                If dr.Count > 0 Then
                    Dim strRemarks As String = drCoA("CoANameReceive") & " - " & Format(drDate("TransactionDate"), "dd/MM/yyyy")
                    'JURNAL DEBIT HARGA
                    clsJournalDet.Add(New VO.JournalDet With {.CoAID = drCoA("CoAIDReceive"), .DebitAmount = decTotalDPP + decTotalRoundingManual, .CreditAmount = 0, .Remarks = strRemarks, .GroupID = drCoA("CoAIDReceive")})

                    If decTotalPPN > 0 Then
                        'JURNAL DEBIT PPN
                        clsJournalDet.Add(New VO.JournalDet With {.CoAID = usUserApp.JournalPost.CoAofPurchaseTax, .DebitAmount = decTotalPPN, .CreditAmount = 0, .Remarks = strRemarks, .GroupID = drCoA("CoAIDReceive")})
                    End If

                    'JURNAL CREDIT HUTANG USAHA
                    clsJournalDet.Add(New VO.JournalDet With {.CoAID = usUserApp.JournalPost.CoAofAccountPayable, .DebitAmount = 0, .CreditAmount = decTotal, .Remarks = "PPN " & strRemarks, .GroupID = drCoA("CoAIDReceive")})

                    If decTotalPPH > 0 Then
                        'JURNAL CREDIT HUTANG USAHA
                        clsJournalDet.Add(New VO.JournalDet With {.CoAID = usUserApp.JournalPost.CoAofPurchaseTaxPPH, .DebitAmount = 0, .CreditAmount = decTotalPPH, .Remarks = "PPH " & strRemarks, .GroupID = drCoA("CoAIDReceive")})
                    End If
                End If
            Next

            ' Unlike GenerateJournal, the journal is created only when the net purchase total is
            ' positive. A date netting to zero or below is neither journaled nor flagged as
            ' posted.
            If decTotalAll > 0 Then
                Dim clsJournal As New VO.Journal
                clsJournal.ProgramID = intProgramID
                clsJournal.CompanyID = intCompanyID
                clsJournal.ID = ""
                clsJournal.JournalNo = ""
                clsJournal.ReferencesID = strGenerateID
                clsJournal.JournalDate = drDate("TransactionDate")
                clsJournal.TotalAmount = decTotalAll
                clsJournal.IsAutoGenerate = True
                clsJournal.StatusID = 3
                clsJournal.Remarks = "PEMBELIAN  - " & Format(drDate("TransactionDate"), "dd/MM/yyyy")
                clsJournal.LogBy = usUserApp.UserID
                clsJournal.Initial = ""
                clsJournal.Detail = clsJournalDet
                clsJournal.Save = Save.Action.SaveAndSubmit
                Dim strNewID As String = Journal.SaveData(sqlCon, sqlTrans, True, clsJournal)
                Journal.Approve(sqlCon, sqlTrans, strNewID, "")
                DL.Receive.UpdateJournalID(sqlCon, sqlTrans, intProgramID, intCompanyID, drDate("TransactionDate"), drDate("TransactionDate"), strNewID)

                'SET HAS POSTED GL
                DL.Receive.SetIsPostedGL(sqlCon, sqlTrans, intProgramID, intCompanyID, drDate("TransactionDate"), drDate("TransactionDate"), True, usUserApp.UserID, Now)
            End If
        Next

    End Sub
End Class
End Namespace
