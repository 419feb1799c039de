' Builds and cancels general-ledger journal runs, each for one company, program, transaction type
' and date range. GenerateJournal checks each requested run against the last generated date and
' gives it an ID from GetNewID. It then hands the run to the journal generator of its type and
' records it, all inside one transaction. CancelGenerateJournal undoes one run in a single
' transaction: it deletes the journals that reference the run ID, clears the journal link and
' posted flag on the period's source documents, then deletes the run record.
Imports System.Data.SqlClient
Imports System.Globalization

Namespace BL
Public Class GenerateGL
    Shared Function ListData(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal intType As VO.GenerateGL.TypeValue, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As DataTable
        ' Moves the end date to 23:59:59 so that rows stamped during the last day are still in
        ' range. Any time of day on DateTo is dropped first, so the end is always 23:59:59
        ' of that same day.
        dtmDateTo = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)

        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Return DL.GenerateGL.ListData(sqlCon, Nothing, intCompanyID, intProgramID, intType, dtmDateFrom, dtmDateTo)
        End Using
    End Function

    ''' <summary>
    ''' Builds an ID shaped as CompanyInitial-PP-yyyyMMdd-yyyyMMdd-TypeInitial-N. PP is the program
    ''' ID padded to two digits, so 3 becomes "03" while 123 stays "123". N is one more than
    ''' GetMaxID for that prefix, so a maximum of 4 gives "5". Because it runs on the caller's
    ''' transaction, the maximum also counts rows written earlier in it.
    ''' </summary>
    Private Shared Function GetNewID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal intType As VO.GenerateGL.TypeValue) As Object
        Dim clsCompany As VO.Company
        clsCompany = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)

        Dim strNewID As String
        strNewID = clsCompany.CompanyInitial & "-" & _
                Format(intProgramID, "00") & "-" & _
                Format(dtmDateFrom, "yyyyMMdd") & "-" & _
                Format(dtmDateTo, "yyyyMMdd") & "-" & _
                VO.GenerateGL.TypeToInitial(intType) & "-"

        strNewID = strNewID & Format(DL.GenerateGL.GetMaxID(sqlCon, sqlTrans, strNewID) + 1, "0")
        Return strNewID
    End Function

    Shared Function LastGeneratedDate(ByVal intCompanyID As Integer, ByVal intProgramID As Integer, ByVal intType As VO.GenerateGL.TypeValue) As Date
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            ' The data-layer value is turned into text and parsed as exactly yyyyMMdd with the
            ' invariant culture, so the result is midnight of that day. A value of any other shape
            ' makes ParseExact throw.
            Return Date.ParseExact(CStr(DL.GenerateGL.LastGeneratedDate(sqlCon, Nothing, intCompanyID, intProgramID, intType)), "yyyyMMdd", CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' All runs in the list share one transaction, so a failure on any run also undoes the journals
    ''' and run records written for the earlier ones. An empty list still needs the posting setup,
    ''' then commits nothing and returns True.
    ''' </summary>
    Shared Function GenerateJournal(ByVal clsDataAll As List(Of VO.GenerateGL)) As Boolean
        Dim bolResult As Boolean = False
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()

            Try
                ' The posting setup is checked before anything is read. A missing setup therefore
                ' raises error 515 and rolls back a transaction that has done no work.
                If UI.usUserApp.JournalPost.LogBy Is Nothing Then
                    Err.Raise(515, , "Mohon agar Setup Posting Jurnal Transaksi terlebih dahulu melalui menu Setting -> Setup Generate Jurnal Transaksi")
                End If

                For Each clsData As VO.GenerateGL In clsDataAll
                    ' Both sides are yyyyMMdd numbers, which sort in the same order as the days
                    ' they stand for. So a run starting on or before the last generated day is
                    ' refused. The lookup runs inside the transaction and so sees anything written
                    ' earlier in this loop.
                    If CDbl(Format(clsData.DateFrom, "yyyyMMdd")) <= DL.GenerateGL.LastGeneratedDate(sqlCon, sqlTrans, clsData.CompanyID, clsData.ProgramID, clsData.TypeID) Then
                        Err.Raise(515, , "[" & VO.GenerateGL.TypeToName(clsData.TypeID) & "]" & "" & Chr(13) & Chr(10) & _
                                                "Periode Generate harus lebih besar dari tanggal terakhir Generate")
                    End If

                    ' DateFrom and DateTo are cut to their date parts here, so the ID and the
                    ' generator work on whole days whatever time the caller set.
                    clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.CompanyID, clsData.ProgramID, clsData.DateFrom.Date, _
                                            clsData.DateTo.Date, clsData.TypeID)

                    ' A given TypeID matches at most one of these five branches. A type outside
                    ' them generates no journal, but its run record is still saved below.
                    If clsData.TypeID = VO.GenerateGL.TypeValue.Receive Then
                        Receive.GenerateJournalVer2(sqlCon, sqlTrans, _
                                             clsData.ProgramID, clsData.CompanyID, clsData.DateFrom.Date, clsData.DateTo.Date, _
                                             clsData.ID)
                    End If
                    If clsData.TypeID = VO.GenerateGL.TypeValue.AccountPayable Then
                        AccountPayable.GenerateJournal(sqlCon, sqlTrans, _
                                             clsData.ProgramID, clsData.CompanyID, clsData.DateFrom.Date, clsData.DateTo.Date, _
                                             clsData.ID)
                    End If
                    If clsData.TypeID = VO.GenerateGL.TypeValue.Sales Then
                        Delivery.GenerateJournal(sqlCon, sqlTrans, _
                                             clsData.ProgramID, clsData.CompanyID, clsData.DateFrom.Date, clsData.DateTo.Date, _
                                             clsData.ID)
                    End If
                    If clsData.TypeID = VO.GenerateGL.TypeValue.AccountReceivable Then
                        AccountReceivable.GenerateJournal(sqlCon, sqlTrans, _
                                             clsData.ProgramID, clsData.CompanyID, clsData.DateFrom.Date, clsData.DateTo.Date, _
                                             clsData.ID)
                    End If
                    If clsData.TypeID = VO.GenerateGL.TypeValue.Cost Then
                        Cost.GenerateJournal(sqlCon, sqlTrans, _
                                             clsData.ProgramID, clsData.CompanyID, clsData.DateFrom.Date, clsData.DateTo.Date, _
                                             clsData.ID)
                    End If

                    ' The run record is saved after its journals, under the ID just built and on
                    ' the same transaction.
                    DL.GenerateGL.SaveData(sqlCon, sqlTrans, clsData)
                Next

                sqlTrans.Commit()
                bolResult = True

            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try

            Return bolResult
        End Using
    End Function

    Shared Function CancelGenerateJournal(ByVal clsData As VO.GenerateGL) As Boolean
        Dim bolResult As Boolean = False
        Server.ServerDefault()
        Using sqlCon As SqlConnection = DL.SQL.OpenConnection
            Dim sqlTrans As SqlTransaction = sqlCon.BeginTransaction()

            Try
                ' Moving DateTo to the last second of its day lets the per-type updates below
                ' reach documents stamped at any time on that day. The change is made on the
                ' clsData object the caller passed in.
                clsData.DateTo = clsData.DateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)

                ' Only day numbers are compared. A run whose end day falls before the last
                ' generated day is refused with error 515, so a cancel must reach at least that
                ' day.
                If CDbl(Format(clsData.DateTo, "yyyyMMdd")) < DL.GenerateGL.LastGeneratedDate(sqlCon, sqlTrans, clsData.CompanyID, clsData.ProgramID, clsData.TypeID) Then
                    Err.Raise(515, , "[" & VO.GenerateGL.TypeToName(clsData.TypeID) & "]" & "" & Chr(13) & Chr(10) & _
                                            "Periode Generate harus mulai dari tanggal terakhir Generate")
                End If

                Dim dtbData As DataTable
                ' Journals are found by using the run ID as their reference, limited to the run's
                ' company and program.
                dtbData = DL.Journal.ListDataByReferenceID(sqlCon, sqlTrans, clsData.CompanyID, clsData.ProgramID, clsData.ID)

                For Each drwData As DataRow In dtbData.Rows
                    ' For each journal, its ledger rows are removed first, then its status rows,
                    ' its detail rows and finally the journal itself. This way nothing that refers
                    ' to the journal outlives it.
                    DL.BukuBesar.DeleteDataByRefrencesID(sqlCon, sqlTrans, CInt(drwData("CompanyID")), CInt(drwData("ProgramID")), CStr(drwData("ID")))
                    DL.Journal.DeleteDataStatus(sqlCon, sqlTrans, CStr(drwData("ID")))
                    DL.Journal.DeleteDataDetail(sqlCon, sqlTrans, CStr(drwData("ID")))
                    DL.Journal.DeleteDataPure(sqlCon, sqlTrans, CStr(drwData("ID")))
                Next

                ' Sets the journal link to an empty string on the source documents of the run's
                ' type that fall between DateFrom and the extended DateTo.
                If clsData.TypeID = VO.GenerateGL.TypeValue.Receive Then
                    DL.Receive.UpdateJournalID(sqlCon, sqlTrans, _
                                                clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, "")
                End If
                If clsData.TypeID = VO.GenerateGL.TypeValue.AccountPayable Then
                    DL.AccountPayable.UpdateJournalID(sqlCon, sqlTrans, _
                                                        clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, "")
                End If

                If clsData.TypeID = VO.GenerateGL.TypeValue.Sales Then
                    DL.Delivery.UpdateJournalID(sqlCon, sqlTrans, _
                                                clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, "")
                End If
                If clsData.TypeID = VO.GenerateGL.TypeValue.AccountReceivable Then
                    DL.AccountReceivable.UpdateJournalID(sqlCon, sqlTrans, _
                                                        clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, "")
                End If
                If clsData.TypeID = VO.GenerateGL.TypeValue.Cost Then
                    DL.Cost.UpdateJournalID(sqlCon, sqlTrans, _
                                            clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, "")
                End If

                ' Then marks those same documents as not posted by passing False, an empty string
                ' and a fixed date string to SetIsPostedGL.
                If clsData.TypeID = VO.GenerateGL.TypeValue.Receive Then
                    DL.Receive.SetIsPostedGL(sqlCon, sqlTrans, _
                                                clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, False, "", "2000/01/01")
                End If
                If clsData.TypeID = VO.GenerateGL.TypeValue.AccountPayable Then
                    DL.AccountPayable.SetIsPostedGL(sqlCon, sqlTrans, _
                                                        clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, False, "", "2000/01/01")
                End If

                If clsData.TypeID = VO.GenerateGL.TypeValue.Sales Then
                    DL.Delivery.SetIsPostedGL(sqlCon, sqlTrans, _
                                                clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, False, "", "2000/01/01")
                End If
                If clsData.TypeID = VO.GenerateGL.TypeValue.AccountReceivable Then
                    DL.AccountReceivable.SetIsPostedGL(sqlCon, sqlTrans, _
                                                        clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, False, "", "2000/01/01")
                End If
                If clsData.TypeID = VO.GenerateGL.TypeValue.Cost Then
                    DL.Cost.SetIsPostedGL(sqlCon, sqlTrans, _
                                                        clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, False, "", "2000/01/01")
                End If

                ' The run record is deleted last, after its journals and document links are
                ' undone. The commit below makes every step take effect together, and any earlier
                ' failure rolls all of them back.
                DL.GenerateGL.DeleteData(sqlCon, sqlTrans, clsData)

                sqlTrans.Commit()
                bolResult = True

            Catch ex As Exception
                sqlTrans.Rollback()
                Throw ex
            End Try

            Return bolResult
        End Using
    End Function
End Class
End Namespace
