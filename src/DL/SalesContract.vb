Namespace DL
''' <summary>
''' Data access for sales contracts, their lines and status history. Every method runs on the
''' caller's connection and transaction, so the caller owns commit and rollback.
''' </summary>
Public Class SalesContract

#Region "Master"
    ''' <summary>
    ''' Lists contracts of one program and company in a date range, optionally by status.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, dtmDateFrom As DateTime, dtmDateTo As DateTime, intStatusID As Integer) As DataTable
        ' Each contract is named with its status, partner, company and program through inner
        ' joins. A contract whose StatusID, BPID, CompanyID or ProgramID has no master row is
        ' therefore left out of the list, not shown with blanks.
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' GrandTotal is worked out here, not stored: base plus VAT, minus withholding, plus
            ' manual rounding. Example: 1,000,000+110,000-20,000+500 = 1,090,500. SubmitDate and
            ' ApprovedDate come back as NULL while their user column is empty. Both date bounds
            ' are inclusive and compared with their time parts as passed. Unlike the sync
            ' collectors, dtmDateTo is not moved to the end of its day here.
            .CommandText =
"SELECT 
   A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.SCNumber, A.SCDate, 
   A.ReferencesNumber, A.BPID, C.Code AS BPCode, C.Name AS BPName, A.PPN, A.PPH, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, 
   A.TotalDPP+A.TotalPPN-A.TotalPPh+A.RoundingManual AS GrandTotal, A.IsDeleted, A.Remarks, A.StatusID, B.Name AS StatusInfo, A.SubmitBy, CASE WHEN A.SubmitBy='' THEN NULL ELSE A.SubmitDate END AS SubmitDate, 
   A.ApprovedBy, CASE WHEN A.ApprovedBy = '' THEN NULL ELSE A.ApprovedDate END AS ApprovedDate, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate 
FROM traSalesContract A 
INNER JOIN mstStatus B ON 
   A.StatusID=B.ID 
INNER JOIN mstBusinessPartner C ON 
   A.BPID=C.ID 
INNER JOIN mstCompany MC ON 
   A.CompanyID=MC.ID 
INNER JOIN mstProgram MP ON 
   A.ProgramID=MP.ID 
WHERE 
   A.ProgramID=@ProgramID 
   AND A.CompanyID=@CompanyID 
   AND A.SCDate>=@DateFrom AND A.SCDate<=@DateTo 
"
            ' @StatusID is always added but used only when the filter text is appended. A value of
            ' 0 or below lists every status, including Deleted.
            If intStatusID > 0 Then
                .CommandText +=
"   AND A.StatusID=@StatusID 
"
            End If

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' DateFrom and DateTo are sent with their time parts. Example: a DateTo at 00:00 of a
            ' day keeps a contract dated exactly at midnight of that day but drops one with a
            ' later time on that day.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = intStatusID

        End With

        ' The returned table carries the SELECT columns under their aliases, such as ProgramName,
        ' BPCode, StatusInfo and GrandTotal, so anything bound to it depends on those names.
        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Approved contracts of one partner that still have base amount left to be paid.
    ''' </summary>
    Public Shared Function ListDataOustandingPayment(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, intBPID As Integer) As DataTable
        ' The join to traSalesContractDet yields one row per line, and SELECT DISTINCT folds those
        ' rows back into one row per contract. The same inner join also leaves out a contract that
        ' has no lines at all.
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The open-amount test uses base amounts only; taxes and rounding are left out.
            ' Example: TotalDPP 1,000,000, DPAmount 300,000 and ReceiveAmount 500,000 leave
            ' 200,000, so the contract is listed. With ReceiveAmount 700,000 the result is 0 and
            ' it is not. DPAmount and ReceiveAmount are the stored totals written by
            ' CalculateTotalUsedDownPayment and CalculateTotalUsedReceive, so this list is only as
            ' current as their last run.
            .CommandText =
"SELECT DISTINCT 
   A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.SCNumber, A.SCDate, 
   A.ReferencesNumber, A.BPID, C.Code AS BPCode, C.Name AS BPName, A.PPN, A.PPH, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, 
   A.TotalDPP+A.TotalPPN-A.TotalPPh+A.RoundingManual AS GrandTotal, A.Remarks, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate 
FROM traSalesContract A 
INNER JOIN traSalesContractDet A1 ON 
   A.ID=A1.SCID 
INNER JOIN mstStatus B ON 
   A.StatusID=B.ID 
INNER JOIN mstBusinessPartner C ON 
   A.BPID=C.ID 
INNER JOIN mstCompany MC ON 
   A.CompanyID=MC.ID 
INNER JOIN mstProgram MP ON 
   A.ProgramID=MP.ID 
WHERE 
   A.ProgramID=@ProgramID 
   AND A.CompanyID=@CompanyID 
   AND A.BPID=@BPID 
   AND A.TotalDPP-A.DPAmount-A.ReceiveAmount>0
   AND A.StatusID=@StatusID 
"
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
            ' The status is fixed to Approved, not taken from the caller. Draft, Submit, Done and
            ' Deleted contracts never appear here, whatever their amounts.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Approved

        End With

        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Approved contracts of one partner with at least one line not fully delivered.
    ''' </summary>
    Public Shared Function ListDataOustandingDelivery(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, intBPID As Integer) As DataTable
        ' The header columns and filters are the same as in the outstanding payment list, but the
        ' test is made per line. A contract qualifies when any one of its lines still has quantity
        ' left, and DISTINCT keeps it to one row however many lines qualify.
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Example: lines of 10 and 8 units with 10 and 5 delivered leave 0 and 3, so the
            ' contract is listed because of its second line. DeliveryQuantity is the value
            ' CalculateDeliveryTotalUsed writes from traDelivery, so a line reads as open until
            ' that method has run for its deliveries.
            .CommandText =
"SELECT DISTINCT 
   A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.SCNumber, A.SCDate, 
   A.ReferencesNumber, A.BPID, C.Code AS BPCode, C.Name AS BPName, A.PPN, A.PPH, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, 
   A.TotalDPP+A.TotalPPN-A.TotalPPh+A.RoundingManual AS GrandTotal, A.Remarks, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate 
FROM traSalesContract A 
INNER JOIN traSalesContractDet A1 ON 
   A.ID=A1.SCID 
INNER JOIN mstStatus B ON 
   A.StatusID=B.ID 
INNER JOIN mstBusinessPartner C ON 
   A.BPID=C.ID 
INNER JOIN mstCompany MC ON 
   A.CompanyID=MC.ID 
INNER JOIN mstProgram MP ON 
   A.ProgramID=MP.ID 
WHERE 
   A.ProgramID=@ProgramID 
   AND A.CompanyID=@CompanyID 
   AND A.BPID=@BPID 
   AND A1.Quantity-A1.DeliveryQuantity>0
   AND A.StatusID=@StatusID 
