' Business rules for temporary delivery records. Each public method opens its own connection
' through DL.SQL, checks the record's stored status and deleted flag, and hands the write to
' DL.TemporaryDelivery. It then adds an audit row through SaveDataStatus, all inside one
' transaction that is rolled back and rethrown on any error. The checks treat status 3 as draft, 4
' as submitted, 5 as approved, 11 as weigh-in and 12 as weigh-out. Rejections use Err.Raise with
' code 515, which throws and so always ends in the rollback path. GetNewID, the transaction-taking
' Submit overload and SaveDataStatus need the caller's open connection and transaction.
Imports ERPSLib.UI
Imports ERPSLib.VO

Namespace BL
Public Class TemporaryDelivery
    ''' <summary>
    ''' Read-only listing: no transaction is passed, and the connection is disposed by Using once
    ''' the DL call has produced its table.
    ''' </summary>
    Public Shared Function ListData(ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, dtmDateTo As Date, intStatusID As Integer) As DataTable
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Return DL.TemporaryDelivery.ListData(sqlCon, Nothing, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, intStatusID)
        End Using
    End Function

    ''' <summary>
    ''' Builds a delivery number from the check-in date, the company initial and the two-digit
    ''' program ID, then appends a four-digit sequence one above what GetMaxID reports. For program
    ''' 7 and a max of 41 the result is TSD&lt;yyyyMMdd&gt;-&lt;initial&gt;-07-0042. It runs in the
    ''' caller's transaction, so the max is read in the same transaction as the insert that uses it.
    ''' </summary>
    Public Shared Function GetNewID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal dtmTransDate As DateTime, ByVal intCompanyID As Integer, ByVal intProgramID As Integer) As String
        Dim clsCompany As VO.Company = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)
        Dim strID As String

        ' The prefix, trailing dash included, is the value handed to GetMaxID. A count past 9999
        ' is not capped by the "0000" format and gives five digits.
        strID = "TSD" & Format(dtmTransDate, "yyyyMMdd") & "-" & clsCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-"
        strID = strID & Format(DL.TemporaryDelivery.GetMaxID(sqlCon, sqlTrans, strID) + 1, "0000")

        Return strID
    End Function

    ''' <summary>
    ''' Saves a weigh-in, weigh-out or deduction step. It optionally submits the record in the same
    ''' transaction, and returns the delivery number.
    ''' </summary>
    Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.TemporaryDelivery) As String
        ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Dim SQLTrans As SqlClient.SqlTransaction = SQLCon.BeginTransaction
            Try
                Dim strStatus As String
                Dim intStatusID As Integer

                If bolNew Then
                    ' New records get their ID inside this transaction, and the delivery number is
                    ' set equal to it, so the value returned at the end is that ID.
                    clsData.ID = GetNewID(SQLCon, SQLTrans, clsData.CheckInDate, clsData.CompanyID, clsData.ProgramID)
                    clsData.DeliveryNumber = clsData.ID
                End If

                ' Process picks the status written with the record: CheckIn gives 11, while
                ' CheckOut and Deduction both give 12, each with its own audit text. Any other
                ' Process leaves StatusID as supplied and writes an empty audit text.
                strStatus = ""
                If clsData.Process = Save.Process.CheckIn Then
                    clsData.StatusID = 11
                    strStatus = "PROSES TIMBANG MASUK"
                ElseIf clsData.Process = Save.Process.CheckOut Then
                    clsData.StatusID = 12
                    strStatus = "PROSES TIMBANG KELUAR"
                ElseIf clsData.Process = Save.Process.Deduction Then
                    clsData.StatusID = 12
                    strStatus = "SETUP DEDUCTION"
                End If

                ' Status is read from the stored row, not from clsData, whose StatusID was just
                ' overwritten. A save is refused once the record is submitted (4) or approved (5).
                ' A deduction needs the record already weighed out, so a stored 11 blocks it, and
                ' a stored 12 blocks a second weigh-out. The deleted flag and duplicate number are
                ' checked only when none of these apply.
                intStatusID = DL.TemporaryDelivery.GetStatusID(SQLCon, SQLTrans, clsData.ID)
                If intStatusID = 5 Then
                    Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data telah di approve")
                ElseIf intStatusID = 4 Then
                    Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data telah di submit")
                ElseIf intStatusID = 11 And clsData.Process = Save.Process.Deduction Then
                    Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data harus dilakukan proses Timbang Keluar terlebih dahulu")
                ElseIf intStatusID = 12 And clsData.Process = Save.Process.CheckOut Then
                    Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data telah Timbang Keluar")
                Else
                    If DL.TemporaryDelivery.IsDeleted(SQLCon, SQLTrans, clsData.ID) Then
                        Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data sudah pernah dihapus")
                    Else
                        If DL.TemporaryDelivery.DataExists(SQLCon, SQLTrans, clsData.DeliveryNumber, clsData.ID) Then
                            Err.Raise(515, "", "Tidak dapat disimpan. Nomor " & clsData.DeliveryNumber & " sudah ada.")
                        End If
                    End If
                End If

                ' The record is written before its audit row, so both commit or roll back
                ' together.
                DL.TemporaryDelivery.SaveData(SQLCon, SQLTrans, bolNew, clsData)
                SaveDataStatus(SQLCon, SQLTrans, clsData.ID, strStatus, usUserApp.UserID, clsData.Remarks)

                ' Save-and-submit uses the overload that shares this transaction. If its checks
                ' raise, for example on a deleted record, the save just made is rolled back too.
                If clsData.Save = Save.Action.SaveAndSubmit Then
                    Submit(SQLCon, SQLTrans, clsData.ID, clsData.Remarks)
                End If
                SQLTrans.Commit()
            Catch ex As Exception
                SQLTrans.Rollback()
                Throw ex
            End Try
        End Using
        ' Read after the Using block has closed the connection; for a new record it equals the
        ' generated ID.
        Return clsData.DeliveryNumber
    End Function

    Public Shared Function GetDetail(ByVal strID As String) As VO.TemporaryDelivery
        ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Return DL.TemporaryDelivery.GetDetail(SQLCon, Nothing, strID)
        End Using
    End Function

    ''' <summary>
    ''' Deletes a record and logs HAPUS. With bolIsPure set, an already deleted record may be
    ''' deleted again. That flag also adds calls to DeleteDataPure and DeleteDataStatus after the
    ''' normal delete and its audit row, all in the same transaction.
    ''' </summary>
    Public Shared Sub DeleteData(strID As String, ByVal strRemarks As String, ByVal bolIsPure As Boolean)
        ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Dim SQLTrans As SqlClient.SqlTransaction
            SQLTrans = SQLCon.BeginTransaction
            Try
                Dim intStatusID As Integer = DL.TemporaryDelivery.GetStatusID(SQLCon, SQLTrans, strID)
                Dim clsData As VO.TemporaryDelivery

                ' Submitted (4) and approved (5) records cannot be deleted. The deleted-flag
                ' rejection applies only when bolIsPure is False.
                If intStatusID = 4 Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah di submit")
                ElseIf intStatusID = 5 Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah di Approve")
                ElseIf DL.TemporaryDelivery.IsDeleted(SQLCon, SQLTrans, strID) And Not bolIsPure Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data sudah pernah dihapus")
                End If

                clsData = DL.TemporaryDelivery.GetDetail(SQLCon, SQLTrans, strID)

                DL.TemporaryDelivery.DeleteData(SQLCon, SQLTrans, strID)
                SaveDataStatus(SQLCon, SQLTrans, strID, "HAPUS", usUserApp.UserID, strRemarks)

                If bolIsPure Then
                    DL.TemporaryDelivery.DeleteDataPure(SQLCon, SQLTrans, strID)
                    DL.TemporaryDelivery.DeleteDataStatus(SQLCon, SQLTrans, strID)
                End If

                SQLTrans.Commit()
            Catch ex As Exception
                SQLTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Reopens a batch of records for editing in one transaction: each ID is checked, flagged
    ''' through DL SetIsNeedUpdate and logged as BUKA AKSES EDIT. One rejected ID rolls back the
    ''' flags already set for earlier IDs in the list; an empty list commits with no changes.
    ''' </summary>
    Public Shared Sub SetIsNeedUpdate(ByVal strAllID As List(Of String), ByVal strRemarks As String)
        ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Dim SQLTrans As SqlClient.SqlTransaction
            SQLTrans = SQLCon.BeginTransaction
            Try
                Dim intStatusID As Integer

                For Each strID As String In strAllID
                    intStatusID = DL.TemporaryDelivery.GetStatusID(SQLCon, SQLTrans, strID)
                    ' Only submitted (4) and deleted records are rejected here; every other status
                    ' is flagged.
                    If intStatusID = 4 Then
                        Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah di submit")
                    ElseIf DL.TemporaryDelivery.IsDeleted(SQLCon, SQLTrans, strID) Then
                        Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data sudah pernah dihapus")
                    End If

                    DL.TemporaryDelivery.SetIsNeedUpdate(SQLCon, SQLTrans, strID, True)
                    SaveDataStatus(SQLCon, SQLTrans, strID, "BUKA AKSES EDIT", usUserApp.UserID, strRemarks)
                Next
                SQLTrans.Commit()
            Catch ex As Exception
                SQLTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Standalone submit that wraps the overload below in its own connection and transaction. It
    ''' returns True after commit; on failure it rethrows, so callers get an exception, never False.
    ''' </summary>
    Public Shared Function Submit(strID As String, ByVal strRemarks As String) As Boolean
        Submit = False
        ServerDefault()

        Using SQLCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Dim SQLTrans As SqlClient.SqlTransaction
            SQLTrans = SQLCon.BeginTransaction
            Try
                Submit(SQLCon, SQLTrans, strID, strRemarks)
                SQLTrans.Commit()
                Submit = True
            Catch ex As Exception
                SQLTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Transaction-bound submit, used by the standalone Submit and by SaveData's save-and-submit
    ''' path. It neither commits nor rolls back; the caller owns the transaction. It rejects records
    ''' already in status 4 or flagged deleted, then calls DL Submit and logs SUBMIT.
    ''' </summary>
    Public Shared Sub Submit(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String, ByVal strRemarks As String)
        Dim bolBisSubmit As Boolean = False

        If DL.TemporaryDelivery.GetStatusID(sqlCon, sqlTrans, strID) = 4 Then
            Err.Raise(515, "", "Data tidak dapat di submit. Dikarenakan status data telah SUBMIT")
        ElseIf DL.TemporaryDelivery.IsDeleted(sqlCon, sqlTrans, strID) Then
            Err.Raise(515, "", "Data tidak dapat di submit. Dikarenakan data telah dihapus")
        End If
        DL.TemporaryDelivery.Submit(sqlCon, sqlTrans, strID)
        SaveDataStatus(sqlCon, sqlTrans, strID, "SUBMIT", usUserApp.UserID, strRemarks)
    End Sub

    ''' <summary>
    ''' Reverses a submit in its own transaction and logs BATAL SUBMIT; it returns True after commit
    ''' or throws.
    ''' </summary>
    Public Shared Function Unsubmit(strID As String, strRemarks As String) As Boolean
        Unsubmit = False
        ServerDefault()

        Using SQLCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Dim SQLTrans As SqlClient.SqlTransaction
            SQLTrans = SQLCon.BeginTransaction
            Try
                Dim intStatusID As Integer = DL.TemporaryDelivery.GetStatusID(SQLCon, SQLTrans, strID)

                ' DRAFT (3), APPROVED (5) and deleted records are rejected. Any other status is
                ' passed to DL Unsubmit.
                If intStatusID = 3 Then
                    Err.Raise(515, "", "Data tidak dapat di batal submit. Dikarenakan status data telah DRAFT")
                ElseIf intStatusID = 5 Then
                    Err.Raise(515, "", "Data tidak dapat di batal submit. Dikarenakan status data telah APPROVED")
                ElseIf DL.TemporaryDelivery.IsDeleted(SQLCon, SQLTrans, strID) Then
                    Err.Raise(515, "", "Data tidak dapat di batal submit. Dikarenakan data telah dihapus")
                End If

                DL.TemporaryDelivery.Unsubmit(SQLCon, SQLTrans, strID)
                SaveDataStatus(SQLCon, SQLTrans, strID, "BATAL SUBMIT", usUserApp.UserID, strRemarks)
                SQLTrans.Commit()
                Unsubmit = True
            Catch ex As Exception
                SQLTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Approves in its own transaction and logs APPROVE; it returns True after commit or throws.
    ''' </summary>
    Public Shared Function Approve(strID As String, strRemarks As String) As Boolean
        Approve = False
        ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Dim SQLTrans As SqlClient.SqlTransaction
            SQLTrans = SQLCon.BeginTransaction
            Try
                Dim intStatusID As Integer = DL.TemporaryDelivery.GetStatusID(SQLCon, SQLTrans, strID)

                ' Rejects DRAFT (3), weigh-in (11), weigh-out (12) and APPROVED (5). A record must be
                ' in another status, such as submitted, to reach DL Approve.
                If intStatusID = 3 Then
                    Err.Raise(515, "", "Data tidak dapat di Approve. Dikarenakan status data masih DRAFT")
                ElseIf intStatusID = 11 Or intStatusID = 12 Then
                    Err.Raise(515, "", "Data tidak dapat di Approve. Dikarenakan status data belum SUBMIT")
                ElseIf intStatusID = 5 Then
                    Err.Raise(515, "", "Data tidak dapat di Approve. Dikarenakan status data telah APPROVED")
                ElseIf DL.TemporaryDelivery.IsDeleted(SQLCon, SQLTrans, strID) Then
                    Err.Raise(515, "", "Data tidak dapat di Approve. Dikarenakan data telah dihapus")
                End If

                DL.TemporaryDelivery.Approve(SQLCon, SQLTrans, strID)
                SaveDataStatus(SQLCon, SQLTrans, strID, "APPROVE", usUserApp.UserID, strRemarks)
                SQLTrans.Commit()
                Approve = True
            Catch ex As Exception
                SQLTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Reverses an approval unless the record is draft (3), submitted (4) or deleted, or has
    ''' already moved on into payment or transporter payment. The payment checks come last and query
    ''' the DL only when the earlier checks pass. It logs BATAL APPROVE and returns True after
    ''' commit.
    ''' </summary>
    Public Shared Function Unapprove(strID As String, strRemarks As String) As Boolean
        Unapprove = False
        ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Dim SQLTrans As SqlClient.SqlTransaction
            SQLTrans = SQLCon.BeginTransaction
            Try
                Dim intStatusID As Integer = DL.TemporaryDelivery.GetStatusID(SQLCon, SQLTrans, strID)

                If intStatusID = 3 Then
                    Err.Raise(515, "", "Data tidak dapat di Batal Approve. Dikarenakan status data masih DRAFT")
                ElseIf intStatusID = 4 Then
                    Err.Raise(515, "", "Data tidak dapat di Batal Approve. Dikarenakan status data telah SUBMIT")
                ElseIf DL.TemporaryDelivery.IsDeleted(SQLCon, SQLTrans, strID) Then
                    Err.Raise(515, "", "Data tidak dapat di Batal Approve. Dikarenakan data telah dihapus")
                ElseIf DL.TemporaryDelivery.IsAlreadyPayment(SQLCon, SQLTrans, strID) Then
                    Err.Raise(515, "", "Data tidak dapat di Batal Approve. Dikarenakan data telah dilanjutkan proses pembayaran")
                ElseIf DL.TemporaryDelivery.IsAlreadyPaymentTransporter(SQLCon, SQLTrans, strID) Then
                    Err.Raise(515, "", "Data tidak dapat di Batal Approve. Dikarenakan data telah dilanjutkan proses pembayaran transporter")
                End If

                DL.TemporaryDelivery.Unapprove(SQLCon, SQLTrans, strID)
                SaveDataStatus(SQLCon, SQLTrans, strID, "BATAL APPROVE", usUserApp.UserID, strRemarks)
                SQLTrans.Commit()
                Unapprove = True
            Catch ex As Exception
                SQLTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Fetches the print data for one record through DL, without a transaction.
    ''' </summary>
    Public Shared Function PrintBonPengirimanVer00(ByVal strID As String) As DataTable
        ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Return DL.TemporaryDelivery.PrintBonPengirimanVer00(SQLCon, Nothing, strID)
        End Using
    End Function

    ''' <summary>
    ''' Lists the status rows for one delivery through DL, read without a transaction.
    ''' </summary>
    Public Shared Function ListDataStatus(ByVal strDeliveryID As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Return DL.TemporaryDelivery.ListDataStatus(sqlCon, Nothing, strDeliveryID)
        End Using
    End Function

    ''' <summary>
    ''' Appends one audit row per call. Its ID is the delivery ID, a dash and a three-digit sequence
    ''' one above GetMaxIDStatus for that delivery: with a max of 2, delivery X gets X-003. It uses
    ''' the caller's connection and transaction, so the row commits or rolls back with the change it
    ''' records. Every state-changing method here passes usUserApp.UserID as the author.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal strDeliveryID As String, ByVal strStatus As String, ByVal strStatusBy As String, ByVal strRemarks As String)
        Dim intMaxID As Integer
        Dim clsData As VO.TemporaryDeliveryStatus
        Dim strID As String

        intMaxID = DL.TemporaryDelivery.GetMaxIDStatus(sqlCon, sqlTrans, strDeliveryID)
        ' The "000" format pads but does not cap, so a sequence past 999 yields four digits.
        strID = strDeliveryID & "-" & Format((intMaxID + 1), "000")

        clsData = New VO.TemporaryDeliveryStatus

        With clsData
            .ID = strID
            .DeliveryID = strDeliveryID
            .Status = strStatus
            .StatusBy = strStatusBy
            .Remarks = strRemarks
        End With

        DL.TemporaryDelivery.SaveDataStatus(sqlCon, sqlTrans, clsData)
    End Sub

End Class
End Namespace
