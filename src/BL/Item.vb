' Business rules for item master records and their dated purchase prices, sitting between callers
' and DL.Item. Methods that are not handed a connection call ServerDefault, open their own
' connection with SQL.OpenConnection and delegate to DL.Item. Writes run inside one transaction
' that commits at the end, or rolls back and rethrows on any exception. Purchase prices form
' consecutive periods per program, company and item: saving one trims the previous period,
' deleting is limited to the latest one, and both re-run Receive.ReCalculatePrice over the
' affected dates.
Option Explicit On

Imports System.Data.SqlClient
Imports ERPSLib.VO
Imports ERPSLib.DL

Namespace BL
Public Class Item

    ''' <summary>
    ''' Read-only list; no transaction is opened, so DL.Item receives Nothing for it.
    ''' </summary>
    Public Shared Function ListData() As DataTable

        Call ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Item.ListData(SQLCon, Nothing)
        End Using

    End Function

    'auto generate kode item
    Public Shared Function GetNewItemCode(ByRef sqlCon As SqlConnection, _
                                          ByRef sqlTrans As SqlTransaction, _
                                          ByVal intUomID As Integer) As String
        ' The code is the UOM ID padded to three digits plus a dash, e.g. UomID 5 gives "005-",
        ' and that prefix is what GetMaxCode is asked about.
        Dim strCode As String = Format(intUomID, "000") & "-"

        ' The value from GetMaxCode is appended unchanged, padded to seven digits: a result of 12
        ' gives "005-0000012". The caller's connection and transaction are used, so the lookup
        ' sees rows written earlier in the same transaction.
        strCode = strCode & Format(DL.Item.GetMaxCode(sqlCon, sqlTrans, strCode), "0000000")

        Return strCode

    End Function

    Public Shared Function SaveData(ByVal bolNew As Boolean, _
                                    ByVal clsData As VO.Item) As String

        Call ServerDefault()

        Using SQLCon As SqlConnection = SQL.OpenConnection()

            Dim SQLTrans As SqlTransaction = SQLCon.BeginTransaction

            Try
                If bolNew Then
                    ' A new record gets its ID from GetMaxID inside the same transaction as the
                    ' insert, before the duplicate check runs.
                    clsData.ID = DL.Item.GetMaxID(SQLCon, SQLTrans)
                End If

                ' A code is generated only for new records left blank; edited records keep
                ' whatever code they carry.
                If bolNew And clsData.Code.Trim = "" Then
                    clsData.Code = GetNewItemCode(SQLCon, SQLTrans, clsData.UomID)
                End If

                ' The check passes the record's own ID along with code and name; a match raises
                ' error 515, which the Catch turns into a rollback.
                If DL.Item.DataExists(SQLCon, SQLTrans, clsData.Code, clsData.Name, clsData.ID) Then
                    Err.Raise(515, "", "Barang dengan kode dan nama yang diinput sudah ada")
                End If

                Call DL.Item.SaveData(SQLCon, SQLTrans, bolNew, clsData)

                SQLTrans.Commit()

            Catch ex As Exception
                SQLTrans.Rollback()
                Throw (ex)
            End Try

            ' Returns the code so callers learn a generated value; this is reached only after a
            ' successful commit.
            Return clsData.Code

        End Using

    End Function


    Public Shared Function GetDetail(ByVal intID As Integer) As VO.Item

        Call ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Item.GetDetail(SQLCon, Nothing, intID)
        End Using

    End Function

    Public Shared Sub DeleteData(ByVal intID As Integer)

        Call ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = SQL.OpenConnection

            Try
                ' Items whose status ID is 2 are refused with error 515. No transaction is used,
                ' so the delete call runs on its own.
                If DL.Item.GetStatusID(SQLCon, Nothing, intID) = 2 Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Dikarenakan data telah tidak aktif")
                    Exit Sub
                End If

                Call DL.Item.DeleteData(SQLCon, Nothing, intID)

            Catch ex As Exception
                Throw (ex)
            End Try

        End Using

    End Sub

#Region "Purchase Price"
    Public Shared Function ListDataPurchasePrice(intProgramID As Integer, intCompanyID As Integer, intItemID As Integer, dtmDateFrom As Date, dtmDateTo As Date) As DataTable

        Call ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Item.ListDataPurchasePrice(SQLCon, Nothing, intProgramID, intCompanyID, intItemID, dtmDateFrom, dtmDateTo)
        End Using

    End Function

    Public Shared Function GetNewIDPurchasePrice(ByRef sqlCon As SqlConnection, _
                                        ByRef sqlTrans As SqlTransaction, _
                                        ByVal dtmTransDate As Date, _
                                        ByVal intCompanyID As Integer, _
                                        ByVal intProgramID As Integer) As String
        Dim strID As String
        Dim clsCompany As VO.Company
        clsCompany = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)
        ' Builds the prefix "IPP", the date as yyyyMMdd, the company's CompanyInitial, and the
        ' program ID padded to two digits, joined by dashes and ending in a dash.
        strID = "IPP" & Format(dtmTransDate, "yyyyMMdd") & "-" & clsCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-"

        ' Adds 1 to the highest number found for that prefix and pads it to four digits, so
        ' program 3 with a maximum of 41 ends in "-03-0042".
        strID = strID & Format(DL.Item.GetMaxIDPurchasePrice(sqlCon, sqlTrans, strID) + 1, "0000")

        Return strID
    End Function

    Public Shared Function SaveDataPurchasePrice(ByVal bolNew As Boolean, _
                                                ByVal clsData As ItemPurchasePrice) As Boolean
        Dim bolResult As Boolean = False

        Dim clsLastPurchasePrice As New ItemPurchasePrice
        Dim dtmDateFrom As Date, dtmDateTo As Date

        Call ServerDefault()

        Using SQLCon As SqlClient.SqlConnection = SQL.OpenConnection

            Dim SQLTrans As SqlClient.SqlTransaction = SQLCon.BeginTransaction
            Try

                ' A new price gets an ID stamped with the current date. For an edit, the stored
                ' period is read before any change so its old dates are still known for the later
                ' recalculation.
                If bolNew Then
                    clsData.ID = GetNewIDPurchasePrice(SQLCon, SQLTrans, Now, clsData.CompanyID, clsData.ProgramID)
                Else
                    Dim clsPrice As ItemPurchasePrice = DL.Item.GetDetailPurchasePrice(SQLCon, SQLTrans, clsData.ID)
                    dtmDateFrom = clsPrice.DateFrom
                    dtmDateTo = clsPrice.DateTo
                End If
                clsLastPurchasePrice = DL.Item.GetDetailLastPurchasePrice(SQLCon, SQLTrans, clsData.ProgramID, clsData.CompanyID, clsData.ID, clsData.ItemID)

                ' A second period for the same program, company and item may not start on the same
                ' date; the record's own ID is passed along with the date.
                If DL.Item.IsExistPurchasePriceDateFrom(SQLCon, SQLTrans, clsData.ProgramID, clsData.CompanyID, clsData.ID, clsData.DateFrom.Date, clsData.ItemID) Then
                    Err.Raise(515, "", "Data tidak dapat disimpan. Periode dari tanggal " & Format(clsData.DateFrom, "dd/MM/yyyy") & " telah ada sebelumnya.")
                End If

                ' When a previous price exists, its period is closed one day before the new start
                ' and saved with it. For example, a new start on the 10th sets the previous end to
                ' the 9th.
                If clsLastPurchasePrice.ID <> "" Then
                    clsLastPurchasePrice.DateTo = clsData.DateFrom.AddDays(-1)
                    If Format(clsData.DateFrom, "yyyyMMdd") <> Format(clsLastPurchasePrice.DateTo, "yyyyMMdd") Then
                        clsLastPurchasePrice.DateTo = clsLastPurchasePrice.DateTo
                        DL.Item.SaveDataPurchasePrice(SQLCon, SQLTrans, False, clsLastPurchasePrice)
                    End If
                End If
                Call DL.Item.SaveDataPurchasePrice(SQLCon, SQLTrans, bolNew, clsData)

                'recalculate data on stock
                Call Receive.ReCalculatePrice(SQLCon, SQLTrans, clsData.ProgramID, clsData.CompanyID, clsData.DateFrom, clsData.DateTo, clsData.ItemID)

                ' When an edit moved the start date and a previous price exists, stock prices are
                ' also recalculated over the period's old stored range, using the previous price's
                ' program, company and item.
                If Not bolNew And Format(clsData.DateFrom, "yyyyMMdd") <> Format(dtmDateFrom, "yyyyMMdd") And clsLastPurchasePrice.ID.Trim <> "" Then
                    Call Receive.ReCalculatePrice(SQLCon, SQLTrans, clsLastPurchasePrice.ProgramID, clsLastPurchasePrice.CompanyID, dtmDateFrom.Date, dtmDateTo.Date, clsLastPurchasePrice.ItemID)
                End If

                SQLTrans.Commit()
                bolResult = True
            Catch ex As Exception
                SQLTrans.Rollback()
                Throw (ex)
            End Try
        End Using
        ' Exceptions are rethrown, so callers receive either True or an exception.
        Return bolResult
    End Function

    Public Shared Function GetDetailPurchasePrice(strID As String) As ItemPurchasePrice
        Call ServerDefault()
        Using SQLCon As SqlClient.SqlConnection = SQL.OpenConnection
            Return DL.Item.GetDetailPurchasePrice(SQLCon, Nothing, strID)
        End Using
    End Function

    Public Shared Sub DeleteDataPurchasePrice(ByVal intProgramID As Integer, intCompanyID As Integer, ByVal strID As String, intItemID As Integer)

        Call ServerDefault()

        Using SQLCon As SqlClient.SqlConnection = SQL.OpenConnection

            Dim SQLTrans As SqlClient.SqlTransaction = SQLCon.BeginTransaction

            Try
                ' Only the latest period may be deleted; IDs are compared after trimming. The
                ' record is read before the delete because its dates are needed afterwards.
                Dim strLastID As String = DL.Item.GetIDLastPurchasePrice(SQLCon, SQLTrans, intProgramID, intCompanyID, intItemID)
                Dim clsPrice As ItemPurchasePrice = DL.Item.GetDetailPurchasePrice(SQLCon, SQLTrans, strID)
                Dim clsLastPrice As ItemPurchasePrice
                If (strLastID.Trim <> strID.Trim) Then
                    Err.Raise(515, "", "Data tidak dapat dihapus. Data hanya dapat dihapus jika data tersebut adalah data terakhir.")
                End If
                Call DL.Item.DeleteDataPurchasePrice(SQLCon, SQLTrans, strID)

                'update date to on last data
                clsLastPrice = DL.Item.GetDetailLastPurchasePrice(SQLCon, SQLTrans, intProgramID, intCompanyID, strID, intItemID)
                If clsLastPrice.ID <> "" Then
                    ' The period that is now last is reopened by setting its end to 3000/01/01,
                    ' the same far-future end used for the fallback recalculation below.
                    clsLastPrice.DateTo = CDate("3000/01/01")
                    DL.Item.SaveDataPurchasePrice(SQLCon, SQLTrans, False, clsLastPrice)
                End If

                ' Recalculates over the reopened period when one remains. Otherwise it
                ' recalculates from the deleted period's start to 3000/01/01. This overload takes
                ' an extra 0 before the item ID.
                If clsLastPrice.ID <> "" Then
                    Call Receive.ReCalculatePrice(SQLCon, SQLTrans, clsLastPrice.ProgramID, clsLastPrice.CompanyID, clsLastPrice.DateFrom.Date, clsLastPrice.DateTo.Date, 0, clsLastPrice.ItemID)
                Else
                    Call Receive.ReCalculatePrice(SQLCon, SQLTrans, clsPrice.ProgramID, clsPrice.CompanyID, clsPrice.DateFrom.Date, CDate("3000/01/01"), 0, clsPrice.ItemID)
                End If

                SQLTrans.Commit()

            Catch ex As Exception
                SQLTrans.Rollback()
                Throw (ex)
            End Try
        End Using

    End Sub

#End Region

#Region "For HO"
    ''' <summary>
    ''' The HO methods run on the caller's connection and transaction, with no ServerDefault, commit
    ''' or rollback here; the caller decides when the work becomes permanent.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, _
                                     ByRef sqlTrans As SqlTransaction) As DataTable

        Return DL.Item.CollectDataForPostToHO(sqlCon, sqlTrans)
    End Function

    ''' <summary>
    ''' Delegates the removal of all item rows to DL.Item inside the caller's transaction.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, _
                                         ByRef sqlTrans As SqlTransaction)

        Call DL.Item.DeleteDataAll(sqlCon, sqlTrans)
    End Sub

    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, _
                           ByRef sqlTrans As SqlTransaction, _
                           ByVal clsData As VO.Item)

        Call DL.Item.SaveDataAll(sqlCon, sqlTrans, clsData)
    End Sub

    Public Shared Function CollectDataPurchasePriceForPostToHO(ByRef sqlCon As SqlConnection, _
                                     ByRef sqlTrans As SqlTransaction) As DataTable

        Return DL.Item.CollectDataPurchasePriceForPostToHO(sqlCon, sqlTrans)
    End Function

    ''' <summary>
    ''' Purchase-price counterpart of DeleteDataAll, also bound to the caller's transaction.
    ''' </summary>
    Public Shared Sub DeleteDataAllPurchasePrice(ByRef sqlCon As SqlConnection, _
                                         ByRef sqlTrans As SqlTransaction)

        Call DL.Item.DeleteDataAllPurchasePrice(sqlCon, sqlTrans)
    End Sub

    Public Shared Sub SaveDataAllPurchasePrice(ByRef sqlCon As SqlConnection, _
                           ByRef sqlTrans As SqlTransaction, _
                           ByVal clsData As ItemPurchasePrice)

        Call DL.Item.SaveDataAllPurchasePrice(sqlCon, sqlTrans, clsData)
    End Sub

#End Region

End Class
End Namespace