"
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
            ' A contract that Unapprove returns to Submit drops out of this list until Approve
            ' runs on it again.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Approved

        End With

        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts when bolNew is true, otherwise updates the row with clsData.ID.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, bolNew As Boolean, clsData As VO.SalesContract)
        ' One command carries both the INSERT and the UPDATE forms. Only bolNew decides which text
        ' runs, so the caller must already know whether the ID exists. An UPDATE whose ID matches
        ' no row changes no row.
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            If bolNew Then
                ' On insert CreatedBy is taken from LogBy, and both dates use server time, not
                ' client time. LogInc, IsPostedHO and IsEditHO are not in the column list, so they
                ' take whatever the table supplies.
                .CommandText =
"INSERT INTO traSalesContract
	(ID, ProgramID, CompanyID, SCNumber, SCDate, ReferencesNumber, BPID, 
	 PPN, PPH, TotalDPP, TotalPPN, TotalPPH, RoundingManual, 
	 Remarks, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)
VALUES 
	(@ID, @ProgramID, @CompanyID, @SCNumber, @SCDate, @ReferencesNumber, @BPID, 
	 @PPN, @PPH, @TotalDPP, @TotalPPN, @TotalPPH, @RoundingManual, 
	 @Remarks, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())
"
            Else
                ' The update writes every editable header column from clsData, so a field the
                ' caller leaves at its default overwrites the stored value. Creation, submit,
                ' approval, done and paid-amount columns are not touched. LogInc counts edits: a
                ' row saved new and then updated twice holds the table's starting value plus 2.
                ' IsPostedHO=0 puts the row back into the LocationToHO collection. IsEditHO=1 puts
                ' it into the HOToLocation collection and keeps it from DeleteDataAllIsNotEditHO.
                .CommandText =
"UPDATE traSalesContract SET 
	ProgramID=@ProgramID, 
	CompanyID=@CompanyID, 
	SCNumber=@SCNumber, 
	SCDate=@SCDate, 
	ReferencesNumber=@ReferencesNumber, 
	BPID=@BPID, 
	PPN=@PPN, 
	PPH=@PPH, 
	TotalDPP=@TotalDPP, 
	TotalPPN=@TotalPPN, 
	TotalPPH=@TotalPPH, 
	RoundingManual=@RoundingManual, 
	Remarks=@Remarks, 
	StatusID=@StatusID, 
	LogInc=LogInc+1, 
	LogBy=@LogBy, 
	LogDate=GETDATE(),
	IsPostedHO=0, 
	IsEditHO=1 
WHERE
	ID=@ID
