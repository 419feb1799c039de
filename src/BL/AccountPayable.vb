' Business rules for account-payable records: listing, numbering, saving and deleting with detail
' and down-payment rows, the status workflow (submit, approve, payment), HO sync and journal
' generation. Each public entry point opens its own connection through DL.SQL.OpenConnection.
' Write paths also open one transaction, which is committed at the end or rolled back on any
' exception, including those thrown by Err.Raise when a rule fails. Overloads that take sqlCon and
' sqlTrans join the caller's transaction instead, so several steps can commit or fail together.
' Saves and deletes follow a fixed order: read the old rows, delete them, recompute usage totals,
' validate the status, write the new rows, recompute again, then log. Every save, delete, submit,
' approve, payment and tax-invoice change appends a row to the status history through
' SaveDataStatus.
Imports System
Imports System.Data
Imports System.Data.SqlClient

Namespace BL
''' <summary>
''' All members are Shared and the class holds no fields. The state its methods share lives in the
''' database and in UI.usUserApp, which supplies the acting user ID and the journal account
''' settings.
''' </summary>
Public Class AccountPayable
    ''' <summary>
    ''' Thin read wrapper. Nothing is passed as the transaction, so the query runs outside any
    ''' transaction. The Using block closes the connection once the DataTable has been returned, and
    ''' the table stays usable because a DataTable is disconnected.
    ''' </summary>
    Public Shared Function ListData(ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, intStatusID As Integer, strModules As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListData(sqlCon, Nothing, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, intStatusID, strModules)
        End Using
    End Function
    ''' <summary>
    ''' Builds "AP" + yyyyMMdd + "-" + company initial + "-" + two-digit program + "-" + module +
    ''' "-" and appends one more than the highest counter GetMaxID finds under that prefix. For
    ''' example, program 3, module PI and a highest counter of 41 give a number ending
    ''' "-03-PI-0042". Callers run it inside their own transaction, so the max lookup sees rows
    ''' already written there.
    ''' </summary>
    Public Shared Function GetNewID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal dtmTransDate As Date, ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal strModules As String) As String
        ' The company row is read only for its CompanyInitial, which becomes a segment of the
        ' prefix.
        Dim clsCompany As VO.Company = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)
        ' Format pads but never truncates. Program 3 becomes "03" while program 123 stays "123",
        ' and the module code is inserted exactly as passed, untrimmed.
        Dim strPrefix As String = "AP" & Format(dtmTransDate, "yyyyMMdd") & "-" & clsCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-" & strModules & "-"
        ' With a highest counter of 9999 the result is "10000", because the "0000" pattern only
        ' sets the minimum width.
        strPrefix = strPrefix & Format(DL.AccountPayable.GetMaxID(sqlCon, sqlTrans, strPrefix) + 1, "0000")
        Return strPrefix
    End Function
    ''' <summary>
    ''' General save used for every module code. It returns APNumber, which for a new record equals
    ''' the generated ID. For an edit, the caller must already have set ID and APNumber in clsData,
    ''' since both are used as keys for the reads, deletes and checks below.
    ''' </summary>
    Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.AccountPayable) As String
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            ' One transaction covers ID generation, cleanup, validation, writes and the status
            ' log, so a failure at any point leaves nothing half-written.
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                ' For a new record the ID is generated inside the transaction, and APNumber is set
                ' to the same string so the duplicate check and the return value use it.
                If bolNew Then
                    clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.APDate, clsData.CompanyID, clsData.ProgramID, clsData.Modules)
                    clsData.APNumber = clsData.ID
                Else
                    ' The old detail rows are read before they are deleted so their PurchaseIDs
                    ' are still known for the recalculation that follows the delete.
                    Dim dt As New DataTable
                    ' Module PB reads its old lines from the setup-balance list. Every other code
                    ' reads ListDataDetail filtered by the trimmed module, so "PI " and "PI"
                    ' behave alike.
                    If clsData.Modules.Trim = "PB" Then
                        dt = DL.AccountPayable.ListDataDetailForSetupBalance(sqlCon, sqlTrans, clsData.ID)
                    Else
                        dt = DL.AccountPayable.ListDataDetail(sqlCon, sqlTrans, clsData.ID, clsData.Modules.Trim)
                    End If
                    ' The old lines are removed before the totals are recomputed, so the
                    ' recalculated usage for each referenced purchase no longer counts this
                    ' record's previous lines.
                    DL.AccountPayable.DeleteDataDetail(sqlCon, sqlTrans, clsData.ID)

                    ' Dispatches one usage recalculation per old line by module code. A code that
                    ' matches none of these branches gets no recalculation. dr("PurchaseID") is
                    ' passed as an Object and converted by late binding.
                    For Each dr As DataRow In dt.Rows
                        If clsData.Modules.Trim = "PB" Then
                            DL.BusinessPartnerAPBalance.CalculateTotalUsed(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "PDP" Then
                            DL.Receive.CalculateTotalUsedDownPayment(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "PI" Then
                            DL.Receive.CalculateTotalUsedReceivePayment(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "TDP" Then
                            DL.Delivery.CalculateTotalUsedDownPaymentTransporter(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "TI" Then
                            DL.Delivery.CalculateTotalUsedReceivePaymentTransporter(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "FDP" Then
                            DL.Receive.CalculateTotalUsedDownPaymentFee(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "FI" Then
                            DL.Receive.CalculateTotalUsedReceivePaymentFee(sqlCon, sqlTrans, dr("PurchaseID"))
                        End If
                    Next
                End If
                ' The status checks run after the detail delete. An Err.Raise here jumps to the
                ' Catch, and the rollback there restores the deleted lines. For a new record the
                ' lookup uses the ID generated just above.
                Dim intStatusID As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, clsData.ID)
                ' Approved, Submit and Paid records cannot be saved. Any other status, such as
                ' Draft, goes on to the deleted, duplicate-number and posted-to-GL checks.
                If intStatusID = VO.Status.Values.Approved Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di approve")
                ElseIf intStatusID = VO.Status.Values.Submit Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di submit")
                ElseIf intStatusID = VO.Status.Values.Paid Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan status data telah DIBAYAR")
                Else
                    If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, clsData.ID) Then
                        Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data sudah pernah dihapus")
                    ElseIf DL.AccountPayable.DataExists(sqlCon, sqlTrans, clsData.APNumber, clsData.ID) Then
                        Err.Raise(515, , "Tidak dapat disimpan. Nomor " & clsData.APNumber & " sudah ada.")
                    ElseIf DL.AccountPayable.IsPostedGL(sqlCon, sqlTrans, clsData.ID) Then
                        Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                    End If
                End If
                ' The header is written only after every check has passed. bolNew tells the DL
                ' layer whether to insert or update.
                DL.AccountPayable.SaveData(sqlCon, sqlTrans, bolNew, clsData)

                ' Detail IDs are renumbered from 1 on every save, overwriting whatever ID and APID
                ' the incoming lines carried. The third line becomes "<AP ID>-003".
                Dim intCntr As Integer = 1
                For Each dtlRow In clsData.Detail
                    dtlRow.ID = clsData.ID & "-" & Format(intCntr, "000")
                    dtlRow.APID = clsData.ID
                    DL.AccountPayable.SaveDataDetail(sqlCon, sqlTrans, dtlRow)

                    intCntr += 1
                Next
                ' A second pass runs after all new lines are stored, so each recalculation sees
                ' the complete new set. A PurchaseID that appears on several lines is recalculated
                ' once per line.
                For Each dtlRow In clsData.Detail
                    If clsData.Modules.Trim = "PB" Then
                        DL.BusinessPartnerAPBalance.CalculateTotalUsed(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "PDP" Then
                        DL.Receive.CalculateTotalUsedDownPayment(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "PI" Then
                        DL.Receive.CalculateTotalUsedReceivePayment(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "TDP" Then
                        DL.Delivery.CalculateTotalUsedDownPaymentTransporter(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "TI" Then
                        DL.Delivery.CalculateTotalUsedReceivePaymentTransporter(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "FDP" Then
                        DL.Receive.CalculateTotalUsedDownPaymentFee(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "FI" Then
                        DL.Receive.CalculateTotalUsedReceivePaymentFee(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    End If
                Next

                ' Logs "BARU" for a new record and "EDIT" otherwise, under the current user, in
                ' the same transaction. IIf returns an Object that is converted to the String
                ' parameter.
                SaveDataStatus(sqlCon, sqlTrans, clsData.ID, IIf(bolNew = True, "BARU", "EDIT"), UI.usUserApp.UserID, clsData.Remarks)

                ' SaveAndSubmit calls the transaction-sharing Submit overload, so a submit that
                ' fails its own checks also discards the save.
                If clsData.Save = VO.Save.Action.SaveAndSubmit Then
                    Submit(sqlCon, sqlTrans, clsData.ID, clsData.Remarks)
                End If

                ' The commit is reached only when every step above completed without an exception.
                sqlTrans.Commit()
            Catch ex As Exception
                ' The rollback undoes every write of this call, then the exception is rethrown so
                ' the caller sees the rule or database error.
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
        ' Read after the Using block ends. For a new record this is the ID generated above.
        Return clsData.APNumber
    End Function
    ''' <summary>
    ''' Variant of SaveData for editing without usage bookkeeping. On edit it only deletes the old
    ''' detail lines, and it calls no CalculateTotalUsed method before or after writing the new
    ''' ones. The validation, renumbering, status log and optional submit match SaveData.
    ''' </summary>
    Public Shared Function SaveDataDPVer1(ByVal bolNew As Boolean, ByVal clsData As VO.AccountPayable) As String
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                If bolNew Then
                    clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.APDate, clsData.CompanyID, clsData.ProgramID, clsData.Modules)
                    clsData.APNumber = clsData.ID
                Else
                    Dim dt As New DataTable
                    ' The old lines are removed so the renumbered new set below fully replaces
                    ' them.
                    DL.AccountPayable.DeleteDataDetail(sqlCon, sqlTrans, clsData.ID)
                End If
                ' The same status and state checks as SaveData. A raised error also rolls back the
                ' delete above.
                Dim intStatusID As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, clsData.ID)
                If intStatusID = VO.Status.Values.Approved Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di approve")
                ElseIf intStatusID = VO.Status.Values.Submit Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di submit")
                ElseIf intStatusID = VO.Status.Values.Paid Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan status data telah DIBAYAR")
                Else
                    If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, clsData.ID) Then
                        Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data sudah pernah dihapus")
                    ElseIf DL.AccountPayable.DataExists(sqlCon, sqlTrans, clsData.APNumber, clsData.ID) Then
                        Err.Raise(515, , "Tidak dapat disimpan. Nomor " & clsData.APNumber & " sudah ada.")
                    ElseIf DL.AccountPayable.IsPostedGL(sqlCon, sqlTrans, clsData.ID) Then
                        Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                    End If
                End If
                DL.AccountPayable.SaveData(sqlCon, sqlTrans, bolNew, clsData)

                ' The counter starts at 1 on every save, so the line IDs are always "<AP ID>-001",
                ' "-002" and so on, in list order.
                Dim intCntr As Integer = 1
                For Each dtlRow In clsData.Detail
                    dtlRow.ID = clsData.ID & "-" & Format(intCntr, "000")
                    dtlRow.APID = clsData.ID
                    DL.AccountPayable.SaveDataDetail(sqlCon, sqlTrans, dtlRow)
                    intCntr += 1
                Next

                ' Status logging and the optional submit share this transaction, so all of them
                ' commit together or roll back together.
                SaveDataStatus(sqlCon, sqlTrans, clsData.ID, IIf(bolNew = True, "BARU", "EDIT"), UI.usUserApp.UserID, clsData.Remarks)

                If clsData.Save = VO.Save.Action.SaveAndSubmit Then
                    Submit(sqlCon, sqlTrans, clsData.ID, clsData.Remarks)
                End If

                sqlTrans.Commit()
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
        Return clsData.APNumber
    End Function
    ''' <summary>
    ''' SaveData extended with down-payment items kept through DL.ARAP. On edit, both the old detail
    ''' lines and the old down-payment rows are read, deleted and their totals recalculated. The new
    ''' details and the DPItem rows are then saved and recalculated.
    ''' </summary>
    Public Shared Function SaveDataReceiveVer1(ByVal bolNew As Boolean, ByVal clsData As VO.AccountPayable) As String
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                If bolNew Then
                    clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.APDate, clsData.CompanyID, clsData.ProgramID, clsData.Modules)
                    clsData.APNumber = clsData.ID
                Else
                    Dim dt As New DataTable
                    Dim dtDP As New DataTable
                    ' Unlike SaveData there is no PB branch here, so the old lines always come
                    ' from ListDataDetail filtered by module.
                    dt = DL.AccountPayable.ListDataDetail(sqlCon, sqlTrans, clsData.ID, clsData.Modules.Trim)
                    ' The down-payment rows linked to this record are captured before
                    ' DL.ARAP.DeleteDataDP removes them, so their DPIDs can be recalculated
                    ' afterwards.
                    dtDP = DL.AccountPayable.ListDataDP(sqlCon, sqlTrans, clsData.ID)

                    DL.AccountPayable.DeleteDataDetail(sqlCon, sqlTrans, clsData.ID)
                    DL.ARAP.DeleteDataDP(sqlCon, sqlTrans, clsData.ID)

                    For Each dr As DataRow In dt.Rows
                        If clsData.Modules.Trim = "PB" Then
                            DL.BusinessPartnerAPBalance.CalculateTotalUsed(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "PDP" Then
                            DL.Receive.CalculateTotalUsedDownPayment(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "PI" Then
                            DL.Receive.CalculateTotalUsedReceivePayment(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "TDP" Then
                            DL.Delivery.CalculateTotalUsedDownPaymentTransporter(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "TI" Then
                            DL.Delivery.CalculateTotalUsedReceivePaymentTransporter(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "FDP" Then
                            DL.Receive.CalculateTotalUsedDownPaymentFee(sqlCon, sqlTrans, dr("PurchaseID"))
                        ElseIf clsData.Modules.Trim = "FI" Then
                            DL.Receive.CalculateTotalUsedReceivePaymentFee(sqlCon, sqlTrans, dr("PurchaseID"))
                        End If
                    Next
                    ' Each previously used down payment is recalculated after the delete, so the
                    ' amount this record had applied is no longer counted against it.
                    For Each dr As DataRow In dtDP.Rows
                        DL.ARAP.CalculateAPTotalAmountUsed(sqlCon, sqlTrans, dr("DPID"))
                    Next
                End If
                ' The checks run after the deletes above. Any rule error rolls back both the
                ' detail and the down-payment deletions.
                Dim intStatusID As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, clsData.ID)
                If intStatusID = VO.Status.Values.Approved Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di approve")
                ElseIf intStatusID = VO.Status.Values.Submit Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah di submit")
                ElseIf intStatusID = VO.Status.Values.Paid Then
                    Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan status data telah DIBAYAR")
                Else
                    If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, clsData.ID) Then
                        Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data sudah pernah dihapus")
                    ElseIf DL.AccountPayable.DataExists(sqlCon, sqlTrans, clsData.APNumber, clsData.ID) Then
                        Err.Raise(515, , "Tidak dapat disimpan. Nomor " & clsData.APNumber & " sudah ada.")
                    ElseIf DL.AccountPayable.IsPostedGL(sqlCon, sqlTrans, clsData.ID) Then
                        Err.Raise(515, , "Data tidak dapat disimpan. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                    End If
                End If
                DL.AccountPayable.SaveData(sqlCon, sqlTrans, bolNew, clsData)

                Dim intCntr As Integer = 1
                For Each dtlRow In clsData.Detail
                    dtlRow.ID = clsData.ID & "-" & Format(intCntr, "000")
                    dtlRow.APID = clsData.ID
                    DL.AccountPayable.SaveDataDetail(sqlCon, sqlTrans, dtlRow)

                    intCntr += 1
                Next
                For Each dtlRow In clsData.Detail
                    If clsData.Modules.Trim = "PB" Then
                        DL.BusinessPartnerAPBalance.CalculateTotalUsed(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "PDP" Then
                        DL.Receive.CalculateTotalUsedDownPayment(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "PI" Then
                        DL.Receive.CalculateTotalUsedReceivePayment(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "TDP" Then
                        DL.Delivery.CalculateTotalUsedDownPaymentTransporter(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "TI" Then
                        DL.Delivery.CalculateTotalUsedReceivePaymentTransporter(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "FDP" Then
                        DL.Receive.CalculateTotalUsedDownPaymentFee(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    ElseIf clsData.Modules.Trim = "FI" Then
                        DL.Receive.CalculateTotalUsedReceivePaymentFee(sqlCon, sqlTrans, dtlRow.PurchaseID)
                    End If
                Next

                ' The counter restarts for the down-payment rows. Their IDs carry a fixed "-1-"
                ' segment, so the second item becomes "<AP ID>-1-002", distinct from the detail ID
                ' "<AP ID>-002".
                intCntr = 1
                For Each dpRow In clsData.DPItem
                    dpRow.ID = clsData.ID & "-" & 1 & "-" & Format(intCntr, "000")
                    dpRow.ParentID = clsData.ID
                    DL.ARAP.SaveDataDP(sqlCon, sqlTrans, dpRow)

                    intCntr += 1
                Next
                ' Recalculation waits until all new down-payment rows are saved. A DPID used by
                ' several items is recalculated once per item.
                For Each dpRow In clsData.DPItem
                    DL.ARAP.CalculateAPTotalAmountUsed(sqlCon, sqlTrans, dpRow.DPID)
                Next

                ' The status row and the optional submit come last, after both row sets and their
                ' totals are in place.
                SaveDataStatus(sqlCon, sqlTrans, clsData.ID, IIf(bolNew = True, "BARU", "EDIT"), UI.usUserApp.UserID, clsData.Remarks)

                If clsData.Save = VO.Save.Action.SaveAndSubmit Then
                    Submit(sqlCon, sqlTrans, clsData.ID, clsData.Remarks)
                End If

                sqlTrans.Commit()
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
        Return clsData.APNumber
    End Function
    ''' <summary>
    ''' Read wrapper. It runs outside a transaction and returns whatever DL.AccountPayable.GetDetail
    ''' builds for the ID.
    ''' </summary>
    Public Shared Function GetDetail(ByVal strID As String) As VO.AccountPayable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.GetDetail(sqlCon, Nothing, strID)
        End Using
    End Function
    ''' <summary>
    ''' Checks the record can be deleted, captures the rows it references, deletes the record and
    ''' its down-payment rows, recalculates the affected totals and logs "HAPUS". The caller's
    ''' strModules, not a stored value, decides which detail list is read and which recalculation
    ''' runs.
    ''' </summary>
    Public Shared Sub DeleteData(ByVal strID As String, ByVal strModules As String, ByVal strRemarks As String)
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                ' Submit, Approved and Paid records cannot be deleted. Records already deleted or
                ' already posted to GL are also refused.
                Dim intStatusID As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, strID)
                If intStatusID = VO.Status.Values.Submit Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah di submit")
                ElseIf intStatusID = VO.Status.Values.Approved Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah di setujui")
                ElseIf intStatusID = VO.Status.Values.Paid Then
                    Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan status data telah DIBAYAR")
                Else
                    If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data sudah pernah dihapus")
                    ElseIf DL.AccountPayable.IsPostedGL(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat dihapus. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                    End If
                End If
                ' dtDP stays an empty table for module PB, so the down-payment loop below does
                ' nothing in that case.
                Dim dt As New DataTable
                Dim dtDP As New DataTable
                ' PB reads from the setup-balance detail list. Other codes read the
                ' module-filtered detail list plus the down-payment rows.
                If strModules.Trim = "PB" Then
                    dt = DL.AccountPayable.ListDataDetailForSetupBalance(sqlCon, sqlTrans, strID)
                Else
                    dt = DL.AccountPayable.ListDataDetail(sqlCon, sqlTrans, strID, strModules.Trim)
                    dtDP = DL.AccountPayable.ListDataDP(sqlCon, sqlTrans, strID)

                End If

                ' Recalculation comes after the delete calls, following the same order as the edit
                ' path of SaveData.
                DL.AccountPayable.DeleteData(sqlCon, sqlTrans, strID)

                ' Called for every module, including PB, for which no down-payment rows were read.
                DL.ARAP.DeleteDataDP(sqlCon, sqlTrans, strID)

                For Each dr As DataRow In dt.Rows
                    If strModules.Trim = "PB" Then
                        DL.BusinessPartnerAPBalance.CalculateTotalUsed(sqlCon, sqlTrans, dr("PurchaseID"))
                    ElseIf strModules.Trim = "PDP" Then
                        DL.Receive.CalculateTotalUsedDownPayment(sqlCon, sqlTrans, dr("PurchaseID"))
                    ElseIf strModules.Trim = "PI" Then
                        DL.Receive.CalculateTotalUsedReceivePayment(sqlCon, sqlTrans, dr("PurchaseID"))
                    ElseIf strModules.Trim = "TDP" Then
                        DL.Delivery.CalculateTotalUsedDownPaymentTransporter(sqlCon, sqlTrans, dr("PurchaseID"))
                    ElseIf strModules.Trim = "TI" Then
                        DL.Delivery.CalculateTotalUsedReceivePaymentTransporter(sqlCon, sqlTrans, dr("PurchaseID"))
                    ElseIf strModules.Trim = "FDP" Then
                        DL.Receive.CalculateTotalUsedDownPaymentFee(sqlCon, sqlTrans, dr("PurchaseID"))
                    ElseIf strModules.Trim = "FI" Then
                        DL.Receive.CalculateTotalUsedReceivePaymentFee(sqlCon, sqlTrans, dr("PurchaseID"))
                    End If
                Next
                ' Each down payment this record had used is recalculated once per captured row.
                For Each dr As DataRow In dtDP.Rows
                    DL.ARAP.CalculateAPTotalAmountUsed(sqlCon, sqlTrans, dr("DPID"))
                Next

                ' The deletion is logged in the same transaction, with the caller's remarks and
                ' the current user.
                SaveDataStatus(sqlCon, sqlTrans, strID, "HAPUS", UI.usUserApp.UserID, strRemarks)
                sqlTrans.Commit()
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Standalone submit. It wraps the transaction-sharing overload in its own connection and
    ''' transaction, returns True after the commit and rethrows on any failure, so callers get
    ''' either True or an exception.
    ''' </summary>
    Public Shared Function Submit(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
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
    ''' Transaction-sharing submit, used by this function and by the save methods for SaveAndSubmit.
    ''' It never commits or rolls back; the caller does. The checks are tested in order: Submit,
    ''' Approved, Paid, deleted, posted to GL. A status outside these, such as Draft, passes to
    ''' DL.AccountPayable.Submit, followed by a "SUBMIT" log row.
    ''' </summary>
    Public Shared Sub Submit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal strRemarks As String)
        Dim bolResult As Boolean = False
        Dim intStatus As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, strID)
        If intStatus = VO.Status.Values.Submit Then
            Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan status data telah SUBMIT")
        ElseIf intStatus = VO.Status.Values.Approved Then
            Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan status data telah APPROVED")
        ElseIf intStatus = VO.Status.Values.Paid Then
            Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan status data telah DIBAYAR")
        ElseIf DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, strID) Then
            Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan data telah dihapus")
        ElseIf DL.AccountPayable.IsPostedGL(sqlCon, sqlTrans, strID) Then
            Err.Raise(515, , "Data tidak dapat di submit. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
        End If
        DL.AccountPayable.Submit(sqlCon, sqlTrans, strID)
        SaveDataStatus(sqlCon, sqlTrans, strID, "SUBMIT", UI.usUserApp.UserID, strRemarks)
    End Sub
    ''' <summary>
    ''' Reverses a submit. Draft, Approved and Paid are refused, as are deleted or GL-posted
    ''' records, so a Submit record passes. On success it logs "BATAL SUBMIT" and commits.
    ''' </summary>
    Public Shared Function Unsubmit(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim intStatus As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, strID)
                If intStatus = VO.Status.Values.Draft Then
                    Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan status data telah DRAFT")
                ElseIf intStatus = VO.Status.Values.Approved Then
                    Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan status data telah APPROVED")
                ElseIf intStatus = VO.Status.Values.Paid Then
                    Err.Raise(515, , "Data tidak dapat di Batal submit. Dikarenakan status data telah DIBAYAR")
                Else
                    If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan data telah dihapus")
                    ElseIf DL.AccountPayable.IsPostedGL(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat di batal submit. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                    End If
                End If
                DL.AccountPayable.Unsubmit(sqlCon, sqlTrans, strID)

                SaveDataStatus(sqlCon, sqlTrans, strID, "BATAL SUBMIT", UI.usUserApp.UserID, strRemarks)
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
    ''' Approves a record. Draft, Approved and Paid are refused, as are deleted or GL-posted
    ''' records, so a Submit record passes. On success it logs "APPROVE" and commits.
    ''' </summary>
    Public Shared Function Approve(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim intStatus As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, strID)
                If intStatus = VO.Status.Values.Draft Then
                    Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan status data masih DRAFT")
                ElseIf intStatus = VO.Status.Values.Approved Then
                    Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan status data telah APPROVED")
                ElseIf intStatus = VO.Status.Values.Paid Then
                    Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan status data telah DIBAYAR")
                Else
                    If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan data telah dihapus")
                    ElseIf DL.AccountPayable.IsPostedGL(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat di Approve. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                    End If
                End If
                DL.AccountPayable.Approve(sqlCon, sqlTrans, strID)

                SaveDataStatus(sqlCon, sqlTrans, strID, "APPROVE", UI.usUserApp.UserID, strRemarks)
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
    ''' Reverses an approval. Draft, Submit and Paid are refused, as are deleted or GL-posted
    ''' records, so an Approved record passes. On success it logs "BATAL APPROVE" and commits.
    ''' </summary>
    Public Shared Function Unapprove(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim intStatus As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, strID)
                If intStatus = VO.Status.Values.Draft Then
                    Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan status data masih DRAFT")
                ElseIf intStatus = VO.Status.Values.Submit Then
                    Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan status data telah SUBMIT")
                ElseIf intStatus = VO.Status.Values.Paid Then
                    Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan status data telah DIBAYAR")
                Else
                    If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dihapus")
                    ElseIf DL.AccountPayable.IsPostedGL(sqlCon, sqlTrans, strID) Then
                        Err.Raise(515, , "Data tidak dapat di Batal Approve. Dikarenakan data telah dilanjutkan proses Generate Jurnal")
                    End If
                End If
                DL.AccountPayable.Unapprove(sqlCon, sqlTrans, strID)

                SaveDataStatus(sqlCon, sqlTrans, strID, "BATAL APPROVE", UI.usUserApp.UserID, strRemarks)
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
    ''' Marks an approved record as paid on the given date. The deleted check comes first, then
    ''' Paid, then any status other than Approved. Paid is also "not Approved", so its branch only
    ''' gives a more specific message. No GL-posted check is made here.
    ''' </summary>
    Public Shared Function SetupPayment(ByVal strID As String, dtmPaymentDate As Date, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim intStatus As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, strID)
                If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, strID) Then
                    Err.Raise(515, , "Data tidak dapat di Proses Pembayaran. Dikarenakan data telah dihapus")
                ElseIf intStatus = VO.Status.Values.Paid Then
                    Err.Raise(515, , "Data tidak dapat di Proses Pembayaran. Dikarenakan status data telah DIBAYAR")
                ElseIf intStatus <> VO.Status.Values.Approved Then
                    Err.Raise(515, , "Data tidak dapat di Proses Pembayaran. Dikarenakan status data harus disetujui terlebih dahulu")
                End If
                ' Only a record that is not deleted and has status Approved reaches this call,
                ' which receives the payment date.
                DL.AccountPayable.SetupPayment(sqlCon, sqlTrans, strID, dtmPaymentDate)

                SaveDataStatus(sqlCon, sqlTrans, strID, "PROSES PEMBAYARAN", UI.usUserApp.UserID, strRemarks)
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
    ''' Reverses a payment. Only a record that is not deleted and has status Paid passes. The
    ''' deleted check is made before the status check.
    ''' </summary>
    Public Shared Function SetupCancelPayment(ByVal strID As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim intStatus As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, strID)
                If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, strID) Then
                    Err.Raise(515, , "Data tidak dapat di Proses Batal Pembayaran. Dikarenakan data telah dihapus")
                ElseIf intStatus <> VO.Status.Values.Paid Then
                    Err.Raise(515, , "Data tidak dapat di Proses Batal Pembayaran. Dikarenakan data belum pernah diproses BAYAR")
                End If
                DL.AccountPayable.SetupCancelPayment(sqlCon, sqlTrans, strID)

                SaveDataStatus(sqlCon, sqlTrans, strID, "BATAL PROSES PEMBAYARAN", UI.usUserApp.UserID, strRemarks)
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
    ''' Changes only the tax invoice number. The deleted flag is the sole rule tested, so the update
    ''' is allowed in any workflow status, including Paid or posted to GL, and it is still logged.
    ''' </summary>
    Public Shared Function UpdateTaxInvoiceNumber(ByVal strID As String, ByVal strTaxInvoiceNumber As String, ByVal strRemarks As String) As Boolean
        Dim bolResult As Boolean = False
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction
            Try
                Dim intStatus As Integer = DL.AccountPayable.GetStatusID(sqlCon, sqlTrans, strID)
                If DL.AccountPayable.IsDeleted(sqlCon, sqlTrans, strID) Then
                    Err.Raise(515, , "Data tidak dapat di Proses. Dikarenakan data telah dihapus")
                End If
                DL.AccountPayable.UpdateTaxInvoiceNumber(sqlCon, sqlTrans, strID, strTaxInvoiceNumber)

                SaveDataStatus(sqlCon, sqlTrans, strID, "UPDATE NOMOR FAKTUR PAJAK", UI.usUserApp.UserID, strRemarks)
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
    ''' Read wrapper. The fourth argument is passed through unchanged as strARID.
    ''' </summary>
    Public Shared Function ListDataDPWithOutstanding(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal intBPID As Integer, ByVal strARID As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListDataDPWithOutstanding(sqlCon, Nothing, intCompanyID, intProgramID, intBPID, strARID)
        End Using
    End Function
    Public Shared Function ListDataDP(ByVal strParentID As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListDataDP(sqlCon, Nothing, strParentID)
        End Using
    End Function
    ''' <summary>
    ''' Read wrappers follow. Each opens its own connection, passes Nothing as the transaction and
    ''' returns the DataTable from the matching DL.AccountPayable method.
    ''' </summary>
    Public Shared Function ListDataDetailForSetupBalance(ByVal strAPID As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListDataDetailForSetupBalance(sqlCon, Nothing, strAPID)
        End Using
    End Function
    ''' <summary>
    ''' Lists setup-balance rows with outstanding amounts for a company, program and business
    ''' partner. strAPID is passed through with the other filters.
    ''' </summary>
    Public Shared Function ListDataDetailForSetupBalanceWithOutstanding(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal intBPID As Integer, ByVal strAPID As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListDataDetailForSetupBalanceWithOutstanding(sqlCon, Nothing, intCompanyID, intProgramID, intBPID, strAPID)
        End Using
    End Function
    Public Shared Function ListDataDetail(ByVal strAPID As String, ByVal strModules As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListDataDetail(sqlCon, Nothing, strAPID, strModules)
        End Using
    End Function
    ''' <summary>
    ''' The three "WithOutstanding" wrappers differ only in which DL query they call. Their
    ''' arguments are passed through as given.
    ''' </summary>
    Public Shared Function ListDataDetailWithOutstanding(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal intBPID As Integer, ByVal strAPID As String, ByVal strModules As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListDataDetailWithOutstanding(sqlCon, Nothing, intCompanyID, intProgramID, intBPID, strAPID, strModules)
        End Using
    End Function
    Public Shared Function ListDataDetailWithOutstandingTransporter(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal intBPID As Integer, ByVal strAPID As String, ByVal strModules As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListDataDetailWithOutstandingTransporter(sqlCon, Nothing, intCompanyID, intProgramID, intBPID, strAPID, strModules)
        End Using
    End Function
    Public Shared Function ListDataDetailReceiveWithOutstanding(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal intBPID As Integer, ByVal strARID As String, ByVal strModules As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListDataDetailReceiveWithOutstanding(sqlCon, Nothing, intCompanyID, intProgramID, intBPID, strARID, strModules)
        End Using
    End Function
    ''' <summary>
    ''' Returns the status history rows that SaveDataStatus writes for one record.
    ''' </summary>
    Public Shared Function ListDataStatus(ByVal strAPID As String) As DataTable
        ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.AccountPayable.ListDataStatus(sqlCon, Nothing, strAPID)
        End Using
    End Function
    ''' <summary>
    ''' Appends one history row. Its ID is the record ID plus a three-digit sequence one above the
    ''' current maximum: with a maximum of 4 the new row is "&lt;AP ID&gt;-005". It must run in the
    ''' caller's transaction so the maximum sees rows written earlier in it. A SaveAndSubmit save
    ''' therefore gets "EDIT" at -005 and "SUBMIT" at -006.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strAPID As String, ByVal strStatus As String, ByVal strStatusBy As String, ByVal strRemarks As String)
        Dim strID As String = strAPID & "-" & Format(DL.AccountPayable.GetMaxIDStatus(sqlCon, sqlTrans, strAPID) + 1, "000")
        Dim clsDetail As New VO.AccountPayableStatus With {.ID = strID, .APID = strAPID, .Status = strStatus, .StatusBy = strStatusBy, .Remarks = strRemarks}
        DL.AccountPayable.SaveDataStatus(sqlCon, sqlTrans, clsDetail)
    End Sub
    ''' <summary>
    ''' Pass-throughs that gather header, detail and status rows for the given program, company,
    ''' date range and SyncType. They run inside the caller's transaction, so all three reads see
    ''' the same uncommitted state.
    ''' </summary>
    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        Return DL.AccountPayable.CollectDataForPost(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, enumSyncType)
    End Function
    Public Shared Function CollectDataDetForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        Return DL.AccountPayable.CollectDataDetForPost(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, enumSyncType)
    End Function
    Public Shared Function CollectDataStatusForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        Return DL.AccountPayable.CollectDataStatusForPost(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, enumSyncType)
    End Function
    ''' <summary>
    ''' Pass-through delete over the program, company and date range, running in the caller's
    ''' transaction.
    ''' </summary>
    Public Shared Sub DeleteDataAllIsNotEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date)
        DL.AccountPayable.DeleteDataAllIsNotEditHO(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
    End Sub
    ''' <summary>
    ''' Imports a complete record as given. When IsEditHO is False, the existing status rows, detail
    ''' rows and header are deleted in that order, children before parent. The header, details and
    ''' history are then inserted with the incoming IDs, without renumbering, status checks, usage
    ''' recalculation or a new log row. When IsEditHO is True, the incoming data is ignored.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.AccountPayable)
        If DL.AccountPayable.IsEditHO(sqlCon, sqlTrans, clsData.ID) = False Then
            DL.AccountPayable.DeleteDataStatus(sqlCon, sqlTrans, clsData.ID)
            DL.AccountPayable.DeleteDataDetail(sqlCon, sqlTrans, clsData.ID)
            DL.AccountPayable.DeleteDataPure(sqlCon, sqlTrans, clsData.ID)
            DL.AccountPayable.SaveDataAll(sqlCon, sqlTrans, clsData)

            For Each dtlRow In clsData.Detail
                DL.AccountPayable.SaveDataDetail(sqlCon, sqlTrans, dtlRow)
            Next
            For Each rowHistory In clsData.StatusHistory
                DL.AccountPayable.SaveDataAllStatus(sqlCon, sqlTrans, rowHistory)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets the IsPostedHO flag on one record by ID.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal bolValue As Boolean)
        DL.AccountPayable.SetIsPostedHO(sqlCon, sqlTrans, strID, bolValue)
    End Sub
    ''' <summary>
    ''' Sets the same flag on every record matched by program, company and date range.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolValue As Boolean)
        DL.AccountPayable.SetIsPostedHO(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, bolValue)
    End Sub
    ''' <summary>
    ''' Sets IsEditHO over a range. While it is True for a record, SaveDataAll skips that record.
    ''' </summary>
    Public Shared Sub SetIsEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolValue As Boolean)
        DL.AccountPayable.SetIsEditHO(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, bolValue)
    End Sub
    ''' <summary>
    ''' Posts payments to the general ledger inside the caller's transaction. It first checks
    ''' account setup and that the period has no unapproved records. It then builds one journal per
    ''' transaction date, with a debit/credit pair for each row, saves and approves that journal,
    ''' and stamps the period's records for that date with the journal ID and the posted-to-GL flag.
    ''' </summary>
    Public Shared Sub GenerateJournal(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal strGenerateID As String)
        ' A value of 0 counts as an account that has not been set up. The run stops before any
        ' query.
        If UI.usUserApp.JournalPost.CoAofAccountPayable = 0 Then
            Err.Raise(515, , "Setup Akun Hutang Usaha terlebih dahulu")
        End If

        Dim dtData As DataTable
        ' Any record in the period that is still awaiting approval blocks the whole run, so a
        ' period is never posted in part. The last argument is passed as an empty string.
        dtData = DL.AccountPayable.ListDataOutstandingApprove(sqlCon, sqlTrans, intCompanyID, intProgramID, dtmDateFrom, dtmDateTo, "")
        If dtData.Rows.Count > 0 Then
            Err.Raise(515, , "Data tidak dapat diproses. Dikarenakan terdapat data yang belum disetujui untuk periode yang dipilih")
        End If
        ' Rows to post. A single row with CoAIDOfOutgoingPayment 0 stops the run before any
        ' journal is written.
        dtData = DL.AccountPayable.ListDataOutstandingGenerateJournalVer00(sqlCon, sqlTrans, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        Dim filerDataForCheck As DataRow() = dtData.Select("CoAIDOfOutgoingPayment=0")
        If filerDataForCheck.Count > 0 Then
            Err.Raise(515, , "Setup Akun Pembayaran Pembelian terlebih dahulu")
        End If
        Dim ds As New DataSetHelper
        ' Distinct transaction dates drive one journal each. The (CoA, Modules) pairs are
        ' collected over the whole period, so for a given date some pairs match no rows and add
        ' nothing.
        Dim dtGroupByDate As DataTable = ds.SelectGroupByInto("GroupTransactionDate", dtData, "TransactionDate", "", "TransactionDate")
        Dim dtGroupByCoA As DataTable = ds.SelectGroupByInto("GroupCoAIDOfOutgoingPayment", dtData, "CoAIDOfOutgoingPayment, Modules", "", "CoAIDOfOutgoingPayment, Modules")

        For Each drGroup As DataRow In dtGroupByDate.Rows
            Dim arrDet As New List(Of VO.JournalDet)
            Dim ctrAmount As Decimal = 0

            For Each drGroupByCoA As DataRow In dtGroupByCoA.Rows
                ' Selects the rows for this date, payment account and module. The DataTable.Select
                ' filter is built from the row values as text.
                Dim filerData As DataRow() = dtData.Select("TransactionDate='" & drGroup("TransactionDate") & "' AND CoAIDOfOutgoingPayment=" & drGroupByCoA("CoAIDOfOutgoingPayment") & " AND Modules='" & drGroupByCoA("Modules") & "'")
                For Each drOld As DataRow In filerData
                    Dim strRemarks As String = ""
                    ' The line remarks depend on the module code plus the formatted date. A code
                    ' not listed leaves the remarks empty.
                    If drOld("Modules") = "PDP" Then
                        strRemarks = "PEMBAYARAN PANJAR PEMBELIAN - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                    ElseIf drOld("Modules") = "PDM" Then
                        strRemarks = "PEMBAYARAN PANJAR PEMBELIAN [MANUAL] - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                    ElseIf drOld("Modules") = "PB" Then
                        strRemarks = "PEMBAYARAN SALDO - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                    ElseIf drOld("Modules") = "PI" Then
                        strRemarks = "PEMBAYARAN HUTANG PEMBELIAN - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                    ElseIf drOld("Modules") = "FDP" Then
                        strRemarks = "PEMBAYARAN PANJAR FEE - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                    ElseIf drOld("Modules") = "TDP" Then
                        strRemarks = "PEMBAYARAN PANJAR TRANSPORT - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                    ElseIf drOld("Modules") = "TI" Then
                        strRemarks = "PEMBAYARAN HUTANG TRANSPORT - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                    ElseIf drOld("Modules") = "FI" Then
                        strRemarks = "PEMBAYARAN HUTANG FEE - " & Format(drOld("TransactionDate"), "dd/MM/yyyy")
                    End If

                    ' Each row adds two lines of equal TotalDPP: a debit to the configured payable
                    ' account and a credit to the row's payment account, so every journal
                    ' balances. For module PI, account 10 and amount 100, the pair is debit 100
                    ' and credit 100, both with GroupID "PI-10".
                    arrDet.Add(New VO.JournalDet With {.CoAID = UI.usUserApp.JournalPost.CoAofAccountPayable, .DebitAmount = CDec(drOld("TotalDPP")), .CreditAmount = 0, .Remarks = strRemarks, .GroupID = drOld("Modules") & "-" & drOld("CoAIDOfOutgoingPayment")})
                    arrDet.Add(New VO.JournalDet With {.CoAID = CInt(drOld("CoAIDOfOutgoingPayment")), .DebitAmount = 0, .CreditAmount = CDec(drOld("TotalDPP")), .Remarks = strRemarks, .GroupID = drOld("Modules") & "-" & drOld("CoAIDOfOutgoingPayment")})
                    ' The journal total sums the debit side only. Rows of 100 and 50 on one date
                    ' give 150, not 300.
                    ctrAmount += drOld("TotalDPP")
                Next
            Next
            ' A date whose total is not positive gets no journal, and its records are neither
            ' linked to a journal nor marked as posted.
            If ctrAmount > 0 Then
                ' The journal is passed with empty ID and JournalNo, bolNew True and
                ' SaveAndSubmit. ReferencesID carries strGenerateID, which ties every journal of
                ' this run to one generation ID.
                Dim clsJournal As New VO.Journal With {.ProgramID = intProgramID, .CompanyID = intCompanyID, .ID = "", .JournalNo = "", .ReferencesID = strGenerateID, .JournalDate = CDate(drGroup("TransactionDate")), .TotalAmount = ctrAmount, .IsAutoGenerate = True, .StatusID = 3, .Remarks = "PEMBAYARAN - " & Format(drGroup("TransactionDate"), "dd/MM/yyyy"), .LogBy = UI.usUserApp.UserID, .Initial = "", .Detail = arrDet, .Save = VO.Save.Action.SaveAndSubmit}
                ' The ID that Journal.SaveData returns is the one used for the approval and the
                ' link below.
                Dim strJournalID As String = Journal.SaveData(sqlCon, sqlTrans, True, clsJournal)

                ' The journal is approved straight away in the same transaction, so posting it and
                ' approving it commit or roll back together.
                Journal.Approve(sqlCon, sqlTrans, strJournalID, "")
                ' From and to are both this date, so only that day's records get this journal's
                ' ID. Once SetIsPostedGL marks them, the IsPostedGL checks above stop later edits,
                ' deletes, submits and approval changes on them.
                DL.AccountPayable.UpdateJournalID(sqlCon, sqlTrans, intProgramID, intCompanyID, CDate(drGroup("TransactionDate")), CDate(drGroup("TransactionDate")), strJournalID)
                DL.AccountPayable.SetIsPostedGL(sqlCon, sqlTrans, intProgramID, intCompanyID, CDate(drGroup("TransactionDate")), CDate(drGroup("TransactionDate")), True, UI.usUserApp.UserID, Now)
            End If
        Next
    End Sub
End Class
End Namespace
