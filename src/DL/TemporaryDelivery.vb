' Reads and writes delivery rows in traTemporaryDelivery and their status-history rows in
' traTemporaryDeliveryStatus. Every method builds a parameterized SqlCommand, binds it to the
' caller's connection and transaction, and runs it through the SQL helper, so the caller decides
' when the work is committed or rolled back. List and print methods return DataTables, while
' GetDetail maps one row onto a VO.TemporaryDelivery that SaveData later writes back. The
' remaining methods move a row through its workflow (submit, approve and their reversals, soft or
' hard delete), store journal links, and recompute the payment totals from the receivable and
' payable tables. IsAlreadyPayment and IsAlreadyPaymentTransporter only reflect payments once the
' matching CalculateTotalUsed methods have run.
Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' Holds no state. Every member is Shared. The connection and transaction are passed ByRef but
''' never reassigned, so the caller's objects are used unchanged.
''' </summary>
Public Class TemporaryDelivery
    ''' <summary>
    ''' Returns one row per delivery for a program and company whose CheckInDate falls in the range,
    ''' optionally narrowed to one status. The caller's transaction is attached so rows it has
    ''' written but not yet committed are visible.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal dtmDateFrom As DateTime, ByVal dtmDateTo As DateTime, ByVal intStatusID As Integer) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Every join is INNER, so a delivery only appears when its status, business partner,
            ' transporter, company, program, payment term, item and the item's UOM rows all exist.
            ' BPID and TransporterID both join mstBusinessPartner, under the aliases C and D.
            ' GrandTotal is computed here and is not stored: TotalDPP 1000, TotalPPN 110,
            ' RoundingManual 0.5 and TotalPPH 20 give 1000+110+0.5-20 = 1090.5.
            ' GrandTotalTransporter uses the transporter columns the same way. If any term is
            ' NULL, the sum is NULL.
            .CommandText = "SELECT " & vbCrLf &
                           "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.DeliveryNumber, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, A.SCNumber, " & vbCrLf &
                           "	A.TransporterID, D.Code AS TransporterCode, D.Name AS TransporterName, A.CheckInDate AS DeliveryDate, A.CheckOutDate, A.PaymentTerm, PT.Name AS PaymentTermName, A.DueDate, A.DONumber, A.SPBNumber, " & vbCrLf &
                           "	A.DriverName, A.PlatNumber, A.SegelNumber, A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, " & vbCrLf &
                           "	A.ArrivalDeduction, A.ArrivalNettoAfter, A.ArrivalDeductionOthers, A.ArrivalFinalWeight, A.FFALevel, A.WaterLevel, A.DirtLevel, A.Specification, A.PPN, A.PPH, A.PPNTransporter, A.PPHTransporter, A.Price, " & vbCrLf &
                           "	A.TransporterPrice, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, GrandTotal=A.TotalDPP+A.TotalPPN+A.RoundingManual-A.TotalPPH, A.TotalDPPTransporter, A.TotalPPNTransporter, A.TotalPPHTransporter, A.RoundingManualTransporter,  " & vbCrLf &
                           "   GrandTotalTransporter=A.TotalDPPTransporter+A.TotalPPNTransporter+A.RoundingManualTransporter-A.TotalPPHTransporter, A.TotalDownPayment, A.TotalDownPaymentTransporter, " & vbCrLf &
                           "   A.ArrivalReturn, A.TotalPayment, A.TotalPaymentTransporter, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, A.IsNeedUpdate, A.Remarks, A.StatusID, " & vbCrLf &
                           "   StatusInfo=B.Name, A.SubmitBy, CASE WHEN A.SubmitBy='' THEN NULL ELSE A.SubmitDate END AS SubmitDate, A.ApprovedBy, CASE WHEN A.ApprovedBy = '' THEN NULL ELSE A.ApprovedDate END AS ApprovedDate, " & vbCrLf &
                           "   A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID " & vbCrLf &
                           "FROM traTemporaryDelivery A" & vbCrLf &
                           "INNER JOIN mstStatus B ON " & vbCrLf &
                           "   A.StatusID=B.ID " & vbCrLf &
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf &
                           "   A.BPID=C.ID " & vbCrLf &
                           "INNER JOIN mstBusinessPartner D ON " & vbCrLf &
                           "   A.TransporterID=D.ID " & vbCrLf &
                           "INNER JOIN mstCompany MC ON " & vbCrLf &
                           "   A.CompanyID=MC.ID " & vbCrLf &
                           "INNER JOIN mstProgram MP ON " & vbCrLf &
                           "   A.ProgramID=MP.ID " & vbCrLf &
                           "INNER JOIN mstPaymentTerm PT ON " & vbCrLf &
                           "   A.PaymentTerm=PT.ID " & vbCrLf &
                           "INNER JOIN mstItem MI ON " & vbCrLf &
                           "   A.ItemID=MI.ID " & vbCrLf &
                           "INNER JOIN mstUOM MU ON " & vbCrLf &
                           "   MI.UomID=MU.ID " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "   A.ProgramID=@ProgramID " & vbCrLf &
                           "   AND A.CompanyID=@CompanyID " & vbCrLf &
                           "   AND A.CheckInDate>=@DateFrom AND A.CheckInDate<=@DateTo " & vbCrLf
            ' A status of 0 or less appends no filter, so every status in the date range is
            ' returned, including the one DeleteData sets.
            If intStatusID > 0 Then
                .CommandText &= "   AND A.StatusID=@StatusID " & vbCrLf
            End If
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' DateFrom keeps any time part it carries. A value of 10:00 on the first day leaves
            ' out check-ins earlier that morning, unlike the end of the range.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            ' The end of the range is pushed to 23:59:59 of dtmDateTo so check-ins made during
            ' that last day are included. Any time on dtmDateTo is dropped first, so it becomes
            ' 23:59:59 of the same day.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            ' This parameter is added even when the filter above was not appended. A declared
            ' parameter that the text never references does not cause an error.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = intStatusID
        End With
        ' SubmitDate and ApprovedDate come back as NULL whenever SubmitBy or ApprovedBy is empty,
        ' because the CASE expressions test the name column and not the date. This hides the dates
        ' that Unsubmit and Unapprove leave behind.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts when bolNew is True, otherwise updates the row whose ID equals clsData.ID. Both
    ''' branches bind the same parameter list, so a new column must be added to the SQL text and to
    ''' the Add calls.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.TemporaryDelivery)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            If bolNew Then
                ' The caller supplies the ID. It is not generated here. CreatedBy and LogBy both
                ' take @LogBy, and CreatedDate and LogDate both take the server's GETDATE().
                ' Columns not listed, such as the payment totals, IsPostedGL, IsNeedUpdate and the
                ' journal IDs, get whatever the table gives them on insert.
                .CommandText = "INSERT INTO traTemporaryDelivery " & vbCrLf &
                       "	(ID, ProgramID, CompanyID, DeliveryNumber, SCNumber, ReferencesID, BPID, TransporterID, CheckInDate, CheckOutDate, PaymentTerm, DueDate, DONumber, SPBNumber, DriverName, " & vbCrLf &
                       "	 PlatNumber, SegelNumber, ItemID, ArrivalBrutto, ArrivalTarra, ArrivalNettoBefore, ArrivalDeduction, PercentageArrivalDeduction, ArrivalNettoAfter, ArrivalDeductionOthers, " & vbCrLf &
                       "    PercentageArrivalDeductionOthers, ArrivalFinalWeight, FFALevel, WaterLevel, DirtLevel, Specification, PPN, PPH, PPNTransporter, PPHTransporter, Price, TransporterPrice, TotalDPP, " & vbCrLf &
                       "    TotalPPN, TotalPPH, RoundingManual, TotalDPPTransporter, TotalPPNTransporter, TotalPPHTransporter, RoundingManualTransporter, Tolerance, Remarks, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
                       "VALUES " & vbCrLf &
                       "	(@ID, @ProgramID, @CompanyID, @DeliveryNumber, @SCNumber, @ReferencesID, @BPID, @TransporterID, @CheckInDate, @CheckOutDate, @PaymentTerm, @DueDate, @DONumber, @SPBNumber, @DriverName, " & vbCrLf &
                       "	 @PlatNumber, @SegelNumber, @ItemID, @ArrivalBrutto, @ArrivalTarra, @ArrivalNettoBefore, @ArrivalDeduction, @PercentageArrivalDeduction, @ArrivalNettoAfter, @ArrivalDeductionOthers, " & vbCrLf &
                       "    @PercentageArrivalDeductionOthers, @ArrivalFinalWeight, @FFALevel, @WaterLevel, @DirtLevel, @Specification, @PPN, @PPH, @PPNTransporter, @PPHTransporter, @Price, @TransporterPrice, @TotalDPP, " & vbCrLf &
                       "    @TotalPPN, @TotalPPH, @RoundingManual, @TotalDPPTransporter, @TotalPPNTransporter, @TotalPPHTransporter, @RoundingManualTransporter, @Tolerance, @Remarks, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
            Else
                ' The update rewrites every editable column but leaves CreatedBy, CreatedDate,
                ' IsDeleted, the submit and approve fields, the payment totals and the journal IDs
                ' alone. LogInc is raised by one on each save, for example from 2 to 3. If no row
                ' has the given ID, the statement changes nothing and reports no error.
                .CommandText = "UPDATE traTemporaryDelivery SET " & vbCrLf &
                               "	ProgramID=@ProgramID, " & vbCrLf &
                               "	CompanyID=@CompanyID, " & vbCrLf &
                               "	DeliveryNumber=@DeliveryNumber, " & vbCrLf &
                               "	SCNumber=@SCNumber, " & vbCrLf &
                               "	ReferencesID=@ReferencesID, " & vbCrLf &
                               "	BPID=@BPID, " & vbCrLf &
                               "	TransporterID=@TransporterID, " & vbCrLf &
                               "	CheckInDate=@CheckInDate, " & vbCrLf &
                               "	CheckOutDate=@CheckOutDate, " & vbCrLf &
                               "	PaymentTerm=@PaymentTerm, " & vbCrLf &
                               "	DueDate=@DueDate, " & vbCrLf &
                               "	DONumber=@DONumber, " & vbCrLf &
                               "	SPBNumber=@SPBNumber, " & vbCrLf &
                               "	DriverName=@DriverName, " & vbCrLf &
                               "	PlatNumber=@PlatNumber, " & vbCrLf &
                               "	SegelNumber=@SegelNumber, " & vbCrLf &
                               "	ItemID=@ItemID, " & vbCrLf &
                               "	ArrivalBrutto=@ArrivalBrutto, " & vbCrLf &
                               "	ArrivalTarra=@ArrivalTarra, " & vbCrLf &
                               "	ArrivalNettoBefore=@ArrivalNettoBefore, " & vbCrLf &
                               "	ArrivalDeduction=@ArrivalDeduction, " & vbCrLf &
                               "	PercentageArrivalDeduction=@PercentageArrivalDeduction, " & vbCrLf &
                               "	ArrivalNettoAfter=@ArrivalNettoAfter, " & vbCrLf &
                               "	ArrivalDeductionOthers=@ArrivalDeductionOthers, " & vbCrLf &
                               "	PercentageArrivalDeductionOthers=@PercentageArrivalDeductionOthers, " & vbCrLf &
                               "	ArrivalFinalWeight=@ArrivalFinalWeight, " & vbCrLf &
                               "	FFALevel=@FFALevel, " & vbCrLf &
                               "	WaterLevel=@WaterLevel, " & vbCrLf &
                               "	DirtLevel=@DirtLevel, " & vbCrLf &
                               "	Specification=@Specification, " & vbCrLf &
                               "	PPN=@PPN, " & vbCrLf &
                               "	PPH=@PPH, " & vbCrLf &
                               "	PPNTransporter=@PPNTransporter, " & vbCrLf &
                               "	PPHTransporter=@PPHTransporter, " & vbCrLf &
                               "	Price=@Price, " & vbCrLf &
                               "	TransporterPrice=@TransporterPrice, " & vbCrLf &
                               "	TotalDPP=@TotalDPP, " & vbCrLf &
                               "	TotalPPN=@TotalPPN, " & vbCrLf &
                               "	TotalPPH=@TotalPPH, " & vbCrLf &
                               "	RoundingManual=@RoundingManual, " & vbCrLf &
                               "	TotalDPPTransporter=@TotalDPPTransporter, " & vbCrLf &
                               "	TotalPPNTransporter=@TotalPPNTransporter, " & vbCrLf &
                               "	TotalPPHTransporter=@TotalPPHTransporter, " & vbCrLf &
                               "	RoundingManualTransporter=@RoundingManualTransporter, " & vbCrLf &
                               "	Tolerance=@Tolerance, " & vbCrLf &
                               "	Remarks=@Remarks, " & vbCrLf &
                               "	StatusID=@StatusID, " & vbCrLf &
                               "	LogInc=LogInc+1, " & vbCrLf &
                               "	LogBy=@LogBy, " & vbCrLf &
                               "	LogDate=GETDATE() " & vbCrLf &
                               "WHERE" & vbCrLf &
                               "	ID=@ID" & vbCrLf
            End If
            ' @ID is the key written on insert and the row selector on update. String parameters
            ' are given a fixed size, and a value longer than that size is cut to it before it
            ' reaches the server.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@DeliveryNumber", SqlDbType.VarChar, 100).Value = clsData.DeliveryNumber
            .Parameters.Add("@SCNumber", SqlDbType.VarChar, 100).Value = clsData.SCNumber
            .Parameters.Add("@ReferencesID", SqlDbType.VarChar, 100).Value = clsData.ReferencesID
            .Parameters.Add("@BPID", SqlDbType.Int).Value = clsData.BPID
            .Parameters.Add("@TransporterID", SqlDbType.Int).Value = clsData.TransporterID
            .Parameters.Add("@CheckInDate", SqlDbType.DateTime).Value = clsData.CheckInDate
            .Parameters.Add("@CheckOutDate", SqlDbType.DateTime).Value = clsData.CheckOutDate
            .Parameters.Add("@PaymentTerm", SqlDbType.Int).Value = clsData.PaymentTerm
            .Parameters.Add("@DueDate", SqlDbType.DateTime).Value = clsData.DueDate
            .Parameters.Add("@DONumber", SqlDbType.VarChar, 250).Value = clsData.DONumber
            .Parameters.Add("@SPBNumber", SqlDbType.VarChar, 250).Value = clsData.SPBNumber
            .Parameters.Add("@DriverName", SqlDbType.VarChar, 100).Value = clsData.DriverName
            ' The plate number is limited to 10 characters, shorter than the other text fields.
            .Parameters.Add("@PlatNumber", SqlDbType.VarChar, 10).Value = clsData.PlatNumber
            .Parameters.Add("@SegelNumber", SqlDbType.VarChar, 100).Value = clsData.SegelNumber
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = clsData.ItemID
            .Parameters.Add("@ArrivalBrutto", SqlDbType.Decimal).Value = clsData.ArrivalBrutto
            .Parameters.Add("@ArrivalTarra", SqlDbType.Decimal).Value = clsData.ArrivalTarra
            .Parameters.Add("@ArrivalNettoBefore", SqlDbType.Decimal).Value = clsData.ArrivalNettoBefore
            .Parameters.Add("@ArrivalDeduction", SqlDbType.Decimal).Value = clsData.ArrivalDeduction
            ' The percentage columns are written here and read back by GetDetail, but ListData
            ' does not select them.
            .Parameters.Add("@PercentageArrivalDeduction", SqlDbType.Decimal).Value = clsData.PercentageArrivalDeduction
            .Parameters.Add("@ArrivalNettoAfter", SqlDbType.Decimal).Value = clsData.ArrivalNettoAfter
            .Parameters.Add("@ArrivalDeductionOthers", SqlDbType.Decimal).Value = clsData.ArrivalDeductionOthers
            .Parameters.Add("@PercentageArrivalDeductionOthers", SqlDbType.Decimal).Value = clsData.PercentageArrivalDeductionOthers
            .Parameters.Add("@ArrivalFinalWeight", SqlDbType.Decimal).Value = clsData.ArrivalFinalWeight
            .Parameters.Add("@FFALevel", SqlDbType.Decimal).Value = clsData.FFALevel
            .Parameters.Add("@WaterLevel", SqlDbType.Decimal).Value = clsData.WaterLevel
            .Parameters.Add("@DirtLevel", SqlDbType.Decimal).Value = clsData.DirtLevel
            .Parameters.Add("@Specification", SqlDbType.VarChar, 250).Value = clsData.Specification
            .Parameters.Add("@PPN", SqlDbType.Decimal).Value = clsData.PPN
            .Parameters.Add("@PPH", SqlDbType.Decimal).Value = clsData.PPH
            .Parameters.Add("@PPNTransporter", SqlDbType.Decimal).Value = clsData.PPNTransporter
            .Parameters.Add("@PPHTransporter", SqlDbType.Decimal).Value = clsData.PPHTransporter
            .Parameters.Add("@Price", SqlDbType.Decimal).Value = clsData.Price
            .Parameters.Add("@TransporterPrice", SqlDbType.Decimal).Value = clsData.TransporterPrice
            .Parameters.Add("@TotalDPP", SqlDbType.Decimal).Value = clsData.TotalDPP
            .Parameters.Add("@TotalPPN", SqlDbType.Decimal).Value = clsData.TotalPPN
            .Parameters.Add("@TotalPPH", SqlDbType.Decimal).Value = clsData.TotalPPH
            .Parameters.Add("@RoundingManual", SqlDbType.Decimal).Value = clsData.RoundingManual
            .Parameters.Add("@TotalDPPTransporter", SqlDbType.Decimal).Value = clsData.TotalDPPTransporter
            .Parameters.Add("@TotalPPNTransporter", SqlDbType.Decimal).Value = clsData.TotalPPNTransporter
            .Parameters.Add("@TotalPPHTransporter", SqlDbType.Decimal).Value = clsData.TotalPPHTransporter
            .Parameters.Add("@RoundingManualTransporter", SqlDbType.Decimal).Value = clsData.RoundingManualTransporter
            .Parameters.Add("@Tolerance", SqlDbType.Decimal).Value = clsData.Tolerance
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            ' LogBy is limited to 20 characters. On insert the same value also becomes CreatedBy.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With
        ' A SqlException from the helper is passed straight up. The statement ran inside the
        ' caller's transaction, so rolling back is the caller's decision.
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads one delivery by ID into a new VO.TemporaryDelivery. When no row matches, the object is
    ''' returned with the values its class starts with rather than Nothing, so callers must test a
    ''' field to tell that the row is missing.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As VO.TemporaryDelivery
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim clsData As New VO.TemporaryDelivery
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Unlike ListData, there is no join to mstPaymentTerm, so the payment term name is
                ' not loaded. The percentage deduction columns and JournalIDTransport are read
                ' here. The INNER JOINs still mean that a row with a missing master record is
                ' treated as not found.
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.DeliveryNumber, A.SCNumber, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, " & vbCrLf &
                               "	A.TransporterID, D.Code AS TransporterCode, D.Name AS TransporterName, A.CheckInDate, A.CheckOutDate, A.PaymentTerm, A.DueDate, A.DONumber, A.SPBNumber, A.DriverName, A.PlatNumber, A.SegelNumber, " & vbCrLf &
                               "   A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, A.ArrivalDeduction, A.PercentageArrivalDeduction, A.ArrivalNettoAfter, " & vbCrLf &
                               "   A.ArrivalDeductionOthers, A.PercentageArrivalDeductionOthers, A.ArrivalFinalWeight, A.FFALevel, A.WaterLevel, A.DirtLevel, A.Specification, A.PPN, A.PPH, A.PPNTransporter, A.PPHTransporter, A.Price, " & vbCrLf &
                               "   A.TransporterPrice, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, A.TotalDPPTransporter, A.TotalPPNTransporter, A.TotalPPHTransporter, A.RoundingManualTransporter, A.TotalDownPayment, " & vbCrLf &
                               "   A.TotalDownPaymentTransporter, A.ArrivalReturn, A.TotalPayment, A.TotalPaymentTransporter, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, A.Remarks, A.StatusID, " & vbCrLf &
                               "	A.SubmitBy, A.SubmitDate, A.ApprovedBy, A.ApprovedDate, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID, A.JournalIDTransport " & vbCrLf &
                               "FROM traTemporaryDelivery A" & vbCrLf &
                               "INNER JOIN mstStatus B ON " & vbCrLf &
                               "   A.StatusID=B.ID " & vbCrLf &
                               "INNER JOIN mstBusinessPartner C ON " & vbCrLf &
                               "   A.BPID=C.ID " & vbCrLf &
                               "INNER JOIN mstBusinessPartner D ON " & vbCrLf &
                               "   A.TransporterID=D.ID " & vbCrLf &
                               "INNER JOIN mstCompany MC ON " & vbCrLf &
                               "   A.CompanyID=MC.ID " & vbCrLf &
                               "INNER JOIN mstProgram MP ON " & vbCrLf &
                               "   A.ProgramID=MP.ID " & vbCrLf &
                               "INNER JOIN mstItem MI ON " & vbCrLf &
                               "   A.ItemID=MI.ID " & vbCrLf &
                               "INNER JOIN mstUOM MU ON " & vbCrLf &
                               "   MI.UomID=MU.ID " & vbCrLf &
                               "WHERE" & vbCrLf &
                               "	A.ID=@ID" & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            ' The helper receives the connection and the command, and the command already carries
            ' the caller's transaction.
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                ' HasRows guards the single Read. With TOP 1 and an ID match, at most one row is
                ' present.
                If .HasRows Then
                    .Read()
                    ' Each column goes through CStr, CInt, CDec, CDate or CBool. A NULL in any
                    ' selected column makes that conversion throw, and the Catch passes the error
                    ' on, so every column read here must hold a value.
                    clsData.ID = CStr(.Item("ID"))
                    clsData.ProgramID = CInt(.Item("ProgramID"))
                    clsData.ProgramName = CStr(.Item("ProgramName"))
                    clsData.CompanyID = CInt(.Item("CompanyID"))
                    clsData.CompanyName = CStr(.Item("CompanyName"))
                    clsData.DeliveryNumber = CStr(.Item("DeliveryNumber"))
                    clsData.SCNumber = CStr(.Item("SCNumber"))
                    clsData.ReferencesID = CStr(.Item("ReferencesID"))
                    clsData.BPID = CInt(.Item("BPID"))
                    clsData.BPCode = CStr(.Item("BPCode"))
                    clsData.BPName = CStr(.Item("BPName"))
                    clsData.TransporterID = CInt(.Item("TransporterID"))
                    clsData.TransporterCode = CStr(.Item("TransporterCode"))
                    clsData.TransporterName = CStr(.Item("TransporterName"))
                    clsData.CheckInDate = CDate(.Item("CheckInDate"))
                    clsData.CheckOutDate = CDate(.Item("CheckOutDate"))
                    clsData.PaymentTerm = CInt(.Item("PaymentTerm"))
                    clsData.DueDate = CDate(.Item("DueDate"))
                    clsData.DONumber = CStr(.Item("DONumber"))
                    clsData.SPBNumber = CStr(.Item("SPBNumber"))
                    clsData.DriverName = CStr(.Item("DriverName"))
                    clsData.PlatNumber = CStr(.Item("PlatNumber"))
                    clsData.SegelNumber = CStr(.Item("SegelNumber"))
                    clsData.ItemID = CInt(.Item("ItemID"))
                    clsData.ItemCode = CStr(.Item("ItemCode"))
                    clsData.ItemName = CStr(.Item("ItemName"))
                    clsData.UomID = CInt(.Item("UomID"))
                    clsData.UomCode = CStr(.Item("UomCode"))
                    clsData.ArrivalBrutto = CDec(.Item("ArrivalBrutto"))
                    clsData.ArrivalTarra = CDec(.Item("ArrivalTarra"))
                    clsData.ArrivalNettoBefore = CDec(.Item("ArrivalNettoBefore"))
                    clsData.ArrivalDeduction = CDec(.Item("ArrivalDeduction"))
                    clsData.PercentageArrivalDeduction = CDec(.Item("PercentageArrivalDeduction"))
                    clsData.ArrivalNettoAfter = CDec(.Item("ArrivalNettoAfter"))
                    clsData.ArrivalDeductionOthers = CDec(.Item("ArrivalDeductionOthers"))
                    clsData.PercentageArrivalDeductionOthers = CDec(.Item("PercentageArrivalDeductionOthers"))
                    clsData.ArrivalFinalWeight = CDec(.Item("ArrivalFinalWeight"))
                    clsData.FFALevel = CDec(.Item("FFALevel"))
                    clsData.WaterLevel = CDec(.Item("WaterLevel"))
                    clsData.DirtLevel = CDec(.Item("DirtLevel"))
                    clsData.Specification = CStr(.Item("Specification"))
                    clsData.PPN = CDec(.Item("PPN"))
                    clsData.PPH = CDec(.Item("PPH"))
                    clsData.PPNTransporter = CDec(.Item("PPNTransporter"))
                    clsData.PPHTransporter = CDec(.Item("PPHTransporter"))
                    clsData.Price = CDec(.Item("Price"))
                    clsData.TransporterPrice = CDec(.Item("TransporterPrice"))
                    clsData.TotalDPP = CDec(.Item("TotalDPP"))
                    clsData.TotalPPN = CDec(.Item("TotalPPN"))
                    clsData.TotalPPH = CDec(.Item("TotalPPH"))
                    clsData.RoundingManual = CDec(.Item("RoundingManual"))
                    clsData.TotalDPPTransporter = CDec(.Item("TotalDPPTransporter"))
                    clsData.TotalPPNTransporter = CDec(.Item("TotalPPNTransporter"))
                    clsData.TotalPPHTransporter = CDec(.Item("TotalPPHTransporter"))
                    clsData.RoundingManualTransporter = CDec(.Item("RoundingManualTransporter"))
                    clsData.TotalDownPayment = CDec(.Item("TotalDownPayment"))
                    clsData.TotalDownPaymentTransporter = CDec(.Item("TotalDownPaymentTransporter"))
                    clsData.ArrivalReturn = CDec(.Item("ArrivalReturn"))
                    clsData.TotalPayment = CDec(.Item("TotalPayment"))
                    clsData.TotalPaymentTransporter = CDec(.Item("TotalPaymentTransporter"))
                    clsData.TotalReturn = CDec(.Item("TotalReturn"))
                    clsData.Tolerance = CDec(.Item("Tolerance"))
                    clsData.IsPostedGL = CBool(.Item("IsPostedGL"))
                    clsData.PostedBy = CStr(.Item("PostedBy"))
                    clsData.PostedDate = CDate(.Item("PostedDate"))
                    clsData.IsDeleted = CBool(.Item("IsDeleted"))
                    clsData.Remarks = CStr(.Item("Remarks"))
                    clsData.StatusID = CInt(.Item("StatusID"))
                    clsData.SubmitBy = CStr(.Item("SubmitBy"))
                    ' SubmitDate is read as stored, without the CASE used in ListData. After
                    ' Unsubmit it still holds the earlier submit time even though SubmitBy is
                    ' empty.
                    clsData.SubmitDate = CDate(.Item("SubmitDate"))
                    clsData.ApprovedBy = CStr(.Item("ApprovedBy"))
                    ' ApprovedDate is likewise read as stored. Unapprove clears ApprovedBy but
                    ' keeps this date.
                    clsData.ApprovedDate = CDate(.Item("ApprovedDate"))
                    clsData.CreatedBy = CStr(.Item("CreatedBy"))
                    clsData.CreatedDate = CDate(.Item("CreatedDate"))
                    clsData.LogInc = CInt(.Item("LogInc"))
                    clsData.LogBy = CStr(.Item("LogBy"))
                    clsData.LogDate = CDate(.Item("LogDate"))
                    clsData.JournalID = CStr(.Item("JournalID"))
                    clsData.JournalIDTransport = CStr(.Item("JournalIDTransport"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally, on success and on error alike. A connection cannot
            ' run another command while a reader is open unless multiple active result sets are
            ' enabled, and later calls in the same transaction need it free.
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        ' The object is returned after the reader is closed, whether or not a row was found.
        Return clsData
    End Function

    ''' <summary>
    ''' Soft delete: the row stays in the table, marked as deleted.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Sets IsDeleted to 1 and the status to the Deleted value, and stamps LogDate. LogBy
            ' and LogInc are not changed. IsDeleted reads this flag back, and DeleteDataPure is
            ' the method that actually removes the row.
            .CommandText = "UPDATE traTemporaryDelivery SET " & vbCrLf &
                           "   LogDate=GETDATE(), " & vbCrLf &
                           "   StatusID=@StatusID, " & vbCrLf &
                           "   IsDeleted=1 " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' The status value comes from VO.Status.Values, so ListData called with this status
            ' returns the soft-deleted rows.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Deleted
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes the IsNeedUpdate flag for one row and stamps LogDate. GetIsNeedUpdate reads the flag
    ''' back. LogBy and LogInc are not changed.
    ''' </summary>
    Public Shared Sub SetIsNeedUpdate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal bolValue As Boolean)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traTemporaryDelivery SET " & vbCrLf &
                           "   LogDate=GETDATE(), " & vbCrLf &
                           "   IsNeedUpdate=@Value " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' The Boolean maps to a bit column: True is stored as 1 and False as 0.
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the numeric suffix of the highest ID that begins with strNewID, or 0 when none
    ''' exists. How that number becomes the next ID is left to the caller.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strNewID As String) As Integer
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim intResult As Integer = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Reads the highest last four characters among the IDs that start with strNewID
                ' and returns them as a number. An ID ending in 0042 gives 42. With no matching row
                ' the reader has no rows and 0 is returned. CInt throws if those four characters
                ' are not digits.
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               "   ISNULL(RIGHT(ID, 4),'0000') AS ID " & vbCrLf &
                               "FROM traTemporaryDelivery " & vbCrLf &
                               "WHERE " & vbCrLf &
                               "   LEFT(ID,@Length)=@ID " & vbCrLf &
                               "ORDER BY RIGHT(ID, 4) DESC " & vbCrLf
                ' The parameter size equals the prefix length, and @Length makes LEFT cut each
                ' stored ID to that length. With a six-character prefix, only IDs whose first six
                ' characters equal it are considered.
                .Parameters.Add("@ID", SqlDbType.VarChar, strNewID.Length).Value = strNewID
                .Parameters.Add("@Length", SqlDbType.Int).Value = strNewID.Length
            End With
            ' The ORDER BY compares the four characters as text. With fixed-width digits that
            ' matches numeric order, so 0101 sorts above 0099.
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    intResult = CInt(.Item("ID"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Returns True when some other row already uses this DeliveryNumber. The row with ID strID is
    ''' excluded, so saving an existing delivery with its own number does not count as a clash.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strDeliveryNumber As String, ByVal strID As String) As Boolean
        Dim bolResult As Boolean = False
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' IsDeleted is not filtered, so a number held by a soft-deleted row still counts
                ' as taken. Only a row removed with DeleteDataPure frees it.
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               "   ID " & vbCrLf &
                               "FROM traTemporaryDelivery " & vbCrLf &
                               "WHERE  " & vbCrLf &
                               "   DeliveryNumber=@DeliveryNumber " & vbCrLf &
                               "   AND ID<>@ID " & vbCrLf
                .Parameters.Add("@DeliveryNumber", SqlDbType.VarChar, 100).Value = strDeliveryNumber
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                ' Only the presence of a row matters, so no Read is made.
                If .HasRows Then
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Returns the stored StatusID, or 0 when no row has this ID. A soft-deleted row still returns
    ''' its status, which DeleteData set to Deleted.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Integer
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim intResult As Integer = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               "   StatusID " & vbCrLf &
                               "FROM traTemporaryDelivery " & vbCrLf &
                               "WHERE  " & vbCrLf &
                               "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    ' CInt throws if StatusID is NULL for an existing row.
                    intResult = CInt(.Item("StatusID"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Returns the IsNeedUpdate flag, or False when the ID does not exist, so a missing row and a
    ''' cleared flag look the same.
    ''' </summary>
    Public Shared Function GetIsNeedUpdate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               "   IsNeedUpdate " & vbCrLf &
                               "FROM traTemporaryDelivery " & vbCrLf &
                               "WHERE  " & vbCrLf &
                               "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolResult = CBool(.Item("IsNeedUpdate"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Returns True only when the row exists and carries IsDeleted = 1. An unknown ID gives False.
    ''' </summary>
    Public Shared Function IsDeleted(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' StatusID is selected only so the query returns a column. The method uses just
                ' the presence of a row.
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               "   StatusID " & vbCrLf &
                               "FROM traTemporaryDelivery " & vbCrLf &
                               "WHERE  " & vbCrLf &
                               "   ID=@ID " & vbCrLf &
                               "   AND IsDeleted=1 " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Moves one row to the Submit status and records who submitted it and when. The user comes
    ''' from UI.usUserApp.UserID, not from a parameter.
    ''' </summary>
    Public Shared Sub Submit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The UPDATE does not test the current status, so it moves the row to Submit from
            ' whatever status it holds. SubmitDate uses the server clock.
            .CommandText = "UPDATE traTemporaryDelivery SET " & vbCrLf &
                           "    LogDate=GETDATE(), " & vbCrLf &
                           "    StatusID=@StatusID, " & vbCrLf &
                           "    SubmitBy=@LogBy, " & vbCrLf &
                           "    SubmitDate=GETDATE() " & vbCrLf &
                           "WHERE   " & vbCrLf &
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Submit
            ' The user ID is bound with the same 20-character limit as LogBy in SaveData.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sends a submitted row back to the WBCheckOut status and clears SubmitBy. SubmitDate is left
    ''' as it was, and ListData shows it as NULL because SubmitBy is now empty.
    ''' </summary>
    Public Shared Sub Unsubmit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traTemporaryDelivery SET " & vbCrLf &
                           "    LogDate=GETDATE(), " & vbCrLf &
                           "    StatusID=@StatusID, " & vbCrLf &
                           "    SubmitBy='' " & vbCrLf &
                           "WHERE   " & vbCrLf &
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.WBCheckOut
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Approved status and writes the same user and server time into both the ApproveL1
    ''' pair and the ApprovedBy pair. As with Submit, the user is taken from UI.usUserApp.UserID.
    ''' </summary>
    Public Shared Sub Approve(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traTemporaryDelivery SET " & vbCrLf &
                           "    LogDate=GETDATE(), " & vbCrLf &
                           "    StatusID=@StatusID, " & vbCrLf &
                           "    ApproveL1=@LogBy, " & vbCrLf &
                           "    ApproveL1Date=GETDATE(), " & vbCrLf &
                           "    ApprovedBy=@LogBy, " & vbCrLf &
                           "    ApprovedDate=GETDATE() " & vbCrLf &
                           "WHERE   " & vbCrLf &
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' No check of the current status is made in the statement, so any row with this ID
            ' becomes Approved.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Approved
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns an approved row to the Submit status and clears ApproveL1 and ApprovedBy.
    ''' ApproveL1Date and ApprovedDate keep their values, and ListData hides ApprovedDate because
    ''' ApprovedBy is now empty.
    ''' </summary>
    Public Shared Sub Unapprove(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traTemporaryDelivery SET " & vbCrLf &
                           "    LogDate=GETDATE(), " & vbCrLf &
                           "    StatusID=@StatusID, " & vbCrLf &
                           "    ApproveL1='', " & vbCrLf &
                           "    ApprovedBy='' " & vbCrLf &
                           "WHERE   " & vbCrLf &
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Submit
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the customer-side down payment plus payment for this row is above zero.
    ''' Those columns are only current after CalculateTotalUsedDownPayment and
    ''' CalculateTotalUsedReceivePayment have run.
    ''' </summary>
    Public Shared Function IsAlreadyPayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' If either column is NULL, the sum is NULL and the comparison is not true, so the
                ' method returns False. For example, 0 and 250 give True, and 0 and 0 give False.
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               "   ID " & vbCrLf &
                               "FROM traTemporaryDelivery " & vbCrLf &
                               "WHERE  " & vbCrLf &
                               "   ID=@ID " & vbCrLf &
                               "   AND TotalDownPayment+TotalPayment>0 " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Same test for the transporter columns, which CalculateTotalUsedDownPaymentTransporter and
    ''' CalculateTotalUsedReceivePaymentTransporter keep current.
    ''' </summary>
    Public Shared Function IsAlreadyPaymentTransporter(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf &
                               "   ID " & vbCrLf &
                               "FROM traTemporaryDelivery " & vbCrLf &
                               "WHERE  " & vbCrLf &
                               "   ID=@ID " & vbCrLf &
                               "   AND TotalDownPaymentTransporter+TotalPaymentTransporter>0 " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Stores the journal ID for this delivery. LogDate and LogInc are left unchanged. ListData and
    ''' GetDetail both read JournalID back.
    ''' </summary>
    Public Shared Sub UpdateJournalID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal strJournalID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traTemporaryDelivery SET " & vbCrLf &
                           "    JournalID=@JournalID " & vbCrLf &
                           "WHERE   " & vbCrLf &
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@JournalID", SqlDbType.VarChar, 100).Value = strJournalID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Stores the second journal ID. Only GetDetail selects JournalIDTransport back, and ListData
    ''' does not.
    ''' </summary>
    Public Shared Sub UpdateJournalIDTransport(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal strJournalIDTransport As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traTemporaryDelivery SET " & vbCrLf &
                           "    JournalIDTransport=@JournalIDTransport " & vbCrLf &
                           "WHERE   " & vbCrLf &
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@JournalIDTransport", SqlDbType.VarChar, 100).Value = strJournalIDTransport
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes TotalDownPayment from the receivable documents instead of adding to it, so
    ''' running it twice gives the same value. It must run after those documents are saved or
    ''' deleted in the same transaction for the total to include them.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedDownPayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The correlated subquery sums the detail amounts whose SalesID equals this delivery's
            ' ID, counting only lines whose header has the given Modules value and IsDeleted = 0.
            ' For example, lines of 300 and 200 under live headers give 500. With no lines, SUM is
            ' NULL and ISNULL turns it into 0.
            .CommandText = "UPDATE traTemporaryDelivery SET 	" & vbCrLf &
                           "	TotalDownPayment=	" & vbCrLf &
                           "	(	" & vbCrLf &
                           "		SELECT	" & vbCrLf &
                           "			ISNULL(SUM(ARD.Amount),0) TotalPayment		" & vbCrLf &
                           "		FROM traAccountReceivableDet ARD 	" & vbCrLf &
                           "		INNER JOIN traAccountReceivable ARH ON	" & vbCrLf &
                           "			ARD.ARID=ARH.ID 	" & vbCrLf &
                           "			AND ARH.Modules=@Modules " & vbCrLf &
                           "		WHERE 	" & vbCrLf &
                           "			ARD.SalesID=@ID 	" & vbCrLf &
                           "			AND ARH.IsDeleted=0 	" & vbCrLf &
                           "	) " & vbCrLf &
                           "WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' This module code decides which receivable documents count as down payments.
            ' CalculateTotalUsedReceivePayment runs the same query with a different code.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "SDP"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same recomputation as CalculateTotalUsedDownPayment, but it fills TotalPayment from the
    ''' receivable documents whose header Modules is the code bound below.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedReceivePayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traTemporaryDelivery SET 	" & vbCrLf &
                           "	TotalPayment=	" & vbCrLf &
                           "	(	" & vbCrLf &
                           "		SELECT	" & vbCrLf &
                           "			ISNULL(SUM(ARD.Amount),0) TotalPayment		" & vbCrLf &
                           "		FROM traAccountReceivableDet ARD 	" & vbCrLf &
                           "		INNER JOIN traAccountReceivable ARH ON	" & vbCrLf &
                           "			ARD.ARID=ARH.ID 	" & vbCrLf &
                           "			AND ARH.Modules=@Modules " & vbCrLf &
                           "		WHERE 	" & vbCrLf &
                           "			ARD.SalesID=@ID 	" & vbCrLf &
                           "			AND ARH.IsDeleted=0 	" & vbCrLf &
                           "	) " & vbCrLf &
                           "WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' Only receivable headers with this module code are summed into TotalPayment.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "SI"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes TotalDownPaymentTransporter from the payable tables. Detail lines are matched
    ''' through PurchaseID and APID, and the aliases ARD and ARH are reused for the payable tables.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedDownPaymentTransporter(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Lines under a header with IsDeleted = 1 are skipped, so deleting a payable document
            ' and then calling this lowers the total. With no lines, ISNULL gives 0.
            .CommandText = "UPDATE traTemporaryDelivery SET 	" & vbCrLf &
                           "	TotalDownPaymentTransporter=	" & vbCrLf &
                           "	(	" & vbCrLf &
                           "		SELECT	" & vbCrLf &
                           "			ISNULL(SUM(ARD.Amount),0) TotalPayment		" & vbCrLf &
                           "		FROM traAccountPayableDet ARD 	" & vbCrLf &
                           "		INNER JOIN traAccountPayable ARH ON	" & vbCrLf &
                           "			ARD.APID=ARH.ID 	" & vbCrLf &
                           "			AND ARH.Modules=@Modules " & vbCrLf &
                           "		WHERE 	" & vbCrLf &
                           "			ARD.PurchaseID=@ID 	" & vbCrLf &
                           "			AND ARH.IsDeleted=0 	" & vbCrLf &
                           "	) " & vbCrLf &
                           "WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' This module code decides which payable documents count toward the transporter down
            ' payment.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "TDP"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fills TotalPaymentTransporter with the same payable-side sum, limited to headers with the
    ''' module code bound below.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedReceivePaymentTransporter(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traTemporaryDelivery SET 	" & vbCrLf &
                           "	TotalPaymentTransporter=	" & vbCrLf &
                           "	(	" & vbCrLf &
                           "		SELECT	" & vbCrLf &
                           "			ISNULL(SUM(ARD.Amount),0) TotalPayment		" & vbCrLf &
                           "		FROM traAccountPayableDet ARD 	" & vbCrLf &
                           "		INNER JOIN traAccountPayable ARH ON	" & vbCrLf &
                           "			ARD.APID=ARH.ID 	" & vbCrLf &
                           "			AND ARH.Modules=@Modules " & vbCrLf &
                           "		WHERE 	" & vbCrLf &
                           "			ARD.PurchaseID=@ID 	" & vbCrLf &
                           "			AND ARH.IsDeleted=0 	" & vbCrLf &
                           "	) " & vbCrLf &
                           "WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' Only payable headers with this module code are summed into TotalPaymentTransporter.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "TI"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the row used to print one delivery, with company and business-partner names and
    ''' addresses and the weights under short aliases.
    ''' </summary>
    Public Shared Function PrintBonPengirimanVer00(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The ID column in the result holds DeliveryNumber, not the row key, and TotalPrice is
            ' TotalDPP. The joins are fewer than in ListData, with no payment term, program or
            ' UOM, so a delivery whose payment term row is missing still prints.
            .CommandText = "SELECT " & vbCrLf &
                           "    MC.Name AS CompanyName, MC.Address AS CompanyAddress, A.DeliveryNumber AS ID, A.CheckInDate, A.CheckOutDate, C.Name AS BPName, C.Address AS BPAddress, D.Name AS TransporterName, " & vbCrLf &
                           "    A.SCNumber, A.DONumber, A.SPBNumber, A.ArrivalBrutto AS Brutto, A.ArrivalTarra AS Tarra, A.ArrivalNettoBefore AS NettoBefore, A.ArrivalDeduction AS Deduction, A.ArrivalNettoAfter AS NettoAfter, " & vbCrLf &
                           "    A.ArrivalDeductionOthers AS DeductionOthers, A.ArrivalFinalWeight AS FinalWeight, A.FFALevel, A.WaterLevel, A.DirtLevel, A.Remarks, MI.Name AS ItemName, A.SegelNumber, A.DriverName, A.PlatNumber, " & vbCrLf &
                           "    A.Specification, A.Price, A.TotalDPP AS TotalPrice, A.Remarks, A.CreatedBy, A.ApprovedBy, A.ReferencesID " & vbCrLf &
                           "FROM traTemporaryDelivery A " & vbCrLf &
                           "INNER JOIN mstStatus B ON " & vbCrLf &
                           "    A.StatusID=B.ID " & vbCrLf &
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf &
                           "    A.BPID=C.ID " & vbCrLf &
                           "INNER JOIN mstBusinessPartner D ON " & vbCrLf &
                           "    A.TransporterID=D.ID " & vbCrLf &
                           "INNER JOIN mstItem MI ON " & vbCrLf &
                           "    A.ItemID=MI.ID " & vbCrLf &
                           "INNER JOIN mstCompany MC ON " & vbCrLf &
                           "    A.CompanyID=MC.ID " & vbCrLf &
                           "WHERE A.ID=@ID	" & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Hard delete: removes the row itself. Rows in traTemporaryDeliveryStatus for the delivery are
    ''' not touched here. DeleteDataStatus removes them.
    ''' </summary>
    Public Shared Sub DeleteDataPure(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE traTemporaryDelivery " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the status-history rows of one delivery. The query has no ORDER BY, so the row order
    ''' is not defined, and a caller that needs them by time has to sort, for example on StatusDate.
    ''' </summary>
    Public Shared Function ListDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strDeliveryID As String) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT " & vbCrLf &
                           "   A.ID, A.DeliveryID, A.Status, A.StatusBy, A.StatusDate, A.Remarks " & vbCrLf &
                           "FROM traTemporaryDeliveryStatus A " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "   A.DeliveryID=@DeliveryID " & vbCrLf
            .Parameters.Add("@DeliveryID", SqlDbType.VarChar, 100).Value = strDeliveryID
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Adds one status-history row. The caller supplies the ID, while StatusDate is stamped with
    ''' the server's GETDATE().
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.TemporaryDeliveryStatus)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO traTemporaryDeliveryStatus " & vbCrLf &
                           "   (ID, DeliveryID, Status, StatusBy, StatusDate, Remarks) " & vbCrLf &
                           "VALUES " & vbCrLf &
                           "   (@ID, @DeliveryID, @Status, @StatusBy, GETDATE(), @Remarks) " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@DeliveryID", SqlDbType.VarChar, 100).Value = clsData.DeliveryID
            .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
            ' StatusBy has the same 20-character limit as LogBy.
            .Parameters.Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the last three characters of the highest status-history ID for a delivery as a
    ''' number, or 0 when the delivery has no history.
    ''' </summary>
    Public Shared Function GetMaxIDStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strDeliveryID As String) As Integer
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim intResult As Integer = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' The sort is on the whole ID string, not on the suffix alone. If the IDs share
                ' one prefix per delivery, the top row is the latest. An ID ending in 007 gives 7.
                ' CInt throws if those three characters are not digits.
                .CommandText = "SELECT TOP 1 ISNULL(RIGHT(ID,3),'000') AS ID " & vbCrLf &
                               "FROM traTemporaryDeliveryStatus " & vbCrLf &
                               "WHERE " & vbCrLf &
                               "   DeliveryID=@DeliveryID " & vbCrLf &
                               "ORDER BY ID DESC " & vbCrLf
                .Parameters.Add("@DeliveryID", SqlDbType.VarChar, 100).Value = strDeliveryID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    intResult = CInt(.Item("ID"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then
                sqlDR.Close()
            End If
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Removes every status-history row of one delivery. A delivery with no history simply deletes
    ''' nothing.
    ''' </summary>
    Public Shared Sub DeleteDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strDeliveryID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE traTemporaryDeliveryStatus " & vbCrLf &
                           "WHERE " & vbCrLf &
                           "   DeliveryID=@DeliveryID " & vbCrLf
            .Parameters.Add("@DeliveryID", SqlDbType.VarChar, 100).Value = strDeliveryID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

End Class
End Namespace