"
            End If

            ' Both statements share this one parameter set. On insert @ID becomes the new key; on
            ' update it picks the row. SqlParameter cuts a longer string to the declared size
            ' before sending it, e.g. LogBy to 20 characters and Remarks to 250.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@SCNumber", SqlDbType.VarChar, 100).Value = clsData.SCNumber
            .Parameters.Add("@SCDate", SqlDbType.DateTime).Value = clsData.SCDate
            .Parameters.Add("@ReferencesNumber", SqlDbType.VarChar, 100).Value = clsData.ReferencesNumber
            .Parameters.Add("@BPID", SqlDbType.Int).Value = clsData.BPID
            .Parameters.Add("@PPN", SqlDbType.Decimal).Value = clsData.PPN
            .Parameters.Add("@PPH", SqlDbType.Decimal).Value = clsData.PPH
            .Parameters.Add("@TotalDPP", SqlDbType.Decimal).Value = clsData.TotalDPP
            .Parameters.Add("@TotalPPN", SqlDbType.Decimal).Value = clsData.TotalPPN
            .Parameters.Add("@TotalPPH", SqlDbType.Decimal).Value = clsData.TotalPPH
            .Parameters.Add("@RoundingManual", SqlDbType.Decimal).Value = clsData.RoundingManual
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            ' StatusID is written exactly as the caller sets it, so SaveData can put a contract in
            ' any status. The dedicated status methods are the ones that also stamp who made the
            ' change and when.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

        End With

        Try
            ' An error from the statement, such as a constraint violation, leaves this method as
            ' an exception. The caller's transaction can then be rolled back as a whole.
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Edits the header text of an existing contract.
    ''' </summary>
    Public Shared Sub EditAdditional(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.SalesContract)
        ' This update runs independently of SaveData. Changes to amounts, partner, status or lines
        ' have to go through SaveData and the detail methods instead.
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Changes only the descriptive header fields. Amounts, partner, status and lines stay
            ' as they are. It still bumps LogInc and sets the same sync flags as SaveData, so the
            ' change travels in both sync directions.
            .CommandText =
"UPDATE traSalesContract SET 
	SCNumber=@SCNumber, 
	SCDate=@SCDate, 
	ReferencesNumber=@ReferencesNumber, 
	Remarks=@Remarks, 
	LogInc=LogInc+1, 
	LogBy=@LogBy, 
	LogDate=GETDATE(),
	IsPostedHO=0, 
	IsEditHO=1 
WHERE
	ID=@ID
"
            ' ID is used only to find the row. The four text fields and LogBy are the whole
            ' change, so the caller may leave the other clsData fields empty.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@SCNumber", SqlDbType.VarChar, 100).Value = clsData.SCNumber
            .Parameters.Add("@SCDate", SqlDbType.DateTime).Value = clsData.SCDate
            .Parameters.Add("@ReferencesNumber", SqlDbType.VarChar, 100).Value = clsData.ReferencesNumber
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads one contract with its payment and receipt totals.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String) As VO.SalesContract
        ' Reads one row by ID through a data reader and copies each column into a new
        ' SalesContract. The down-payment and receipt totals come straight from the stored
        ' columns, so they reflect the last runs of CalculateTotalUsedDownPayment and
        ' CalculateTotalUsedReceive.
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        ' With no matching row this empty object is returned rather than Nothing, so callers must
        ' check its fields. There is no join to mstStatus here, unlike ListData.
        Dim clsData As New VO.SalesContract

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' Unlike ListData, SubmitDate and ApprovedDate are read raw here, so a cleared
                ' submitter or approver still comes back with the old date. The inner joins to
                ' partner, company and program mean that a contract whose master rows are missing
                ' comes back as an empty object, the same as a wrong ID.
                .CommandText =
"SELECT 
   A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.SCNumber, A.SCDate, 
   A.ReferencesNumber, A.BPID, C.Code AS BPCode, C.Name AS BPName, A.PPN, A.PPH, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, 
   A.TotalDPP+A.TotalPPN-A.TotalPPh+A.RoundingManual AS GrandTotal, A.IsDeleted, A.Remarks, A.StatusID, A.SubmitBy, A.SubmitDate, 
   A.ApproveL1, A.ApproveL1Date, A.ApprovedBy, A.ApprovedDate, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, 
   A.DPAmount, A.DPAmountPPN, A.DPAmountPPH, A.ReceiveAmount, A.ReceiveAmountPPN, A.ReceiveAmountPPH, A.AllocateDPAmount 
FROM traSalesContract A 
INNER JOIN mstBusinessPartner C ON 
   A.BPID=C.ID 
INNER JOIN mstCompany MC ON 
   A.CompanyID=MC.ID 
INNER JOIN mstProgram MP ON 
   A.ProgramID=MP.ID 
WHERE 
   A.ID=@ID 
"
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

            End With

            ' The command already carries sqlTrans, so this read sees changes made earlier in the
            ' same transaction.
            sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlRead
                If .HasRows Then
                    .Read()

                    ' Each .Item value is converted to the property's type on assignment. DoneBy
                    ' and DoneDate are not in this SELECT, so those properties keep the defaults
                    ' of a new object.
                    clsData.ID = .Item("ID")
                    clsData.ProgramID = .Item("ProgramID")
                    clsData.ProgramName = .Item("ProgramName")
                    clsData.CompanyID = .Item("CompanyID")
                    clsData.CompanyName = .Item("CompanyName")
                    clsData.SCNumber = .Item("SCNumber")
                    clsData.SCDate = .Item("SCDate")
                    clsData.ReferencesNumber = .Item("ReferencesNumber")
                    clsData.BPID = .Item("BPID")
                    clsData.BPCode = .Item("BPCode")
                    clsData.BPName = .Item("BPName")
                    clsData.PPN = .Item("PPN")
                    clsData.PPH = .Item("PPH")
                    clsData.TotalDPP = .Item("TotalDPP")
                    clsData.TotalPPN = .Item("TotalPPN")
                    clsData.TotalPPH = .Item("TotalPPH")
                    clsData.RoundingManual = .Item("RoundingManual")
                    clsData.GrandTotal = .Item("GrandTotal")
                    clsData.IsDeleted = .Item("IsDeleted")
                    clsData.Remarks = .Item("Remarks")
                    clsData.StatusID = .Item("StatusID")
                    clsData.SubmitBy = .Item("SubmitBy")
                    clsData.SubmitDate = .Item("SubmitDate")
                    clsData.ApproveL1 = .Item("ApproveL1")
                    clsData.ApproveL1Date = .Item("ApproveL1Date")
                    clsData.ApprovedBy = .Item("ApprovedBy")
                    clsData.ApprovedDate = .Item("ApprovedDate")
                    clsData.CreatedBy = .Item("CreatedBy")
                    clsData.CreatedDate = .Item("CreatedDate")
                    clsData.LogInc = .Item("LogInc")
                    clsData.LogBy = .Item("LogBy")
                    clsData.LogDate = .Item("LogDate")
                    clsData.DPAmount = .Item("DPAmount")
                    clsData.DPAmountPPN = .Item("DPAmountPPN")
                    clsData.DPAmountPPH = .Item("DPAmountPPH")
                    clsData.ReceiveAmount = .Item("ReceiveAmount")
                    clsData.ReceiveAmountPPN = .Item("ReceiveAmountPPN")
                    clsData.ReceiveAmountPPH = .Item("ReceiveAmountPPH")
                    clsData.AllocateDPAmount = .Item("AllocateDPAmount")

                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            ' Closing the reader in Finally frees the connection for the caller's next command. A
            ' SqlConnection without multiple active result sets allows only one open reader at a
            ' time. The other reader methods below close their reader the same way.
            If sqlRead IsNot Nothing Then sqlRead.Close()
        End Try

        Return clsData

    End Function

    ''' <summary>
    ''' Marks a contract as Deleted without removing it, moving straight to Deleted from whatever
    ''' status it had, with nothing checked first. IsDeleted and GetStatusID both see the change,
    ''' and ListData with a status filter of 0 or below still lists the row.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Soft delete: the row and its lines and status history stay, and DataExists still
            ' sees its SCNumber. Sync flags are not touched here, unlike SaveData.
            .CommandText =
"UPDATE traSalesContract SET 
   StatusID=@StatusID, 
   IsDeleted=1 
WHERE 
   ID=@ID 
"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Deleted

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Once the header row is gone, IsDeleted and GetStatusID return False and 0, just as for an ID
    ''' that never existed. Only SqlException is caught and rethrown here; any other exception
    ''' passes out unchanged.
    ''' </summary>
    Public Shared Sub DeleteDataPure(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Hard delete of the header only. Lines and status rows are removed by
            ' DeleteDataDetail and DeleteDataStatus.
            .CommandText =
"DELETE traSalesContract
WHERE 
   ID=@ID 
"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the running number at the end of the latest ID with a given prefix.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strNewID As String) As Integer
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim intID As Integer = 0

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' Takes the highest last four characters among the IDs that start with strNewID.
                ' Example: "ABC-0007" gives 7. The conversion to Integer needs those four
                ' characters to be digits. With no matching row HasRows is false and 0
                ' is returned. The ISNULL only covers a NULL ID.
                .CommandText =
"SELECT TOP 1 
   ISNULL(RIGHT(ID, 4),'0000') AS ID 
FROM traSalesContract 
WHERE 
   LEFT(ID,@Length)=@ID 
ORDER BY RIGHT(ID, 4) DESC 
"
                ' The parameter is sized to the prefix, so LEFT(ID,@Length) and @ID compare the
                ' same number of characters. Example: prefix "ABC-" of length 4 matches "ABC-0007"
                ' and "ABC-0012". The DESC order on the text suffixes picks "0012", which is also
                ' the numeric maximum because every suffix is four digits wide.
                .Parameters.Add("@ID", SqlDbType.VarChar, strNewID.Length).Value = strNewID
                .Parameters.Add("@Length", SqlDbType.Int).Value = strNewID.Length

            End With

            sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlRead
                If .HasRows Then
                    .Read()

                    ' The text suffix becomes an Integer on assignment, e.g. "0012" becomes 12. A
                    ' failed conversion is rethrown to the caller by the Catch below.
                    intID = .Item("ID")

                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlRead IsNot Nothing Then sqlRead.Close()
        End Try

        Return intID
    End Function

    ''' <summary>
    ''' True when another contract already uses this SCNumber.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strSCNumber As String, strID As String) As Boolean
        Dim bolResult As Boolean = False
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' The check excludes the row's own ID so an edit does not clash with itself.
                ' Soft-deleted contracts are not excluded, so their numbers stay taken.
                .CommandText =
"SELECT TOP 1 
   ID 
FROM traSalesContract 
WHERE  
   SCNumber=@SCNumber 
   AND ID<>@ID 
"
                .Parameters.Add("@SCNumber", SqlDbType.VarChar, 100).Value = strSCNumber
                ' For a new contract, any ID not yet in the table lets every existing row count in
                ' the check.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

            End With

            sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlRead
                ' HasRows alone decides the result, so the matching row is never read. Example:
                ' saving number X on contract A while contract B holds X gives True; saving X on B
                ' itself gives False.
                If .HasRows Then bolResult = True
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlRead IsNot Nothing Then sqlRead.Close()
        End Try

        Return bolResult
    End Function

    ''' <summary>
    ''' Returns 0 when the ID does not exist.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String) As Integer
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim intResult As Integer = 0

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText =
"SELECT TOP 1 
   StatusID 
