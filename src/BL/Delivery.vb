' Runs the business rules for delivery documents. Each public entry point opens its own
' connection. The ones that write also begin a transaction, check the record's current status
' through DL.Delivery, do the write, add a status-history row through SaveDataStatus, and then
' either commit, or roll back and rethrow. Overloads that take sqlCon and sqlTrans let several
' steps share one outer transaction: SaveData calls Submit that way, and the sync and journal
' routines run entirely inside a transaction the caller owns. Status rules allow editing only
' before submit, approve only from neither DRAFT nor APPROVED, and unapprove only while nothing
' has been paid or posted to the general ledger. GenerateJournal turns a period's approved
' deliveries into one approved journal per transaction date. Rule violations are raised with
' Err.Raise code 515 and a message for the user.
Imports System.Data.SqlClient
Imports ERPSLib.DL
Imports ERPSLib.VO
Imports ERPSLib.UI

Namespace BL
    ''' <summary>
    ''' Every member is Shared, so callers use the class directly and no instance state is carried
    ''' between calls.
    ''' </summary>
    Public Class Delivery
        ''' <summary>
        ''' The DeleteData parameter and the GenerateJournal local that are also named strRemarks
        ''' shadow this property, so neither method reads or writes it.
        ''' </summary>
        Private Shared Property strRemarks As String
        ''' <summary>
        ''' Read-only listing for a program, company, date range and status. It passes Nothing as
        ''' the transaction, and the Using block disposes the connection once the DataTable is
        ''' returned.
        ''' </summary>
        Public Shared Function ListData(intProgramID As Integer,
                                        intCompanyID As Integer,
                                        dtmDateFrom As Date,
                                        dtmDateTo As Date,
                                        intStatusID As Integer) As DataTable
            ServerDefault()
            Using sqlCon = SQL.OpenConnection
                Return DL.Delivery.ListData(sqlCon,
                                            Nothing,
                                            intProgramID,
                                            intCompanyID,
                                            dtmDateFrom,
                                            dtmDateTo,
                                            intStatusID)
            End Using
        End Function
        ''' <summary>
        ''' Builds the next delivery number inside the caller's transaction, so the max-ID lookup
        ''' and the later insert happen in the same unit of work. The sequence restarts for each
        ''' combination of date, company and program because all three are part of the prefix.
        ''' </summary>
        Public Shared Function GetNewID(ByRef sqlCon As SqlConnection,
                                        ByRef sqlTrans As SqlTransaction,
                                        dtmTransDate As Date,
                                        intCompanyID As Integer,
                                        intProgramID As Integer) As String
            Dim strID As String
            Dim strPrefix As String
            Dim intMaxID As Integer
            ' The company detail supplies the CompanyInitial that is embedded in the prefix.
            Dim clsCompany As VO.Company = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)

            ' The prefix is "SD", the date as yyyyMMdd, the company initial and the program ID
            ' padded to two digits, joined by dashes. For initial ABC and program 3 this gives
            ' SD<yyyyMMdd>-ABC-03-.
            strPrefix = "SD" & Format(dtmTransDate, "yyyyMMdd") & "-" & clsCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-"
            ' The next number is one past the highest number already stored under this exact
            ' prefix.
            intMaxID = DL.Delivery.GetMaxID(sqlCon, sqlTrans, strPrefix) + 1
            ' The counter is padded to four digits. If the current max is 41, the ID ends in
            ' -0042. Past 9999 the "0000" format simply widens to five digits.
            strID = strPrefix & Format(intMaxID, "0000")

            Return strID
        End Function
        ''' <summary>
        ''' Lists deliveries still outstanding for a company, program, business partner and strSCID,
        ''' using its own connection and no transaction.
        ''' </summary>
        Public Shared Function ListDataOutstanding(intCompanyID As Integer,
                                                   intProgramID As Integer,
                                                   intBPID As Integer,
                                                   strSCID As String) As DataTable
            ServerDefault()
            Using sqlCon = SQL.OpenConnection
                Return DL.Delivery.ListDataOutstanding(sqlCon,
                                                     Nothing,
                                                     intCompanyID,
                                                     intProgramID,
                                                     intBPID,
                                                     strSCID)
            End Using
        End Function
        ''' <summary>
        ''' Same as ListDataOutstanding but for the transporter side, and without the strSCID
        ''' filter.
        ''' </summary>
        Public Shared Function ListDataOutstandingTransporter(intCompanyID As Integer,
                                                              intProgramID As Integer,
                                                              intBPID As Integer) As DataTable
            ServerDefault()
            Using sqlCon = SQL.OpenConnection
                Return DL.Delivery.ListDataOutstandingTransporter(sqlCon,
                                                               Nothing,
                                                               intCompanyID,
                                                               intProgramID,
                                                               intBPID)
            End Using
        End Function
        ''' <summary>
        ''' Creates or updates a delivery in one transaction. It assigns the ID when the record is
        ''' new, rejects the save if the record is submitted, approved or deleted or if the number
        ''' is a duplicate, then writes the record, logs BARU or EDIT, optionally submits, and
        ''' recalculates the sales-contract usage. It returns the delivery number.
        ''' </summary>
        Public Shared Function SaveData(bolNew As Boolean, clsData As VO.Delivery) As String
            Dim intCurrentStatusID As Integer
            ServerDefault()
            Using sqlCon = SQL.OpenConnection()
                Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction

                Try
                    'check data 
                    If bolNew Then
                        ' The ID date comes from CheckInDate. The delivery number is set equal to
                        ' the generated ID, so new records always have matching ID and number.
                        clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.CheckInDate, clsData.CompanyID, clsData.ProgramID)
                        clsData.DeliveryNumber = clsData.ID
                    End If
                    ' The status is read inside the transaction, so the check sees the same state
                    ' that the write will change.
                    intCurrentStatusID = DL.Delivery.GetStatusID(sqlCon, sqlTrans, clsData.ID)
                    ' Submitted and approved records are locked against editing. They must be
                    ' unsubmitted or unapproved first.
                    If intCurrentStatusID = DocStatus.enuStatus.APPROVED Then
                        Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di approve")
                    ElseIf intCurrentStatusID = DocStatus.enuStatus.SUBMIT Then
                        Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di submit")
                    Else
                        ' A record already flagged as deleted cannot be saved again.
                        If DL.Delivery.IsDeleted(sqlCon, sqlTrans, clsData.ID) Then
                            Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data sudah pernah dihapus")
                        Else
                            ' Both the delivery number and the record's own ID are passed to the
                            ' duplicate check.
                            If DL.Delivery.DataExists(sqlCon, sqlTrans, clsData.DeliveryNumber, clsData.ID) Then
                                Err.Raise(515, , "Tidak dapat disimpan. Nomor " & clsData.DeliveryNumber & " sudah ada.")
                            End If
                        End If
                    End If
                    ' The stored copy is captured before the overwrite so that its previous
                    ' SCDetailID is still known after the save.
                    Dim clsOldData As VO.Delivery = Nothing
                    If Not bolNew Then clsOldData = DL.Delivery.GetDetail(sqlCon, sqlTrans, clsData.ID)
                    'save data
                    DL.Delivery.SaveData(sqlCon, sqlTrans, bolNew, clsData)
                    'save status
                    SaveDataStatus(sqlCon, sqlTrans, clsData.ID, IIf(bolNew, "BARU", "EDIT"), usUserApp.UserID, clsData.Remarks)
                    'submit
                    If clsData.Save = Save.Action.SaveAndSubmit Then
                        ' Uses the transaction-bound Submit overload. Its status checks run
                        ' against the just-saved state, and any failure there rolls back the save
                        ' as well.
                        Submit(sqlCon, sqlTrans, clsData.ID, clsData.Remarks)
                    End If
                    ' Recalculates the delivery total used on the sales-contract detail the record
                    ' now points to.
                    DL.SalesContract.CalculateDeliveryTotalUsed(sqlCon, sqlTrans, clsData.SCDetailID)
                    ' When an edit moves the delivery to another contract detail, for example from
                    ' 7 to 9, the old detail is recalculated too so that it no longer carries this
                    ' delivery's usage.
                    If clsOldData IsNot Nothing AndAlso clsOldData.SCDetailID <> clsData.SCDetailID Then
                        DL.SalesContract.CalculateDeliveryTotalUsed(sqlCon, sqlTrans, clsOldData.SCDetailID)
                    End If
                    sqlTrans.Commit()
                Catch ex As Exception
                    ' Any raised rule or database error undoes every step above, including the ID
                    ' assignment and the status log, before the exception propagates.
                    sqlTrans.Rollback()
                    Throw ex
                End Try
            End Using
            ' For a new record this is the ID generated above, because DeliveryNumber was set
            ' equal to it.
            Return clsData.DeliveryNumber
        End Function
        ''' <summary>
        ''' Reads one delivery by ID on its own connection, without a transaction.
        ''' </summary>
        Public Shared Function GetDetail(strID As String) As VO.Delivery
            Dim clsData As VO.Delivery
            ServerDefault()
            Using sqlCon = SQL.OpenConnection
                clsData = DL.Delivery.GetDetail(sqlCon,
                                                Nothing,
                                                strID)
            End Using
            Return clsData
        End Function
        ''' <summary>
        ''' Deletes a delivery. With bolIsPure False it is a flagged delete that is blocked for
        ''' submitted, approved or already-deleted records. With bolIsPure True every status check
        ''' is skipped, and afterwards the row and its whole status history are physically removed.
        ''' </summary>
        Public Shared Sub DeleteData(strID As String, strRemarks As String, bolIsPure As Boolean)
            Dim intCurrentStatusID As Integer
            ServerDefault()
            Using sqlCon = SQL.OpenConnection()
                Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction

                Try
                    'check data
                    intCurrentStatusID = DL.Delivery.GetStatusID(sqlCon, sqlTrans, strID)

                    ' Each rule is bypassed when bolIsPure is True, so a pure delete goes ahead
                    ' whatever the status.
                    If intCurrentStatusID = DocStatus.enuStatus.SUBMIT And Not bolIsPure Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah di submit")
                    ElseIf intCurrentStatusID = DocStatus.enuStatus.APPROVED And Not bolIsPure Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah di Approve")
                    Else
                        If DL.Delivery.IsDeleted(sqlCon, sqlTrans, strID) And Not bolIsPure Then
                            Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data sudah pernah dihapus")
                        End If
                    End If
                    ' The detail is read before deleting so that its SCDetailID is still available
                    ' for the contract recalculation.
                    Dim clsData As VO.Delivery = DL.Delivery.GetDetail(sqlCon, sqlTrans, strID)
                    'delete data
                    DL.Delivery.DeleteData(sqlCon, sqlTrans, strID)
                    'save data status
                    SaveDataStatus(sqlCon, sqlTrans, strID, "HAPUS", usUserApp.UserID, strRemarks)
                    ' The contract detail is recalculated after the delete, inside the same
                    ' transaction.
                    DL.SalesContract.CalculateDeliveryTotalUsed(sqlCon, sqlTrans, clsData.SCDetailID)
                    ' The pure removal runs after SaveDataStatus, so DeleteDataStatus also erases
                    ' the HAPUS row that was just logged.
                    If bolIsPure Then
                        DL.Delivery.DeleteDataPure(sqlCon, sqlTrans, strID)
                        DL.Delivery.DeleteDataStatus(sqlCon, sqlTrans, strID)
                    End If
                    sqlTrans.Commit()
                Catch ex As Exception
                    sqlTrans.Rollback()
                    Throw ex
                End Try
            End Using
        End Sub
        ''' <summary>
        ''' Sets the needs-update flag on several deliveries in one transaction and logs BUKA AKSES
        ''' EDIT for each. If any ID fails a check, the whole batch rolls back, including IDs
        ''' already processed earlier in the loop.
        ''' </summary>
        Public Shared Sub SetIsNeedUpdate(strAllID As List(Of String),
                                          strRemarks As String)
            Dim intCurrentStatusID As Integer
            ServerDefault()
            Using sqlCon = SQL.OpenConnection()
                Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction

                Try
                    'check data
                    For Each strID As String In strAllID
                        ' Only SUBMIT status and the deleted flag are checked here, and each ID is
                        ' checked just before it is flagged.
                        intCurrentStatusID = DL.Delivery.GetStatusID(sqlCon, sqlTrans, strID)
                        If intCurrentStatusID = DocStatus.enuStatus.SUBMIT Then
                            Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah di submit")
                        Else
                            If DL.Delivery.IsDeleted(sqlCon, sqlTrans, strID) Then
                                Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data sudah pernah dihapus")
                            End If
                        End If
                        'save data
                        DL.Delivery.SetIsNeedUpdate(sqlCon, sqlTrans, strID, True)
                        'save data status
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
        ''' Standalone submit. It wraps the transaction-bound overload in its own connection and
        ''' transaction, and returns True only after the commit succeeds.
        ''' </summary>
        Public Shared Function Submit(strID As String, strRemarks As String) As Boolean
            Dim bolResult As Boolean = False
            ServerDefault()
            Using sqlCon = SQL.OpenConnection()
                Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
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
        ''' Submits inside the caller's transaction. It is rejected when the record is already
        ''' SUBMIT or APPROVED or is flagged deleted. Otherwise it changes the status and logs
        ''' SUBMIT. SaveData and the public Submit both call this overload, so both apply the same
        ''' rules.
        ''' </summary>
        Public Shared Sub Submit(ByRef sqlCon As SqlConnection,
                                 ByRef sqlTrans As SqlTransaction,
                                 strID As String,
                                 strRemarks As String)
            Dim bolResult As Boolean = False
            Dim intCurrentStatusID As Integer

            intCurrentStatusID = DL.Delivery.GetStatusID(sqlCon, sqlTrans, strID)
            If intCurrentStatusID = DocStatus.enuStatus.SUBMIT Then
                Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan status data telah SUBMIT")
            ElseIf intCurrentStatusID = DocStatus.enuStatus.APPROVED Then
                Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan status data telah APPROVED")
            ElseIf DL.Delivery.IsDeleted(sqlCon, sqlTrans, strID) Then
                Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan data telah dihapus")
            End If
            ' This runs only when no Err.Raise above fired, because Err.Raise throws and leaves
            ' the method.
            DL.Delivery.Submit(sqlCon, sqlTrans, strID)
            'save data status
            SaveDataStatus(sqlCon, sqlTrans, strID, "SUBMIT", usUserApp.UserID, strRemarks)

        End Sub
        ''' <summary>
        ''' Reverses a submit. DRAFT records, APPROVED records (which must be unapproved first) and
        ''' deleted records are rejected. The result is True only after the commit succeeds.
        ''' </summary>
        Public Shared Function Unsubmit(strID As String, strRemarks As String) As Boolean
            Dim bolResult As Boolean = False
            Dim intCurrentStatusID As Integer
            ServerDefault()
            Using sqlCon = SQL.OpenConnection()
                Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction

                Try
                    'check data
                    intCurrentStatusID = DL.Delivery.GetStatusID(sqlCon, sqlTrans, strID)
                    If intCurrentStatusID = DocStatus.enuStatus.DRAFT Then
                        Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan status data telah DRAFT")
                    ElseIf intCurrentStatusID = DocStatus.enuStatus.APPROVED Then
                        Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan status data telah APPROVED")
                    ElseIf DL.Delivery.IsDeleted(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan data telah dihapus")
                    End If
                    'unsubmit
                    DL.Delivery.Unsubmit(sqlCon, sqlTrans, strID)
                    'save data status
                    SaveDataStatus(sqlCon, sqlTrans, strID, "BATAL SUBMIT", usUserApp.UserID, strRemarks)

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
        ''' Approves a record that is neither DRAFT nor already APPROVED and is not deleted, then
        ''' logs APPROVE in the same transaction.
        ''' </summary>
        Public Shared Function Approve(strID As String, strRemarks As String) As Boolean
            Dim bolResult As Boolean = False
            Dim intCurrentStatusID As Integer
            ServerDefault()
            Using sqlCon = SQL.OpenConnection()
                Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction

                Try
                    'check data
                    intCurrentStatusID = DL.Delivery.GetStatusID(sqlCon, sqlTrans, strID)
                    If intCurrentStatusID = DocStatus.enuStatus.DRAFT Then
                        Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan status data masih DRAFT")
                    ElseIf intCurrentStatusID = DocStatus.enuStatus.APPROVED Then
                        Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan status data telah APPROVED")
                    ElseIf DL.Delivery.IsDeleted(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan data telah dihapus")
                    End If
                    'approve
                    DL.Delivery.Approve(sqlCon, sqlTrans, strID)
                    'save data status
                    SaveDataStatus(sqlCon, sqlTrans, strID, "APPROVE", usUserApp.UserID, strRemarks)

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
        ''' Reverses an approval. It loads the full detail instead of just the status because the
        ''' payment totals and the GL-posted flag are also needed. The first matching condition in
        ''' the chain decides the message shown.
        ''' </summary>
        Public Shared Function Unapprove(strID As String, strRemarks As String) As Boolean
            Dim bolResult As Boolean = False
            ServerDefault()
            Using sqlCon = SQL.OpenConnection()
                Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
                Try
                    Dim clsData As VO.Delivery = DL.Delivery.GetDetail(sqlCon, sqlTrans, strID)
                    'check data
                    If clsData.StatusID = DocStatus.enuStatus.DRAFT Then
                        Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan status data masih DRAFT")
                    ElseIf clsData.StatusID = DocStatus.enuStatus.SUBMIT Then
                        Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan status data telah SUBMIT")
                    ElseIf clsData.IsDeleted Then
                        Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dihapus")
                    ElseIf clsData.TotalDownPayment + clsData.TotalPayment > 0 Then
                        Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dilanjutkan proses pembayaran")
                    ElseIf clsData.TotalDownPaymentTransporter + clsData.TotalPaymentTransporter > 0 Then
                        Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dilanjutkan proses pembayaran transporter")
                    ElseIf clsData.IsPostedGL Then
                        Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dilanjutkan proses generate jurnal")
                    End If
                    'unapprove
                    DL.Delivery.Unapprove(sqlCon, sqlTrans, strID)
                    'save data status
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
        ''' Returns the data for the delivery slip print of one record, read on its own connection
        ''' with no transaction.
        ''' </summary>
        Public Shared Function PrintBonPengirimanVer00(strID As String) As DataTable
            ServerDefault()
            Using sqlCon = SQL.OpenConnection
                Return DL.Delivery.PrintBonPengirimanVer00(sqlCon, Nothing, strID)
            End Using
        End Function
        ''' <summary>
        ''' Changes the deduction on an approved, unpaid, unposted delivery. The guards are the same
        ''' as in Unapprove, but they are checked against the stored copy (clsCurrentData), while
        ''' the new values come from the caller's clsData.
        ''' </summary>
        Public Shared Function UpdateDeduction(clsData As VO.Delivery) As Boolean
            Dim bolResult As Boolean = False
            ServerDefault()
            Using sqlCon = SQL.OpenConnection()
                Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
                Try
                    Dim clsCurrentData As VO.Delivery = DL.Delivery.GetDetail(sqlCon, sqlTrans, clsData.ID)
                    'check data
                    If clsCurrentData.StatusID = DocStatus.enuStatus.DRAFT Then
                        Err.Raise(515, , "Data tidak dapat di proses. Dikarenakan status data masih DRAFT")
                    ElseIf clsCurrentData.StatusID = DocStatus.enuStatus.SUBMIT Then
                        Err.Raise(515, , "Data tidak dapat di proses. Dikarenakan status data telah SUBMIT")
                    ElseIf clsCurrentData.IsDeleted Then
                        Err.Raise(515, , "Data tidak dapat di proses. Dikarenakan data telah dihapus")
                    ElseIf clsCurrentData.TotalDownPayment + clsCurrentData.TotalPayment > 0 Then
                        Err.Raise(515, , "Data tidak dapat di proses. Dikarenakan data telah dilanjutkan proses pembayaran")
                    ElseIf clsCurrentData.TotalDownPaymentTransporter + clsCurrentData.TotalPaymentTransporter > 0 Then
                        Err.Raise(515, , "Data tidak dapat di proses. Dikarenakan data telah dilanjutkan proses pembayaran transporter")
                    ElseIf clsCurrentData.IsPostedGL Then
                        Err.Raise(515, , "Data tidak dapat di proses. Dikarenakan data telah dilanjutkan proses generate jurnal")
                    End If

                    ' Only the deduction update is written here. The status and every other field
                    ' are left as they are.
                    DL.Delivery.UpdateDeduction(sqlCon, sqlTrans, clsData)

                    ' Logged as UBAH POTONGAN with empty remarks, because this method takes no
                    ' remarks parameter.
                    SaveDataStatus(sqlCon, sqlTrans, clsData.ID, "UBAH POTONGAN", usUserApp.UserID, "")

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
        ''' Returns the status history of one delivery, that is, the rows SaveDataStatus writes.
        ''' </summary>
        Public Shared Function ListDataStatus(strDeliveryID As String) As DataTable
            ServerDefault()
            Using sqlCon = SQL.OpenConnection
                Return DL.Delivery.ListDataStatus(sqlCon,
                                               Nothing,
                                               strDeliveryID)
            End Using
        End Function
        ''' <summary>
        ''' Appends one status-history row inside the caller's transaction, so the log entry commits
        ''' or rolls back together with the change it records.
        ''' </summary>
        Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection,
                                         ByRef sqlTrans As SqlTransaction,
                                         strDeliveryID As String,
                                         strStatus As String,
                                         strStatusBy As String,
                                         strRemarks As String)
            Dim strID As String
            Dim clsStatus As DeliveryStatus
            Dim intMaxID As Integer

            ' Status IDs are numbered per delivery, continuing from the highest existing number
            ' for that delivery.
            intMaxID = DL.Delivery.GetMaxIDStatus(sqlCon, sqlTrans, strDeliveryID) + 1
            ' The row ID is the delivery ID, a dash and a three-digit sequence. If the current max
            ' is 4, the new row is <deliveryID>-005.
            strID = strDeliveryID & "-" & Format(intMaxID, "000")
            clsStatus = New DeliveryStatus() With {
                .ID = strID,
                .DeliveryID = strDeliveryID,
                .Status = strStatus,
                .StatusBy = strStatusBy,
                .Remarks = strRemarks}
            DL.Delivery.SaveDataStatus(sqlCon, sqlTrans, clsStatus)
        End Sub
        ''' <summary>
        ''' Pass-through used by the posting and sync process. It collects the deliveries for a
        ''' program, company, date range and sync type inside the caller's transaction.
        ''' </summary>
        Public Shared Function CollectDataForPost(ByRef sqlCon As SqlConnection,
                                                 ByRef sqlTrans As SqlTransaction,
                                                 intProgramID As Integer,
                                                 intCompanyID As Integer,
                                                 dtmDateFrom As Date,
                                                 dtmDateTo As Date,
                                                  enumSyncType As VO.PostData.SyncType) As DataTable
            Return DL.Delivery.CollectDataForPost(sqlCon,
                                              sqlTrans,
                                              intProgramID,
                                               intCompanyID,
                                               dtmDateFrom,
                                               dtmDateTo,
                                               enumSyncType)
        End Function
        ''' <summary>
        ''' The matching pass-through for the status-history rows of the same selection.
        ''' </summary>
        Public Shared Function CollectDataStatusForPost(ByRef sqlCon As SqlConnection,
                                                 ByRef sqlTrans As SqlTransaction,
                                                 intProgramID As Integer,
                                                 intCompanyID As Integer,
                                                 dtmDateFrom As Date,
                                                 dtmDateTo As Date,
                                                        enumSyncType As VO.PostData.SyncType) As DataTable
            Return DL.Delivery.CollectDataStatusForPost(sqlCon,
                                              sqlTrans,
                                              intProgramID,
                                               intCompanyID,
                                               dtmDateFrom,
                                               dtmDateTo,
                                               enumSyncType)
        End Function
        ''' <summary>
        ''' Pass-through that deletes, within the range and inside the caller's transaction, the
        ''' deliveries that DL.Delivery treats as not edited by HO.
        ''' </summary>
        Public Shared Sub DeleteDataAllIsNotEditHO(ByRef sqlCon As SqlConnection,
                                               ByRef sqlTrans As SqlTransaction,
                                               intProgramID As Integer,
                                               intCompanyID As Integer,
                                               dtmDateFrom As Date,
                                               dtmDateTo As Date)
            DL.Delivery.DeleteDataAllIsNotEditHO(sqlCon,
                                                              sqlTrans,
                                                              intProgramID,
                                                              intCompanyID,
                                                              dtmDateFrom,
                                                              dtmDateTo)

        End Sub

        ''' <summary>
        ''' Replaces a local delivery with an incoming copy inside the caller's transaction. It does
        ''' so only when the record is not marked as edited by HO. In that case the status rows and
        ''' the record are removed, then the record and every entry of StatusHistory are inserted as
        ''' given, so the local history is fully replaced. A record marked IsEditHO is left
        ''' untouched and the incoming copy is ignored.
        ''' </summary>
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection,
                                         ByRef sqlTrans As SqlTransaction,
                                         clsData As VO.Delivery)
            If Not DL.Delivery.IsEditHO(sqlCon, sqlTrans, clsData.ID) Then
                DL.Delivery.DeleteDataStatus(sqlCon,
                                          sqlTrans,
                                          clsData.ID)
                DL.Delivery.DeleteDataPure(sqlCon,
                                   sqlTrans,
                                   clsData.ID)
                DL.Delivery.SaveDataAll(sqlCon,
                                  sqlTrans,
                                  clsData)
                ' StatusHistory must not be Nothing, because For Each over Nothing throws.
                For Each clsStatus As DeliveryStatus In clsData.StatusHistory
                    DL.Delivery.SaveDataAllStatus(sqlCon,
                                               sqlTrans,
                                               clsStatus)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Sets or clears the posted-to-HO flag for a single delivery ID.
        ''' </summary>
        Public Overloads Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection,
                                      ByRef sqlTrans As SqlTransaction,
                                               strID As String,
                                                  bolValue As Boolean)
            DL.Delivery.SetIsPostedHO(sqlCon,
                                         sqlTrans,
                                         strID,
                                         bolValue)

        End Sub
        ''' <summary>
        ''' Range form of SetIsPostedHO. It applies the flag to the program and company within the
        ''' date range in one call.
        ''' </summary>
        Public Overloads Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection,
                                      ByRef sqlTrans As SqlTransaction,
                                               intProgramID As Integer,
                                               intCompanyID As Integer,
                                               dtmDateFrom As Date,
                                               dtmDateTo As Date,
                                                  bolValue As Boolean)
            DL.Delivery.SetIsPostedHO(sqlCon,
                                         sqlTrans,
                                         intProgramID,
                                         intCompanyID,
                                         dtmDateFrom,
                                         dtmDateTo,
                                         bolValue)

        End Sub
        ''' <summary>
        ''' Range form that sets or clears the edited-by-HO flag, which is the flag SaveDataAll
        ''' checks through IsEditHO.
        ''' </summary>
        Public Overloads Shared Sub SetIsEditHO(ByRef sqlCon As SqlConnection,
                               ByRef sqlTrans As SqlTransaction,
                                        intProgramID As Integer,
                                        intCompanyID As Integer,
                                        dtmDateFrom As Date,
                                        dtmDateTo As Date,
                                           bolValue As Boolean)
            DL.Delivery.SetIsEditHO(sqlCon,
                                 sqlTrans,
                                 intProgramID,
                                 intCompanyID,
                                 dtmDateFrom,
                                 dtmDateTo,
                                 bolValue)

        End Sub
        ''' <summary>
        ''' Posts a period's approved deliveries to the general ledger inside the caller's
        ''' transaction. It checks the account setup and that nothing is left unapproved. It then
        ''' groups the outstanding rows by transaction date and by sales account, builds balanced
        ''' journal lines per date, saves and approves one journal per date, and marks that date's
        ''' deliveries with the journal ID and as posted.
        ''' </summary>
        Public Shared Sub GenerateJournal(ByRef sqlCon As SqlConnection,
                                         ByRef sqlTrans As SqlTransaction,
                                         intProgramID As Integer,
                                         intCompanyID As Integer,
                                         dtmDateFrom As Date,
                                         dtmDateTo As Date,
                                         strGenerateID As String)
            ' A value of 0 for an account ID counts as not configured, and it stops the run before
            ' any data is read.
            If usUserApp.JournalPost.CoAofSalesTax = 0 Then
                Err.Raise(515, , "Setup Akun Pajak Penjualan terlebih dahulu")
            End If
            If usUserApp.JournalPost.CoAofSalesTaxPPH = 0 Then
                Err.Raise(515, , "Setup Akun PPh Penjualan terlebih dahulu")
            End If
            If usUserApp.JournalPost.CoAofAccountReceivable = 0 Then
                Err.Raise(515, , "Setup Akun Piutang Usaha terlebih dahulu")
            End If

            ' Any delivery in the period that is not yet approved blocks the whole run, so a date
            ' is never journaled while only some of its deliveries are included.
            Dim dtbOutstandingApprove As DataTable = DL.Delivery.ListDataOutstandingApprove(sqlCon,
                                                                          sqlTrans,
                                                                          intProgramID,
                                                                          intCompanyID,
                                                                          dtmDateFrom,
                                                                          dtmDateTo)
            If dtbOutstandingApprove.Rows.Count > 0 Then
                Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan terdapat data yang belum disetujui untuk periode yang dipilih")
            End If

            ' These rows supply the per-delivery amounts (DPP, PPN, PPH, deduction, rounding and
            ' their transporter counterparts) that are summed below.
            Dim dtbDataOutstanding As DataTable = DL.Delivery.ListDataOutstandingGenerateJournalVer00(sqlCon,
                                                                          sqlTrans,
                                                                          intProgramID,
                                                                          intCompanyID,
                                                                          dtmDateFrom,
                                                                          dtmDateTo)
            'check item masih ada penjualaan tanpa akun coa
            Dim rowsData As DataRow() = dtbDataOutstanding.Select("CoAIDSales=0")
            ' Rows whose item has no sales account cannot be journaled, so the run stops with a
            ' list of item names.
            If rowsData.Count > 0 Then 'Jika data banyak dibuat langsung loop untuk tampilkan nama itemnya
                Dim strList As String = ""
                ' The names come from the item master's own list of items without a valid sales
                ' account, not from the rows selected for this period.
                Dim dtbData As DataTable = DL.Item.ListDataInvalidCoAIDSales(sqlCon,
                                                                          sqlTrans)
                For i As Integer = 0 To dtbData.Rows.Count - 1
                    ' Each name is followed by ", ". For items A and B this gives "A, B, ".
                    strList += dtbData.Rows(i).Item("Name") & ", "
                Next
                ' Drops the trailing ", ", so "A, B, " becomes "A, B". The guard avoids calling
                ' Substring with a negative length when no names were found.
                If strList.Trim <> "" Then 'Hilangkan koma
                    strList = strList.Substring(0, strList.Length - 2)
                End If
                Err.Raise(515, , "Setup Akun Penjualan untuk Barang " & strList & " terlebih dahulu")
            End If

            Dim clsDeliverySetoranCash As New DataSetHelper
            ' One row per distinct TransactionDate. Each becomes at most one journal.
            Dim dtbGroupByDate As DataTable = clsDeliverySetoranCash.SelectGroupByInto("GroupTransactionDate", dtbDataOutstanding,
                                                                          "TransactionDate", , "TransactionDate")
            ' One row per distinct sales account across the whole period. The inner loop therefore
            ' tries every account on every date and relies on the filter below to find matching
            ' rows.
            Dim dtbGroupByCOAID As DataTable = clsDeliverySetoranCash.SelectGroupByInto("GroupCoAIDSales", dtbDataOutstanding,
                                                                          "CoAIDSales, CoANameSales", , "CoAIDSales, CoANameSales")
            For Each drwDate As DataRow In dtbGroupByDate.Rows
                ' Running total of receivable debits for the date. It becomes the journal's
                ' TotalAmount and decides whether a journal is written.
                Dim dcmTotalAmountPerDate As Decimal = 0
                Dim dcmTotalPPHAmountPerDate As Decimal = 0
                Dim listDetail As New List(Of JournalDet)
                For Each drwCOA As DataRow In dtbGroupByCOAID.Rows
                    Dim dcmTotalSales As Decimal = 0
                    Dim dcmTotalPPH As Decimal = 0
                    Dim dcmTotalDPP As Decimal = 0
                    Dim dcmTotalPPN As Decimal = 0
                    Dim dcmTotalPPHTOP As Decimal = 0
                    Dim dcmTotalRoundingManual As Decimal = 0
                    Dim dcmTotalPriceDeduction As Decimal = 0
                    Dim dcmTotalDPPTransporter As Decimal = 0
                    Dim dcmTotalPPNTransporter As Decimal = 0
                    Dim dcmTotalPPHTransporter As Decimal = 0
                    Dim dcmTotalRoundingManualTransporter As Decimal = 0
                    ' Picks the outstanding rows for this date and sales account. A combination
                    ' with no rows adds nothing to the totals and produces no journal lines.
                    Dim drwsData As DataRow() = dtbDataOutstanding.Select("TransactionDate='" & drwDate.Item("TransactionDate") & "' AND CoAIDSales=" & drwCOA.Item("CoAIDSales"))
                    For Each drw As DataRow In drwsData
                        dcmTotalDPP += drw.Item("TotalDPP")
                        dcmTotalPPN += drw.Item("TotalPPN")
                        dcmTotalPPH += drw.Item("TotalPPH")
                        dcmTotalRoundingManual += drw.Item("RoundingManual")
                        dcmTotalPriceDeduction += drw.Item("TotalPriceDeduction")
                        'Transporter
                        dcmTotalDPPTransporter += drw.Item("TotalDPPTransporter")
                        dcmTotalPPNTransporter += drw.Item("TotalPPNTransporter")
                        dcmTotalPPHTransporter += drw.Item("TotalPPHTransporter")
                        dcmTotalRoundingManualTransporter += drw.Item("RoundingManualTransporter")
                    Next
                    ' Receivable equals DPP minus deduction, plus PPN, minus PPH, plus manual
                    ' rounding. For DPP 1000, deduction 50, PPN 110, PPH 20 and rounding 0.5 this
                    ' is 1040.5.
                    dcmTotalSales = dcmTotalDPP - dcmTotalPriceDeduction + dcmTotalPPN - dcmTotalPPH + dcmTotalRoundingManual
                    dcmTotalAmountPerDate += dcmTotalSales
                    dcmTotalPPHTOP = dcmTotalDPPTransporter + dcmTotalPPNTransporter - dcmTotalPPHTransporter + dcmTotalRoundingManualTransporter
                    dcmTotalPPHAmountPerDate += dcmTotalPPHTOP
                    'Insert Detail
                    If drwsData.Count > 0 Then
                        ' Every line of this account and date shares this remark, made of the
                        ' account name and the date as dd/MM/yyyy.
                        Dim strRemarks As String = drwCOA.Item("CoANameSales") & " - " & Format(drwDate.Item("TransactionDate"), "dd/MM/yyyy")
                        'Piutang
                        listDetail.Add(New JournalDet() With {
                               .CoAID = usUserApp.JournalPost.CoAofAccountReceivable,
                               .DebitAmount = dcmTotalSales,
                               .CreditAmount = 0,
                               .Remarks = strRemarks,
                               .GroupID = drwCOA.Item("CoAIDSales")
                           })
                        'PPH
                        If dcmTotalPPH > 0 Then
                            ' The PPH line is debited only when the PPH total is positive. In the
                            ' example, debits are 1040.5 receivable plus 20 PPH, which is 1060.5.
                            listDetail.Add(New JournalDet() With {
                                   .CoAID = usUserApp.JournalPost.CoAofSalesTaxPPH,
                                   .DebitAmount = dcmTotalPPH,
                                   .CreditAmount = 0,
                                   .Remarks = "PPH " & strRemarks,
                                   .GroupID = drwCOA.Item("CoAIDSales")
                               })
                        End If
                        'Penjualan
                        listDetail.Add(New JournalDet() With {
                                   .CoAID = drwCOA.Item("CoAIDSales"),
                                   .DebitAmount = 0,
                                   .CreditAmount = dcmTotalDPP - dcmTotalPriceDeduction + dcmTotalRoundingManual,
                                   .Remarks = strRemarks,
                                   .GroupID = drwCOA.Item("CoAIDSales")
                               })
                        'PPN
                        If dcmTotalPPN > 0 Then
                            ' The PPN line is credited only when positive. In the example, credits
                            ' are 950.5 plus 110, which is 1060.5 and matches the debits.
                            listDetail.Add(New JournalDet() With {
                                       .CoAID = usUserApp.JournalPost.CoAofSalesTax,
                                       .DebitAmount = 0,
                                       .CreditAmount = dcmTotalPPN,
                                       .Remarks = "PPN " & strRemarks,
                                       .GroupID = drwCOA.Item("CoAIDSales")
                                   })
                        End If
                    End If
                Next
                'insert header
                If dcmTotalAmountPerDate > 0 Then
                    ' A journal is written only when the date's receivable total is positive. A
                    ' date at zero or below gets no journal, and its deliveries are not marked as
                    ' posted. ReferencesID links the journal to this generation run.
                    Dim clsJournal As New VO.Journal With {
                        .ProgramID = intProgramID,
                        .CompanyID = intCompanyID,
                        .ID = "",
                        .JournalNo = "",
                        .ReferencesID = strGenerateID,
                        .JournalDate = CDate(drwDate.Item("TransactionDate")),
                        .TotalAmount = dcmTotalAmountPerDate,
                        .IsAutoGenerate = True,
                        .StatusID = DocStatus.enuStatus.DRAFT,
                        .Remarks = "PENJUALAN  - " & Format(drwDate.Item("TransactionDate"), "dd/MM/yyyy"),
                        .LogBy = usUserApp.UserID,
                        .Initial = "",
                        .Detail = listDetail,
                        .Save = Save.Action.SaveAndSubmit
                    }

                    ' The journal is saved as new with SaveAndSubmit and then approved in the same
                    ' transaction, so it is created already approved, and a failure in either step
                    ' rolls back the whole run.
                    Dim strID As String = Journal.SaveData(sqlCon, sqlTrans, True, clsJournal)
                    Journal.Approve(sqlCon, sqlTrans, strID, "")
                    ' Passing the same date as both start and end of the range limits the journal
                    ' ID update and the posted flag to this date's deliveries. Now is recorded as
                    ' the posting time.
                    DL.Delivery.UpdateJournalID(sqlCon, sqlTrans, intProgramID, intCompanyID, drwDate.Item("TransactionDate"), drwDate.Item("TransactionDate"), strID)
                    DL.Delivery.SetIsPostedGL(sqlCon, sqlTrans, intProgramID, intCompanyID, drwDate.Item("TransactionDate"), drwDate.Item("TransactionDate"), True, usUserApp.UserID, Now)
                End If
            Next
        End Sub
    End Class
End Namespace
