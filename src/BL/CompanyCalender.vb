' Business-layer operations for company calendar records, each opening its own SQL connection
' after calling Server.ServerDefault and delegating storage to DL.CompanyCalender. Read methods
' pass a Nothing transaction to the data layer. SaveData and DeleteData run everything in one
' transaction: they check the record's status, write the header and its detail rows or delete it,
' then append a status-history row through SaveDataStatus. Any failure rolls the whole transaction
' back and rethrows. Business-rule failures are raised as error 515 with a user-facing message.
Namespace BL
Public Class CompanyCalender
    ''' <summary>
    ''' Returns the data layer's table as-is; the connection is disposed when the Using block ends,
    ''' before the table is returned.
    ''' </summary>
    Public Shared Function ListData(ByVal intProgramID As Integer, _
                                    ByVal intCompanyID As Integer, _
                                    ByVal dtmDateFrom As Date, _
                                    ByVal dtmDateTo As Date, _
                                    ByVal intStatusID As Integer) As DataTable

        Dim sqlTrans As SqlClient.SqlTransaction = Nothing
        Dim dtbData As DataTable

        Server.ServerDefault()

        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            dtbData = DL.CompanyCalender.ListData(sqlCon, sqlTrans, intCompanyID, _
                                                   intProgramID, dtmDateFrom, _
                                                   dtmDateTo, intStatusID)
        End Using

        Return dtbData

    End Function

    ''' <summary>
    ''' Builds the record key from the company's initial, the two-digit program ID and the period's
    ''' year and month. Example: initial "ABC", program 5 and a period in month 3 gives "ABC-05-"
    ''' followed by the four-digit year and "03". Any two records with the same company, program and
    ''' month get the same key.
    ''' </summary>
    Public Shared Function GetNewID(ByRef sqlCon As SqlClient.SqlConnection, _
                                    ByRef sqlTrans As SqlClient.SqlTransaction, _
                                    dtmTransDate As Date, _
                                    intCompanyID As Integer, _
                                    intProgramID As Integer) As String
        Dim strID As String
        Dim clsCompany As VO.Company

        clsCompany = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)
        strID = clsCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-" & Format(dtmTransDate, "yyyyMM")
        Return strID
    End Function
    ''' <summary>
    ''' Returns the saved record's ID, which is generated here for new records.
    ''' </summary>
    Public Shared Function SaveData(ByVal bolNew As Boolean, ByVal clsData As VO.CompanyCalender) As String
        Dim sqlTrans As SqlClient.SqlTransaction
        Dim intStatusID As Integer
        Dim i As Integer

        Server.ServerDefault()

        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            ' Every later step joins this transaction, so a raised error undoes all writes made so
            ' far.
            sqlTrans = sqlCon.BeginTransaction

            Try
                If bolNew = True Then
                    ' The generated key overwrites any ID the caller set. Because the key is per
                    ' company, program and month, a second new record for the same month fails the
                    ' existence check below.
                    clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.Period, clsData.CompanyID, clsData.ProgramID)

                    If DL.CompanyCalender.DataExists(sqlCon, sqlTrans, clsData.ID) = True Then
                        Err.Raise(515, "", "Tidak dapat disimpan. Nomor " & clsData.ID & " sudah ada.")
                    End If
                Else
                    'hapus detail
                    DL.CompanyCalender.DeleteDataDetail(sqlCon, sqlTrans, clsData.ID)
                End If

                'cek status
                intStatusID = DL.CompanyCalender.GetStatusID(sqlCon, sqlTrans, clsData.ID)
                ' This status check also runs for new records, against the freshly generated ID.
                ' Approved or submitted records, and records already marked deleted, cannot be
                ' saved.
                If intStatusID = VO.Status.Values.Approved Then
                    Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data telah di approve")
                ElseIf intStatusID = VO.Status.Values.Submitted Then
                    Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data telah di submit")
                Else
                    If DL.CompanyCalender.IsDeleted(sqlCon, sqlTrans, clsData.ID) = True Then
                        Err.Raise(515, "", "Data tidak dapat disimpan. Dikarenakan data sudah pernah dihapus")
                    End If
                End If

                DL.CompanyCalender.SaveData(sqlCon, sqlTrans, bolNew, clsData)

                ' Detail rows are renumbered from 001 on every save. On edits, deleting the old
                ' details first keeps the new IDs from clashing with existing rows.
                i = 1
                For Each item In clsData.Detail
                    ' The detail ID is the header ID plus a three-digit sequence. For example, the
                    ' second item of "ABC-05-…" gets the suffix "-002". From item 1000 on, the
                    ' suffix grows to four digits.
                    item.ID = clsData.ID & "-" & Format(i, "000")
                    item.CompanyCalenderID = clsData.ID

                    DL.CompanyCalender.SaveDataDetail(sqlCon, sqlTrans, item)
                    i = i + 1
                Next

                ' The history row records "BARU" for new records and "EDIT" for updates, stamped
                ' with the current application user and the header's remarks.
                SaveDataStatus(sqlCon, sqlTrans, _
                               clsData.ID, IIf(bolNew, "BARU", "EDIT"), _
                               ERPSLib.UI.usUserApp.UserID, clsData.Remarks)

                sqlTrans.Commit()
            Catch ex As Exception
                ' Errors from Err.Raise arrive here as exceptions too, so validation failures also
                ' roll back before being rethrown to the caller.
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using

        Return clsData.ID
    End Function
    ''' <summary>
    ''' Loads one record by its key with no transaction.
    ''' </summary>
    Public Shared Function GetDetail(strID As String) As VO.CompanyCalender
        Dim sqlTrans As SqlClient.SqlTransaction = Nothing
        Dim dtbData As VO.CompanyCalender

        Server.ServerDefault()

        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            dtbData = DL.CompanyCalender.GetDetail(sqlCon, sqlTrans, strID)
        End Using

        Return dtbData
    End Function

    ''' <summary>
    ''' Refuses submitted, approved or already-deleted records, then deletes the record and logs a
    ''' "HAPUS" history row with the caller's remarks, all in one transaction.
    ''' </summary>
    Public Shared Sub DeleteData(ByVal strID As String, _
                                 ByVal strRemarks As String)
        Dim sqlTrans As SqlClient.SqlTransaction

        Dim intStatusID As Integer

        Server.ServerDefault()

        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            sqlTrans = sqlCon.BeginTransaction

            Try
                intStatusID = DL.CompanyCalender.GetStatusID(sqlCon, sqlTrans, strID)

                If intStatusID = VO.Status.Values.Submitted Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah di submit")
                ElseIf intStatusID = VO.Status.Values.Approved Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah di setujui")
                Else
                    If DL.CompanyCalender.IsDeleted(sqlCon, sqlTrans, strID) = True Then
                        Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data sudah pernah dihapus")
                    End If
                End If

                ' The history row is written after the delete inside the same transaction, so it
                ' still succeeds for the deleted ID.
                DL.CompanyCalender.DeleteData(sqlCon, sqlTrans, strID)

                SaveDataStatus(sqlCon, sqlTrans, strID, "HAPUS", ERPSLib.UI.usUserApp.UserID, strRemarks)

                sqlTrans.Commit()
            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Lists the detail rows that belong to one calendar header.
    ''' </summary>
    Public Shared Function ListDataDetail(ByVal strCompanyCalenderID As String) As DataTable

        Dim sqlTrans As SqlClient.SqlTransaction = Nothing
        Dim dtbData As DataTable

        Server.ServerDefault()

        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            dtbData = DL.CompanyCalender.ListDataDetail(sqlCon, sqlTrans, strCompanyCalenderID)
        End Using

        Return dtbData

    End Function
    ''' <summary>
    ''' Lists the status-history rows logged by SaveDataStatus for one calendar header.
    ''' </summary>
    Public Shared Function ListDataStatus(ByVal strCompanyCalenderID As String) As DataTable

        Dim sqlTrans As SqlClient.SqlTransaction = Nothing
        Dim dtbData As DataTable

        Server.ServerDefault()

        Using sqlCon As SqlClient.SqlConnection = DL.SQL.OpenConnection
            dtbData = DL.CompanyCalender.ListDataStatus(sqlCon, sqlTrans, strCompanyCalenderID)
        End Using

        Return dtbData

    End Function
    ''' <summary>
    ''' Runs inside the caller's connection and transaction, so the history row commits or rolls
    ''' back together with the change it describes.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlClient.SqlConnection, _
                                     ByRef sqlTrans As SqlClient.SqlTransaction, _
                                     strCompanyCalenderID As String, _
                                     strStatus As String, _
                                     strStatusBy As String, _
                                     strRemarks As String)
        Dim clsData As VO.CompanyCalenderStatus
        Dim strID As String

        ' The next history ID is the current maximum sequence plus one, formatted to three digits.
        ' If the maximum is 2, the new ID ends in "-003".
        strID = strCompanyCalenderID & "-" & _
                Format(DL.CompanyCalender.GetMaxIDStatus(sqlCon, sqlTrans, strCompanyCalenderID) + 1, "000")
        clsData = New VO.CompanyCalenderStatus With {.ID = strID, _
                                                     .CompanyCalenderID = strCompanyCalenderID, _
                                                     .Status = strStatus, _
                                                     .StatusBy = strStatusBy, _
                                                     .Remarks = strRemarks}
        DL.CompanyCalender.SaveDataStatus(sqlCon, sqlTrans, clsData)

    End Sub
End Class
End Namespace