FROM traSalesContract 
WHERE  
   ID=@ID 
"
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

            End With

            sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlRead
                If .HasRows Then
                    .Read()
                    ' The column value converts to Integer on assignment. Every StatusID this
                    ' class writes in its own statements comes from VO.Status.Values.
                    intResult = .Item("StatusID")
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlRead IsNot Nothing Then sqlRead.Close()
        End Try

        Return intResult
    End Function

    ''' <summary>
    ''' A missing ID gives False, the same as a live contract.
    ''' </summary>
    Public Shared Function IsDeleted(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String) As Boolean
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim bolIsDeleted As Boolean = False

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' Only the IsDeleted flag is tested, not StatusID. A row marked by DeleteData
                ' still reads True after a later SaveData writes another status, because SaveData
                ' never resets IsDeleted.
                .CommandText =
"SELECT TOP 1 
   StatusID 
FROM traSalesContract 
WHERE  
   ID=@ID 
   AND IsDeleted=1 
"
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

            End With

            sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlRead
                If .HasRows Then
                    .Read()
                    bolIsDeleted = True
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlRead IsNot Nothing Then sqlRead.Close()
        End Try

        Return bolIsDeleted
    End Function

    ''' <summary>
    ''' True when the lines of this contract have any delivered quantity.
    ''' </summary>
    Public Shared Function IsAlreadyDelivery(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String) As Boolean
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim bolIsAlreadyDelivery As Boolean = False

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' An aggregate without GROUP BY always returns one row, so HasRows is true even
                ' for a contract with no lines. In that case the sum is NULL rather than 0.
                .CommandText =
"SELECT TOP 1 
   SUM(DeliveryQuantity) AS DeliveryQuantity 
FROM traSalesContractDet 
WHERE  
   SCID=@ID 
