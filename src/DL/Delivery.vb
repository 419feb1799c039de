Imports System.Data.SqlClient
Imports ERPSLib.Common
Imports ERPSLib.UI.usUserApp

Namespace DL
''' <summary>
''' Data access for traDelivery and its status history table traDeliveryStatus. Every method runs on
''' the connection and transaction the caller passes in. Nothing here opens, commits or rolls back,
''' so a group of calls succeeds or fails together only as far as the caller's transaction allows.
''' Several flags work together across methods. A non-blank ApprovedBy is the approval test used by
''' the payment, journal and GL queries. IsPostedHO and IsEditHO drive head office sync. IsPostedGL
''' and JournalID drive ledger posting.
''' </summary>
Public Class Delivery
    ''' <summary>
    ''' Returns the delivery grid for one program and company over a check-in range, optionally
    ''' narrowed to one status. The argument order is program then company, the reverse of
    ''' ListDataOutstanding and its transporter twin. Two integer arguments swapped by mistake
    ''' compile silently and simply match no rows. Each row carries the joined master names, so the
    ''' grid needs no further lookups. It also carries the computed GrandTotal columns, which exist
    ''' only in this result and are never stored.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                    ByVal intProgramID As Integer, _
                                    ByVal intCompanyID As Integer, _
                                    ByVal dtmDateFrom As Date, _
                                    ByVal dtmDateTo As Date, _
                                    ByVal intStatusID As Integer) As DataTable
        ' A new command is built per call, so parameters and appended WHERE clauses from one call
        ' never carry into the next.
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            ' The command is bound to the caller's connection here and to the caller's transaction
            ' on the next line. SqlClient refuses to run a command on a connection that has a
            ' pending local transaction unless the command's Transaction is that same transaction.
            ' Every method in this class therefore makes both assignments before executing
            ' anything.
            .Connection = sqlCon
            .Transaction = sqlTrans
            ' Plain text with named @ parameters. Values such as dates and IDs travel as typed
            ' parameters beside the statement instead of being spliced into the SQL text.
            .CommandType = CommandType.Text
            ' GrandTotal is DPP minus price deduction plus PPN plus manual rounding minus PPH. For
            ' example, 1,000,000 - 50,000 + 110,000 + 0 - 2,500 = 1,057,500. GrandTotalTransporter
            ' is built the same way with the transporter fields and has no price deduction term.
            ' SubmitDate and ApprovedDate come back NULL whenever the matching user field is
            ' blank. This matters because Unsubmit and Unapprove clear only the user field and
            ' leave the old date in the row. Every join is INNER, so a delivery whose status,
            ' partner, transporter, company, program, payment term, item or unit row is missing
            ' does not appear at all. There is no IsDeleted filter, so soft-deleted deliveries are
            ' listed with their status name.
            .CommandText = "SELECT " & vbCrLf & _
                           "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.DeliveryNumber, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, A.SCID, SC.SCNumber, " & vbCrLf & _
                           "	A.TransporterID, D.Code AS TransporterCode, D.Name AS TransporterName, A.CheckInDate AS DeliveryDate, A.CheckOutDate, A.PaymentTerm, PT.Name AS PaymentTermName, A.DueDate, A.DONumber, A.SPBNumber, " & vbCrLf & _
                           "	A.DriverName, A.PlatNumber, A.SegelNumber, A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, " & vbCrLf & _
                           "	A.ArrivalDeduction, A.ArrivalNettoAfter, A.ArrivalDeductionOthers, A.ArrivalFinalWeight, A.FFALevel, A.WaterLevel, A.DirtLevel, A.Specification, A.PPN, A.PPH, A.PPNTransporter, A.PPHTransporter, A.Price, " & vbCrLf & _
                           "	A.TransporterPrice, A.TotalDPP, A.TotalPriceDeduction, A.TotalPPN, A.TotalPPH, A.RoundingManual, GrandTotal=A.TotalDPP-A.TotalPriceDeduction+A.TotalPPN+A.RoundingManual-A.TotalPPH, A.TotalDPPTransporter, A.TotalPPNTransporter, A.TotalPPHTransporter, A.RoundingManualTransporter,  " & vbCrLf & _
                           "   GrandTotalTransporter=A.TotalDPPTransporter+A.TotalPPNTransporter+A.RoundingManualTransporter-A.TotalPPHTransporter, A.TotalDownPayment, A.TotalDownPaymentTransporter, " & vbCrLf & _
                           "   A.ArrivalReturn, A.TotalPayment, A.TotalPaymentTransporter, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, A.IsNeedUpdate, A.Remarks, A.StatusID, " & vbCrLf & _
                           "   StatusInfo=B.Name, A.SubmitBy, CASE WHEN A.SubmitBy='' THEN NULL ELSE A.SubmitDate END AS SubmitDate, A.ApprovedBy, CASE WHEN A.ApprovedBy = '' THEN NULL ELSE A.ApprovedDate END AS ApprovedDate, " & vbCrLf & _
                           "   A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID " & vbCrLf & _
                           "FROM traDelivery A" & vbCrLf & _
                           "INNER JOIN traSalesContract SC ON " & vbCrLf & _
                           "   A.SCID=SC.ID " & vbCrLf & _
                           "INNER JOIN mstStatus B ON " & vbCrLf & _
                           "   A.StatusID=B.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                           "   A.BPID=C.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner D ON " & vbCrLf & _
                           "   A.TransporterID=D.ID " & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "   A.CompanyID=MC.ID " & vbCrLf & _
                           "INNER JOIN mstProgram MP ON " & vbCrLf & _
                           "   A.ProgramID=MP.ID " & vbCrLf & _
                           "INNER JOIN mstPaymentTerm PT ON " & vbCrLf & _
                           "   A.PaymentTerm=PT.ID " & vbCrLf & _
                           "INNER JOIN mstItem MI ON " & vbCrLf & _
                           "   A.ItemID=MI.ID " & vbCrLf & _
                           "INNER JOIN mstUOM MU ON " & vbCrLf & _
                           "   MI.UomID=MU.ID " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   A.ProgramID=@ProgramID " & vbCrLf & _
                           "   AND A.CompanyID=@CompanyID " & vbCrLf & _
                           "   AND A.CheckInDate>=@DateFrom AND A.CheckInDate<=@DateTo " & vbCrLf
            ' A status of zero or less lists deliveries of every status.
            If intStatusID > 0 Then
                ' The base text always ends with the date condition, so appending a clause that
                ' starts with AND keeps the WHERE valid. Any further optional filter can be added
                ' the same way, in any order.
                .CommandText &= "   AND A.StatusID=@StatusID " & vbCrLf
            End If
            ' Program and company are mandatory exact matches. No value means "all", so a zero or
            ' negative ID matches only rows actually stored with that ID.
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' Both bounds are cut to whole days. A range from day D1 to day D2 covers D1 00:00:00
            ' through D2 23:59:59, whatever time the date pickers carry.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            ' For example, a check-in stamped 23:59:59.5 on the last day falls after this bound
            ' and is left out. The datetime type keeps fractions of a second, and the bound has
            ' none.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            ' Added even when the status filter is off. The query then does not reference it.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = intStatusID
        End With
        ' The query has no ORDER BY, so rows come back in whatever order the server returns. A
        ' grid that needs date or number order must sort the table itself.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Lists approved deliveries of one customer under one sales contract that still have money
    ''' left to receive. Company comes before program here, unlike ListData. There is no IsDeleted
    ''' filter, so a soft-deleted delivery that is approved and still has a remainder is listed too.
    ''' Only company and program are joined. Missing partner, item or contract master rows therefore
    ''' do not hide a delivery here, unlike in ListData.
    ''' </summary>
    Public Shared Function ListDataOutstanding(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                               ByVal intCompanyID As Integer, _
                                               ByVal intProgramID As Integer, _
                                               ByVal intBPID As Integer, _
                                               ByVal strSCID As String) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Pick, Amount and Remarks are empty placeholders for the payment screen. They are
            ' cast so the resulting DataTable columns are Boolean, decimal(18,2) and string rather
            ' than integer or untyped. The delivery ID is exposed as SalesID, the same name
            ' traAccountReceivableDet uses and that CalculateTotalUsedDownPayment and
            ' CalculateTotalUsedReceivePayment filter on. MaxPaymentAmount is DPP + PPN - PPH +
            ' rounding - down payment - payments. For example, 1,000,000 + 110,000 - 2,500 + 0 -
            ' 300,000 - 500,000 = 307,500. Only approved deliveries with a remainder above zero
            ' are listed, so a fully paid delivery drops out.
            .CommandText = "SELECT " & vbCrLf & _
                           "   CAST(0 AS BIT) AS Pick, A.ID AS SalesID, A.DeliveryNumber AS InvoiceNumber, A.CheckInDate AS InvoiceDate, " & vbCrLf & _
                           "   A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual AS SalesAmount, CAST(0 AS DECIMAL(18,2)) AS Amount, " & vbCrLf & _
                           "   A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual-A.TotalDownPayment-A.TotalPayment AS MaxPaymentAmount, " & vbCrLf & _
                           "   CAST('' AS VARCHAR(500)) AS Remarks " & vbCrLf & _
                           "FROM traDelivery A " & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "   A.CompanyID=MC.ID " & vbCrLf & _
                           "INNER JOIN mstProgram MP ON " & vbCrLf & _
                           "   A.ProgramID=MP.ID " & vbCrLf & _
                           "WHERE  " & vbCrLf & _
                           "   A.BPID=@BPID " & vbCrLf & _
                           "   AND A.CompanyID=@CompanyID " & vbCrLf & _
                           "   AND A.ProgramID=@ProgramID " & vbCrLf & _
                           "   AND A.SCID=@SCID " & vbCrLf & _
                           "   AND A.ApprovedBy<>'' " & vbCrLf & _
                           "   AND A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual-A.TotalDownPayment-A.TotalPayment>0 " & vbCrLf
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            ' @BPID is compared with A.BPID, the customer. The transporter variant reuses the same
            ' parameter name against TransporterID instead.
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
            ' SCID is a text key and is compared as text, up to 100 characters.
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = strSCID
        End With
        ' An empty table means the customer has nothing outstanding under that contract. It does
        ' not show whether the contract itself exists.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Lists approved deliveries carried by one transporter that still have transporter charges to
    ''' pay. The intBPID argument is matched against TransporterID, not BPID. As in the customer
    ''' list, soft-deleted deliveries are not filtered out and only company and program rows are
    ''' joined.
    ''' </summary>
    Public Shared Function ListDataOutstandingTransporter(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                                          ByVal intCompanyID As Integer, _
                                                          ByVal intProgramID As Integer, _
                                                          ByVal intBPID As Integer) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Transporter version of ListDataOutstanding. It matches on TransporterID instead of
            ' BPID and has no sales contract filter, so it spans all contracts for that
            ' transporter. The delivery ID is exposed as PurchaseID, the column
            ' traAccountPayableDet uses in the transporter recalculations. For example,
            ' MaxPaymentAmount = 200,000 + 22,000 - 4,000 + 0 - 50,000 - 100,000 = 68,000, and
            ' only approved rows with a result above zero are listed.
            .CommandText = "SELECT " & vbCrLf & _
                           "   CAST(0 AS BIT) AS Pick, A.ID AS PurchaseID, A.DeliveryNumber AS InvoiceNumber, A.CheckInDate AS InvoiceDate, " & vbCrLf & _
                           "   A.TotalDPPTransporter+A.TotalPPNTransporter-A.TotalPPHTransporter+A.RoundingManualTransporter AS PurchaseAmount, CAST(0 AS DECIMAL(18,2)) AS Amount, " & vbCrLf & _
                           "   A.TotalDPPTransporter+A.TotalPPNTransporter-A.TotalPPHTransporter+A.RoundingManualTransporter-A.TotalDownPaymentTransporter-A.TotalPaymentTransporter AS MaxPaymentAmount, " & vbCrLf & _
                           "   CAST('' AS VARCHAR(500)) AS Remarks " & vbCrLf & _
                           "FROM traDelivery A " & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "   A.CompanyID=MC.ID " & vbCrLf & _
                           "INNER JOIN mstProgram MP ON " & vbCrLf & _
                           "   A.ProgramID=MP.ID " & vbCrLf & _
                           "WHERE  " & vbCrLf & _
                           "   A.TransporterID=@BPID " & vbCrLf & _
                           "   AND A.CompanyID=@CompanyID " & vbCrLf & _
                           "   AND A.ProgramID=@ProgramID " & vbCrLf & _
                           "   AND A.ApprovedBy<>'' " & vbCrLf & _
                           "   AND A.TotalDPPTransporter+A.TotalPPNTransporter-A.TotalPPHTransporter+A.RoundingManualTransporter-A.TotalDownPaymentTransporter-A.TotalPaymentTransporter>0 " & vbCrLf
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            ' The parameter keeps the name @BPID although it holds the transporter's partner ID.
            ' Customers and transporters both live in mstBusinessPartner, as ListData's two joins
            ' on that table show.
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
        End With
        ' An empty table means nothing is left to pay to this transporter within the program and
        ' company.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Lists deliveries in a check-in range that are not approved and not soft-deleted. The columns
    ''' are ListData's minus TotalPriceDeduction, and GrandTotal here has no price deduction term.
    ''' Take a row with 1,000,000 DPP, 50,000 price deduction, 110,000 PPN, zero rounding and 2,500
    ''' PPH. This list shows 1,107,500 for it, where ListData shows 1,057,500. The same INNER joins
    ''' apply, so a delivery missing a master row does not appear in this list.
    ''' </summary>
    Public Shared Function ListDataOutstandingApprove(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                                      ByVal intProgramID As Integer, _
                                                      ByVal intCompanyID As Integer, _
                                                      ByVal dtmDateFrom As Date, _
                                                      ByVal dtmDateTo As Date) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Lists deliveries in the range that have a blank ApprovedBy and are not soft-deleted.
            ' StatusID is not filtered, so drafts appear alongside submitted ones.
            .CommandText = "SELECT " & vbCrLf & _
                           "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.DeliveryNumber, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, A.SCID, SC.SCNumber, " & vbCrLf & _
                           "	A.TransporterID, D.Code AS TransporterCode, D.Name AS TransporterName, A.CheckInDate AS DeliveryDate, A.CheckOutDate, A.PaymentTerm, PT.Name AS PaymentTermName, A.DueDate, A.DONumber, A.SPBNumber, " & vbCrLf & _
                           "	A.DriverName, A.PlatNumber, A.SegelNumber, A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, " & vbCrLf & _
                           "	A.ArrivalDeduction, A.ArrivalNettoAfter, A.ArrivalDeductionOthers, A.ArrivalFinalWeight, A.FFALevel, A.WaterLevel, A.DirtLevel, A.Specification, A.PPN, A.PPH, A.PPNTransporter, A.PPHTransporter, A.Price, " & vbCrLf & _
                           "	A.TransporterPrice, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, GrandTotal=A.TotalDPP+A.TotalPPN+A.RoundingManual-A.TotalPPH, A.TotalDPPTransporter, A.TotalPPNTransporter, A.TotalPPHTransporter, A.RoundingManualTransporter,  " & vbCrLf & _
                           "   GrandTotalTransporter=A.TotalDPPTransporter+A.TotalPPNTransporter+A.RoundingManualTransporter-A.TotalPPHTransporter, A.TotalDownPayment, A.TotalDownPaymentTransporter, " & vbCrLf & _
                           "   A.ArrivalReturn, A.TotalPayment, A.TotalPaymentTransporter, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, A.IsNeedUpdate, A.Remarks, A.StatusID, " & vbCrLf & _
                           "   StatusInfo=B.Name, A.SubmitBy, CASE WHEN A.SubmitBy='' THEN NULL ELSE A.SubmitDate END AS SubmitDate, A.ApprovedBy, CASE WHEN A.ApprovedBy = '' THEN NULL ELSE A.ApprovedDate END AS ApprovedDate, " & vbCrLf & _
                           "   A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID " & vbCrLf & _
                           "FROM traDelivery A" & vbCrLf & _
                           "INNER JOIN traSalesContract SC ON " & vbCrLf & _
                           "   A.SCID=SC.ID " & vbCrLf & _
                           "INNER JOIN mstStatus B ON " & vbCrLf & _
                           "   A.StatusID=B.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                           "   A.BPID=C.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner D ON " & vbCrLf & _
                           "   A.TransporterID=D.ID " & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "   A.CompanyID=MC.ID " & vbCrLf & _
                           "INNER JOIN mstProgram MP ON " & vbCrLf & _
                           "   A.ProgramID=MP.ID " & vbCrLf & _
                           "INNER JOIN mstPaymentTerm PT ON " & vbCrLf & _
                           "   A.PaymentTerm=PT.ID " & vbCrLf & _
                           "INNER JOIN mstItem MI ON " & vbCrLf & _
                           "   A.ItemID=MI.ID " & vbCrLf & _
                           "INNER JOIN mstUOM MU ON " & vbCrLf & _
                           "   MI.UomID=MU.ID " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   A.ProgramID=@ProgramID " & vbCrLf & _
                           "   AND A.CompanyID=@CompanyID " & vbCrLf & _
                           "   AND A.IsDeleted=0 " & vbCrLf & _
                           "   AND A.ApprovedBy='' " & vbCrLf & _
                           "   AND A.CheckInDate>=@DateFrom AND A.CheckInDate<=@DateTo " & vbCrLf
            ' Program comes before company, as in ListData.
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' The start is cut to midnight, so a start value with a time part still includes
            ' earlier check-ins on that day.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            ' Whole-day bounds, as in ListData.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        ' No ORDER BY. An empty table means nothing in the range is waiting for approval.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' bolNew picks INSERT or UPDATE. No check is made here that the ID is absent or present.
    ''' DataExists covers duplicate delivery numbers and is the caller's to run.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.Delivery)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The INSERT and the UPDATE use exactly the same parameter set. A new column must be
            ' added to the INSERT column list, the VALUES list, the UPDATE SET list and the
            ' parameter block together.
            If bolNew = True Then
                ' A new row takes CreatedBy and LogBy from the same @LogBy value and both dates
                ' from the server clock, so the client clock never reaches the audit fields.
                ' Columns not listed (payment totals, approval and GL fields, head office flags,
                ' journal IDs) get whatever the table defines for them.
                .CommandText = "INSERT INTO traDelivery " & vbCrLf & _
                               "	(ID, ProgramID, CompanyID, DeliveryNumber, SCID, SCDetailID, ReferencesID, BPID, TransporterID, CheckInDate, CheckOutDate, PaymentTerm, DueDate, DONumber, SPBNumber, DriverName, " & vbCrLf & _
                               "	 PlatNumber, SegelNumber, ItemID, ArrivalBrutto, ArrivalTarra, ArrivalNettoBefore, ArrivalDeduction, PercentageArrivalDeduction, ArrivalNettoAfter, ArrivalDeductionOthers, " & vbCrLf & _
                               "    PercentageArrivalDeductionOthers, ArrivalFinalWeight, FFALevel, WaterLevel, DirtLevel, Specification, PPN, PPH, PPNTransporter, PPHTransporter, Price, TransporterPrice, TotalDPP, " & vbCrLf & _
                               "    TotalPPN, TotalPPH, RoundingManual, TotalDPPTransporter, TotalPPNTransporter, TotalPPHTransporter, RoundingManualTransporter, Tolerance, Remarks, StatusID, CreatedBy, CreatedDate, LogBy, LogDate, TotalPriceDeduction)" & vbCrLf & _
                               "VALUES " & vbCrLf & _
                               "	(@ID, @ProgramID, @CompanyID, @DeliveryNumber, @SCID, @SCDetailID, @ReferencesID, @BPID, @TransporterID, @CheckInDate, @CheckOutDate, @PaymentTerm, @DueDate, @DONumber, @SPBNumber, @DriverName, " & vbCrLf & _
                               "	 @PlatNumber, @SegelNumber, @ItemID, @ArrivalBrutto, @ArrivalTarra, @ArrivalNettoBefore, @ArrivalDeduction, @PercentageArrivalDeduction, @ArrivalNettoAfter, @ArrivalDeductionOthers, " & vbCrLf & _
                               "    @PercentageArrivalDeductionOthers, @ArrivalFinalWeight, @FFALevel, @WaterLevel, @DirtLevel, @Specification, @PPN, @PPH, @PPNTransporter, @PPHTransporter, @Price, @TransporterPrice, @TotalDPP, " & vbCrLf & _
                               "    @TotalPPN, @TotalPPH, @RoundingManual, @TotalDPPTransporter, @TotalPPNTransporter, @TotalPPHTransporter, @RoundingManualTransporter, @Tolerance, @Remarks, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE(), @TotalPriceDeduction)" & vbCrLf
            Else
                ' Besides the field changes, the update increments LogInc and sets IsPostedHO=0
                ' and IsEditHO=1. This makes an edited delivery show up again in
                ' CollectDataForPost for both sync directions (LocationToHO picks IsPostedHO=0,
                ' HOToLocation picks IsEditHO=1). It also keeps DeleteDataAllIsNotEditHO from
                ' removing the row. The SET list leaves out payment and down payment totals,
                ' submit and approval fields, GL posting fields and both journal IDs. An edit
                ' therefore keeps those values exactly as stored.
                .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                               "	ProgramID=@ProgramID, " & vbCrLf & _
                               "	CompanyID=@CompanyID, " & vbCrLf & _
                               "	DeliveryNumber=@DeliveryNumber, " & vbCrLf & _
                               "	SCID=@SCID, " & vbCrLf & _
                               "	SCDetailID=@SCDetailID, " & vbCrLf & _
                               "	ReferencesID=@ReferencesID, " & vbCrLf & _
                               "	BPID=@BPID, " & vbCrLf & _
                               "	TransporterID=@TransporterID, " & vbCrLf & _
                               "	CheckInDate=@CheckInDate, " & vbCrLf & _
                               "	CheckOutDate=@CheckOutDate, " & vbCrLf & _
                               "	PaymentTerm=@PaymentTerm, " & vbCrLf & _
                               "	DueDate=@DueDate, " & vbCrLf & _
                               "	DONumber=@DONumber, " & vbCrLf & _
                               "	SPBNumber=@SPBNumber, " & vbCrLf & _
                               "	DriverName=@DriverName, " & vbCrLf & _
                               "	PlatNumber=@PlatNumber, " & vbCrLf & _
                               "	SegelNumber=@SegelNumber, " & vbCrLf & _
                               "	ItemID=@ItemID, " & vbCrLf & _
                               "	ArrivalBrutto=@ArrivalBrutto, " & vbCrLf & _
                               "	ArrivalTarra=@ArrivalTarra, " & vbCrLf & _
                               "	ArrivalNettoBefore=@ArrivalNettoBefore, " & vbCrLf & _
                               "	ArrivalDeduction=@ArrivalDeduction, " & vbCrLf & _
                               "	PercentageArrivalDeduction=@PercentageArrivalDeduction, " & vbCrLf & _
                               "	ArrivalNettoAfter=@ArrivalNettoAfter, " & vbCrLf & _
                               "	ArrivalDeductionOthers=@ArrivalDeductionOthers, " & vbCrLf & _
                               "	PercentageArrivalDeductionOthers=@PercentageArrivalDeductionOthers, " & vbCrLf & _
                               "	ArrivalFinalWeight=@ArrivalFinalWeight, " & vbCrLf & _
                               "	FFALevel=@FFALevel, " & vbCrLf & _
                               "	WaterLevel=@WaterLevel, " & vbCrLf & _
                               "	DirtLevel=@DirtLevel, " & vbCrLf & _
                               "	Specification=@Specification, " & vbCrLf & _
                               "	PPN=@PPN, " & vbCrLf & _
                               "	PPH=@PPH, " & vbCrLf & _
                               "	PPNTransporter=@PPNTransporter, " & vbCrLf & _
                               "	PPHTransporter=@PPHTransporter, " & vbCrLf & _
                               "	Price=@Price, " & vbCrLf & _
                               "	TransporterPrice=@TransporterPrice, " & vbCrLf & _
                               "	TotalDPP=@TotalDPP, " & vbCrLf & _
                               "	TotalPPN=@TotalPPN, " & vbCrLf & _
                               "	TotalPPH=@TotalPPH, " & vbCrLf & _
                               "	RoundingManual=@RoundingManual, " & vbCrLf & _
                               "	TotalDPPTransporter=@TotalDPPTransporter, " & vbCrLf & _
                               "	TotalPPNTransporter=@TotalPPNTransporter, " & vbCrLf & _
                               "	TotalPPHTransporter=@TotalPPHTransporter, " & vbCrLf & _
                               "	RoundingManualTransporter=@RoundingManualTransporter, " & vbCrLf & _
                               "	Tolerance=@Tolerance, " & vbCrLf & _
                               "	Remarks=@Remarks, " & vbCrLf & _
                               "	StatusID=@StatusID, " & vbCrLf & _
                               "	LogInc=LogInc+1, " & vbCrLf & _
                               "	LogBy=@LogBy, " & vbCrLf & _
                               "	LogDate=GETDATE(), " & vbCrLf & _
                               "	IsPostedHO=0, " & vbCrLf & _
                               "	IsEditHO=1, " & vbCrLf & _
                               "	TotalPriceDeduction=@TotalPriceDeduction " & vbCrLf & _
                               "WHERE" & vbCrLf & _
                               "	ID=@ID" & vbCrLf
            End If
            ' Parameters are bound by name, so their order need not follow either column list. @ID
            ' is the new key for the INSERT and the row selector for the UPDATE.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            ' Run DataExists on this same connection and transaction before saving. The check then
            ' sees numbers written earlier in the same unit of work but not yet committed.
            .Parameters.Add("@DeliveryNumber", SqlDbType.VarChar, 100).Value = clsData.DeliveryNumber
            ' ListData, GetDetail and the print query all join traSalesContract with an INNER
            ' JOIN. A delivery whose SCID names no contract is saved, but it then drops out of
            ' those reads.
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = clsData.SCID
            .Parameters.Add("@SCDetailID", SqlDbType.VarChar, 100).Value = clsData.SCDetailID
            .Parameters.Add("@ReferencesID", SqlDbType.VarChar, 100).Value = clsData.ReferencesID
            ' BPID and TransporterID both key mstBusinessPartner. The list and detail queries join
            ' each through its own alias, so both must name existing partners for the delivery to
            ' show.
            .Parameters.Add("@BPID", SqlDbType.Int).Value = clsData.BPID
            .Parameters.Add("@TransporterID", SqlDbType.Int).Value = clsData.TransporterID
            ' CheckInDate is the date every range method in this class filters on. That covers the
            ' grid, the approval list, sync selection and deletion, the flag updates, the GL
            ' listing and the journal updates. Changing it on an edit moves the delivery into
            ' another range for all of them.
            .Parameters.Add("@CheckInDate", SqlDbType.DateTime).Value = clsData.CheckInDate
            .Parameters.Add("@CheckOutDate", SqlDbType.DateTime).Value = clsData.CheckOutDate
            ' Only ListData and ListDataOutstandingApprove join mstPaymentTerm. An unknown term
            ' hides the delivery there but not from GetDetail, which does not join that table.
            .Parameters.Add("@PaymentTerm", SqlDbType.Int).Value = clsData.PaymentTerm
            ' DueDate is stored as passed. Nothing here ties it to CheckInDate or PaymentTerm.
            .Parameters.Add("@DueDate", SqlDbType.DateTime).Value = clsData.DueDate
            .Parameters.Add("@DONumber", SqlDbType.VarChar, 250).Value = clsData.DONumber
            .Parameters.Add("@SPBNumber", SqlDbType.VarChar, 250).Value = clsData.SPBNumber
            .Parameters.Add("@DriverName", SqlDbType.VarChar, 100).Value = clsData.DriverName
            ' For a variable-length parameter, SqlClient sends at most the declared size. A plate
            ' number longer than 10 characters reaches the table shortened.
            .Parameters.Add("@PlatNumber", SqlDbType.VarChar, 10).Value = clsData.PlatNumber
            .Parameters.Add("@SegelNumber", SqlDbType.VarChar, 100).Value = clsData.SegelNumber
            ' The item must exist and have a row in mstUOM, because the grid and GetDetail join
            ' both. The GL listing also joins the item but reaches its sales account only through
            ' a LEFT JOIN.
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = clsData.ItemID
            ' Decimal parameters are added without precision or scale, so SqlClient infers both
            ' from each value. The server then converts the value to the column's own type on
            ' write, rounding if that column keeps fewer decimal places.
            .Parameters.Add("@ArrivalBrutto", SqlDbType.Decimal).Value = clsData.ArrivalBrutto
            .Parameters.Add("@ArrivalTarra", SqlDbType.Decimal).Value = clsData.ArrivalTarra
            .Parameters.Add("@ArrivalNettoBefore", SqlDbType.Decimal).Value = clsData.ArrivalNettoBefore
            .Parameters.Add("@ArrivalDeduction", SqlDbType.Decimal).Value = clsData.ArrivalDeduction
            .Parameters.Add("@PercentageArrivalDeduction", SqlDbType.Decimal).Value = clsData.PercentageArrivalDeduction
            .Parameters.Add("@ArrivalNettoAfter", SqlDbType.Decimal).Value = clsData.ArrivalNettoAfter
            .Parameters.Add("@ArrivalDeductionOthers", SqlDbType.Decimal).Value = clsData.ArrivalDeductionOthers
            .Parameters.Add("@PercentageArrivalDeductionOthers", SqlDbType.Decimal).Value = clsData.PercentageArrivalDeductionOthers
            ' ArrivalFinalWeight and the deduction fields are stored as computed by the caller.
            ' SaveData does not check that netto, deductions and final weight agree with each
            ' other.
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
            ' TotalDPP and the other Total fields are written as supplied. Nothing here derives
            ' them from Price and ArrivalFinalWeight, so the caller must recompute them whenever
            ' weight, deduction or price changes.
            .Parameters.Add("@TotalDPP", SqlDbType.Decimal).Value = clsData.TotalDPP
            ' TotalPriceDeduction enters ListData's GrandTotal and the GL listing sum. It does not
            ' enter MaxPaymentAmount in ListDataOutstanding. Changing it therefore moves the
            ' displayed grand total without moving the amount the receivable list allows.
            .Parameters.Add("@TotalPriceDeduction", SqlDbType.Decimal).Value = clsData.TotalPriceDeduction
            .Parameters.Add("@TotalPPN", SqlDbType.Decimal).Value = clsData.TotalPPN
            .Parameters.Add("@TotalPPH", SqlDbType.Decimal).Value = clsData.TotalPPH
            ' RoundingManual is added, not subtracted, in every total this class computes. A
            ' negative value therefore lowers the total.
            .Parameters.Add("@RoundingManual", SqlDbType.Decimal).Value = clsData.RoundingManual
            .Parameters.Add("@TotalDPPTransporter", SqlDbType.Decimal).Value = clsData.TotalDPPTransporter
            .Parameters.Add("@TotalPPNTransporter", SqlDbType.Decimal).Value = clsData.TotalPPNTransporter
            .Parameters.Add("@TotalPPHTransporter", SqlDbType.Decimal).Value = clsData.TotalPPHTransporter
            .Parameters.Add("@RoundingManualTransporter", SqlDbType.Decimal).Value = clsData.RoundingManualTransporter
            .Parameters.Add("@Tolerance", SqlDbType.Decimal).Value = clsData.Tolerance
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            ' StatusID is written as supplied on both insert and edit. An edit can thus change the
            ' status without going through Submit or Approve, and without touching SubmitBy or
            ' ApprovedBy.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            ' Declared with 20 characters, so a longer user ID is shortened on the way in, like
            ' the other sized text parameters.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With
        ' Only SqlException is caught, and it is rethrown. Nothing is rolled back here, so the
        ' caller's transaction decides whether earlier writes in the same unit of work are kept.
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new, empty VO.Delivery when no row matches, never Nothing. Callers tell "not
    ''' found" apart by the empty fields, not by a null check. A delivery missing any joined master
    ''' row also comes back empty.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As VO.Delivery
        Dim sqlCmd As New SqlCommand
        ' Starts as Nothing so the Finally block can tell whether a reader was ever returned. If
        ' building the command or opening the reader throws, there is nothing to close.
        Dim sqlDtr As SqlDataReader = Nothing
        ' Created before the query, so the found and not-found paths return the same kind of
        ' object. On no match every property keeps its VO default.
        Dim clsData As New VO.Delivery
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Unlike ListData, this query reads SCDetailID, both percentage deduction fields
                ' and JournalIDTransport, and it does not join mstPaymentTerm. It still joins
                ' mstStatus, although no status column is read. That join only decides whether the
                ' row is found.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.DeliveryNumber, A.SCID, SCH.SCNumber, A.SCDetailID, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, " & vbCrLf & _
                               "	A.TransporterID, D.Code AS TransporterCode, D.Name AS TransporterName, A.CheckInDate, A.CheckOutDate, A.PaymentTerm, A.DueDate, A.DONumber, A.SPBNumber, A.DriverName, A.PlatNumber, A.SegelNumber, " & vbCrLf & _
                               "   A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, A.ArrivalDeduction, A.PercentageArrivalDeduction, A.ArrivalNettoAfter, " & vbCrLf & _
                               "   A.ArrivalDeductionOthers, A.PercentageArrivalDeductionOthers, A.ArrivalFinalWeight, A.FFALevel, A.WaterLevel, A.DirtLevel, A.Specification, A.PPN, A.PPH, A.PPNTransporter, A.PPHTransporter, A.Price, " & vbCrLf & _
                               "   A.TransporterPrice, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, A.TotalDPPTransporter, A.TotalPPNTransporter, A.TotalPPHTransporter, A.RoundingManualTransporter, A.TotalDownPayment, " & vbCrLf & _
                               "   A.TotalDownPaymentTransporter, A.ArrivalReturn, A.TotalPayment, A.TotalPaymentTransporter, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, A.Remarks, A.StatusID, " & vbCrLf & _
                               "	A.SubmitBy, A.SubmitDate, A.ApprovedBy, A.ApprovedDate, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID, A.JournalIDTransport, A.TotalPriceDeduction " & vbCrLf & _
                               "FROM traDelivery A" & vbCrLf & _
                               "INNER JOIN mstStatus B ON " & vbCrLf & _
                               "   A.StatusID=B.ID " & vbCrLf & _
                               "INNER JOIN traSalesContract SCH ON " & vbCrLf & _
                               "   A.SCID=SCH.ID " & vbCrLf & _
                               "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                               "   A.BPID=C.ID " & vbCrLf & _
                               "INNER JOIN mstBusinessPartner D ON " & vbCrLf & _
                               "   A.TransporterID=D.ID " & vbCrLf & _
                               "INNER JOIN mstCompany MC ON " & vbCrLf & _
                               "   A.CompanyID=MC.ID " & vbCrLf & _
                               "INNER JOIN mstProgram MP ON " & vbCrLf & _
                               "   A.ProgramID=MP.ID " & vbCrLf & _
                               "INNER JOIN mstItem MI ON " & vbCrLf & _
                               "   A.ItemID=MI.ID " & vbCrLf & _
                               "INNER JOIN mstUOM MU ON " & vbCrLf & _
                               "   MI.UomID=MU.ID " & vbCrLf & _
                               "WHERE" & vbCrLf & _
                               "	A.ID=@ID" & vbCrLf
                ' The key is compared as text up to 100 characters. Every single-ID parameter in
                ' this class has that size; GetMaxID's prefix parameter is the one exception.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            ' The reader runs on the caller's connection; the command already carries the caller's
            ' transaction.
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                ' TOP 1 on a key lookup means at most one row is read.
                If .HasRows Then
                    ' Read moves onto the single row. Without it, the indexer calls below would
                    ' throw, because the reader would still sit before the first row.
                    .Read()
                    ' Every column is read with CStr, CInt, CDec, CDate or CBool, and each of
                    ' these throws on DBNull. Every selected column therefore has to hold a value
                    ' for the load to succeed. Unlike ListData, SubmitDate and ApprovedDate are
                    ' read raw here, so after Unsubmit or Unapprove the old stored date is what
                    ' comes back.
                    clsData.ID = CStr(sqlDtr("ID"))
                    clsData.ProgramID = CInt(sqlDtr("ProgramID"))
                    clsData.ProgramName = CStr(sqlDtr("ProgramName"))
                    clsData.CompanyID = CInt(sqlDtr("CompanyID"))
                    clsData.CompanyName = CStr(sqlDtr("CompanyName"))
                    clsData.DeliveryNumber = CStr(sqlDtr("DeliveryNumber"))
                    clsData.SCID = CStr(sqlDtr("SCID"))
                    clsData.SCNumber = CStr(sqlDtr("SCNumber"))
                    ' SCDetailID is returned only here, not by ListData. Screens that need the
                    ' contract line must load the delivery through this method.
                    clsData.SCDetailID = CStr(sqlDtr("SCDetailID"))
                    clsData.ReferencesID = CStr(sqlDtr("ReferencesID"))
                    clsData.BPID = CInt(sqlDtr("BPID"))
                    clsData.BPCode = CStr(sqlDtr("BPCode"))
                    clsData.BPName = CStr(sqlDtr("BPName"))
                    clsData.TransporterID = CInt(sqlDtr("TransporterID"))
                    clsData.TransporterCode = CStr(sqlDtr("TransporterCode"))
                    clsData.TransporterName = CStr(sqlDtr("TransporterName"))
                    ' The column is CheckInDate here, while ListData exposes the same value as
                    ' DeliveryDate. Code that reads both results must use the two different names.
                    clsData.CheckInDate = CDate(sqlDtr("CheckInDate"))
                    clsData.CheckOutDate = CDate(sqlDtr("CheckOutDate"))
                    clsData.PaymentTerm = CInt(sqlDtr("PaymentTerm"))
                    clsData.DueDate = CDate(sqlDtr("DueDate"))
                    clsData.DONumber = CStr(sqlDtr("DONumber"))
                    clsData.SPBNumber = CStr(sqlDtr("SPBNumber"))
                    clsData.DriverName = CStr(sqlDtr("DriverName"))
                    clsData.PlatNumber = CStr(sqlDtr("PlatNumber"))
                    clsData.SegelNumber = CStr(sqlDtr("SegelNumber"))
                    clsData.ItemID = CInt(sqlDtr("ItemID"))
                    clsData.ItemCode = CStr(sqlDtr("ItemCode"))
                    clsData.ItemName = CStr(sqlDtr("ItemName"))
                    clsData.UomID = CInt(sqlDtr("UomID"))
                    clsData.UomCode = CStr(sqlDtr("UomCode"))
                    clsData.ArrivalBrutto = CDec(sqlDtr("ArrivalBrutto"))
                    clsData.ArrivalTarra = CDec(sqlDtr("ArrivalTarra"))
                    clsData.ArrivalNettoBefore = CDec(sqlDtr("ArrivalNettoBefore"))
                    clsData.ArrivalDeduction = CDec(sqlDtr("ArrivalDeduction"))
                    ' PercentageArrivalDeduction and PercentageArrivalDeductionOthers are loaded
                    ' only here among the readers. UpdateDeduction and SaveData both write them
                    ' back from the VO.
                    clsData.PercentageArrivalDeduction = CDec(sqlDtr("PercentageArrivalDeduction"))
                    clsData.ArrivalNettoAfter = CDec(sqlDtr("ArrivalNettoAfter"))
                    clsData.ArrivalDeductionOthers = CDec(sqlDtr("ArrivalDeductionOthers"))
                    clsData.PercentageArrivalDeductionOthers = CDec(sqlDtr("PercentageArrivalDeductionOthers"))
                    clsData.ArrivalFinalWeight = CDec(sqlDtr("ArrivalFinalWeight"))
                    clsData.FFALevel = CDec(sqlDtr("FFALevel"))
                    clsData.WaterLevel = CDec(sqlDtr("WaterLevel"))
                    clsData.DirtLevel = CDec(sqlDtr("DirtLevel"))
                    clsData.Specification = CStr(sqlDtr("Specification"))
                    clsData.PPN = CDec(sqlDtr("PPN"))
                    clsData.PPH = CDec(sqlDtr("PPH"))
                    clsData.PPNTransporter = CDec(sqlDtr("PPNTransporter"))
                    clsData.PPHTransporter = CDec(sqlDtr("PPHTransporter"))
                    clsData.Price = CDec(sqlDtr("Price"))
                    clsData.TransporterPrice = CDec(sqlDtr("TransporterPrice"))
                    clsData.TotalDPP = CDec(sqlDtr("TotalDPP"))
                    clsData.TotalPPN = CDec(sqlDtr("TotalPPN"))
                    clsData.TotalPPH = CDec(sqlDtr("TotalPPH"))
                    clsData.RoundingManual = CDec(sqlDtr("RoundingManual"))
                    clsData.TotalDPPTransporter = CDec(sqlDtr("TotalDPPTransporter"))
                    clsData.TotalPPNTransporter = CDec(sqlDtr("TotalPPNTransporter"))
                    clsData.TotalPPHTransporter = CDec(sqlDtr("TotalPPHTransporter"))
                    clsData.RoundingManualTransporter = CDec(sqlDtr("RoundingManualTransporter"))
                    clsData.TotalDownPayment = CDec(sqlDtr("TotalDownPayment"))
                    clsData.TotalDownPaymentTransporter = CDec(sqlDtr("TotalDownPaymentTransporter"))
                    clsData.ArrivalReturn = CDec(sqlDtr("ArrivalReturn"))
                    clsData.TotalPayment = CDec(sqlDtr("TotalPayment"))
                    clsData.TotalPaymentTransporter = CDec(sqlDtr("TotalPaymentTransporter"))
                    clsData.TotalReturn = CDec(sqlDtr("TotalReturn"))
                    clsData.Tolerance = CDec(sqlDtr("Tolerance"))
                    clsData.IsPostedGL = CBool(sqlDtr("IsPostedGL"))
                    clsData.PostedBy = CStr(sqlDtr("PostedBy"))
                    clsData.PostedDate = CDate(sqlDtr("PostedDate"))
                    clsData.IsDeleted = CBool(sqlDtr("IsDeleted"))
                    clsData.Remarks = CStr(sqlDtr("Remarks"))
                    ' This is the stored status value. Submit, Unsubmit, Approve, Unapprove and
                    ' DeleteData each write one member of VO.Status.Values, and GetStatusID reads
                    ' the same column.
                    clsData.StatusID = CInt(sqlDtr("StatusID"))
                    clsData.SubmitBy = CStr(sqlDtr("SubmitBy"))
                    clsData.SubmitDate = CDate(sqlDtr("SubmitDate"))
                    clsData.ApprovedBy = CStr(sqlDtr("ApprovedBy"))
                    clsData.ApprovedDate = CDate(sqlDtr("ApprovedDate"))
                    clsData.CreatedBy = CStr(sqlDtr("CreatedBy"))
                    clsData.CreatedDate = CDate(sqlDtr("CreatedDate"))
                    clsData.LogInc = CInt(sqlDtr("LogInc"))
                    clsData.LogBy = CStr(sqlDtr("LogBy"))
                    clsData.LogDate = CDate(sqlDtr("LogDate"))
                    ' JournalID and JournalIDTransport are both loaded. IsPostedHO, IsEditHO,
                    ' IsNeedUpdate, ApproveL1 and ApproveL1Date are not selected and keep their VO
                    ' defaults. A VO from here that is passed to SaveDataAll would therefore carry
                    ' those defaults.
                    clsData.JournalID = CStr(sqlDtr("JournalID"))
                    clsData.JournalIDTransport = CStr(sqlDtr("JournalIDTransport"))
                    clsData.TotalPriceDeduction = CDec(sqlDtr("TotalPriceDeduction"))
                End If
            End With
        Catch ex As Exception
            ' Any failure reaches the caller after the Finally block has closed the reader. That
            ' includes an InvalidCastException from a DBNull column.
            Throw ex
        Finally
            ' The reader is closed even when a read or cast throws. A SqlConnection without
            ' multiple active result sets allows only one open reader, so a reader left open would
            ' block the next command on the same connection and transaction.
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return clsData
    End Function

    ''' <summary>
    ''' Soft delete: the row stays, IsDeleted becomes 1 and StatusID becomes Deleted. LogBy, LogInc,
    ''' IsPostedHO and IsEditHO are left as they are. The row still appears in ListData and still
    ''' reserves its number in DataExists.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' IsPostedHO and IsEditHO stay as they are. A delivery already posted to head office
            ' therefore keeps IsPostedHO at 1 and is not picked again by the LocationToHO
            ' selection after this soft delete.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "   LogDate=GETDATE(), " & vbCrLf & _
                           "   StatusID=@StatusID, " & vbCrLf & _
                           "   IsDeleted=1 " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' GetStatusID then reports the Deleted status, while IsDeleted tests the IsDeleted
            ' column. The two answers agree as long as both fields are written together, as here.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Deleted
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Physical delete of one delivery row. Its status history in traDeliveryStatus is removed only
    ''' by DeleteDataStatus. Receivable or payable entries that reference this ID are not checked
    ''' here.
    ''' </summary>
    Public Shared Sub DeleteDataPure(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' DELETE traDelivery is T-SQL's short form without FROM. The row is removed whatever
            ' its status, approval, payment or posting flags hold.
            .CommandText = "DELETE traDelivery" & vbCrLf & _
                           "WHERE " & vbCrLf & _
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
    ''' Writes only the flag and LogDate. LogInc and the head office flags are left unchanged.
    ''' </summary>
    Public Shared Sub SetIsNeedUpdate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal bolValue As Boolean)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' SaveData neither inserts nor updates IsNeedUpdate. The flag therefore stays as set
            ' here across later edits, and ListData and GetIsNeedUpdate keep reporting it until it
            ' is written again.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "   LogDate=GETDATE(), " & vbCrLf & _
                           "   IsNeedUpdate=@Value " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' Sent as a bit: True is stored as 1 and False as 0.
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the numeric value of the highest last four characters among the IDs that start
    ''' with strNewID, or 0 when no ID has that prefix. For example, with a prefix of length 9 only
    ''' the first 9 characters of each ID are compared, and if the highest match ends in 0017 the
    ''' result is 17.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strNewID As String) As Integer
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader = Nothing
        Dim intResult As Integer = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' The ORDER BY compares the four-character tails as text. With equal-width digit
                ' tails this is numeric order, so 0017 sorts above 0009. ISNULL replaces only a
                ' NULL ID. When no ID has the prefix, no row comes back and the HasRows check
                ' leaves the result at 0.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ISNULL(RIGHT(ID, 4),'0000') AS ID " & vbCrLf & _
                               "FROM traDelivery " & vbCrLf & _
                               "WHERE " & vbCrLf & _
                               "   LEFT(ID,@Length)=@ID " & vbCrLf & _
                               "ORDER BY RIGHT(ID, 4) DESC " & vbCrLf
                ' The parameter size equals the prefix length, so the prefix is sent whole and
                ' compared against exactly that many leading characters.
                .Parameters.Add("@ID", SqlDbType.VarChar, strNewID.Length).Value = strNewID
                ' LEFT(ID, @Length) cuts each stored ID to exactly the prefix width before
                ' comparing. An ID that contains the prefix somewhere after its start does not
                ' match.
                .Parameters.Add("@Length", SqlDbType.Int).Value = strNewID.Length
            End With
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                If .HasRows Then
                    .Read()
                    ' Only four characters are read. A running number past 9999 reads back as its
                    ' last four digits, so 10000 reads as 0. A tail that is not all digits makes
                    ' CInt throw InvalidCastException.
                    intResult = CInt(sqlDtr("ID"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' True when another delivery already uses this delivery number. Excluding strID lets a record
    ''' being edited keep its own number. There is no IsDeleted filter, so a soft-deleted delivery
    ''' still holds its number. For a new record, pass its new ID or any value not yet stored.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strDeliveryNumber As String, ByVal strID As String) As Boolean
        Dim bolResult As Boolean = False
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader = Nothing
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' TOP 1 stops at the first clash, which is all the boolean needs.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM traDelivery " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   DeliveryNumber=@DeliveryNumber " & vbCrLf & _
                               "   AND ID<>@ID " & vbCrLf
                .Parameters.Add("@DeliveryNumber", SqlDbType.VarChar, 100).Value = strDeliveryNumber
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                If .HasRows Then
                    ' Read is never called, because only the presence of a row matters.
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Returns 0 when no delivery has this ID.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Integer
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader = Nothing
        Dim intResult As Integer = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' A soft-deleted delivery returns the Deleted status written by DeleteData, not 0.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   StatusID " & vbCrLf & _
                               "FROM traDelivery " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                If .HasRows Then
                    .Read()
                    intResult = CInt(sqlDtr("StatusID"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Returns False both for a stored False and for a missing ID.
    ''' </summary>
    Public Shared Function GetIsNeedUpdate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   IsNeedUpdate " & vbCrLf & _
                               "FROM traDelivery " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                If .HasRows Then
                    .Read()
                    ' CBool turns the stored bit into True or False. A NULL in the column would
                    ' make it throw InvalidCastException.
                    bolResult = CBool(sqlDtr("IsNeedUpdate"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Only the presence of a row with IsDeleted=1 matters; the selected StatusID is not used. A
    ''' missing ID gives False.
    ''' </summary>
    Public Shared Function IsDeleted(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' The same lookup as GetStatusID, with the extra IsDeleted=1 condition doing all
                ' the work.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   StatusID " & vbCrLf & _
                               "FROM traDelivery " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf & _
                               "   AND IsDeleted=1 " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Sets Submit status with the current application user and server time. The UPDATE applies
    ''' whatever status the row currently has, so any transition rule is the caller's to enforce.
    ''' </summary>
    Public Shared Sub Submit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' SubmitDate comes from the server clock, and SubmitBy from the client's current user.
            ' ApprovedBy is not touched. Submitting an approved delivery therefore sets the Submit
            ' status while the row still passes every ApprovedBy<>'' test.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "    LogDate=GETDATE(), " & vbCrLf & _
                           "    StatusID=@StatusID, " & vbCrLf & _
                           "    SubmitBy=@LogBy, " & vbCrLf & _
                           "    SubmitDate=GETDATE() " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' Submit is also the status Unapprove returns a delivery to.
            ' Submitted-and-never-approved and unapproved deliveries share one status value.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Submit
            ' Declared with 20 characters, the same size as SubmitBy in the sync insert.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the delivery to Draft and blanks SubmitBy only. SubmitDate keeps its old value, so
    ''' readers that show it rely on the blank SubmitBy, as ListData's CASE does. No status check is
    ''' made here.
    ''' </summary>
    Public Shared Sub Unsubmit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' ApprovedBy is not cleared. Unsubmitting an approved delivery sets Draft while the
            ' row still passes every ApprovedBy<>'' test in this class.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "    LogDate=GETDATE(), " & vbCrLf & _
                           "    StatusID=@StatusID, " & vbCrLf & _
                           "    SubmitBy='' " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Draft
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' One approval writes the same user and server time into both ApproveL1 and ApprovedBy. A
    ''' non-blank ApprovedBy is what the outstanding payment lists, the GL journal listing and the
    ''' journal ID updates test, so after this the delivery becomes payable and postable. The user
    ''' comes from usUserApp.UserID, not from a parameter. No status check is made here.
    ''' </summary>
    Public Shared Sub Approve(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' ApproveL1 and ApproveL1Date are written here and carried by CollectDataForPost and
            ' SaveDataAll. ListData and GetDetail do not read them.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "    LogDate=GETDATE(), " & vbCrLf & _
                           "    StatusID=@StatusID, " & vbCrLf & _
                           "    ApproveL1=@LogBy, " & vbCrLf & _
                           "    ApproveL1Date=GETDATE(), " & vbCrLf & _
                           "    ApprovedBy=@LogBy, " & vbCrLf & _
                           "    ApprovedDate=GETDATE() " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Approved
            ' UserID is read at call time from the shared UI.usUserApp state, so that value must
            ' already be set. It is declared with 20 characters, so a longer user ID is shortened
            ' on the way in.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the delivery to Submit, not Draft, so SubmitBy stays. Both approver fields are
    ''' blanked and the approval dates are left in the row, which ListData hides through its CASE.
    ''' With ApprovedBy blank, the delivery drops out of the outstanding payment lists, the GL
    ''' journal listing and the range journal updates. No status or payment check is made here.
    ''' </summary>
    Public Shared Sub Unapprove(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' SubmitBy and SubmitDate stay in the row. After this, ListData shows the delivery as
            ' submitted, with its original submit date, through the CASE on SubmitBy.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "    LogDate=GETDATE(), " & vbCrLf & _
                           "    StatusID=@StatusID, " & vbCrLf & _
                           "    ApproveL1='', " & vbCrLf & _
                           "    ApprovedBy='' " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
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
    ''' Reads the stored totals, so the answer reflects only what the last
    ''' CalculateTotalUsedDownPayment and CalculateTotalUsedReceivePayment calls wrote. It is True
    ''' when down payment plus payments exceed zero; a missing ID gives False.
    ''' </summary>
    Public Shared Function IsAlreadyPayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM traDelivery " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf & _
                               "   AND TotalDownPayment+TotalPayment>0 " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Transporter counterpart. It reads the stored transporter totals written by the two
    ''' transporter recalculations; a missing ID gives False.
    ''' </summary>
    Public Shared Function IsAlreadyPaymentTransporter(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM traDelivery " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf & _
                               "   AND TotalDownPaymentTransporter+TotalPaymentTransporter>0 " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Per-delivery journal link. The value overwrites whatever is stored, and LogDate is not
    ''' changed.
    ''' </summary>
    Public Shared Sub UpdateJournalID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal strJournalID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Only JournalID changes. IsPostedGL, PostedBy and PostedDate are left alone, so
            ' linking a journal here does not mark the delivery as posted.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "    JournalID=@JournalID " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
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
    ''' Per-delivery transporter journal link. The value overwrites whatever is stored, and LogDate
    ''' is not changed.
    ''' </summary>
    Public Shared Sub UpdateJournalIDTransport(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal strJournalIDTransport As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' This writes the same JournalIDTransport column as the range method
            ' UpdateJournalIDTransporter, despite the different method and parameter names.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "    JournalIDTransport=@JournalIDTransport " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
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
    ''' Recomputes TotalDownPayment from scratch as the sum of Amount over receivable detail rows
    ''' for this delivery, under headers with the given Modules value that are not deleted. Because
    ''' it overwrites rather than adds, calling it twice gives the same result. When no such rows
    ''' remain, ISNULL makes the total 0 instead of NULL.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedDownPayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' For example, take detail rows of 200,000 and 100,000 under non-deleted SDP headers
            ' and 50,000 under a deleted header. The result is 300,000. Modules is tested inside
            ' the INNER JOIN condition, which has the same effect as testing it in WHERE. If no
            ' delivery has this ID, the UPDATE touches nothing and raises no error.
            .CommandText = "UPDATE traDelivery SET 	" & vbCrLf & _
                           "	TotalDownPayment=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.Amount),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountReceivableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountReceivable ARH ON	" & vbCrLf & _
                           "			ARD.ARID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.SalesID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	) " & vbCrLf & _
                           "WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' This literal is matched exactly against traAccountReceivable.Modules. It has to stay
            ' equal to the value the receivable entries are saved with, or the sum finds no rows
            ' and resets the total to 0.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "SDP"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Four independent subqueries over the same set of detail rows fill AllocateDPAmount,
    ''' TotalPayment, TotalPaymentPPN and TotalPaymentPPH from DPAmount, Amount, PPN and PPH
    ''' respectively. Each falls back to 0 through ISNULL when no rows match. The inner alias
    ''' TotalPayment has no effect on which column is written.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedReceivePayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' For example, take two matching rows with Amount 400,000 and 100,000, PPN 44,000 and
            ' 11,000, and DPAmount 0. They give TotalPayment 500,000, TotalPaymentPPN 55,000 and
            ' AllocateDPAmount 0. Of these four columns, the outstanding list and IsAlreadyPayment
            ' read only TotalPayment.
            .CommandText = "UPDATE traDelivery SET 	" & vbCrLf & _
                           "	AllocateDPAmount=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.DPAmount),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountReceivableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountReceivable ARH ON	" & vbCrLf & _
                           "			ARD.ARID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.SalesID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	), " & vbCrLf & _
                           "	TotalPayment=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.Amount),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountReceivableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountReceivable ARH ON	" & vbCrLf & _
                           "			ARD.ARID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.SalesID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	), " & vbCrLf & _
                           "	TotalPaymentPPN=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.PPN),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountReceivableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountReceivable ARH ON	" & vbCrLf & _
                           "			ARD.ARID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.SalesID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	), " & vbCrLf & _
                           "	TotalPaymentPPH=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.PPH),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountReceivableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountReceivable ARH ON	" & vbCrLf & _
                           "			ARD.ARID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.SalesID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	) " & vbCrLf & _
                           "WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' Matched exactly against traAccountReceivable.Modules, like the down payment
            ' recalculation but with its own value.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "SI"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Payable-side counterpart of CalculateTotalUsedDownPayment. It sums
    ''' traAccountPayableDet.Amount for rows whose PurchaseID is this delivery, under non-deleted
    ''' headers with the given Modules value, and overwrites TotalDownPaymentTransporter, with 0
    ''' when none remain.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedDownPaymentTransporter(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' ARD and ARH name payable tables here despite the aliases. The link is APID, and the
            ' delivery appears as PurchaseID, the same name ListDataOutstandingTransporter gives
            ' the delivery ID.
            .CommandText = "UPDATE traDelivery SET 	" & vbCrLf & _
                           "	TotalDownPaymentTransporter=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.Amount),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountPayableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountPayable ARH ON	" & vbCrLf & _
                           "			ARD.APID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.PurchaseID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	) " & vbCrLf & _
                           "WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' This literal must equal the Modules value stored on the payable headers for
            ' transporter down payments. If it does not, the sum finds no rows and resets the
            ' stored total to 0.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "TDP"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Payable-side counterpart for transporter payments. It overwrites TotalPaymentTransporter
    ''' with the sum over matching non-deleted payable rows, or 0 when none remain.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedReceivePaymentTransporter(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' For example, non-deleted payable rows of 60,000 and 40,000 under TI headers give
            ' TotalPaymentTransporter 100,000. Deleting one header and running this again gives
            ' the remaining row's amount alone.
            .CommandText = "UPDATE traDelivery SET 	" & vbCrLf & _
                           "	TotalPaymentTransporter=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.Amount),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountPayableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountPayable ARH ON	" & vbCrLf & _
                           "			ARD.APID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.PurchaseID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	) " & vbCrLf & _
                           "WHERE ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' This value differs from the down payment recalculation's literal, so down payments
            ' and payments to the transporter are summed into separate columns.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "TI"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the deduction weights and every tax and total derived from them in one statement.
    ''' The caller has to pass values already recalculated together, since nothing is derived here.
    ''' Unlike SaveData's update, this leaves RoundingManual, LogInc, IsPostedHO and IsEditHO as
    ''' they are.
    ''' </summary>
    Public Shared Sub UpdateDeduction(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Delivery)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' ArrivalBrutto, ArrivalTarra, ArrivalNettoBefore, PPN, PPH, PPNTransporter,
            ' PPHTransporter, Price, TransporterPrice, RoundingManualTransporter, LogBy and
            ' LogDate are not written. The totals passed must already be computed from the stored
            ' values of those fields.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "    ArrivalDeduction=@ArrivalDeduction, " & vbCrLf & _
                           "    PercentageArrivalDeduction=@PercentageArrivalDeduction, " & vbCrLf & _
                           "    ArrivalNettoAfter=@ArrivalNettoAfter, " & vbCrLf & _
                           "    ArrivalDeductionOthers=@ArrivalDeductionOthers, " & vbCrLf & _
                           "    PercentageArrivalDeductionOthers=@PercentageArrivalDeductionOthers, " & vbCrLf & _
                           "    ArrivalFinalWeight=@ArrivalFinalWeight, " & vbCrLf & _
                           "    TotalDPP=@TotalDPP, " & vbCrLf & _
                           "    TotalPriceDeduction=@TotalPriceDeduction, " & vbCrLf & _
                           "    TotalPPN=@TotalPPN, " & vbCrLf & _
                           "    TotalPPH=@TotalPPH, " & vbCrLf & _
                           "    TotalDPPTransporter=@TotalDPPTransporter, " & vbCrLf & _
                           "    TotalPPNTransporter=@TotalPPNTransporter, " & vbCrLf & _
                           "    TotalPPHTransporter=@TotalPPHTransporter " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "    ID=@ID " & vbCrLf
            ' The row is chosen by clsData.ID. Every VO field outside this parameter block is
            ' ignored.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ArrivalDeduction", SqlDbType.Decimal).Value = clsData.ArrivalDeduction
            .Parameters.Add("@PercentageArrivalDeduction", SqlDbType.Decimal).Value = clsData.PercentageArrivalDeduction
            .Parameters.Add("@ArrivalNettoAfter", SqlDbType.Decimal).Value = clsData.ArrivalNettoAfter
            .Parameters.Add("@ArrivalDeductionOthers", SqlDbType.Decimal).Value = clsData.ArrivalDeductionOthers
            .Parameters.Add("@PercentageArrivalDeductionOthers", SqlDbType.Decimal).Value = clsData.PercentageArrivalDeductionOthers
            .Parameters.Add("@ArrivalFinalWeight", SqlDbType.Decimal).Value = clsData.ArrivalFinalWeight
            .Parameters.Add("@TotalDPP", SqlDbType.Decimal).Value = clsData.TotalDPP
            .Parameters.Add("@TotalPriceDeduction", SqlDbType.Decimal).Value = clsData.TotalPriceDeduction
            .Parameters.Add("@TotalPPN", SqlDbType.Decimal).Value = clsData.TotalPPN
            .Parameters.Add("@TotalPPH", SqlDbType.Decimal).Value = clsData.TotalPPH
            .Parameters.Add("@TotalDPPTransporter", SqlDbType.Decimal).Value = clsData.TotalDPPTransporter
            .Parameters.Add("@TotalPPNTransporter", SqlDbType.Decimal).Value = clsData.TotalPPNTransporter
            .Parameters.Add("@TotalPPHTransporter", SqlDbType.Decimal).Value = clsData.TotalPPHTransporter
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Print data for a single delivery. TotalDPP is exposed as TotalPrice. The joins are INNER and
    ''' there is no IsDeleted filter, so a soft-deleted delivery still prints while its master rows
    ''' exist.
    ''' </summary>
    Public Shared Function PrintBonPengirimanVer00(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The print joins mstStatus without printing a status, and it does not join
            ' mstPaymentTerm or mstUOM. ApprovedBy is printed as stored, so an unapproved delivery
            ' prints with a blank approver.
            .CommandText = "SELECT " & vbCrLf & _
                           "    MC.Name AS CompanyName, MC.Address AS CompanyAddress, A.DeliveryNumber AS ID, A.CheckInDate, A.CheckOutDate, C.Name AS BPName, C.Address AS BPAddress, D.Name AS TransporterName, " & vbCrLf & _
                           "    SC.SCNumber, A.DONumber, A.SPBNumber, A.ArrivalBrutto AS Brutto, A.ArrivalTarra AS Tarra, A.ArrivalNettoBefore AS NettoBefore, A.ArrivalDeduction AS Deduction, A.ArrivalNettoAfter AS NettoAfter, " & vbCrLf & _
                           "    A.ArrivalDeductionOthers AS DeductionOthers, A.ArrivalFinalWeight AS FinalWeight, A.FFALevel, A.WaterLevel, A.DirtLevel, A.Remarks, MI.Name AS ItemName, A.SegelNumber, A.DriverName, A.PlatNumber, " & vbCrLf & _
                           "    A.Specification, A.Price, A.TotalDPP AS TotalPrice, A.Remarks, A.CreatedBy, A.ApprovedBy " & vbCrLf & _
                           "FROM traDelivery A " & vbCrLf & _
                           "INNER JOIN mstStatus B ON " & vbCrLf & _
                           "    A.StatusID=B.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                           "    A.BPID=C.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner D ON " & vbCrLf & _
                           "    A.TransporterID=D.ID " & vbCrLf & _
                           "INNER JOIN mstItem MI ON " & vbCrLf & _
                           "    A.ItemID=MI.ID " & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "    A.CompanyID=MC.ID " & vbCrLf & _
                           "INNER JOIN traSalesContract SC ON " & vbCrLf & _
                           "    A.SCID=SC.ID " & vbCrLf & _
                           "WHERE A.ID=@ID	" & vbCrLf
            ' Matched on the row ID, not on the delivery number, even though the number is
            ' returned under the column name ID.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        End With
        ' Returns one row for a matching ID and an empty table otherwise.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

#Region "Status"

    ''' <summary>
    ''' The query has no ORDER BY, so row order is not guaranteed. Sort on StatusDate or ID where
    ''' the history has to read in sequence.
    ''' </summary>
    Public Shared Function ListDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strDeliveryID As String) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Only traDeliveryStatus is read, with no join to traDelivery. History is therefore
            ' still returned for a delivery removed by DeleteDataPure, until DeleteDataStatus
            ' runs.
            .CommandText = "SELECT " & vbCrLf & _
                           "   A.ID, A.DeliveryID, A.Status, A.StatusBy, A.StatusDate, A.Remarks " & vbCrLf & _
                           "FROM traDeliveryStatus A " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   A.DeliveryID=@DeliveryID " & vbCrLf
            .Parameters.Add("@DeliveryID", SqlDbType.VarChar, 100).Value = strDeliveryID
        End With
        ' Returns an empty table when the delivery has no history.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' StatusDate comes from the server clock at insert time. The ID is built by the caller;
    ''' GetMaxIDStatus supplies the running number for it.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.DeliveryStatus)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Nothing here changes traDelivery.StatusID. The delivery's status and its history row
            ' are written by separate calls, which stay consistent only inside the caller's
            ' transaction.
            .CommandText = "INSERT INTO traDeliveryStatus " & vbCrLf & _
                           "   (ID, DeliveryID, Status, StatusBy, StatusDate, Remarks) " & vbCrLf & _
                           "VALUES " & vbCrLf & _
                           "   (@ID, @DeliveryID, @Status, @StatusBy, GETDATE(), @Remarks) " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@DeliveryID", SqlDbType.VarChar, 100).Value = clsData.DeliveryID
            .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
            ' Declared with 20 characters, like the other user fields, so a longer name is
            ' shortened on the way in.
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
    ''' Returns the number in the last three characters of the highest status ID for one delivery,
    ''' or 0 when it has no history. The order is by ID text, which matches numeric order only while
    ''' every suffix has the same width: ...009 sorts before ...010, and the result for ...010 is
    ''' 10. A suffix past 999 reads back as its last three digits.
    ''' </summary>
    Public Shared Function GetMaxIDStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strDeliveryID As String) As Integer
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader = Nothing
        Dim intResult As Integer = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' The filter on DeliveryID makes the running number restart for each delivery.
                ' ORDER BY ID compares the whole ID text, so it ranks by the tail only while all
                ' IDs of one delivery share the same leading part.
                .CommandText = "SELECT TOP 1 ISNULL(RIGHT(ID,3),'000') AS ID " & vbCrLf & _
                               "FROM traDeliveryStatus " & vbCrLf & _
                               "WHERE " & vbCrLf & _
                               "   DeliveryID=@DeliveryID " & vbCrLf & _
                               "ORDER BY ID DESC " & vbCrLf
                .Parameters.Add("@DeliveryID", SqlDbType.VarChar, 100).Value = strDeliveryID
            End With
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                If .HasRows Then
                    .Read()
                    ' CInt of the three-character tail, so 007 gives 7. A tail that is not all
                    ' digits makes CInt throw InvalidCastException.
                    intResult = CInt(sqlDtr("ID"))
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Removes the whole history of one delivery, not a single entry.
    ''' </summary>
    Public Shared Sub DeleteDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strDeliveryID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Rows of other deliveries are untouched. A delivery ID with no history deletes
            ' nothing and raises no error.
            .CommandText = "DELETE traDeliveryStatus " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   DeliveryID=@DeliveryID " & vbCrLf
            .Parameters.Add("@DeliveryID", SqlDbType.VarChar, 100).Value = strDeliveryID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region "Post Data Integration"

    ''' <summary>
    ''' Reads full rows, including IsPostedHO and IsEditHO, for transfer between a location and head
    ''' office. SaveDataAll does not insert those two flags, so a copied row gets whatever the table
    ''' defines for them.
    ''' </summary>
    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                              ByVal intProgramID As Integer, _
                                              ByVal intCompanyID As Integer, _
                                              ByVal dtmDateFrom As Date, _
                                              ByVal dtmDateTo As Date, _
                                              ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' There is no IsDeleted filter, so soft-deleted deliveries travel too and carry their
            ' IsDeleted value to the other side. ApproveL1, ApproveL1Date and IsNeedUpdate are
            ' selected here although GetDetail does not read them. FFALevel, WaterLevel, DirtLevel
            ' and TotalPriceDeduction are not in this list.
            .CommandText = "SELECT [ID]" & vbCrLf & _
                           "      ,[ProgramID]" & vbCrLf & _
                           "      ,[CompanyID]" & vbCrLf & _
                           "      ,[DeliveryNumber]" & vbCrLf & _
                           "      ,[SCID]" & vbCrLf & _
                           "      ,[SCDetailID]" & vbCrLf & _
                           "      ,[ReferencesID]" & vbCrLf & _
                           "      ,[BPID]" & vbCrLf & _
                           "      ,[TransporterID]" & vbCrLf & _
                           "      ,[CheckInDate]" & vbCrLf & _
                           "      ,[CheckOutDate]" & vbCrLf & _
                           "      ,[PaymentTerm]" & vbCrLf & _
                           "      ,[DueDate]" & vbCrLf & _
                           "      ,[DONumber]" & vbCrLf & _
                           "      ,[SPBNumber]" & vbCrLf & _
                           "      ,[DriverName]" & vbCrLf & _
                           "      ,[PlatNumber]" & vbCrLf & _
                           "      ,[SegelNumber]" & vbCrLf & _
                           "      ,[ItemID]" & vbCrLf & _
                           "      ,[ArrivalBrutto]" & vbCrLf & _
                           "      ,[ArrivalTarra]" & vbCrLf & _
                           "      ,[ArrivalNettoBefore]" & vbCrLf & _
                           "      ,[ArrivalDeduction]" & vbCrLf & _
                           "      ,[PercentageArrivalDeduction]" & vbCrLf & _
                           "      ,[ArrivalNettoAfter]" & vbCrLf & _
                           "      ,[ArrivalDeductionOthers]" & vbCrLf & _
                           "      ,[PercentageArrivalDeductionOthers]" & vbCrLf & _
                           "      ,[ArrivalFinalWeight]" & vbCrLf & _
                           "      ,[Specification]" & vbCrLf & _
                           "      ,[PPN]" & vbCrLf & _
                           "      ,[PPH]" & vbCrLf & _
                           "      ,[PPNTransporter]" & vbCrLf & _
                           "      ,[PPHTransporter]" & vbCrLf & _
                           "      ,[Price]" & vbCrLf & _
                           "      ,[TransporterPrice]" & vbCrLf & _
                           "      ,[TotalDPP]" & vbCrLf & _
                           "      ,[TotalPPN]" & vbCrLf & _
                           "      ,[TotalPPH]" & vbCrLf & _
                           "      ,[RoundingManual]" & vbCrLf & _
                           "      ,[TotalDPPTransporter]" & vbCrLf & _
                           "      ,[TotalPPNTransporter]" & vbCrLf & _
                           "      ,[TotalPPHTransporter]" & vbCrLf & _
                           "      ,[RoundingManualTransporter]" & vbCrLf & _
                           "      ,[TotalDownPayment]" & vbCrLf & _
                           "      ,[TotalDownPaymentTransporter]" & vbCrLf & _
                           "      ,[ArrivalReturn]" & vbCrLf & _
                           "      ,[TotalPayment]" & vbCrLf & _
                           "      ,[TotalPaymentTransporter]" & vbCrLf & _
                           "      ,[TotalReturn]" & vbCrLf & _
                           "      ,[Tolerance]" & vbCrLf & _
                           "      ,[IsPostedGL]" & vbCrLf & _
                           "      ,[PostedBy]" & vbCrLf & _
                           "      ,[PostedDate]" & vbCrLf & _
                           "      ,[IsDeleted]" & vbCrLf & _
                           "      ,[IsNeedUpdate]" & vbCrLf & _
                           "      ,[Remarks]" & vbCrLf & _
                           "      ,[StatusID]" & vbCrLf & _
                           "      ,[SubmitBy]" & vbCrLf & _
                           "      ,[SubmitDate]" & vbCrLf & _
                           "      ,[ApproveL1]" & vbCrLf & _
                           "      ,[ApproveL1Date]" & vbCrLf & _
                           "      ,[ApprovedBy]" & vbCrLf & _
                           "      ,[ApprovedDate]" & vbCrLf & _
                           "      ,[CreatedBy]" & vbCrLf & _
                           "      ,[CreatedDate]" & vbCrLf & _
                           "      ,[LogInc]" & vbCrLf & _
                           "      ,[LogBy]" & vbCrLf & _
                           "      ,[LogDate]" & vbCrLf & _
                           "      ,[JournalID]" & vbCrLf & _
                           "      ,[JournalIDTransport]" & vbCrLf & _
                           "      ,[IsPostedHO]" & vbCrLf & _
                           "      ,[IsEditHO]" & vbCrLf & _
                           "FROM [dbo].[traDelivery]" & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf
            ' LocationToHO sends only rows not yet posted to head office. HOToLocation sends only
            ' rows flagged as edited. Any other sync type adds no flag filter and returns every
            ' delivery in the range.
            If enumSyncType = VO.PostData.SyncType.LocationToHO Then
                .CommandText &= "	AND IsPostedHO=0 " & vbCrLf
            ElseIf enumSyncType = VO.PostData.SyncType.HOToLocation Then
                .CommandText &= "	AND IsEditHO=1 " & vbCrLf
            End If
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' The start is used as given, not cut to a whole day: a start value with a time part
            ' skips earlier check-ins on that day. The end is cut to its day, so a value at 10:00
            ' ends the range at 23:59:59 that day. The same applies to the other sync methods
            ' below.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            ' The end bound is 23:59:59 of dtmDateTo's day; see the note on @DateFrom handling
            ' above.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        ' An empty table means nothing in the range matches the flag filter for that sync type.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts a complete copy of a delivery as received, keeping its ID, audit fields, payment
    ''' totals, approval fields, GL posting fields and journal IDs instead of generating new ones.
    ''' It never updates, so a row with the same ID must not already exist under whatever keys the
    ''' table enforces. IsPostedHO and IsEditHO are not in the column list.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Delivery)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The columns follow CollectDataForPost's select list without its last two flags. A
            ' column added to the sync must be added to both lists here, to that select and to the
            ' parameter block. FFALevel, WaterLevel, DirtLevel and TotalPriceDeduction appear in
            ' neither list, so a copied row gets whatever the table defines for them.
            .CommandText = "INSERT INTO [dbo].[traDelivery]" & vbCrLf & _
                           "           ([ID]" & vbCrLf & _
                           "           ,[ProgramID]" & vbCrLf & _
                           "           ,[CompanyID]" & vbCrLf & _
                           "           ,[DeliveryNumber]" & vbCrLf & _
                           "           ,[SCID]" & vbCrLf & _
                           "           ,[SCDetailID]" & vbCrLf & _
                           "           ,[ReferencesID]" & vbCrLf & _
                           "           ,[BPID]" & vbCrLf & _
                           "           ,[TransporterID]" & vbCrLf & _
                           "           ,[CheckInDate]" & vbCrLf & _
                           "           ,[CheckOutDate]" & vbCrLf & _
                           "           ,[PaymentTerm]" & vbCrLf & _
                           "           ,[DueDate]" & vbCrLf & _
                           "           ,[DONumber]" & vbCrLf & _
                           "           ,[SPBNumber]" & vbCrLf & _
                           "           ,[DriverName]" & vbCrLf & _
                           "           ,[PlatNumber]" & vbCrLf & _
                           "           ,[SegelNumber]" & vbCrLf & _
                           "           ,[ItemID]" & vbCrLf & _
                           "           ,[ArrivalBrutto]" & vbCrLf & _
                           "           ,[ArrivalTarra]" & vbCrLf & _
                           "           ,[ArrivalNettoBefore]" & vbCrLf & _
                           "           ,[ArrivalDeduction]" & vbCrLf & _
                           "           ,[PercentageArrivalDeduction]" & vbCrLf & _
                           "           ,[ArrivalNettoAfter]" & vbCrLf & _
                           "           ,[ArrivalDeductionOthers]" & vbCrLf & _
                           "           ,[PercentageArrivalDeductionOthers]" & vbCrLf & _
                           "           ,[ArrivalFinalWeight]" & vbCrLf & _
                           "           ,[Specification]" & vbCrLf & _
                           "           ,[PPN]" & vbCrLf & _
                           "           ,[PPH]" & vbCrLf & _
                           "           ,[PPNTransporter]" & vbCrLf & _
                           "           ,[PPHTransporter]" & vbCrLf & _
                           "           ,[Price]" & vbCrLf & _
                           "           ,[TransporterPrice]" & vbCrLf & _
                           "           ,[TotalDPP]" & vbCrLf & _
                           "           ,[TotalPPN]" & vbCrLf & _
                           "           ,[TotalPPH]" & vbCrLf & _
                           "           ,[RoundingManual]" & vbCrLf & _
                           "           ,[TotalDPPTransporter]" & vbCrLf & _
                           "           ,[TotalPPNTransporter]" & vbCrLf & _
                           "           ,[TotalPPHTransporter]" & vbCrLf & _
                           "           ,[RoundingManualTransporter]" & vbCrLf & _
                           "           ,[TotalDownPayment]" & vbCrLf & _
                           "           ,[TotalDownPaymentTransporter]" & vbCrLf & _
                           "           ,[ArrivalReturn]" & vbCrLf & _
                           "           ,[TotalPayment]" & vbCrLf & _
                           "           ,[TotalPaymentTransporter]" & vbCrLf & _
                           "           ,[TotalReturn]" & vbCrLf & _
                           "           ,[Tolerance]" & vbCrLf & _
                           "           ,[IsPostedGL]" & vbCrLf & _
                           "           ,[PostedBy]" & vbCrLf & _
                           "           ,[PostedDate]" & vbCrLf & _
                           "           ,[IsDeleted]" & vbCrLf & _
                           "           ,[IsNeedUpdate]" & vbCrLf & _
                           "           ,[Remarks]" & vbCrLf & _
                           "           ,[StatusID]" & vbCrLf & _
                           "           ,[SubmitBy]" & vbCrLf & _
                           "           ,[SubmitDate]" & vbCrLf & _
                           "           ,[ApproveL1]" & vbCrLf & _
                           "           ,[ApproveL1Date]" & vbCrLf & _
                           "           ,[ApprovedBy]" & vbCrLf & _
                           "           ,[ApprovedDate]" & vbCrLf & _
                           "           ,[CreatedBy]" & vbCrLf & _
                           "           ,[CreatedDate]" & vbCrLf & _
                           "           ,[LogInc]" & vbCrLf & _
                           "           ,[LogBy]" & vbCrLf & _
                           "           ,[LogDate]" & vbCrLf & _
                           "           ,[JournalID]" & vbCrLf & _
                           "           ,[JournalIDTransport])" & vbCrLf & _
                           "     VALUES" & vbCrLf & _
                           "           (@ID" & vbCrLf & _
                           "           ,@ProgramID" & vbCrLf & _
                           "           ,@CompanyID" & vbCrLf & _
                           "           ,@DeliveryNumber" & vbCrLf & _
                           "           ,@SCID" & vbCrLf & _
                           "           ,@SCDetailID" & vbCrLf & _
                           "           ,@ReferencesID" & vbCrLf & _
                           "           ,@BPID" & vbCrLf & _
                           "           ,@TransporterID" & vbCrLf & _
                           "           ,@CheckInDate" & vbCrLf & _
                           "           ,@CheckOutDate" & vbCrLf & _
                           "           ,@PaymentTerm" & vbCrLf & _
                           "           ,@DueDate" & vbCrLf & _
                           "           ,@DONumber" & vbCrLf & _
                           "           ,@SPBNumber" & vbCrLf & _
                           "           ,@DriverName" & vbCrLf & _
                           "           ,@PlatNumber" & vbCrLf & _
                           "           ,@SegelNumber" & vbCrLf & _
                           "           ,@ItemID" & vbCrLf & _
                           "           ,@ArrivalBrutto" & vbCrLf & _
                           "           ,@ArrivalTarra" & vbCrLf & _
                           "           ,@ArrivalNettoBefore" & vbCrLf & _
                           "           ,@ArrivalDeduction" & vbCrLf & _
                           "           ,@PercentageArrivalDeduction" & vbCrLf & _
                           "           ,@ArrivalNettoAfter" & vbCrLf & _
                           "           ,@ArrivalDeductionOthers" & vbCrLf & _
                           "           ,@PercentageArrivalDeductionOthers" & vbCrLf & _
                           "           ,@ArrivalFinalWeight" & vbCrLf & _
                           "           ,@Specification" & vbCrLf & _
                           "           ,@PPN" & vbCrLf & _
                           "           ,@PPH" & vbCrLf & _
                           "           ,@PPNTransporter" & vbCrLf & _
                           "           ,@PPHTransporter" & vbCrLf & _
                           "           ,@Price" & vbCrLf & _
                           "           ,@TransporterPrice" & vbCrLf & _
                           "           ,@TotalDPP" & vbCrLf & _
                           "           ,@TotalPPN" & vbCrLf & _
                           "           ,@TotalPPH" & vbCrLf & _
                           "           ,@RoundingManual" & vbCrLf & _
                           "           ,@TotalDPPTransporter" & vbCrLf & _
                           "           ,@TotalPPNTransporter" & vbCrLf & _
                           "           ,@TotalPPHTransporter" & vbCrLf & _
                           "           ,@RoundingManualTransporter" & vbCrLf & _
                           "           ,@TotalDownPayment" & vbCrLf & _
                           "           ,@TotalDownPaymentTransporter" & vbCrLf & _
                           "           ,@ArrivalReturn" & vbCrLf & _
                           "           ,@TotalPayment" & vbCrLf & _
                           "           ,@TotalPaymentTransporter" & vbCrLf & _
                           "           ,@TotalReturn" & vbCrLf & _
                           "           ,@Tolerance" & vbCrLf & _
                           "           ,@IsPostedGL" & vbCrLf & _
                           "           ,@PostedBy" & vbCrLf & _
                           "           ,@PostedDate" & vbCrLf & _
                           "           ,@IsDeleted" & vbCrLf & _
                           "           ,@IsNeedUpdate" & vbCrLf & _
                           "           ,@Remarks" & vbCrLf & _
                           "           ,@StatusID" & vbCrLf & _
                           "           ,@SubmitBy" & vbCrLf & _
                           "           ,@SubmitDate" & vbCrLf & _
                           "           ,@ApproveL1" & vbCrLf & _
                           "           ,@ApproveL1Date" & vbCrLf & _
                           "           ,@ApprovedBy" & vbCrLf & _
                           "           ,@ApprovedDate" & vbCrLf & _
                           "           ,@CreatedBy" & vbCrLf & _
                           "           ,@CreatedDate" & vbCrLf & _
                           "           ,@LogInc" & vbCrLf & _
                           "           ,@LogBy" & vbCrLf & _
                           "           ,@LogDate" & vbCrLf & _
                           "           ,@JournalID" & vbCrLf & _
                           "           ,@JournalIDTransport)" & vbCrLf

            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@DeliveryNumber", SqlDbType.VarChar, 100).Value = clsData.DeliveryNumber
            .Parameters.Add("@SCID", SqlDbType.VarChar, 100).Value = clsData.SCID
            .Parameters.Add("@SCDetailID", SqlDbType.VarChar, 100).Value = clsData.SCDetailID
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
            .Parameters.Add("@PlatNumber", SqlDbType.VarChar, 10).Value = clsData.PlatNumber
            .Parameters.Add("@SegelNumber", SqlDbType.VarChar, 100).Value = clsData.SegelNumber
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = clsData.ItemID
            .Parameters.Add("@ArrivalBrutto", SqlDbType.Decimal).Value = clsData.ArrivalBrutto
            .Parameters.Add("@ArrivalTarra", SqlDbType.Decimal).Value = clsData.ArrivalTarra
            .Parameters.Add("@ArrivalNettoBefore", SqlDbType.Decimal).Value = clsData.ArrivalNettoBefore
            .Parameters.Add("@ArrivalDeduction", SqlDbType.Decimal).Value = clsData.ArrivalDeduction
            .Parameters.Add("@PercentageArrivalDeduction", SqlDbType.Decimal).Value = clsData.PercentageArrivalDeduction
            .Parameters.Add("@ArrivalNettoAfter", SqlDbType.Decimal).Value = clsData.ArrivalNettoAfter
            .Parameters.Add("@ArrivalDeductionOthers", SqlDbType.Decimal).Value = clsData.ArrivalDeductionOthers
            .Parameters.Add("@PercentageArrivalDeductionOthers", SqlDbType.Decimal).Value = clsData.PercentageArrivalDeductionOthers
            .Parameters.Add("@ArrivalFinalWeight", SqlDbType.Decimal).Value = clsData.ArrivalFinalWeight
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
            .Parameters.Add("@TotalDownPayment", SqlDbType.Decimal).Value = clsData.TotalDownPayment
            .Parameters.Add("@TotalDownPaymentTransporter", SqlDbType.Decimal).Value = clsData.TotalDownPaymentTransporter
            .Parameters.Add("@ArrivalReturn", SqlDbType.Decimal).Value = clsData.ArrivalReturn
            .Parameters.Add("@TotalPayment", SqlDbType.Decimal).Value = clsData.TotalPayment
            .Parameters.Add("@TotalPaymentTransporter", SqlDbType.Decimal).Value = clsData.TotalPaymentTransporter
            .Parameters.Add("@TotalReturn", SqlDbType.Decimal).Value = clsData.TotalReturn
            .Parameters.Add("@Tolerance", SqlDbType.Decimal).Value = clsData.Tolerance
            ' IsPostedGL, PostedBy and PostedDate are copied. A delivery already posted to GL on
            ' the sending side arrives posted and is not picked by the GL listing on the receiving
            ' side.
            .Parameters.Add("@IsPostedGL", SqlDbType.Bit).Value = clsData.IsPostedGL
            .Parameters.Add("@PostedBy", SqlDbType.VarChar, 20).Value = clsData.PostedBy
            .Parameters.Add("@PostedDate", SqlDbType.DateTime).Value = clsData.PostedDate
            .Parameters.Add("@IsDeleted", SqlDbType.Bit).Value = clsData.IsDeleted
            .Parameters.Add("@IsNeedUpdate", SqlDbType.Bit).Value = clsData.IsNeedUpdate
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            ' StatusID, SubmitBy and ApprovedBy arrive exactly as sent. No status method runs, so
            ' the copy is payable and postable on arrival whenever ApprovedBy is non-blank.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@SubmitBy", SqlDbType.VarChar, 20).Value = clsData.SubmitBy
            .Parameters.Add("@SubmitDate", SqlDbType.DateTime).Value = clsData.SubmitDate
            .Parameters.Add("@ApproveL1", SqlDbType.VarChar, 20).Value = clsData.ApproveL1
            .Parameters.Add("@ApproveL1Date", SqlDbType.DateTime).Value = clsData.ApproveL1Date
            .Parameters.Add("@ApprovedBy", SqlDbType.VarChar, 20).Value = clsData.ApprovedBy
            .Parameters.Add("@ApprovedDate", SqlDbType.DateTime).Value = clsData.ApprovedDate
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            ' LogInc and LogDate are copied rather than bumped, so the copy carries the sender's
            ' edit count and edit time.
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Parameters.Add("@JournalID", SqlDbType.VarChar, 100).Value = clsData.JournalID
            .Parameters.Add("@JournalIDTransport", SqlDbType.VarChar, 100).Value = clsData.JournalIDTransport
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' This physically removes every delivery in the program, company and check-in range whose
    ''' IsEditHO is 0. Rows edited locally through SaveData have IsEditHO=1 and survive. Status
    ''' history rows in traDeliveryStatus are not touched here.
    ''' </summary>
    Public Shared Sub DeleteDataAllIsNotEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                               ByVal intProgramID As Integer, _
                                               ByVal intCompanyID As Integer, _
                                               ByVal dtmDateFrom As Date, _
                                               ByVal dtmDateTo As Date)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' There is no IsDeleted filter, so soft-deleted rows with IsEditHO 0 are removed too.
            ' For example, three rows in range with IsEditHO 0, 1 and 0 lose the first and third.
            ' The second stays for the incoming copy to meet.
            .CommandText = "DELETE traDelivery " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	IsEditHO=0 " & vbCrLf & _
                           "	AND ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo" & vbCrLf
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' True only for an existing delivery with IsEditHO=1. A missing ID also returns False.
    ''' </summary>
    Public Shared Function IsEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDtr As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Only presence matters; the selected ID is not read.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM traDelivery " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf & _
                               "   AND IsEditHO=1 " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDtr = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDtr
                If .HasRows Then
                    .Read()
                    bolResult = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDtr Is Nothing Then
                sqlDtr.Close()
            End If
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Status rows are chosen by their parent delivery's range and flags, so a delivery's history
    ''' travels in the same sync run as the delivery itself. The join is INNER, so history whose
    ''' delivery row is gone is not sent.
    ''' </summary>
    Public Shared Function CollectDataStatusForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                              ByVal intProgramID As Integer, _
                                              ByVal intCompanyID As Integer, _
                                              ByVal dtmDateFrom As Date, _
                                              ByVal dtmDateTo As Date, _
                                              ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT A.ID" & vbCrLf & _
                           "      ,A.DeliveryID" & vbCrLf & _
                           "      ,A.Status" & vbCrLf & _
                           "      ,A.StatusBy" & vbCrLf & _
                           "      ,A.StatusDate" & vbCrLf & _
                           "      ,A.Remarks" & vbCrLf & _
                           "FROM traDeliveryStatus A " & vbCrLf & _
                           "INNER JOIN traDelivery B ON " & vbCrLf & _
                           "	A.DeliveryID=B.ID " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	B.ProgramID=@ProgramID " & vbCrLf & _
                           "	AND B.CompanyID=@CompanyID " & vbCrLf & _
                           "	AND B.CheckInDate>=@DateFrom AND B.CheckInDate<=@DateTo" & vbCrLf
            ' The flag is tested on the parent row B. History rows follow their delivery's flag,
            ' whatever their own age.
            If enumSyncType = VO.PostData.SyncType.LocationToHO Then
                .CommandText &= "	AND B.IsPostedHO=0 " & vbCrLf
            ElseIf enumSyncType = VO.PostData.SyncType.HOToLocation Then
                .CommandText &= "	AND B.IsEditHO=1 " & vbCrLf
            End If
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            ' Dates are used as given, as in CollectDataForPost, so the status rows selected match
            ' the delivery rows for the same arguments.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        ' An empty table means no history belongs to the selected deliveries.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Unlike SaveDataStatus, StatusDate is taken from the copied record, so the original time of
    ''' each status entry survives the sync.
    ''' </summary>
    Public Shared Sub SaveDataAllStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.DeliveryStatus)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The ID is copied as sent. A history row with the same ID must not already exist
            ' under whatever keys the table enforces. DeleteDataStatus removes a delivery's whole
            ' history before a fresh copy.
            .CommandText = "INSERT INTO traDeliveryStatus " & vbCrLf & _
                           "   (ID, DeliveryID, Status, StatusBy, StatusDate, Remarks) " & vbCrLf & _
                           "VALUES " & vbCrLf & _
                           "   (@ID, @DeliveryID, @Status, @StatusBy, @StatusDate, @Remarks) " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@DeliveryID", SqlDbType.VarChar, 100).Value = clsData.DeliveryID
            .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
            .Parameters.Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
            .Parameters.Add("@StatusDate", SqlDbType.DateTime).Value = clsData.StatusDate
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Per-delivery flag write. LogDate is not changed here.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal bolValue As Boolean)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The flag is written whatever its current value, unlike the range overload.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "   IsPostedHO=@Value " & vbCrLf & _
                           "WHERE  " & vbCrLf & _
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Range form of the IsPostedHO write, over the same program, company and check-in window that
    ''' CollectDataForPost uses. Setting True after a LocationToHO send removes those rows from the
    ''' next LocationToHO selection. A later SaveData edit puts a row back by resetting its flag to
    ''' 0.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                    ByVal intProgramID As Integer, _
                                    ByVal intCompanyID As Integer, _
                                    ByVal dtmDateFrom As Date, _
                                    ByVal dtmDateTo As Date, _
                                    ByVal bolValue As Boolean)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' IsPostedHO<>@Value skips rows already holding the target, which changes only how
            ' many rows are written, not the end state. For example, three rows in range with
            ' flags 0, 1 and 0 and @Value 1 give two rows written, and all three end at 1.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "   IsPostedHO=@Value " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	IsPostedHO<>@Value " & vbCrLf & _
                           "	AND ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the range SetIsPostedHO. Clearing IsEditHO to 0 for a range exposes those
    ''' rows to DeleteDataAllIsNotEditHO and removes them from the HOToLocation selection.
    ''' </summary>
    Public Shared Sub SetIsEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                  ByVal intProgramID As Integer, _
                                  ByVal intCompanyID As Integer, _
                                  ByVal dtmDateFrom As Date, _
                                  ByVal dtmDateTo As Date, _
                                  ByVal bolValue As Boolean)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' For example, with @Value 0 and three rows in range flagged 1, 0 and 1, two rows are
            ' written and all three end at 0. All three then fall to DeleteDataAllIsNotEditHO for
            ' the same range.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "   IsEditHO=@Value " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	IsEditHO<>@Value " & vbCrLf & _
                           "	AND ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

#End Region

#Region "Generate Journal Integration"

    ''' <summary>
    ''' Returns one row per check-in day (time dropped by CONVERT(DATE)), program, company and item
    ''' sales account, with the money columns summed. Only approved deliveries not yet posted to GL
    ''' are included. The chart of accounts join is LEFT, so an item without a sales account still
    ''' contributes a row, with CoANameSales NULL.
    ''' </summary>
    Public Shared Function ListDataOutstandingGenerateJournalVer00(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                                                   ByVal intProgramID As Integer, _
                                                                   ByVal intCompanyID As Integer, _
                                                                   ByVal dtmDateFrom As Date, _
                                                                   ByVal dtmDateTo As Date) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' For example, three approved, unposted deliveries on one day for two items that share
            ' a sales account give one row, whose TotalDPP is the sum of the three. An item with a
            ' different account adds a second row. There is no IsDeleted filter, so soft-deleted
            ' approved deliveries are summed too.
            .CommandText = "SELECT " & vbCrLf & _
                           "	A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, CONVERT(DATE,A.CheckInDate) AS TransactionDate, " & vbCrLf & _
                           "   SUM(A.TotalDPP) AS TotalDPP, SUM(A.TotalPPN) AS TotalPPN, SUM(A.TotalPPH) AS TotalPPH, SUM(A.RoundingManual) AS RoundingManual, " & vbCrLf & _
                           "   SUM(A.TotalDPPTransporter) AS TotalDPPTransporter, SUM(A.TotalPPNTransporter) AS TotalPPNTransporter, SUM(A.TotalPPHTransporter) AS TotalPPHTransporter, " & vbCrLf & _
                           "   SUM(A.RoundingManualTransporter) AS RoundingManualTransporter, SUM(A.TotalDownPayment) AS TotalDownPayment, SUM(A.TotalDownPaymentTransporter) AS TotalDownPaymentTransporter, " & vbCrLf & _
                           "   SUM(A.TotalPayment) AS TotalPayment, SUM(A.TotalPaymentTransporter) AS TotalPaymentTransporter, MI.CoAIDSales, COA.Name AS CoANameSales, SUM(A.TotalPriceDeduction) AS TotalPriceDeduction " & vbCrLf & _
                           "FROM traDelivery A" & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "   A.CompanyID=MC.ID " & vbCrLf & _
                           "INNER JOIN mstProgram MP ON " & vbCrLf & _
                           "   A.ProgramID=MP.ID " & vbCrLf & _
                           "INNER JOIN mstItem MI ON " & vbCrLf & _
                           "   A.ItemID=MI.ID " & vbCrLf & _
                           "LEFT JOIN mstChartOfAccount COA ON " & vbCrLf & _
                           "   MI.CoAIDSales=COA.ID " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   A.ProgramID=@ProgramID " & vbCrLf & _
                           "   And A.CompanyID=@CompanyID " & vbCrLf & _
                           "   And A.IsPostedGL=0 " & vbCrLf & _
                           "   And A.ApprovedBy<>'' " & vbCrLf & _
                           "   AND A.CheckInDate>=@DateFrom AND A.CheckInDate<=@DateTo " & vbCrLf & _
                           "GROUP BY " & vbCrLf & _
                           "	A.ProgramID, MP.Name, A.CompanyID, MC.Name, CONVERT(DATE,A.CheckInDate), MI.CoAIDSales, COA.Name " & vbCrLf
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            ' Both bounds are cut to whole days, so the rows summed here match the rows
            ' SetIsPostedGL and the range journal updates later touch for the same arguments.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        ' No ORDER BY. An empty table means nothing approved and unposted lies in the range.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Marks or unmarks GL posting for approved deliveries in a check-in range, with the poster and
    ''' date supplied by the caller rather than by the server clock. The filters match
    ''' ListDataOutstandingGenerateJournalVer00 with whole-day bounds. The same arguments reach the
    ''' rows that were summed, plus any approved in between when the calls run in separate
    ''' transactions.
    ''' </summary>
    Public Shared Sub SetIsPostedGL(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                    ByVal intProgramID As Integer, ByVal intCompanyID As Integer, _
                                    ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, _
                                    ByVal bolIsPostedGL As Boolean, _
                                    ByVal strPostedBy As String, _
                                    ByVal dtmPostedDate As Date)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' With False, the posted rows in range go back to unposted, and the supplied PostedBy
            ' and PostedDate overwrite their posting details. Unposting therefore also replaces
            ' who posted and when.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "   IsPostedGL=@IsPostedGL, " & vbCrLf & _
                           "   PostedBy=@PostedBy, " & vbCrLf & _
                           "   PostedDate=@PostedDate " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	IsPostedGL<>@IsPostedGL " & vbCrLf & _
                           "	AND ApprovedBy<>'' " & vbCrLf & _
                           "	AND ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            .Parameters.Add("@IsPostedGL", SqlDbType.Bit).Value = bolIsPostedGL
            .Parameters.Add("@PostedBy", SqlDbType.VarChar, 20).Value = strPostedBy
            ' PostedDate is the caller's value, not GETDATE(), so it follows the client clock or
            ' whatever date the caller chooses.
            .Parameters.Add("@PostedDate", SqlDbType.DateTime).Value = dtmPostedDate
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Range overload of UpdateJournalID. It ignores IsPostedGL, so it can overwrite a journal ID
    ''' already written on a delivery in the range.
    ''' </summary>
    Public Shared Sub UpdateJournalID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                      ByVal intProgramID As Integer, _
                                      ByVal intCompanyID As Integer, _
                                      ByVal dtmDateFrom As Date, _
                                      ByVal dtmDateTo As Date, _
                                      ByVal strJournalID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "    JournalID=@JournalID " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "	ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf
            ' A blank journal ID clears the link on every delivery in the range, approved or not.
            ' A non-blank one is written only to deliveries with an approver. Passing Nothing
            ' fails before the query runs, because Trim is called on it.
            If strJournalID.Trim <> "" Then
                .CommandText &= "	AND ApprovedBy<>'' " & vbCrLf
            End If
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            ' The same 100-character size as the per-delivery overload, so both write journal IDs
            ' of the same width.
            .Parameters.Add("@JournalID", SqlDbType.VarChar, 100).Value = strJournalID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Unlike UpdateJournalID, the approval filter is always applied. Clearing with a blank value
    ''' therefore reaches only approved deliveries and leaves unapproved ones as they are.
    ''' </summary>
    Public Shared Sub UpdateJournalIDTransporter(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                                 ByVal intProgramID As Integer, _
                                                 ByVal intCompanyID As Integer, _
                                                 ByVal dtmDateFrom As Date, _
                                                 ByVal dtmDateTo As Date, _
                                                 ByVal strJournalIDTransporter As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' This writes JournalIDTransport, the column the per-delivery UpdateJournalIDTransport
            ' sets. It has no IsPostedGL filter, so an existing transporter journal ID on an
            ' approved delivery in the range is overwritten.
            .CommandText = "UPDATE traDelivery SET " & vbCrLf & _
                           "    JournalIDTransport=@JournalIDTransporter " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "	ApprovedBy<>'' " & vbCrLf & _
                           "	AND ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            ' Both bounds are cut to whole days, matching ListDataOutstandingGenerateJournalVer00
            ' for the same arguments.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            ' A blank value clears the link on approved deliveries in the range only.
            .Parameters.Add("@JournalIDTransporter", SqlDbType.VarChar, 100).Value = strJournalIDTransporter
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

End Class
End Namespace