"
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

            End With

            sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlRead
                If .HasRows Then
                    .Read()
                    ' AndAlso skips the comparison when the sum is DBNull, so a contract without
                    ' lines returns False. Example: lines with 0 and 4 delivered sum to 4 and give
                    ' True; lines with 0 and 0 give False.
                    If Not IsDBNull(.Item("DeliveryQuantity")) AndAlso .Item("DeliveryQuantity") > 0 Then bolIsAlreadyDelivery = True
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlRead IsNot Nothing Then sqlRead.Close()
        End Try

        Return bolIsAlreadyDelivery
    End Function

    ''' <summary>
    ''' The status steps in this class come in pairs. Submit and Unsubmit move between Draft and
    ''' Submit, Approve and Unapprove between Submit and Approved, and Done and CancelDone between
    ''' Approved and Done. Each one sets its target status by ID alone, so this class enforces no
    ''' order between them.
    ''' </summary>
    Public Shared Sub Submit(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Records the session user from UI.usUserApp, not clsData.LogBy. The current status is
            ' not checked, and sync flags are not changed.
            .CommandText =
"UPDATE traSalesContract SET 
    StatusID=@StatusID, 
    SubmitBy=@LogBy, 
    SubmitDate=GETDATE() 
WHERE   
    ID=@ID 
"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Submit
            ' The submitter is read from the session object UI.usUserApp at call time, which is
            ' why the method takes no user argument.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Shared Sub Unsubmit(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Back to Draft. SubmitDate is kept; ListData hides it because SubmitBy is empty.
            .CommandText =
"UPDATE traSalesContract SET 
    StatusID=@StatusID, 
    SubmitBy='' 
WHERE   
    ID=@ID 
"
            ' Only SubmitBy is cleared here. The approval columns are left as they are.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Draft

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Shared Sub Approve(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Approval is single level: the same user and time fill both ApproveL1 and ApprovedBy.
            .CommandText =
"UPDATE traSalesContract SET 
    StatusID=@StatusID, 
    ApproveL1=@LogBy, 
    ApproveL1Date=GETDATE(), 
    ApprovedBy=@LogBy, 
    ApprovedDate=GETDATE() 
WHERE   
    ID=@ID 
"
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Approved
            ' Both approval columns are filled from the same parameter in one statement, so they
            ' agree after an approve. The non-empty ApprovedBy also makes the contract eligible
            ' for ListDataDetailOutstandingDP.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Shared Sub Unapprove(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Unapprove returns the contract to Submit, not Draft. Approval dates are kept and
            ' only hidden by ListData.
            .CommandText =
"UPDATE traSalesContract SET 
    StatusID=@StatusID, 
    ApproveL1='', 
    ApprovedBy='' 
WHERE   
    ID=@ID 
"
            ' Clearing ApprovedBy takes the contract out of ListDataDetailOutstandingDP, whose
            ' filter is ApprovedBy<>''. StatusID Submit takes it out of the two outstanding
            ' contract lists.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Submit

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Shared Sub Done(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Once Done, the contract leaves the outstanding payment and delivery lists, which
            ' require StatusID Approved.
            .CommandText =
"UPDATE traSalesContract SET 
    StatusID=@StatusID, 
    DoneBy=@LogBy, 
    DoneDate=GETDATE() 
WHERE   
    ID=@ID 
"
            ' DoneBy and DoneDate are read back only by CollectDataForPost and written only here,
            ' by CancelDone and by SaveDataAll. GetDetail and ListData do not return them.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Done
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Shared Sub CancelDone(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Returns to Approved and clears DoneBy. DoneDate keeps its last value.
            .CommandText =
"UPDATE traSalesContract SET 
    StatusID=@StatusID, 
    DoneBy='' 
WHERE   
    ID=@ID 
"
            ' With the status back at Approved, the contract reappears in the outstanding payment
            ' and delivery lists if it still has base amount or quantity open.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Approved
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Shared Sub CalculateTotalUsedDownPayment(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' The down-payment totals are rebuilt from the receivable records on every call, not
            ' adjusted by a delta. Repeated calls give the same result. Only headers with Modules
            ' 'SDP' and IsDeleted=0 count, matched to this contract through ARD.SalesID. The three
            ' subqueries share one filter, so a change to it must be made in all three.
            .CommandText =
"UPDATE traSalesContract SET 	
	DPAmount=	
	(	
		SELECT	
			ISNULL(SUM(ARD.Amount),0) TotalPayment		
		FROM traAccountReceivableDet ARD 	
		INNER JOIN traAccountReceivable ARH ON	
			ARD.ARID=ARH.ID 	
			AND ARH.Modules=@Modules 
		WHERE 	
			ARD.SalesID=@ID 	
			AND ARH.IsDeleted=0 	
	), 
	DPAmountPPN=	
	(	
		SELECT	
			ISNULL(SUM(ARD.PPN),0) TotalPayment		
		FROM traAccountReceivableDet ARD 	
		INNER JOIN traAccountReceivable ARH ON	
			ARD.ARID=ARH.ID 	
			AND ARH.Modules=@Modules 
		WHERE 	
			ARD.SalesID=@ID 	
			AND ARH.IsDeleted=0 	
	), 
	DPAmountPPH=	
	(	
		SELECT	
			ISNULL(SUM(ARD.PPH),0) TotalPayment		
		FROM traAccountReceivableDet ARD 	
		INNER JOIN traAccountReceivable ARH ON	
			ARD.ARID=ARH.ID 	
			AND ARH.Modules=@Modules 
		WHERE 	
			ARD.SalesID=@ID 	
			AND ARH.IsDeleted=0 	
	) 
WHERE ID=@ID 
"

            ' Example: two 'SDP' receivable headers for this contract with detail amounts 200,000
            ' and 100,000 give DPAmount 300,000. If one header is later flagged IsDeleted=1, the
            ' next call gives 100,000. A detail row under a header with another Modules value is
            ' dropped by the join condition.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' The module code is fixed in code, not taken from the caller, so every call counts
            ' the same kind of receivable.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "SDP"

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Shared Sub CalculateTotalUsedReceive(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Receipt totals are rebuilt from non-deleted traDelivery rows for this contract on
            ' every call. ISNULL makes each total 0 when there are none.
            .CommandText =
"UPDATE traSalesContract SET 	
	ReceiveAmount=	
	(	
		SELECT	
			ISNULL(SUM(TD.TotalPayment),0) TotalPayment		
		FROM traDelivery TD 
		WHERE 	
			TD.SCID=@ID 	
			AND TD.IsDeleted=0 	
	), 
	ReceiveAmountPPN=	
	(	
		SELECT	
			ISNULL(SUM(TD.TotalPaymentPPN),0) TotalPayment		
		FROM traDelivery TD 
		WHERE 	
			TD.SCID=@ID 	
			AND TD.IsDeleted=0 	
	), 
	ReceiveAmountPPH=	
	(	
		SELECT	
			ISNULL(SUM(TD.TotalPaymentPPH),0) TotalPayment		
		FROM traDelivery TD 
		WHERE 	
			TD.SCID=@ID 	
			AND TD.IsDeleted=0 	
	) 
WHERE ID=@ID 
"

            ' Example: two live deliveries with TotalPayment 300,000 and 200,000 and one deleted
            ' delivery of 100,000 give ReceiveAmount 500,000. ListDataOustandingPayment and
            ' ListDataDetailOutstandingDP subtract this stored value, so it has to be rebuilt
            ' after any delivery change for the contract before those lists are read.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Detail"

    ''' <summary>
    ''' Inner joins to item and unit of measure omit a line whose item or unit row is missing.
    ''' </summary>
    Public Shared Function ListDataDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strSCID As String) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' UomID and its code come from the item master, not from the line. Changing an item's
            ' unit in mstItem therefore changes how existing lines are labelled. There is no ORDER
            ' BY, so line order is not fixed.
            .CommandText =
"SELECT 
	A.ID, A.SCID, A.ItemID, B.Code AS ItemCode, B.Name AS ItemName, B.UomID, C.Code AS UomCode, A.Quantity, 
   A.UnitPrice, A.TotalPrice, A.DeliveryQuantity, A.Remarks
FROM traSalesContractDet A
INNER JOIN mstItem B ON  	
    A.ItemID=B.ID  	
INNER JOIN mstUOM C ON  	
    B.UomID=C.ID  	
WHERE  	
    A.SCID=@SCID	
"
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = strSCID

        End With

        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Eligibility rests on ApprovedBy being non-empty, not on StatusID. Approve fills ApprovedBy
    ''' and Unapprove clears it, while Done and CancelDone leave it as it is. SalesID carries the
    ''' contract ID, the same key that CalculateTotalUsedDownPayment matches through ARD.SalesID.
    ''' </summary>
    Public Shared Function ListDataDetailOutstandingDP(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intCompanyID As Integer, intProgramID As Integer, intBPID As Integer, strSCID As String) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' MaxPaymentAmount is the gross amount still open after down-payments and receipts,
            ' tax included. Example: grand total 1,000,000+110,000-20,000+0 = 1,090,000. DP is
            ' 300,000+33,000-6,000 = 327,000. Receipts are 500,000+55,000-10,000 = 545,000. That
            ' leaves 218,000. MaxTotalDPP uses the base only: 1,000,000+0-300,000-500,000 =
            ' 200,000. Pick and the entry amounts start at zero as blanks for the caller to fill.
            ' Because the filter includes @SCID, at most one row comes back.
            .CommandText =
"SELECT 
   CAST(0 AS BIT) AS Pick, A.ID AS SalesID, A.SCNumber AS InvoiceNumber, A.SCDate AS InvoiceDate, A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual AS SalesAmount, 
   CAST(0 AS DECIMAL(18,2)) AS TotalDPP, CAST(0 AS DECIMAL(18,2)) AS TotalPPN, CAST(0 AS DECIMAL(18,2)) AS TotalPPH, CAST(0 AS DECIMAL(18,2)) AS TotalPayment, 
   (A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual)-(A.DPAmount+A.DPAmountPPN-A.DPAmountPPH)-(A.ReceiveAmount+A.ReceiveAmountPPN-A.ReceiveAmountPPH) AS MaxPaymentAmount, 
   A.TotalDPP+A.RoundingManual-A.DPAmount-A.ReceiveAmount AS MaxTotalDPP, 
   CAST('' AS VARCHAR(500)) AS Remarks 
FROM traSalesContract A 
INNER JOIN mstCompany MC ON 
   A.CompanyID=MC.ID 
INNER JOIN mstProgram MP ON 
   A.ProgramID=MP.ID 
WHERE  
   A.BPID=@BPID 
   AND A.CompanyID=@CompanyID 
   AND A.ProgramID=@ProgramID 
   AND A.ID=@SCID 
   AND A.ApprovedBy<>'' 
   AND (A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual)-(A.DPAmount+A.DPAmountPPN-A.DPAmountPPH)-(A.ReceiveAmount+A.ReceiveAmountPPN-A.ReceiveAmountPPH)>0 
"
            ' This method takes intCompanyID before intProgramID, the reverse of the other list
            ' methods, so callers must pass them in that order.
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = strSCID

        End With

        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    Public Shared Function ListDataDetailOutstandingDelivery(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, strSCID As String) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' A line qualifies only when both its quantity and its weight still have room.
            ' Example: Quantity 10, DCQuantity 6, TotalWeight 5,000 and DCWeight 3,200 give 1,800,
            ' returned as both TotalWeight and MaxTotalWeight. The test uses DCQuantity and
            ' DCWeight, not the DeliveryQuantity kept by CalculateDeliveryTotalUsed. The inner
            ' joins to item specification and item type drop items that lack either.
            .CommandText =
"SELECT	
   A.ID, A.SCID, A1.SCNumber, A.ItemID, B.ItemCode, B.ItemName, B.Thick, B.Width, B.Length,  	
   C.ID AS ItemSpecificationID, C.Description AS ItemSpecificationName, D.ID AS ItemTypeID, D.Description AS ItemTypeName,  	
   A.UnitPrice, A.Quantity, A.Weight, A.TotalWeight-A.DCWeight AS TotalWeight, A.TotalWeight-A.DCWeight AS MaxTotalWeight, A.Remarks  	
FROM traSalesContractDet A  	
INNER JOIN traSalesContract A1 ON  	
   A.SCID=A1.ID  	
INNER JOIN mstItem B ON  	
   A.ItemID=B.ID  	
INNER JOIN mstItemSpecification C ON  	
   B.ItemSpecificationID=C.ID  	
INNER JOIN mstItemType D ON  	
   B.ItemTypeID=D.ID  	
WHERE  	
   A1.ProgramID=@ProgramID 
   AND A1.CompanyID=@CompanyID 
   AND A.SCID=@SCID	
   AND A.Quantity-A.DCQuantity>0 
   AND A.TotalWeight-A.DCWeight>0 
"
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = strSCID

        End With

        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    Public Shared Sub SaveDataDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.SalesContractDet)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Lines are only inserted here; there is no update for a line.
            .CommandText =
"INSERT INTO traSalesContractDet
	(ID, SCID, ItemID, Quantity, UnitPrice, TotalPrice, DeliveryQuantity, Remarks)
VALUES 
	(@ID, @SCID, @ItemID, @Quantity, @UnitPrice, @TotalPrice, @DeliveryQuantity, @Remarks)
"
            ' The line ID and SCID come from the caller. A line whose SCID matches no header is
            ' dropped by the header joins in ListDataDetailOutstandingDelivery, GetDetailItem and
            ' the sync collectors.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = clsData.SCID
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = clsData.ItemID
            .Parameters.Add("@Quantity", SqlDbType.Decimal).Value = clsData.Quantity
            .Parameters.Add("@UnitPrice", SqlDbType.Decimal).Value = clsData.UnitPrice
            .Parameters.Add("@TotalPrice", SqlDbType.Decimal).Value = clsData.TotalPrice
            ' DeliveryQuantity is stored as passed. It is replaced the next time
            ' CalculateDeliveryTotalUsed runs for this line ID.
            .Parameters.Add("@DeliveryQuantity", SqlDbType.Decimal).Value = clsData.DeliveryQuantity
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads the line of a contract for a given item.
    ''' </summary>
    Public Shared Function GetDetailItem(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strSCID As String, intItemID As Integer) As VO.SalesContractDet
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        ' The object is created before the query, so a missing line returns an object rather than
        ' Nothing.
        Dim clsData As New VO.SalesContractDet

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' If one item appears on several lines, only one of them is returned, and with no
                ' ORDER BY which one is not fixed. With no match an empty SalesContractDet comes
                ' back.
                .CommandText =
"SELECT TOP 1 
	A.ID, A.SCID, A.ItemID, A.Quantity, A.UnitPrice, A.TotalPrice, A.DeliveryQuantity, 
	A.Remarks 
FROM traSalesContractDet A
INNER JOIN traSalesContract B ON 
   A.SCID=B.ID 
WHERE 
   A.SCID=@SCID 
   AND A.ItemID=@ItemID 
"
                .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = strSCID
                .Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID

            End With

            ' The read runs inside the caller's transaction, as in GetDetail, and the reader is
            ' closed in Finally for the same reason.
            sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlRead
                If .HasRows Then
                    .Read()

                    ' Same convention as GetDetail: with no match, the fields keep the defaults of
                    ' a new SalesContractDet.
                    clsData.ID = .Item("ID")
                    clsData.SCID = .Item("SCID")
                    clsData.ItemID = .Item("ItemID")
                    clsData.Quantity = .Item("Quantity")
                    clsData.UnitPrice = .Item("UnitPrice")
                    clsData.TotalPrice = .Item("TotalPrice")
                    clsData.DeliveryQuantity = .Item("DeliveryQuantity")
                    clsData.Remarks = .Item("Remarks")

                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlRead IsNot Nothing Then sqlRead.Close()
        End Try

        Return clsData
    End Function

    Public Shared Sub DeleteDataDetail(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strSCID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Removes every line of the contract.
            .CommandText =
"DELETE FROM traSalesContractDet     
WHERE 
   SCID=@SCID
"
            ' Lines are deleted by contract, not by line ID. Rewriting a contract's lines
            ' therefore means deleting all of them and inserting the new set through
            ' SaveDataDetail.
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = strSCID

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Shared Sub CalculateDeliveryTotalUsed(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strSCDetailID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' DeliveryQuantity is recomputed from scratch as the sum of ArrivalFinalWeight over
            ' non-deleted deliveries for this line, not added to incrementally. So the line
            ' quantity and the delivered amount must be in the same unit as that weight. It is
            ' safe to call again after any delivery is added, edited or deleted. With no
            ' deliveries the sum becomes 0.
            .CommandText =
"UPDATE traSalesContractDet SET 	
	DeliveryQuantity=	
	(	
		SELECT	
			ISNULL(SUM(DH.ArrivalFinalWeight),0) TotalArrivalFinalWeight   
		FROM traDelivery DH 
		WHERE 	
			DH.SCDetailID=@SCDetailID 	
			AND DH.IsDeleted=0 	
	) 
WHERE ID=@SCDetailID	
"
            ' The key is a line ID, not a contract ID, so a contract with several lines needs one
            ' call per line.
            .Parameters.Add("@SCDetailID", SqlDbType.VarChar, 100).Value = strSCDetailID

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Status"

    Public Shared Function ListDataStatus(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strSCID As String) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' No ORDER BY, so history rows come back in no fixed order.
            .CommandText =
"SELECT 
   A.ID, A.SCID, A.Status, A.StatusBy, A.StatusDate, A.Remarks 
FROM traSalesContractStatus A 
WHERE 
   A.SCID=@SCID 
"
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = strSCID

        End With

        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' History rows store Status as text of up to 100 characters, apart from the header's numeric
    ''' StatusID. Nothing in this class keeps the two in step, so a history row is written only when
    ''' a caller writes one.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.SalesContractStatus)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' StatusDate is set by the server clock at insert.
            .CommandText =
"INSERT INTO traSalesContractStatus 
   (ID, SCID, Status, StatusBy, StatusDate, Remarks) 
VALUES 
   (@ID, @SCID, @Status, @StatusBy, GETDATE(), @Remarks) 
"
            ' The ID is supplied by the caller. GetMaxIDStatus returns the three-digit suffix of a
            ' contract's highest existing history ID, from which a next number can be formed.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = clsData.SCID
            .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
            .Parameters.Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reads the running number at the end of the highest status ID of a contract.
    ''' </summary>
    Public Shared Function GetMaxIDStatus(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strSCID As String) As Integer
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim intID As Integer = 0

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                ' ORDER BY ID is a string order. It matches numeric order only while suffixes keep
                ' the same zero-padded width, e.g. "-009" before "-010". Three digits hold up to
                ' 999 entries per contract; a longer suffix would be read as its last three digits
                ' only.
                .CommandText =
"SELECT TOP 1 ISNULL(RIGHT(ID,3),'000') AS ID 
FROM traSalesContractStatus 
WHERE 
   SCID=@SCID 
ORDER BY ID DESC 
"
                .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = strSCID

            End With

            sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlRead
                If .HasRows Then
                    .Read()
                    ' Example: IDs ending "-001" to "-012" give "012", which converts to 12. With
                    ' no history HasRows is false and 0 is returned.
                    intID = .Item("ID")
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlRead IsNot Nothing Then sqlRead.Close()
        End Try

        Return intID
    End Function

    Public Shared Sub DeleteDataStatus(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strSCID As String)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Removes the whole history of one contract in one statement. This class has no method
            ' that removes a single history row.
            .CommandText =
"DELETE traSalesContractStatus 
WHERE 
   SCID=@SCID  
"

            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = strSCID

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Sync to HO"

    ''' <summary>
    ''' Collects contract headers in a date range for sync in the given direction.
    ''' </summary>
    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, dtmDateFrom As Date, dtmDateTo As Date, enumSyncType As VO.PostData.SyncType) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Selects raw table columns with no joins, including the sync flags and DoneBy and
            ' DoneDate. A header travels even when its master rows are missing on this side, and
            ' soft-deleted rows travel with IsDeleted set.
            .CommandText =
"SELECT [ID]
      ,[ProgramID]
      ,[CompanyID]
      ,[SCNumber]
      ,[SCDate]
      ,[ReferencesNumber]
      ,[BPID]
      ,[PPN]
      ,[PPH]
      ,[TotalDPP]
      ,[TotalPPN]
      ,[TotalPPH]
      ,[RoundingManual]
      ,[IsDeleted]
      ,[Remarks]
      ,[StatusID]
      ,[SubmitBy]
      ,[SubmitDate]
      ,[ApproveL1]
      ,[ApproveL1Date]
      ,[ApprovedBy]
      ,[ApprovedDate]
      ,[CreatedBy]
      ,[CreatedDate]
      ,[LogInc]
      ,[LogBy]
      ,[LogDate]
      ,[IsPostedHO]
      ,[IsEditHO]
      ,[DoneBy]
      ,[DoneDate]
FROM [dbo].[traSalesContract]
WHERE 
	ProgramID=@ProgramID 
	AND CompanyID=@CompanyID 
	AND SCDate>=@DateFrom AND SCDate<=@DateTo 
"

            ' LocationToHO collects rows not yet posted. HOToLocation collects rows flagged as
            ' edited. Any other sync type takes every row in the range.
            If enumSyncType = VO.PostData.SyncType.LocationToHO Then

                ' The two branches exclude each other, so at most one flag filter is added to the
                ' WHERE.
                .CommandText +=
"	AND IsPostedHO=0 
"
            ElseIf enumSyncType = VO.PostData.SyncType.HOToLocation Then

                .CommandText +=
"	AND IsEditHO=1 
"
            End If

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' dtmDateFrom goes through with its time part, while dtmDateTo below is moved to the
            ' end of its day. A midnight start is needed to cover the whole first day.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            ' dtmDateTo is treated as a day and extended to 23:59:59 of it; any time part is
            ' dropped.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)

        End With

        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.SalesContract)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Copies a synced row as is, audit fields included, so creator, dates and LogInc match
            ' the source. IsPostedHO and IsEditHO are not in the list and take the table's column
            ' values.
            .CommandText =
"INSERT INTO [traSalesContract]
           ([ID]
           ,[ProgramID]
           ,[CompanyID]
           ,[SCNumber]
           ,[SCDate]
           ,[ReferencesNumber]
           ,[BPID]
           ,[PPN]
           ,[PPH]
           ,[TotalDPP]
           ,[TotalPPN]
           ,[TotalPPH]
           ,[RoundingManual]
           ,[IsDeleted]
           ,[Remarks]
           ,[StatusID]
           ,[SubmitBy]
           ,[SubmitDate]
           ,[ApproveL1]
           ,[ApproveL1Date]
           ,[ApprovedBy]
           ,[ApprovedDate]
           ,[CreatedBy]
           ,[CreatedDate]
           ,[LogInc]
           ,[LogBy]
           ,[LogDate]
           ,[DoneBy]
           ,[DoneDate])
     VALUES
           (@ID
           ,@ProgramID
           ,@CompanyID
           ,@SCNumber
           ,@SCDate
           ,@ReferencesNumber
           ,@BPID
           ,@PPN
           ,@PPH
           ,@TotalDPP
           ,@TotalPPN
           ,@TotalPPH
           ,@RoundingManual
           ,@IsDeleted
           ,@Remarks
           ,@StatusID
           ,@SubmitBy
           ,@SubmitDate
           ,@ApproveL1
           ,@ApproveL1Date
           ,@ApprovedBy
           ,@ApprovedDate
           ,@CreatedBy
           ,@CreatedDate
           ,@LogInc
           ,@LogBy
           ,@LogDate
           ,@DoneBy
           ,@DoneDate)
"

            ' Unlike SaveData, this insert writes IsDeleted, the submit, approval and done columns
            ' and LogInc from the source row. The copy therefore keeps the source's status trail
            ' in its header.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@SCNumber", SqlDbType.VarChar, 100).Value = clsData.SCNumber
            .Parameters.Add("@SCDate", SqlDbType.DateTime).Value = clsData.SCDate
            .Parameters.Add("@ReferencesNumber", SqlDbType.VarChar, 100).Value = clsData.ReferencesNumber
            .Parameters.Add("@BPID", SqlDbType.Int).Value = clsData.BPID
            .Parameters.Add("@PPN", SqlDbType.Decimal).Value = clsData.PPN
            .Parameters.Add("@PPH", SqlDbType.Decimal).Value = clsData.PPH
            .Parameters.Add("@TotalDPP", SqlDbType.Decimal).Value = clsData.TotalDPP
            .Parameters.Add("@TotalPPN", SqlDbType.Decimal).Value = clsData.TotalPPN
            .Parameters.Add("@TotalPPH", SqlDbType.Decimal).Value = clsData.TotalPPH
            .Parameters.Add("@RoundingManual", SqlDbType.Decimal).Value = clsData.RoundingManual
            .Parameters.Add("@IsDeleted", SqlDbType.Bit).Value = clsData.IsDeleted
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@SubmitBy", SqlDbType.VarChar, 20).Value = clsData.SubmitBy
            .Parameters.Add("@SubmitDate", SqlDbType.DateTime).Value = clsData.SubmitDate
            .Parameters.Add("@ApproveL1", SqlDbType.VarChar, 20).Value = clsData.ApproveL1
            .Parameters.Add("@ApproveL1Date", SqlDbType.DateTime).Value = clsData.ApproveL1Date
            .Parameters.Add("@ApprovedBy", SqlDbType.VarChar, 20).Value = clsData.ApprovedBy
            .Parameters.Add("@ApprovedDate", SqlDbType.DateTime).Value = clsData.ApprovedDate
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Parameters.Add("@DoneBy", SqlDbType.VarChar, 20).Value = clsData.DoneBy
            .Parameters.Add("@DoneDate", SqlDbType.DateTime).Value = clsData.DoneDate
        End With

        Try
            ' A database error on insert reaches the caller as the SqlException it raised.
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    Public Shared Sub DeleteDataAllIsNotEditHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, dtmDateFrom As Date, dtmDateTo As Date)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Clears the synced copies in the range ahead of reloading. Rows flagged IsEditHO
            ' survive, so local edits are not overwritten. Only headers are removed.
            .CommandText =
"DELETE traSalesContract 
WHERE 
	IsEditHO=0 
	AND ProgramID=@ProgramID 
	AND CompanyID=@CompanyID 
	AND SCDate>=@DateFrom AND SCDate<=@DateTo
"

            ' The program, company and date filter is built exactly as in CollectDataForPost. A
            ' collect and a delete with equal arguments cover the same headers, with the IsEditHO
            ' rows set aside.
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' True only when the row exists and IsEditHO=1. A missing ID gives False.
    ''' </summary>
    Public Shared Function IsEditHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String) As Boolean
        Dim sqlComm As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim bolIsEditHO As Boolean = False

        Try
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText =
"SELECT TOP 1 
   ID 
FROM traSalesContract 
WHERE  
   ID=@ID 
   AND IsEditHO=1 
"
                ' Lets a sync step tell whether a row in range was kept by
                ' DeleteDataAllIsNotEditHO, since only rows with IsEditHO=1 survive it.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

            End With

            sqlRead = SQL.ExecuteReader(sqlCon, sqlComm, 300)
            With sqlRead
                If .HasRows Then
                    .Read()
                    bolIsEditHO = True
                End If
            End With

        Catch ex As Exception
            Throw ex
        Finally
            If sqlRead IsNot Nothing Then sqlRead.Close()
        End Try

        Return bolIsEditHO
    End Function

    Public Shared Function CollectDataDetailForPost(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, dtmDateFrom As Date, dtmDateTo As Date, enumSyncType As VO.PostData.SyncType) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Lines are selected by their header's date and sync flags, so they travel together
            ' with the header.
            .CommandText =
"SELECT A.ID
      ,A.SCID
      ,A.ItemID
      ,A.Quantity
      ,A.UnitPrice
      ,A.TotalPrice
      ,A.DeliveryQuantity
      ,A.Remarks
FROM traSalesContractDet A 
INNER JOIN traSalesContract B ON 
	A.SCID=B.ID 
WHERE 
	B.ProgramID=@ProgramID 
	AND B.CompanyID=@CompanyID 
	AND B.SCDate>=@DateFrom AND B.SCDate<=@DateTo
"

            ' The flag tests are on header B. A line follows its header's posted or edited state
            ' and carries no flags of its own in this query.
            If enumSyncType = VO.PostData.SyncType.LocationToHO Then

                .CommandText +=
"	AND B.IsPostedHO=0 
"
            ElseIf enumSyncType = VO.PostData.SyncType.HOToLocation Then

                .CommandText +=
"	AND B.IsEditHO=1 
"
            End If

            ' The date bounds match CollectDataForPost exactly. For equal arguments, every header
            ' returned there brings all of its lines here, and no line comes back without its
            ' header.
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)

        End With

        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    Public Shared Function CollectDataStatus(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, dtmDateFrom As Date, dtmDateTo As Date, enumSyncType As VO.PostData.SyncType) As DataTable
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Status rows follow the same header filter as CollectDataDetailForPost.
            .CommandText =
"SELECT A.ID
      ,A.SCID
      ,A.Status
      ,A.StatusBy
      ,A.StatusDate
      ,A.Remarks
FROM traSalesContractStatus A 
INNER JOIN traSalesContract B ON 
	A.SCID=B.ID 
WHERE 
	B.ProgramID=@ProgramID 
	AND B.CompanyID=@CompanyID 
	AND B.SCDate>=@DateFrom AND B.SCDate<=@DateTo
"

            If enumSyncType = VO.PostData.SyncType.LocationToHO Then

                .CommandText +=
"	AND B.IsPostedHO=0 
"
            ElseIf enumSyncType = VO.PostData.SyncType.HOToLocation Then

                .CommandText +=
"	AND B.IsEditHO=1 
"
            End If

            ' The bounds are the same again. A header with no history rows contributes nothing to
            ' this result.
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)

        End With

        Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
    End Function

    Public Shared Sub SaveDataAllStatus(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.SalesContractStatus)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Keeps the source StatusDate instead of GETDATE, so history times survive the sync.
            .CommandText =
"INSERT INTO traSalesContractStatus 
   (ID, SCID, Status, StatusBy, StatusDate, Remarks) 
VALUES 
   (@ID, @SCID, @Status, @StatusBy, @StatusDate, @Remarks) 
"
            ' The ID is copied from the source, so history IDs, and the suffixes GetMaxIDStatus
            ' reads from them, are the same on both sides.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = clsData.SCID
            .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
            .Parameters.Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
            .Parameters.Add("@StatusDate", SqlDbType.DateTime).Value = clsData.StatusDate
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets the posted flag on one contract.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, strID As String, bolValue As Boolean)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Sets the flag whatever its current value; nothing else on the row changes.
            .CommandText =
"UPDATE traSalesContract SET 
   IsPostedHO=@Value 
WHERE  
   ID=@ID 
"
            ' Setting True takes the contract out of the LocationToHO collection until SaveData or
            ' EditAdditional resets the flag to 0. Setting False puts it back.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets the posted flag on every contract in a program, company and date range.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, dtmDateFrom As Date, dtmDateTo As Date, bolValue As Boolean)
        Dim sqlComm As New SqlClient.SqlCommand

        With sqlComm
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' Only rows whose flag differs are touched. Both dates are cut to their day first, so
            ' the range runs from 00:00:00 on the first day to 23:59:59 on the last.
            .CommandText =
"UPDATE traSalesContract SET 
   IsPostedHO=@Value 
WHERE 
	IsPostedHO<>@Value 
	AND ProgramID=@ProgramID 
	AND CompanyID=@CompanyID 
	AND SCDate>=@DateFrom AND SCDate<=@DateTo 
"
            ' CollectDataForPost sends dtmDateFrom as given, but here it is cut to its day. With a
            ' 09:00 start this range still flags a contract dated 08:00 that day, which the
            ' collect left out.
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            ' A NULL IsPostedHO compares as unknown against @Value in IsPostedHO<>@Value, so such
            ' a row is left unchanged.
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue

        End With

        Try
            SQL.ExecuteNonQuery(sqlComm, sqlTrans)
        Catch ex As SqlClient.SqlException
            Throw ex
        End Try
    End Sub

#End Region

End Class
End Namespace
