' Reads and writes traReceive rows, which hold arrival weights, price, tax and fee totals and
' workflow fields, and their traReceiveStatus history, using parameterized SQL on a connection and
' transaction that the caller owns. Workflow state lives in the row itself. StatusID, SubmitBy and
' ApprovedBy gate the list queries; IsPostedHO and IsEditHO choose rows for CollectDataForPost;
' IsPostedGL and JournalID mark rows already journaled. SaveData never writes the payment and
' down-payment totals. The CalculateTotalUsed methods recompute them from the payable tables, so
' the outstanding and is-paid queries are only as current as the last such call in the
' transaction.
Imports System.Data.SqlClient
Imports ERPSLib.UI

Namespace DL
''' <summary>
''' Holds only shared methods and no fields, so calls share nothing but the database. Each method
''' builds a fresh SqlCommand and sets both its Connection and its Transaction from the arguments.
''' Several calls form one unit of work only when the caller passes the same transaction, and
''' committing or rolling back is left entirely to the caller. The ByRef connection and transaction
''' parameters are never reassigned anywhere in this class.
''' </summary>
Public Class Receive
    ''' <summary>
    ''' Lists receives for one program and company whose CheckInDate falls in the day range,
    ''' optionally narrowed to one status. Every join is INNER, so a row is left out of the result
    ''' if its status, business partner, company, program, payment term, item or the item's UOM has
    ''' no match. GetDetail skips the payment-term join and would still load such a row.
    ''' Soft-deleted rows are included; IsDeleted is returned so the caller can filter or show them.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Int32, intCompanyID As Int32, _
                                    dtmDateFrom As DateTime, dtmDateTo As DateTime, intStatusID As Int32) As DataTable

        ' Building a new command per call keeps parameters from leaking between calls. Assigning
        ' the Transaction as well as the Connection is required by SqlClient whenever the
        ' connection has a pending local transaction; without it the command is rejected before
        ' reaching the server. The same setup opens every method in this class.
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' GrandTotal and GrandTotalFee are computed in the query and are not stored columns.
            ' Example: TotalDPP 1,000,000, TotalPPN 110,000, RoundingManual 0.40 and TotalPPH
            ' 20,000 give GrandTotal 1,090,000.40. SubmitDate and ApprovedDate come back as NULL
            ' whenever the matching name column is empty. This hides the earlier dates that
            ' Unsubmit and Unapprove keep in place when they clear only the names.
            .CommandText = "SELECT " & vbCrLf & _
                           "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.ReceiveNumber, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, " & vbCrLf & _
                           "	A.CheckInDate, A.CheckOutDate, A.PaymentTerm, PT.Name AS PaymentTermName, A.DueDate, A.DONumber, A.SPBNumber, A.DriverName, A.PlatNumber, A.SegelNumber, " & vbCrLf & _
                           "	A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, " & vbCrLf & _
                           "	A.ArrivalDeduction, A.ArrivalNettoAfter, A.ArrivalDeductionOthers, A.ArrivalFinalWeight, A.Specification, A.PPN, A.PPH, A.PPNFee, A.PPHFee, A.Price, A.Fee, A.TotalDPP, A.TotalPPN, A.TotalPPH, " & vbCrLf & _
                           "	A.RoundingManual, GrandTotal=A.TotalDPP+A.TotalPPN+A.RoundingManual-A.TotalPPH, A.TotalDPPFee, A.TotalPPNFee, A.TotalPPHFee, A.RoundingManualFee, GrandTotalFee=A.TotalDPPFee+A.TotalPPNFee+A.RoundingManualFee-A.TotalPPHFee, " & vbCrLf & _
                           "   A.TotalDownPayment, A.TotalDownPaymentFee, A.ArrivalReturn, A.TotalPayment, A.TotalPaymentFee, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, A.IsNeedUpdate, A.Remarks, A.StatusID, " & vbCrLf & _
                           "   StatusInfo=B.Name, A.SubmitBy, CASE WHEN A.SubmitBy='' THEN NULL ELSE A.SubmitDate END AS SubmitDate, A.ApprovedBy, CASE WHEN A.ApprovedBy = '' THEN NULL ELSE A.ApprovedDate END AS ApprovedDate, " & vbCrLf & _
                           "   A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID " & vbCrLf & _
                           "FROM traReceive A" & vbCrLf & _
                           "INNER JOIN mstStatus B ON " & vbCrLf & _
                           "   A.StatusID=B.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                           "   A.BPID=C.ID " & vbCrLf & _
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

            ' The status clause is appended only for a positive intStatusID. Passing 0, or any
            ' negative value, returns rows of every status, including those DeleteData has moved
            ' to the Deleted status. Only this line changes the SQL text itself; the other filters
            ' stay fixed.
            If intStatusID > 0 Then .CommandText += "   AND A.StatusID=@StatusID " & vbCrLf

            ' The program, company and date filters are typed parameters, so the caller's values
            ' never become part of the SQL text. Only the optional status line above changes the
            ' text itself.
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' @DateFrom keeps its time of day, unlike @DateTo below. A DateFrom at 08:00 therefore
            ' excludes receives checked in before 08:00 on that first day, while the last day is
            ' always covered to its end.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom


            ' The upper bound is 23:59:59 of DateTo's day, so a DateTo carrying 08:00 still covers
            ' that whole day and no more.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)

            ' @StatusID is bound on every call, even when the clause above was not appended. The
            ' parameter list is therefore the same in both cases, and only the text decides
            ' whether the value is used.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = intStatusID
        End With
        ' The command carries the caller's transaction, so the rows read include changes made
        ' earlier in that same transaction that are not yet committed, such as a preceding
        ' SaveData.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Returns receives that are still candidates for repricing. They share ListData's program,
    ''' company and day range, but must also match one item, be not soft-deleted, have a non-empty
    ''' SubmitBy and have TotalPayment exactly 0. CalculateTotalUsedReceivePayment rewrites
    ''' TotalPayment, so a receive drops out once its live payable details sum to a nonzero Amount.
    ''' A down payment alone, held in TotalDownPayment, does not remove it.
    ''' </summary>
    Public Shared Function ListDataForCalculatePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                                     intProgramID As Int32, intCompanyID As Int32, _
                                                     dtmDateFrom As DateTime, dtmDateTo As DateTime, _
                                                     intBPID As Int32, intItemID As Int32) As DataTable

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The select list is identical to ListData's, so the same column names can be read
            ' from either result; every difference between the two methods is in the WHERE clause
            ' below.
            .CommandText = "SELECT " & vbCrLf & _
                           "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.ReceiveNumber, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, " & vbCrLf & _
                           "	A.CheckInDate, A.CheckOutDate, A.PaymentTerm, PT.Name AS PaymentTermName, A.DueDate, A.DONumber, A.SPBNumber, A.DriverName, A.PlatNumber, A.SegelNumber, " & vbCrLf & _
                           "	A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, " & vbCrLf & _
                           "	A.ArrivalDeduction, A.ArrivalNettoAfter, A.ArrivalDeductionOthers, A.ArrivalFinalWeight, A.Specification, A.PPN, A.PPH, A.PPNFee, A.PPHFee, A.Price, A.Fee, A.TotalDPP, A.TotalPPN, A.TotalPPH, " & vbCrLf & _
                           "	A.RoundingManual, GrandTotal=A.TotalDPP+A.TotalPPN+A.RoundingManual-A.TotalPPH, A.TotalDPPFee, A.TotalPPNFee, A.TotalPPHFee, A.RoundingManualFee, GrandTotalFee=A.TotalDPPFee+A.TotalPPNFee+A.RoundingManualFee-A.TotalPPHFee, " & vbCrLf & _
                           "   A.TotalDownPayment, A.TotalDownPaymentFee, A.ArrivalReturn, A.TotalPayment, A.TotalPaymentFee, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, A.IsNeedUpdate, A.Remarks, A.StatusID, " & vbCrLf & _
                           "   StatusInfo=B.Name, A.SubmitBy, CASE WHEN A.SubmitBy='' THEN NULL ELSE A.SubmitDate END AS SubmitDate, A.ApprovedBy, CASE WHEN A.ApprovedBy = '' THEN NULL ELSE A.ApprovedDate END AS ApprovedDate, " & vbCrLf & _
                           "   A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID " & vbCrLf & _
                           "FROM traReceive A" & vbCrLf & _
                           "INNER JOIN mstStatus B ON " & vbCrLf & _
                           "   A.StatusID=B.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                           "   A.BPID=C.ID " & vbCrLf & _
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
                           "   AND A.CheckInDate>=@DateFrom AND A.CheckInDate<=@DateTo " & vbCrLf & _
                           "   AND A.TotalPayment=0 " & vbCrLf & _
                           "   AND A.IsDeleted=0 " & vbCrLf & _
                           "   AND A.ItemID=@ItemID " & vbCrLf & _
                           "   AND A.SubmitBy<>'' " & vbCrLf

            ' The partner filter applies for any nonzero intBPID, negative values included, and 0
            ' means all business partners. This differs from ListData, where only positive status
            ' IDs narrow the result.
            If intBPID <> 0 Then .CommandText += "  AND A.BPID=@BPID " & vbCrLf

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' Example: a DateFrom at midnight of one day and a DateTo at 14:00 two days later
            ' select three whole calendar days of check-ins, because the DateTo bound is moved to
            ' the end of its own day.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom


            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            ' @BPID and @ItemID are always bound. The item clause, unlike the partner clause, is
            ' always present, so an item ID of 0 matches only rows whose ItemID is 0 rather than
            ' meaning every item.
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Same shape as ListDataForCalculatePrice but for the fee side: a row stays listed while
    ''' TotalPaymentFee is 0. There is no SubmitBy condition, so unsubmitted drafts appear here,
    ''' while the price variant leaves them out.
    ''' </summary>
    Public Shared Function ListDataForCalculateIncentive(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                                     intProgramID As Int32, intCompanyID As Int32, _
                                                     dtmDateFrom As DateTime, dtmDateTo As DateTime, _
                                                     intBPID As Int32, intItemID As Int32) As DataTable

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Same select list again. The filters below differ from the price variant only in
            ' testing TotalPaymentFee instead of TotalPayment and in having no SubmitBy test.
            .CommandText = "SELECT " & vbCrLf & _
                           "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.ReceiveNumber, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, " & vbCrLf & _
                           "	A.CheckInDate, A.CheckOutDate, A.PaymentTerm, PT.Name AS PaymentTermName, A.DueDate, A.DONumber, A.SPBNumber, A.DriverName, A.PlatNumber, A.SegelNumber, " & vbCrLf & _
                           "	A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, " & vbCrLf & _
                           "	A.ArrivalDeduction, A.ArrivalNettoAfter, A.ArrivalDeductionOthers, A.ArrivalFinalWeight, A.Specification, A.PPN, A.PPH, A.PPNFee, A.PPHFee, A.Price, A.Fee, A.TotalDPP, A.TotalPPN, A.TotalPPH, " & vbCrLf & _
                           "	A.RoundingManual, GrandTotal=A.TotalDPP+A.TotalPPN+A.RoundingManual-A.TotalPPH, A.TotalDPPFee, A.TotalPPNFee, A.TotalPPHFee, A.RoundingManualFee, GrandTotalFee=A.TotalDPPFee+A.TotalPPNFee+A.RoundingManualFee-A.TotalPPHFee, " & vbCrLf & _
                           "   A.TotalDownPayment, A.TotalDownPaymentFee, A.ArrivalReturn, A.TotalPayment, A.TotalPaymentFee, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, A.IsNeedUpdate, A.Remarks, A.StatusID, " & vbCrLf & _
                           "   StatusInfo=B.Name, A.SubmitBy, CASE WHEN A.SubmitBy='' THEN NULL ELSE A.SubmitDate END AS SubmitDate, A.ApprovedBy, CASE WHEN A.ApprovedBy = '' THEN NULL ELSE A.ApprovedDate END AS ApprovedDate, " & vbCrLf & _
                           "   A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID " & vbCrLf & _
                           "FROM traReceive A" & vbCrLf & _
                           "INNER JOIN mstStatus B ON " & vbCrLf & _
                           "   A.StatusID=B.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                           "   A.BPID=C.ID " & vbCrLf & _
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
                           "   AND A.CheckInDate>=@DateFrom AND A.CheckInDate<=@DateTo " & vbCrLf & _
                           "   AND A.TotalPaymentFee=0 " & vbCrLf & _
                           "   AND A.IsDeleted=0 " & vbCrLf & _
                           "   AND A.ItemID=@ItemID " & vbCrLf

            ' As in the price variant, a nonzero intBPID narrows the list to one business partner,
            ' and 0 lists all partners. Both @BPID and @ItemID are bound below regardless.
            If intBPID <> 0 Then .CommandText += "  AND A.BPID=@BPID " & vbCrLf

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom


            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Returns approved receives of one business partner that still have an unpaid balance, shaped
    ''' as rows for a payment picker. Pick starts False, Amount starts 0 and Remarks starts empty,
    ''' so the caller can fill them per row. The joins to mstCompany and mstProgram add no columns;
    ''' being INNER, they only drop receives whose company or program row is missing. The argument
    ''' order is company, then program, the reverse of ListData.
    ''' </summary>
    Public Shared Function ListDataOutstanding(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                               intCompanyID As Int32, intProgramID As Int32, _
                                               intBPID As Int32) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' MaxPaymentAmount is the grand total less what has already been paid. Example:
            ' TotalDPP 1,000,000 plus TotalPPN 110,000 minus TotalPPH 20,000 plus RoundingManual 0
            ' gives PurchaseAmount 1,090,000. With TotalDownPayment 300,000 and TotalPayment
            ' 500,000 the maximum is 290,000. Once down payments and payments reach 1,090,000, the
            ' last WHERE test fails and the row disappears. CalculateTotalUsedDownPayment and
            ' CalculateTotalUsedReceivePayment fill the two payment columns.
            .CommandText = "SELECT " & vbCrLf & _
                           "   CAST(0 AS BIT) AS Pick, A.ID AS PurchaseID, A.ReceiveNumber AS InvoiceNumber, A.CheckInDate AS InvoiceDate, " & vbCrLf & _
                           "   A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual AS PurchaseAmount, CAST(0 AS DECIMAL(18,2)) AS Amount, " & vbCrLf & _
                           "   A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual-A.TotalDownPayment-A.TotalPayment AS MaxPaymentAmount, " & vbCrLf & _
                           "   CAST('' AS VARCHAR(500)) AS Remarks " & vbCrLf & _
                           "FROM traReceive A " & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "   A.CompanyID=MC.ID " & vbCrLf & _
                           "INNER JOIN mstProgram MP ON " & vbCrLf & _
                           "   A.ProgramID=MP.ID " & vbCrLf & _
                           "WHERE  " & vbCrLf & _
                           "   A.BPID=@BPID " & vbCrLf & _
                           "   AND A.CompanyID=@CompanyID " & vbCrLf & _
                           "   AND A.ProgramID=@ProgramID " & vbCrLf & _
                           "   AND A.ApprovedBy<>'' " & vbCrLf & _
                           "   AND A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual-A.TotalDownPayment-A.TotalPayment>0 " & vbCrLf
            ' Only these three parameters exist and there is no date range, so every qualifying
            ' receive of the partner is returned, however old its check-in.
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Fee-side twin of ListDataOutstanding, built the same way from the Fee columns. Here the
    ''' balance is reduced by TotalDownPaymentFee and TotalPaymentFee, which
    ''' CalculateTotalUsedDownPaymentFee and CalculateTotalUsedReceivePaymentFee maintain. The same
    ''' company-then-program argument order applies.
    ''' </summary>
    Public Shared Function ListDataOutstandingFee(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                               intCompanyID As Int32, intProgramID As Int32, _
                                               intBPID As Int32) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Example: TotalDPPFee 50,000, TotalPPNFee 5,500, TotalPPHFee 1,000 and
            ' RoundingManualFee 0 give PurchaseAmount 54,500. After a fee down payment of 10,000
            ' and fee payments of 4,500, MaxPaymentAmount is 40,000. The row stays listed because
            ' 40,000 is above 0.
            .CommandText = "SELECT " & vbCrLf & _
                           "   CAST(0 AS BIT) AS Pick, A.ID AS PurchaseID, A.ReceiveNumber AS InvoiceNumber, A.CheckInDate AS InvoiceDate, " & vbCrLf & _
                           "   A.TotalDPPFee+A.TotalPPNFee-A.TotalPPHFee+A.RoundingManualFee AS PurchaseAmount, CAST(0 AS DECIMAL(18,2)) AS Amount, " & vbCrLf & _
                           "   A.TotalDPPFee+A.TotalPPNFee-A.TotalPPHFee+A.RoundingManualFee-A.TotalDownPaymentFee-A.TotalPaymentFee AS MaxPaymentAmount, " & vbCrLf & _
                           "   CAST('' AS VARCHAR(500)) AS Remarks " & vbCrLf & _
                           "FROM traReceive A " & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "   A.CompanyID=MC.ID " & vbCrLf & _
                           "INNER JOIN mstProgram MP ON " & vbCrLf & _
                           "   A.ProgramID=MP.ID " & vbCrLf & _
                           "WHERE  " & vbCrLf & _
                           "   A.BPID=@BPID " & vbCrLf & _
                           "   AND A.CompanyID=@CompanyID " & vbCrLf & _
                           "   AND A.ProgramID=@ProgramID " & vbCrLf & _
                           "   AND A.ApprovedBy<>'' " & vbCrLf & _
                           "   AND A.TotalDPPFee+A.TotalPPNFee-A.TotalPPHFee+A.RoundingManualFee-A.TotalDownPaymentFee-A.TotalPaymentFee>0 " & vbCrLf
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@BPID", SqlDbType.Int).Value = intBPID
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Lists receives in the program, company and day range that are not soft-deleted and have no
    ''' approver yet. SubmitBy is not required, so both submitted and unsubmitted rows come back.
    ''' The same INNER joins as ListData apply. Approve fills ApprovedBy, which removes a row from
    ''' this list, and Unapprove empties it, which brings the row back.
    ''' </summary>
    Public Shared Function ListDataOutstandingApprove(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                               intProgramID As Int32, intCompanyID As Int32, dtmDateFrom As DateTime, dtmDateTo As DateTime) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Unlike ListData there is no status parameter. Approval state is taken from
            ' ApprovedBy being empty rather than from StatusID, so a row appears here whenever its
            ' ApprovedBy is empty, whatever its StatusID says.
            .CommandText = "SELECT " & vbCrLf & _
                           "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.ReceiveNumber, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, " & vbCrLf & _
                           "	A.CheckInDate, A.CheckOutDate, A.PaymentTerm, PT.Name AS PaymentTermName, A.DueDate, A.DONumber, A.SPBNumber, A.DriverName, A.PlatNumber, A.SegelNumber, " & vbCrLf & _
                           "	A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, " & vbCrLf & _
                           "	A.ArrivalDeduction, A.ArrivalNettoAfter, A.ArrivalDeductionOthers, A.ArrivalFinalWeight, A.Specification, A.PPN, A.PPH, A.PPNFee, A.PPHFee, A.Price, A.Fee, A.TotalDPP, A.TotalPPN, A.TotalPPH, " & vbCrLf & _
                           "	A.RoundingManual, GrandTotal=A.TotalDPP+A.TotalPPN+A.RoundingManual-A.TotalPPH, A.TotalDPPFee, A.TotalPPNFee, A.TotalPPHFee, A.RoundingManualFee, GrandTotalFee=A.TotalDPPFee+A.TotalPPNFee+A.RoundingManualFee-A.TotalPPHFee, " & vbCrLf & _
                           "   A.TotalDownPayment, A.TotalDownPaymentFee, A.ArrivalReturn, A.TotalPayment, A.TotalPaymentFee, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, A.IsNeedUpdate, A.Remarks, A.StatusID, " & vbCrLf & _
                           "   StatusInfo=B.Name, A.SubmitBy, CASE WHEN A.SubmitBy='' THEN NULL ELSE A.SubmitDate END AS SubmitDate, A.ApprovedBy, CASE WHEN A.ApprovedBy = '' THEN NULL ELSE A.ApprovedDate END AS ApprovedDate, " & vbCrLf & _
                           "   A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID " & vbCrLf & _
                           "FROM traReceive A" & vbCrLf & _
                           "INNER JOIN mstStatus B ON " & vbCrLf & _
                           "   A.StatusID=B.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                           "   A.BPID=C.ID " & vbCrLf & _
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

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Writes one receive from a VO.Receive. When bolNew is True it runs an INSERT with the given
    ''' ID; when False it runs an UPDATE of the row with that ID. Only the entry fields are written.
    ''' Payment totals, workflow names, GL posting and journal IDs are not in either statement, so
    ''' they keep whatever the other methods in this class set. An UPDATE for an ID that does not
    ''' exist matches no row.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, bolNew As Boolean, clsData As VO.Receive)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' On insert, @LogBy fills both CreatedBy and LogBy, and GETDATE() fills both
            ' CreatedDate and LogDate, so a new row starts with creator and last editor equal.
            ' Columns not named here, such as TotalPayment, SubmitBy, ApprovedBy, IsPostedHO or
            ' LogInc, get whatever the table supplies for an omitted column.
            If bolNew Then
                .CommandText = "INSERT INTO traReceive " & vbCrLf & _
                               "	(ID, ProgramID, CompanyID, ReceiveNumber, ReferencesID, BPID, CheckInDate, CheckOutDate, PaymentTerm, DueDate, DONumber, SPBNumber, DriverName, " & vbCrLf & _
                               "	 PlatNumber, SegelNumber, ItemID, ArrivalBrutto, ArrivalTarra, ArrivalNettoBefore, ArrivalDeduction, PercentageArrivalDeduction, ArrivalNettoAfter, " & vbCrLf & _
                               "    ArrivalDeductionOthers, PercentageArrivalDeductionOthers, ArrivalFinalWeight, Specification, PPN, PPH, PPNFee, PPHFee, Price, Fee, TotalDPP, TotalPPN, " & vbCrLf & _
                               "    TotalPPH, RoundingManual, TotalDPPFee, TotalPPNFee, TotalPPHFee, RoundingManualFee, Tolerance, Remarks, StatusID, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf & _
                               "VALUES " & vbCrLf & _
                               "	(@ID, @ProgramID, @CompanyID, @ReceiveNumber, @ReferencesID, @BPID, @CheckInDate, @CheckOutDate, @PaymentTerm, @DueDate, @DONumber, @SPBNumber, @DriverName, " & vbCrLf & _
                               "	 @PlatNumber, @SegelNumber, @ItemID, @ArrivalBrutto, @ArrivalTarra, @ArrivalNettoBefore, @ArrivalDeduction, @PercentageArrivalDeduction, @ArrivalNettoAfter, " & vbCrLf & _
                               "    @ArrivalDeductionOthers, @PercentageArrivalDeductionOthers, @ArrivalFinalWeight, @Specification, @PPN, @PPH, @PPNFee, @PPHFee, @Price, @Fee, @TotalDPP, @TotalPPN, " & vbCrLf & _
                               "    @TotalPPH, @RoundingManual, @TotalDPPFee, @TotalPPNFee, @TotalPPHFee, @RoundingManualFee, @Tolerance, @Remarks, @StatusID, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
            Else
                ' The update adds one to LogInc, sets IsPostedHO to 0 and sets IsEditHO to 1.
                ' CollectDataForPost filters on those two flags for its LocationToHO and
                ' HOToLocation directions. IsEditHO=1 also keeps the row out of
                ' DeleteDataAllIsNotEditHO, so every edit saved here marks the row as changed for
                ' both. CreatedBy and CreatedDate are not in the SET list and survive edits.
                .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                               "	ProgramID=@ProgramID, " & vbCrLf & _
                               "	CompanyID=@CompanyID, " & vbCrLf & _
                               "	ReceiveNumber=@ReceiveNumber, " & vbCrLf & _
                               "	ReferencesID=@ReferencesID, " & vbCrLf & _
                               "	BPID=@BPID, " & vbCrLf & _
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
                               "	Specification=@Specification, " & vbCrLf & _
                               "	PPN=@PPN, " & vbCrLf & _
                               "	PPH=@PPH, " & vbCrLf & _
                               "	PPNFee=@PPNFee, " & vbCrLf & _
                               "	PPHFee=@PPHFee, " & vbCrLf & _
                               "	Price=@Price, " & vbCrLf & _
                               "	Fee=@Fee, " & vbCrLf & _
                               "	TotalDPP=@TotalDPP, " & vbCrLf & _
                               "	TotalPPN=@TotalPPN, " & vbCrLf & _
                               "	TotalPPH=@TotalPPH, " & vbCrLf & _
                               "	RoundingManual=@RoundingManual, " & vbCrLf & _
                               "	TotalDPPFee=@TotalDPPFee, " & vbCrLf & _
                               "	TotalPPNFee=@TotalPPNFee, " & vbCrLf & _
                               "	TotalPPHFee=@TotalPPHFee, " & vbCrLf & _
                               "	RoundingManualFee=@RoundingManualFee, " & vbCrLf & _
                               "	Tolerance=@Tolerance, " & vbCrLf & _
                               "	Remarks=@Remarks, " & vbCrLf & _
                               "	StatusID=@StatusID, " & vbCrLf & _
                               "	LogInc=LogInc+1, " & vbCrLf & _
                               "	LogBy=@LogBy, " & vbCrLf & _
                               "	LogDate=GETDATE(), " & vbCrLf & _
                               "	IsPostedHO=0, " & vbCrLf & _
                               "	IsEditHO=1 " & vbCrLf & _
                               "WHERE" & vbCrLf & _
                               "	ID=@ID" & vbCrLf
            End If
            ' The ID is never generated here; the caller supplies it. GetMaxID in this class
            ' returns the highest numeric tail for an ID prefix, from which a next ID can be
            ' built. The same parameter set is bound for both branches, because both statements
            ' use every one of these names.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@ReceiveNumber", SqlDbType.VarChar, 100).Value = clsData.ReceiveNumber
            .Parameters.Add("@ReferencesID", SqlDbType.VarChar, 100).Value = clsData.ReferencesID
            .Parameters.Add("@BPID", SqlDbType.Int).Value = clsData.BPID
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
            .Parameters.Add("@PPNFee", SqlDbType.Decimal).Value = clsData.PPNFee
            .Parameters.Add("@PPHFee", SqlDbType.Decimal).Value = clsData.PPHFee
            .Parameters.Add("@Price", SqlDbType.Decimal).Value = clsData.Price
            .Parameters.Add("@Fee", SqlDbType.Decimal).Value = clsData.Fee
            .Parameters.Add("@TotalDPP", SqlDbType.Decimal).Value = clsData.TotalDPP
            .Parameters.Add("@TotalPPN", SqlDbType.Decimal).Value = clsData.TotalPPN
            .Parameters.Add("@TotalPPH", SqlDbType.Decimal).Value = clsData.TotalPPH
            .Parameters.Add("@RoundingManual", SqlDbType.Decimal).Value = clsData.RoundingManual
            .Parameters.Add("@TotalDPPFee", SqlDbType.Decimal).Value = clsData.TotalDPPFee
            .Parameters.Add("@TotalPPNFee", SqlDbType.Decimal).Value = clsData.TotalPPNFee
            .Parameters.Add("@TotalPPHFee", SqlDbType.Decimal).Value = clsData.TotalPPHFee
            .Parameters.Add("@RoundingManualFee", SqlDbType.Decimal).Value = clsData.RoundingManualFee
            .Parameters.Add("@Tolerance", SqlDbType.Decimal).Value = clsData.Tolerance
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            ' @LogBy is the only user value written. On insert it feeds both CreatedBy and LogBy;
            ' on update it feeds LogBy alone.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

        End With
        ' Any SqlException goes straight back to the caller, which decides whether to roll back
        ' the shared transaction. Nothing is undone here, and earlier statements in the same
        ' transaction stay pending.
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the deduction, final weight, price, tax rates and computed totals of one existing
    ''' receive, for both the price side and the fee side. Brutto, Tarra and ArrivalNettoBefore are
    ''' not touched. LogInc is bumped and LogDate refreshed, but LogBy, IsPostedHO and IsEditHO are
    ''' left as they are, unlike SaveData's update. None of the totals is derived here, so they
    ''' match the passed price and weight only if the caller computed them from those values.
    ''' </summary>
    Public Shared Sub UpdateDeduction(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                      strID As String, decArrivalDeduction As Decimal, decPercentageArrivalDeduction As Decimal, _
                                      decArrivalDeductionOthers As Decimal, decPercentageArrivalDeductionOthers As Decimal, decArrivalFinalWeight As Decimal, _
                                      decPrice As Decimal, decPPN As Decimal, decPPH As Decimal, _
                                      decTotalDPP As Decimal, decTotalPPN As Decimal, decTotalPPH As Decimal, _
                                      decFee As Decimal, decPPNFee As Decimal, decPPHFee As Decimal, _
                                      decTotalDPPFee As Decimal, decTotalPPNFee As Decimal, decTotalPPHFee As Decimal)

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' ArrivalNettoAfter is derived in SQL from the stored ArrivalNettoBefore and is not
            ' passed in. Example: a stored NettoBefore of 10,000 and a new deduction of 250 give
            ' NettoAfter 9,750. ArrivalFinalWeight, by contrast, is written exactly as passed; it
            ' is not recomputed from NettoAfter or from ArrivalDeductionOthers.
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "	ArrivalDeduction=@ArrivalDeduction, " & vbCrLf & _
                           "	ArrivalNettoAfter=ArrivalNettoBefore-@ArrivalDeduction, " & vbCrLf & _
                           "	ArrivalDeductionOthers=@ArrivalDeductionOthers, " & vbCrLf & _
                           "	ArrivalFinalWeight=@ArrivalFinalWeight, " & vbCrLf & _
                           "	Price=@Price, " & vbCrLf & _
                           "	PPN=@PPN, " & vbCrLf & _
                           "	PPH=@PPH, " & vbCrLf & _
                           "	TotalDPP=@TotalDPP, " & vbCrLf & _
                           "	TotalPPN=@TotalPPN, " & vbCrLf & _
                           "	TotalPPH=@TotalPPH, " & vbCrLf & _
                           "	Fee=@Fee, " & vbCrLf & _
                           "	PPNFee=@PPNFee, " & vbCrLf & _
                           "	PPHFee=@PPHFee, " & vbCrLf & _
                           "	TotalDPPFee=@TotalDPPFee, " & vbCrLf & _
                           "	TotalPPNFee=@TotalPPNFee, " & vbCrLf & _
                           "	TotalPPHFee=@TotalPPHFee, " & vbCrLf & _
                           "	LogInc=LogInc+1, " & vbCrLf & _
                           "	LogDate=GETDATE() " & vbCrLf & _
                           "WHERE" & vbCrLf & _
                           "	ID=@ID" & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@ArrivalDeduction", SqlDbType.Decimal).Value = decArrivalDeduction
            .Parameters.Add("@PercentageArrivalDeduction", SqlDbType.Decimal).Value = decPercentageArrivalDeduction
            .Parameters.Add("@ArrivalDeductionOthers", SqlDbType.Decimal).Value = decArrivalDeductionOthers
            .Parameters.Add("@PercentageArrivalDeductionOthers", SqlDbType.Decimal).Value = decPercentageArrivalDeductionOthers
            .Parameters.Add("@ArrivalFinalWeight", SqlDbType.Decimal).Value = decArrivalFinalWeight
            .Parameters.Add("@Price", SqlDbType.Decimal).Value = decPrice
            .Parameters.Add("@PPN", SqlDbType.Decimal).Value = decPPN
            .Parameters.Add("@PPH", SqlDbType.Decimal).Value = decPPH
            .Parameters.Add("@TotalDPP", SqlDbType.Decimal).Value = decTotalDPP
            .Parameters.Add("@TotalPPN", SqlDbType.Decimal).Value = decTotalPPN
            .Parameters.Add("@TotalPPH", SqlDbType.Decimal).Value = decTotalPPH
            .Parameters.Add("@Fee", SqlDbType.Decimal).Value = decFee
            .Parameters.Add("@PPNFee", SqlDbType.Decimal).Value = decPPNFee
            .Parameters.Add("@PPHFee", SqlDbType.Decimal).Value = decPPHFee
            .Parameters.Add("@TotalDPPFee", SqlDbType.Decimal).Value = decTotalDPPFee
            .Parameters.Add("@TotalPPNFee", SqlDbType.Decimal).Value = decTotalPPNFee
            .Parameters.Add("@TotalPPHFee", SqlDbType.Decimal).Value = decTotalPPHFee

        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the weights, deductions, final weight, price and price-side tax totals of one
    ''' receive. Unlike UpdateDeduction it also replaces Brutto and Tarra, and it leaves every Fee
    ''' column alone. LogInc is bumped and LogDate refreshed. LogBy and the HO flags are not
    ''' changed, so CollectDataForPost does not pick this edit up by its flags.
    ''' </summary>
    Public Shared Sub UpdatePriceAndQty(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                        strID As String, decArrivalBrutto As Decimal, decArrivalTarra As Decimal, decArrivalDeduction As Decimal, decPercentageArrivalDeduction As Decimal, _
                                        decArrivalDeductionOthers As Decimal, decPercentageArrivalDeductionOthers As Decimal, decArrivalFinalWeight As Decimal, _
                                        decPrice As Decimal, decPPN As Decimal, decPPH As Decimal, _
                                        decTotalDPP As Decimal, decTotalPPN As Decimal, decTotalPPH As Decimal)

        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Both net weights are derived in SQL from the new parameters, not from stored values.
            ' Example: Brutto 25,000 and Tarra 10,000 give ArrivalNettoBefore 15,000; with a
            ' deduction of 300, ArrivalNettoAfter is 14,700. As in UpdateDeduction,
            ' ArrivalFinalWeight is stored exactly as passed.
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "	ArrivalBrutto=@ArrivalBrutto, " & vbCrLf & _
                           "	ArrivalTarra=@ArrivalTarra, " & vbCrLf & _
                           "	ArrivalNettoBefore=@ArrivalBrutto-@ArrivalTarra, " & vbCrLf & _
                           "	ArrivalDeduction=@ArrivalDeduction, " & vbCrLf & _
                           "	ArrivalNettoAfter=@ArrivalBrutto-@ArrivalTarra-@ArrivalDeduction, " & vbCrLf & _
                           "	ArrivalDeductionOthers=@ArrivalDeductionOthers, " & vbCrLf & _
                           "	ArrivalFinalWeight=@ArrivalFinalWeight, " & vbCrLf & _
                           "	Price=@Price, " & vbCrLf & _
                           "	PPN=@PPN, " & vbCrLf & _
                           "	PPH=@PPH, " & vbCrLf & _
                           "	TotalDPP=@TotalDPP, " & vbCrLf & _
                           "	TotalPPN=@TotalPPN, " & vbCrLf & _
                           "	TotalPPH=@TotalPPH, " & vbCrLf & _
                           "	LogInc=LogInc+1, " & vbCrLf & _
                           "	LogDate=GETDATE() " & vbCrLf & _
                           "WHERE" & vbCrLf & _
                           "	ID=@ID" & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@ArrivalBrutto", SqlDbType.Decimal).Value = decArrivalBrutto
            .Parameters.Add("@ArrivalTarra", SqlDbType.Decimal).Value = decArrivalTarra
            .Parameters.Add("@ArrivalDeduction", SqlDbType.Decimal).Value = decArrivalDeduction
            .Parameters.Add("@PercentageArrivalDeduction", SqlDbType.Decimal).Value = decPercentageArrivalDeduction
            .Parameters.Add("@ArrivalDeductionOthers", SqlDbType.Decimal).Value = decArrivalDeductionOthers
            .Parameters.Add("@PercentageArrivalDeductionOthers", SqlDbType.Decimal).Value = decPercentageArrivalDeductionOthers
            .Parameters.Add("@ArrivalFinalWeight", SqlDbType.Decimal).Value = decArrivalFinalWeight
            .Parameters.Add("@Price", SqlDbType.Decimal).Value = decPrice
            .Parameters.Add("@PPN", SqlDbType.Decimal).Value = decPPN
            .Parameters.Add("@PPH", SqlDbType.Decimal).Value = decPPH
            .Parameters.Add("@TotalDPP", SqlDbType.Decimal).Value = decTotalDPP
            .Parameters.Add("@TotalPPN", SqlDbType.Decimal).Value = decTotalPPN
            .Parameters.Add("@TotalPPH", SqlDbType.Decimal).Value = decTotalPPH

        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads one receive by ID into a new VO.Receive, adding names and codes from the joined
    ''' status, business partner, company, program, item and UOM tables, plus the item's
    ''' CoAIDReceive. mstPaymentTerm is not joined, so a receive that ListData drops for a missing
    ''' payment term can still be loaded here. A missing status, partner, company, program, item or
    ''' UOM still makes it unfound. When no row matches, the freshly constructed object is returned
    ''' unchanged rather than Nothing.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As VO.Receive
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim clsResult As New VO.Receive
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Compared with ListData, this query also returns PercentageArrivalDeduction,
                ' PercentageArrivalDeductionOthers, JournalIDFee and the item's CoAIDReceive. It
                ' does not return the computed grand totals, IsNeedUpdate or the ApproveL1
                ' columns. SubmitDate and ApprovedDate are returned as stored, not nulled when the
                ' name is empty.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "	A.ID, A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, A.ReceiveNumber, A.ReferencesID, A.BPID, C.Code AS BPCode, C.Name AS BPName, " & vbCrLf & _
                               "	A.CheckInDate, A.CheckOutDate, A.PaymentTerm, A.DueDate, A.DONumber, A.SPBNumber, A.DriverName, A.PlatNumber, A.SegelNumber, A.ItemID, MI.Code AS ItemCode, " & vbCrLf & _
                               "   MI.Name AS ItemName, MI.UomID, MU.Code UomCode, A.ArrivalBrutto, A.ArrivalTarra, A.ArrivalNettoBefore, A.ArrivalDeduction, A.PercentageArrivalDeduction, " & vbCrLf & _
                               "   A.ArrivalNettoAfter, A.ArrivalDeductionOthers, A.PercentageArrivalDeductionOthers, A.ArrivalFinalWeight, A.Specification, A.PPN, A.PPH, A.PPNFee, " & vbCrLf & _
                               "	A.PPHFee, A.Price, A.Fee, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, A.TotalDPPFee, A.TotalPPNFee, A.TotalPPHFee, A.RoundingManualFee, " & vbCrLf & _
                               "	A.TotalDownPayment, A.TotalDownPaymentFee, A.ArrivalReturn, A.TotalPayment, A.TotalPaymentFee, A.TotalReturn, A.Tolerance, A.IsPostedGL, A.PostedBy, A.PostedDate, A.IsDeleted, " & vbCrLf & _
                               "	A.Remarks, A.StatusID, A.SubmitBy, A.SubmitDate, A.ApprovedBy, A.ApprovedDate, A.CreatedBy, A.CreatedDate, A.LogInc, A.LogBy, A.LogDate, A.JournalID, A.JournalIDFee, MI.CoAIDReceive " & vbCrLf & _
                               "FROM traReceive A" & vbCrLf & _
                               "INNER JOIN mstStatus B ON " & vbCrLf & _
                               "   A.StatusID=B.ID " & vbCrLf & _
                               "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                               "   A.BPID=C.ID " & vbCrLf & _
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

                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            ' The reader is opened through SQL.ExecuteReader with the connection and the command.
            ' The command already carries the caller's transaction from the With block above.
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                ' TOP 1 already limits the result to one row, so a single Read after HasRows is
                ' enough. Without a row, none of the assignments below run.
                If .HasRows Then
                    .Read()
                    ' The ! form reads a reader field by column name, so each assignment depends
                    ' on a name or alias in the SELECT text. Renaming a column there without
                    ' changing it here fails only at run time, when the field is not found.
                    clsResult.ID = !ID
                    clsResult.ProgramID = !ProgramID
                    clsResult.ProgramName = !ProgramName
                    clsResult.CompanyID = !CompanyID
                    clsResult.CompanyName = !CompanyName
                    clsResult.ReceiveNumber = !ReceiveNumber
                    clsResult.ReferencesID = !ReferencesID
                    clsResult.BPID = !BPID
                    clsResult.BPCode = !BPCode
                    clsResult.BPName = !BPName
                    clsResult.CheckInDate = !CheckInDate
                    clsResult.CheckOutDate = !CheckOutDate
                    clsResult.PaymentTerm = !PaymentTerm
                    clsResult.DueDate = !DueDate
                    clsResult.DONumber = !DONumber
                    clsResult.SPBNumber = !SPBNumber
                    clsResult.DriverName = !DriverName
                    clsResult.PlatNumber = !PlatNumber
                    clsResult.SegelNumber = !SegelNumber
                    clsResult.ItemID = !ItemID
                    clsResult.ItemCode = !ItemCode
                    clsResult.ItemName = !ItemName
                    clsResult.UomID = !UomID
                    clsResult.UomCode = !UomCode
                    ' CoAIDReceive comes from the item master through the mstItem join, not from
                    ' the receive row. It therefore reflects the item's setting at the moment of
                    ' loading, not at the moment the receive was saved.
                    clsResult.CoAIDReceive = !CoAIDReceive
                    clsResult.ArrivalBrutto = !ArrivalBrutto
                    clsResult.ArrivalTarra = !ArrivalTarra
                    clsResult.ArrivalNettoBefore = !ArrivalNettoBefore
                    clsResult.ArrivalDeduction = !ArrivalDeduction
                    clsResult.PercentageArrivalDeduction = !PercentageArrivalDeduction
                    clsResult.ArrivalNettoAfter = !ArrivalNettoAfter
                    clsResult.ArrivalDeductionOthers = !ArrivalDeductionOthers
                    clsResult.PercentageArrivalDeductionOthers = !PercentageArrivalDeductionOthers
                    clsResult.ArrivalFinalWeight = !ArrivalFinalWeight
                    clsResult.Specification = !Specification
                    clsResult.PPN = !PPN
                    clsResult.PPH = !PPH
                    clsResult.PPNFee = !PPNFee
                    clsResult.PPHFee = !PPHFee
                    clsResult.Price = !Price
                    clsResult.Fee = !Fee
                    clsResult.TotalDPP = !TotalDPP
                    clsResult.TotalPPN = !TotalPPN
                    clsResult.TotalPPH = !TotalPPH
                    clsResult.RoundingManual = !RoundingManual
                    clsResult.TotalDPPFee = !TotalDPPFee
                    clsResult.TotalPPNFee = !TotalPPNFee
                    clsResult.TotalPPHFee = !TotalPPHFee
                    clsResult.RoundingManualFee = !RoundingManualFee
                    clsResult.TotalDownPayment = !TotalDownPayment
                    clsResult.TotalDownPaymentFee = !TotalDownPaymentFee
                    clsResult.ArrivalReturn = !ArrivalReturn
                    clsResult.TotalPayment = !TotalPayment
                    clsResult.TotalPaymentFee = !TotalPaymentFee
                    clsResult.TotalReturn = !TotalReturn
                    clsResult.Tolerance = !Tolerance
                    clsResult.IsPostedGL = !IsPostedGL
                    clsResult.PostedBy = !PostedBy
                    clsResult.PostedDate = !PostedDate
                    clsResult.IsDeleted = !IsDeleted
                    clsResult.Remarks = !Remarks
                    clsResult.StatusID = !StatusID
                    clsResult.SubmitBy = !SubmitBy
                    clsResult.SubmitDate = !SubmitDate
                    clsResult.ApprovedBy = !ApprovedBy
                    clsResult.ApprovedDate = !ApprovedDate
                    clsResult.CreatedBy = !CreatedBy
                    clsResult.CreatedDate = !CreatedDate
                    clsResult.LogInc = !LogInc
                    clsResult.LogBy = !LogBy
                    clsResult.LogDate = !LogDate
                    clsResult.JournalID = !JournalID
                    clsResult.JournalIDFee = !JournalIDFee
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed in Finally on both the success and the exception path. Unless
            ' the connection allows multiple active result sets, further commands on the same
            ' connection cannot run while a reader on it is still open, and the caller keeps using
            ' this connection for the rest of the transaction.
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return clsResult
    End Function

    ''' <summary>
    ''' Soft-deletes one receive: the row stays in traReceive with IsDeleted=1, StatusID set to the
    ''' Deleted status and LogDate refreshed. The queries that test IsDeleted=0 stop returning it:
    ''' the price and incentive lists and ListDataOutstandingApprove. ListData, GetDetail,
    ''' DataExists and the outstanding-payment lists do not test the flag. LogInc, LogBy and the HO
    ''' flags are not changed here.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "   LogDate=GETDATE(), " & vbCrLf & _
                           "   StatusID=@StatusID, " & vbCrLf & _
                           "   IsDeleted=1 " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   ID=@ID " & vbCrLf

            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' The Deleted member of VO.Status.Values is sent as an Int. Whatever number it holds
            ' is the value ListData must be given to list soft-deleted rows alone.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Deleted
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Physically removes the receive row with this ID. Its traReceiveStatus history is not
    ''' touched; DeleteDataStatus removes it separately and must be called with the same ID if no
    ''' history rows should remain. Deleting an ID that does not exist affects no rows. After this,
    ''' IsDeleted returns False for the ID, because no row remains to test.
    ''' </summary>
    Public Shared Sub DeleteDataPure(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE traReceive" & vbCrLf & _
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
    ''' Sets the IsNeedUpdate bit of one receive and refreshes LogDate. GetIsNeedUpdate reads the
    ''' same bit back, and ListData returns it with every row. LogInc, LogBy and the HO flags stay
    ''' unchanged.
    ''' </summary>
    Public Shared Sub SetIsNeedUpdate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String, bolValue As Boolean)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "   LogDate=GETDATE(), " & vbCrLf & _
                           "   IsNeedUpdate=@Value " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' @Value is a Bit, so True is stored as 1 and False as 0, and GetIsNeedUpdate converts
            ' it back to Boolean.
            .Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the numeric tail of the highest traReceive ID that starts with strNewID, or 0 when no
    ''' ID has that prefix. The prefix length is passed separately so LEFT compares exactly that
    ''' many characters.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strNewID As String) As Int32
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim intResult As Int32 = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' The row with the highest suffix is chosen. RIGHT(ID,4) assumes the sequence part
                ' is the last four characters. Example: a highest ID ending in 0042 yields 42.
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ISNULL(RIGHT(ID, 4),'0000') AS ID " & vbCrLf & _
                               "FROM traReceive " & vbCrLf & _
                               "WHERE " & vbCrLf & _
                               "   LEFT(ID,@Length)=@ID " & vbCrLf & _
                               "ORDER BY RIGHT(ID, 4) DESC " & vbCrLf
                ' @ID is sized to exactly the prefix length, so the value is sent whole and
                ' compared with LEFT(ID,@Length) character for character. Example: a prefix of 10
                ' characters gives a 10-character parameter and a 10-character LEFT.
                .Parameters.Add("@ID", SqlDbType.VarChar, strNewID.Length).Value = strNewID
                ' @Length is the same count. Each stored ID is cut to the prefix length before
                ' comparing, so an ID shorter than the prefix can never match.
                .Parameters.Add("@Length", SqlDbType.Int).Value = strNewID.Length
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    ' The four-character tail arrives as a string and is converted to Int32 on
                    ' this assignment. A tail that is not all digits makes the conversion throw
                    ' rather than return a number, and the exception reaches the caller after the
                    ' Finally closes the reader.
                    intResult = !ID
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Returns True when some row other than strID already uses strReceiveNumber, so an edited
    ''' record never collides with itself. Example: saving receive A again with its own number
    ''' returns False; a second receive B using A's number returns True. For a new record, any ID
    ''' not yet in the table works, since no row can match it. Soft-deleted rows still count,
    ''' because IsDeleted is not tested.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strReceiveNumber As String, strID As String) As Boolean
        Dim bolResult As Boolean = False
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM traReceive " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ReceiveNumber=@ReceiveNumber " & vbCrLf & _
                               "   AND ID<>@ID " & vbCrLf
                .Parameters.Add("@ReceiveNumber", SqlDbType.VarChar, 100).Value = strReceiveNumber
                ' Both parameters are VarChar(100), the same widths SaveData uses for
                ' ReceiveNumber and ID, so values that SaveData accepts compare here without being
                ' cut.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then bolResult = True
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Returns the StatusID of one receive, or 0 when the ID does not exist. A caller cannot tell a
    ''' missing row from a row whose StatusID is 0.
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Int32
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim intResult As Int32 = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   StatusID " & vbCrLf & _
                               "FROM traReceive " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    intResult = !StatusID
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Returns the IsNeedUpdate bit that SetIsNeedUpdate writes. A missing ID gives False, the same
    ''' answer as an existing row with the bit cleared.
    ''' </summary>
    Public Shared Function GetIsNeedUpdate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   IsNeedUpdate " & vbCrLf & _
                               "FROM traReceive " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolResult = !IsNeedUpdate
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Returns True only when a row with this ID exists and has IsDeleted=1, as DeleteData sets it.
    ''' A missing ID, including one removed by DeleteDataPure, returns False, so False does not
    ''' prove the row exists. The selected StatusID is never read; only the presence of a row
    ''' counts.
    ''' </summary>
    Public Shared Function IsDeleted(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   StatusID " & vbCrLf & _
                               "FROM traReceive " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf & _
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
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Marks one receive as submitted: status Submit, SubmitBy the current user, SubmitDate now,
    ''' IsPostedHO=0 and IsEditHO=1, so CollectDataForPost picks the change up in both directions.
    ''' From now on ListDataForCalculatePrice includes the row, because it requires a non-empty
    ''' SubmitBy. No check of the current status is made here, so a call on an approved or deleted
    ''' row also succeeds.
    ''' </summary>
    Public Shared Sub Submit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "    LogDate=GETDATE(), " & vbCrLf & _
                           "    StatusID=@StatusID, " & vbCrLf & _
                           "    SubmitBy=@LogBy, " & vbCrLf & _
                           "    SubmitDate=GETDATE(), " & vbCrLf & _
                           "    IsPostedHO=0, " & vbCrLf & _
                           "    IsEditHO=1 " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Submit
            ' The user comes from usUserApp.UserID rather than from an argument, so SubmitBy
            ' always records the value held there at the time of the call.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = usUserApp.UserID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reverts a submit: the status becomes WBTarra and SubmitBy is emptied, which drops the row
    ''' from ListDataForCalculatePrice. SubmitDate keeps its old value, but ListData hides it
    ''' because SubmitBy is now empty. Unlike Submit, the HO flags are not touched, so the revert
    ''' alone does not mark the row for CollectDataForPost.
    ''' </summary>
    Public Shared Sub Unsubmit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "    LogDate=GETDATE(), " & vbCrLf & _
                           "    StatusID=@StatusID, " & vbCrLf & _
                           "    SubmitBy='' " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' Unsubmit always returns the row to WBTarra, whatever status it held before Submit.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.WBTarra
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Approves one receive: the status becomes Approved, and both ApproveL1 and ApprovedBy are set
    ''' to the current user with the current time. ListDataOutstanding, ListDataOutstandingFee, the
    ''' journal listing and the approved-only journal updates all require a non-empty ApprovedBy.
    ''' Setting it also removes the row from ListDataOutstandingApprove. The HO flags and LogInc are
    ''' not changed here.
    ''' </summary>
    Public Shared Sub Approve(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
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
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = usUserApp.UserID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Reverses Approve by emptying ApproveL1 and ApprovedBy and setting the status back to Submit.
    ''' SubmitBy is kept, so the row is again submitted but unapproved. Both approval dates stay in
    ''' place, and ListData shows ApprovedDate as NULL because the name is now empty.
    ''' </summary>
    Public Shared Sub Unapprove(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "    LogDate=GETDATE(), " & vbCrLf & _
                           "    StatusID=@StatusID, " & vbCrLf & _
                           "    ApproveL1='', " & vbCrLf & _
                           "    ApprovedBy='' " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            ' The target status is always Submit, the same value Submit sets, whatever status the
            ' row held just before Approve.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Submit
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the receive has any down payment or payment recorded, tested as
    ''' TotalDownPayment+TotalPayment&gt;0. Example: 0 and 150,000 give True; 0 and 0 give False, as
    ''' does a missing ID. The values come from the last runs of CalculateTotalUsedDownPayment and
    ''' CalculateTotalUsedReceivePayment in the database.
    ''' </summary>
    Public Shared Function IsAlreadyPayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM traReceive " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf & _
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
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Same test on the fee side, TotalDownPaymentFee+TotalPaymentFee&gt;0, fed by the two Fee
    ''' recalculation methods. A receive can be paid on one side and not the other, so this check
    ''' and IsAlreadyPayment answer independently.
    ''' </summary>
    Public Shared Function IsAlreadyPaymentFee(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM traReceive " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf & _
                               "   AND TotalDownPaymentFee+TotalPaymentFee>0 " & vbCrLf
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
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Returns True only for an existing row whose IsPostedGL bit is 1. The bit is written in bulk
    ''' by SetIsPostedGL over a date range, not per receive, and a missing ID gives False.
    ''' </summary>
    Public Shared Function IsPostedGL(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM traReceive " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf & _
                               "   AND IsPostedGL=1  " & vbCrLf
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
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Writes the price-side JournalID of one receive and touches no other column. The range
    ''' overload further down writes the same column for a whole program, company and date range.
    ''' </summary>
    Public Shared Sub UpdateJournalID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String, strJournalID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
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
    ''' Per-receive counterpart for JournalIDFee. JournalID is left as it is, so the price and fee
    ''' journal links are set independently.
    ''' </summary>
    Public Shared Sub UpdateJournalIDFee(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String, strJournalIDFee As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "    JournalIDFee=@JournalIDFee " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "    ID=@ID " & vbCrLf
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            .Parameters.Add("@JournalIDFee", SqlDbType.VarChar, 100).Value = strJournalIDFee
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes TotalDownPayment from scratch. It sums traAccountPayableDet.Amount over details
    ''' that point at this receive and whose header has Modules 'PDP' and is not deleted. Because it
    ''' overwrites rather than adds, calling it twice gives the same result, and deleting the last
    ''' such header brings the total back to 0 through ISNULL. It sees only detail rows visible in
    ''' the caller's transaction when it runs, so it belongs after those rows are written.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedDownPayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Example: details of 300,000 and 200,000 under live 'PDP' headers, plus one of
            ' 100,000 under a deleted header, give TotalDownPayment 500,000. With no matching
            ' details the SUM is NULL, and ISNULL turns it into 0.
            .CommandText = "UPDATE traReceive SET 	" & vbCrLf & _
                           "	TotalDownPayment=	" & vbCrLf & _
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
            ' 'PDP' is compared with traAccountPayable.Modules. Headers with any other value,
            ' including the 'PI' headers that CalculateTotalUsedReceivePayment reads, do not count
            ' toward TotalDownPayment.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "PDP"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes four columns of one receive from traAccountPayableDet rows under live headers
    ''' with Modules 'PI': AllocateDPAmount from DPAmount, TotalPayment from Amount, TotalPaymentPPN
    ''' from PPN and TotalPaymentPPH from PPH. ListDataOutstanding subtracts TotalPayment,
    ''' IsAlreadyPayment tests it, and ListDataForCalculatePrice requires it to be 0. This call
    ''' therefore decides whether a receive still counts as unpaid.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedReceivePayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Each column has its own subquery with the same joins and filters, so all four read
            ' the same detail rows. Example: a single detail with Amount 400,000, DPAmount
            ' 100,000, PPN 40,000 and PPH 8,000 sets the four columns to exactly those values.
            ' With no details, each becomes 0 through ISNULL.
            .CommandText = "UPDATE traReceive SET 	" & vbCrLf & _
                           "	AllocateDPAmount=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.DPAmount),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountPayableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountPayable ARH ON	" & vbCrLf & _
                           "			ARD.APID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.PurchaseID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	), " & vbCrLf & _
                           "	TotalPayment=	" & vbCrLf & _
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
                           "	), " & vbCrLf & _
                           "	TotalPaymentPPN=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.PPN),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountPayableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountPayable ARH ON	" & vbCrLf & _
                           "			ARD.APID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.PurchaseID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	), " & vbCrLf & _
                           "	TotalPaymentPPH=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.PPH),0) TotalPayment		" & vbCrLf & _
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
            ' Apart from the columns written, the Modules value is what separates this method from
            ' the fee variant, which filters on 'FI'.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "PI"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fee-side twin of CalculateTotalUsedDownPayment. TotalDownPaymentFee becomes the sum of
    ''' Amount over live details whose header has Modules 'FDP', or 0 when there are none.
    ''' ListDataOutstandingFee and IsAlreadyPaymentFee read the result.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedDownPaymentFee(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET 	" & vbCrLf & _
                           "	TotalDownPaymentFee=	" & vbCrLf & _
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
            ' 'FDP' keeps fee down payments apart from the 'FI' rows read by
            ' CalculateTotalUsedReceivePaymentFee. The same detail table serves all four
            ' recalculation methods, and only this value tells their rows apart.
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "FDP"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fee-side twin of CalculateTotalUsedReceivePayment. It filters headers on Modules 'FI' and
    ''' writes AllocateDPAmountFee, TotalPaymentFee, TotalPaymentPPNFee and TotalPaymentPPHFee.
    ''' TotalPaymentFee decides whether ListDataForCalculateIncentive still lists the receive, since
    ''' that query requires it to be 0.
    ''' </summary>
    Public Shared Sub CalculateTotalUsedReceivePaymentFee(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET 	" & vbCrLf & _
                           "	AllocateDPAmountFee=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.DPAmount),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountPayableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountPayable ARH ON	" & vbCrLf & _
                           "			ARD.APID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.PurchaseID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	), " & vbCrLf & _
                           "	TotalPaymentFee=	" & vbCrLf & _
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
                           "	), " & vbCrLf & _
                           "	TotalPaymentPPNFee=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.PPN),0) TotalPayment		" & vbCrLf & _
                           "		FROM traAccountPayableDet ARD 	" & vbCrLf & _
                           "		INNER JOIN traAccountPayable ARH ON	" & vbCrLf & _
                           "			ARD.APID=ARH.ID 	" & vbCrLf & _
                           "			AND ARH.Modules=@Modules " & vbCrLf & _
                           "		WHERE 	" & vbCrLf & _
                           "			ARD.PurchaseID=@ID 	" & vbCrLf & _
                           "			AND ARH.IsDeleted=0 	" & vbCrLf & _
                           "	), " & vbCrLf & _
                           "	TotalPaymentPPHFee=	" & vbCrLf & _
                           "	(	" & vbCrLf & _
                           "		SELECT	" & vbCrLf & _
                           "			ISNULL(SUM(ARD.PPH),0) TotalPayment		" & vbCrLf & _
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
            .Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = "FI"
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the data for one receive's printed slip. This covers company and partner names and
    ''' addresses, weights under short aliases such as Brutto and NettoAfter, price and taxes, and
    ''' the creator and approver. The joins are INNER, so a missing status, partner, item or company
    ''' returns an empty table. ReceiveNumber is returned under the alias ID, so the slip's ID
    ''' column shows the receive number, not the row key.
    ''' </summary>
    Public Shared Function PrintSlipTimbangVer00(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Here TotalPPH and GrandTotal fold in the fee-side TotalPPHFee and leave
            ' RoundingManual out, unlike ListData's GrandTotal. Example: TotalDPP 1,000,000,
            ' TotalPPN 110,000, TotalPPH 5,000 and TotalPPHFee 1,000 print TotalPPH 6,000 and
            ' GrandTotal 1,104,000.
            .CommandText = "SELECT " & vbCrLf & _
                           "    MC.Name AS CompanyName, MC.Address AS CompanyAddress, A.ReceiveNumber AS ID, A.CheckInDate, A.CheckOutDate, C.Name AS BPName, C.Address AS BPAddress, A.DONumber, A.SPBNumber, A.ArrivalBrutto AS Brutto, A.ArrivalTarra AS Tarra, " & vbCrLf & _
                           "    A.ArrivalNettoBefore AS NettoBefore, A.ArrivalDeduction AS Deduction, A.ArrivalNettoAfter AS NettoAfter, A.ArrivalDeductionOthers AS DeductionOthers, A.ArrivalFinalWeight AS FinalWeight, A.Remarks, MI.Name AS ItemName, A.SegelNumber, A.DriverName, A.PlatNumber, " & vbCrLf & _
                           "    A.Specification, A.Price, A.PPN, A.PPH, A.TotalDPP AS TotalPrice, A.TotalPPN, A.TotalPPH+A.TotalPPHFee AS TotalPPH, A.TotalDPP+A.TotalPPN-A.TotalPPH-TotalPPHFee AS GrandTotal, A.Remarks, A.CreatedBy, A.ApprovedBy " & vbCrLf & _
                           "FROM traReceive A " & vbCrLf & _
                           "INNER JOIN mstStatus B ON " & vbCrLf & _
                           "    A.StatusID=B.ID " & vbCrLf & _
                           "INNER JOIN mstBusinessPartner C ON " & vbCrLf & _
                           "    A.BPID=C.ID " & vbCrLf & _
                           "INNER JOIN mstItem MI ON " & vbCrLf & _
                           "    A.ItemID=MI.ID " & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "    A.CompanyID=MC.ID " & vbCrLf & _
                           "WHERE A.ID=@ID	" & vbCrLf

            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Returns every traReceiveStatus history row for one receive ID, whether written by
    ''' SaveDataStatus or inserted by SaveDataAllStatus, with no join to the parent receive.
    ''' </summary>
    Public Shared Function ListDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strReceiveID As String) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT " & vbCrLf & _
                           "   A.ID, A.ReceiveID, A.Status, A.StatusBy, A.StatusDate, A.Remarks " & vbCrLf & _
                           "FROM traReceiveStatus A " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   A.ReceiveID=@ReceiveID " & vbCrLf
            .Parameters.Add("@ReceiveID", SqlDbType.VarChar, 100).Value = strReceiveID
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Appends one history row. StatusDate comes from the server clock through GETDATE(), so any
    ''' StatusDate in clsData is not used here, while SaveDataAllStatus keeps it. The caller
    ''' supplies the ID; GetMaxIDStatus gives the last sequence number used for the receive.
    ''' </summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.ReceiveStatus)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO traReceiveStatus " & vbCrLf & _
                           "   (ID, ReceiveID, Status, StatusBy, StatusDate, Remarks) " & vbCrLf & _
                           "VALUES " & vbCrLf & _
                           "   (@ID, @ReceiveID, @Status, @StatusBy, GETDATE(), @Remarks) " & vbCrLf
            ' GetMaxIDStatus reads the last three characters of these IDs back as a number. Keys
            ' for one receive therefore need a three-digit numeric tail for that sequence to keep
            ' working.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ReceiveID", SqlDbType.VarChar, 100).Value = clsData.ReceiveID
            ' @Status is free text of up to 100 characters, not a StatusID, so the history records
            ' whatever label the caller passes.
            .Parameters.Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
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
    ''' Returns the numeric tail of the highest history ID for one receive, or 0 when it has no
    ''' history rows. A caller building the next key adds to this value.
    ''' </summary>
    Public Shared Function GetMaxIDStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strReceiveID As String) As Int32
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim intResult As Int32 = 0
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Rows are sorted on the whole ID text, descending; the last three characters are
                ' then taken and converted to Int32 on assignment. Example: IDs ending in 001 and
                ' 002 for the same receive return 2. When no row exists, the reader is empty and
                ' the result stays 0. The ISNULL fallback applies only to a matching row whose ID
                ' is NULL.
                .CommandText = "SELECT TOP 1 ISNULL(RIGHT(ID,3),'000') AS ID " & vbCrLf & _
                               "FROM traReceiveStatus " & vbCrLf & _
                               "WHERE " & vbCrLf & _
                               "   ReceiveID=@ReceiveID " & vbCrLf & _
                               "ORDER BY ID DESC " & vbCrLf
                .Parameters.Add("@ReceiveID", SqlDbType.VarChar, 100).Value = strReceiveID
            End With
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    intResult = !ID
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return intResult
    End Function

    ''' <summary>
    ''' Removes every history row of one receive in a single statement. Used alone, it leaves the
    ''' traReceive row itself in place.
    ''' </summary>
    Public Shared Sub DeleteDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strReceiveID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE traReceiveStatus " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   ReceiveID=@ReceiveID " & vbCrLf
            .Parameters.Add("@ReceiveID", SqlDbType.VarChar, 100).Value = strReceiveID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns full traReceive rows for one program, company and CheckIn day range as raw columns
    ''' with no joins, including IsPostedHO and IsEditHO. The SyncType picks the extra filter:
    ''' LocationToHO takes rows with IsPostedHO=0, HOToLocation takes rows with IsEditHO=1, and any
    ''' other value adds no flag filter. Soft-deleted rows are included, because IsDeleted is not
    ''' tested.
    ''' </summary>
    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Int32, intCompanyID As Int32, dtmDateFrom As DateTime, dtmDateTo As DateTime, enumSyncType As VO.PostData.SyncType) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT [ID]" & vbCrLf & _
                            "      ,[ProgramID]" & vbCrLf & _
                            "      ,[CompanyID]" & vbCrLf & _
                            "      ,[ReceiveNumber]" & vbCrLf & _
                            "      ,[ReferencesID]" & vbCrLf & _
                            "      ,[BPID]" & vbCrLf & _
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
                            "      ,[PPNFee]" & vbCrLf & _
                            "      ,[PPHFee]" & vbCrLf & _
                            "      ,[Price]" & vbCrLf & _
                            "      ,[Fee]" & vbCrLf & _
                            "      ,[TotalDPP]" & vbCrLf & _
                            "      ,[TotalPPN]" & vbCrLf & _
                            "      ,[TotalPPH]" & vbCrLf & _
                            "      ,[RoundingManual]" & vbCrLf & _
                            "      ,[TotalDPPFee]" & vbCrLf & _
                            "      ,[TotalPPNFee]" & vbCrLf & _
                            "      ,[TotalPPHFee]" & vbCrLf & _
                            "      ,[RoundingManualFee]" & vbCrLf & _
                            "      ,[TotalDownPayment]" & vbCrLf & _
                            "      ,[TotalDownPaymentFee]" & vbCrLf & _
                            "      ,[ArrivalReturn]" & vbCrLf & _
                            "      ,[TotalPayment]" & vbCrLf & _
                            "      ,[TotalPaymentFee]" & vbCrLf & _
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
                            "      ,[JournalIDFee]" & vbCrLf & _
                            "      ,[IsPostedHO]" & vbCrLf & _
                            "      ,[IsEditHO]" & vbCrLf & _
                            "FROM [dbo].[traReceive]" & vbCrLf & _
                            "WHERE " & vbCrLf & _
                            "	ProgramID=@ProgramID " & vbCrLf & _
                            "	AND CompanyID=@CompanyID " & vbCrLf & _
                            "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf
            ' SaveData's update path and Submit leave rows with IsPostedHO=0 and IsEditHO=1. Such
            ' rows qualify in both directions until SetIsPostedHO or SetIsEditHO resets the flags
            ' for the range.
            If enumSyncType = VO.PostData.SyncType.LocationToHO Then
                .CommandText += "	AND IsPostedHO=0 " & vbCrLf
            ElseIf enumSyncType = VO.PostData.SyncType.HOToLocation Then
                .CommandText += "	AND IsEditHO=1 " & vbCrLf
            End If

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts a complete receive row exactly as supplied: audit fields, workflow names and dates,
    ''' payment totals and journal IDs. It does not take GETDATE() and the current user the way
    ''' SaveData does. IsPostedHO and IsEditHO are not in the column list, so the inserted row does
    ''' not receive the flag values that CollectDataForPost returned for its source.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.Receive)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text

            ' The column list is CollectDataForPost's list without IsPostedHO and IsEditHO, so a
            ' row read there can be bound here column for column.
            .CommandText = "INSERT INTO [dbo].[traReceive]" & vbCrLf & _
                           "           ([ID]" & vbCrLf & _
                           "           ,[ProgramID]" & vbCrLf & _
                           "           ,[CompanyID]" & vbCrLf & _
                           "           ,[ReceiveNumber]" & vbCrLf & _
                           "           ,[ReferencesID]" & vbCrLf & _
                           "           ,[BPID]" & vbCrLf & _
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
                           "           ,[PPNFee]" & vbCrLf & _
                           "           ,[PPHFee]" & vbCrLf & _
                           "           ,[Price]" & vbCrLf & _
                           "           ,[Fee]" & vbCrLf & _
                           "           ,[TotalDPP]" & vbCrLf & _
                           "           ,[TotalPPN]" & vbCrLf & _
                           "           ,[TotalPPH]" & vbCrLf & _
                           "           ,[RoundingManual]" & vbCrLf & _
                           "           ,[TotalDPPFee]" & vbCrLf & _
                           "           ,[TotalPPNFee]" & vbCrLf & _
                           "           ,[TotalPPHFee]" & vbCrLf & _
                           "           ,[RoundingManualFee]" & vbCrLf & _
                           "           ,[TotalDownPayment]" & vbCrLf & _
                           "           ,[TotalDownPaymentFee]" & vbCrLf & _
                           "           ,[ArrivalReturn]" & vbCrLf & _
                           "           ,[TotalPayment]" & vbCrLf & _
                           "           ,[TotalPaymentFee]" & vbCrLf & _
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
                           "           ,[JournalIDFee])" & vbCrLf & _
                           "     VALUES" & vbCrLf & _
                           "           (@ID" & vbCrLf & _
                           "           ,@ProgramID" & vbCrLf & _
                           "           ,@CompanyID" & vbCrLf & _
                           "           ,@ReceiveNumber" & vbCrLf & _
                           "           ,@ReferencesID" & vbCrLf & _
                           "           ,@BPID" & vbCrLf & _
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
                           "           ,@PPNFee" & vbCrLf & _
                           "           ,@PPHFee" & vbCrLf & _
                           "           ,@Price" & vbCrLf & _
                           "           ,@Fee" & vbCrLf & _
                           "           ,@TotalDPP" & vbCrLf & _
                           "           ,@TotalPPN" & vbCrLf & _
                           "           ,@TotalPPH" & vbCrLf & _
                           "           ,@RoundingManual" & vbCrLf & _
                           "           ,@TotalDPPFee" & vbCrLf & _
                           "           ,@TotalPPNFee" & vbCrLf & _
                           "           ,@TotalPPHFee" & vbCrLf & _
                           "           ,@RoundingManualFee" & vbCrLf & _
                           "           ,@TotalDownPayment" & vbCrLf & _
                           "           ,@TotalDownPaymentFee" & vbCrLf & _
                           "           ,@ArrivalReturn" & vbCrLf & _
                           "           ,@TotalPayment" & vbCrLf & _
                           "           ,@TotalPaymentFee" & vbCrLf & _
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
                           "           ,@JournalIDFee)" & vbCrLf
            ' Every value, including CreatedDate, LogInc and LogDate, comes from clsData. The
            ' inserted row therefore repeats its source's audit trail instead of starting a new
            ' one.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@ReceiveNumber", SqlDbType.VarChar, 100).Value = clsData.ReceiveNumber
            .Parameters.Add("@ReferencesID", SqlDbType.VarChar, 100).Value = clsData.ReferencesID
            .Parameters.Add("@BPID", SqlDbType.Int).Value = clsData.BPID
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
            .Parameters.Add("@PPNFee", SqlDbType.Decimal).Value = clsData.PPNFee
            .Parameters.Add("@PPHFee", SqlDbType.Decimal).Value = clsData.PPHFee
            .Parameters.Add("@Price", SqlDbType.Decimal).Value = clsData.Price
            .Parameters.Add("@Fee", SqlDbType.Decimal).Value = clsData.Fee
            .Parameters.Add("@TotalDPP", SqlDbType.Decimal).Value = clsData.TotalDPP
            .Parameters.Add("@TotalPPN", SqlDbType.Decimal).Value = clsData.TotalPPN
            .Parameters.Add("@TotalPPH", SqlDbType.Decimal).Value = clsData.TotalPPH
            .Parameters.Add("@RoundingManual", SqlDbType.Decimal).Value = clsData.RoundingManual
            .Parameters.Add("@TotalDPPFee", SqlDbType.Decimal).Value = clsData.TotalDPPFee
            .Parameters.Add("@TotalPPNFee", SqlDbType.Decimal).Value = clsData.TotalPPNFee
            .Parameters.Add("@TotalPPHFee", SqlDbType.Decimal).Value = clsData.TotalPPHFee
            .Parameters.Add("@RoundingManualFee", SqlDbType.Decimal).Value = clsData.RoundingManualFee
            .Parameters.Add("@TotalDownPayment", SqlDbType.Decimal).Value = clsData.TotalDownPayment
            .Parameters.Add("@TotalDownPaymentFee", SqlDbType.Decimal).Value = clsData.TotalDownPaymentFee
            .Parameters.Add("@ArrivalReturn", SqlDbType.Decimal).Value = clsData.ArrivalReturn
            .Parameters.Add("@TotalPayment", SqlDbType.Decimal).Value = clsData.TotalPayment
            .Parameters.Add("@TotalPaymentFee", SqlDbType.Decimal).Value = clsData.TotalPaymentFee
            .Parameters.Add("@TotalReturn", SqlDbType.Decimal).Value = clsData.TotalReturn
            .Parameters.Add("@Tolerance", SqlDbType.Decimal).Value = clsData.Tolerance
            .Parameters.Add("@IsPostedGL", SqlDbType.Bit).Value = clsData.IsPostedGL
            .Parameters.Add("@PostedBy", SqlDbType.VarChar, 20).Value = clsData.PostedBy
            .Parameters.Add("@PostedDate", SqlDbType.DateTime).Value = clsData.PostedDate
            .Parameters.Add("@IsDeleted", SqlDbType.Bit).Value = clsData.IsDeleted
            .Parameters.Add("@IsNeedUpdate", SqlDbType.Bit).Value = clsData.IsNeedUpdate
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
            .Parameters.Add("@JournalID", SqlDbType.VarChar, 100).Value = clsData.JournalID
            .Parameters.Add("@JournalIDFee", SqlDbType.VarChar, 100).Value = clsData.JournalIDFee
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Physically deletes every traReceive row in the program, company and CheckIn day range whose
    ''' IsEditHO is 0. Rows with IsEditHO=1, which SaveData's update and Submit set, are kept.
    ''' Status history rows are not deleted. A caller can then insert unedited rows for the range
    ''' again with SaveDataAll, while the edited ones stay.
    ''' </summary>
    Public Shared Sub DeleteDataAllIsNotEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Int32, intCompanyID As Int32, dtmDateFrom As DateTime, dtmDateTo As DateTime)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "DELETE traReceive " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	IsEditHO=0 " & vbCrLf & _
                           "	AND ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo" & vbCrLf
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            ' DateTo is widened to the end of its day, as in the listing methods. DateFrom keeps
            ' its time, so rows checked in earlier on the first day are not deleted.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only for an existing row with IsEditHO=1; a missing ID gives False.
    ''' </summary>
    Public Shared Function IsEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String) As Boolean
        Dim sqlCmd As New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolResult As Boolean = False
        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                .CommandText = "SELECT TOP 1 " & vbCrLf & _
                               "   ID " & vbCrLf & _
                               "FROM traReceive " & vbCrLf & _
                               "WHERE  " & vbCrLf & _
                               "   ID=@ID " & vbCrLf & _
                               "   AND IsEditHO=1 " & vbCrLf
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
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try
        Return bolResult
    End Function

    ''' <summary>
    ''' Returns the traReceiveStatus rows whose parent receive matches the program, company and
    ''' CheckIn day range. The same SyncType rule as CollectDataForPost is applied to the parent's
    ''' flags, so the history returned belongs to the receives CollectDataForPost returns for the
    ''' same arguments. Because the join is INNER, history rows without a parent receive are never
    ''' returned.
    ''' </summary>
    Public Shared Function CollectDataStatusForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Int32, intCompanyID As Int32, dtmDateFrom As DateTime, dtmDateTo As DateTime, enumSyncType As VO.PostData.SyncType) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "SELECT A.ID" & vbCrLf & _
                            "      ,A.ReceiveID" & vbCrLf & _
                            "      ,A.Status" & vbCrLf & _
                            "      ,A.StatusBy" & vbCrLf & _
                            "      ,A.StatusDate" & vbCrLf & _
                            "      ,A.Remarks" & vbCrLf & _
                            "FROM traReceiveStatus A " & vbCrLf & _
                            "INNER JOIN traReceive B ON " & vbCrLf & _
                            "	A.ReceiveID=B.ID " & vbCrLf & _
                            "WHERE " & vbCrLf & _
                            "	B.ProgramID=@ProgramID " & vbCrLf & _
                            "	AND B.CompanyID=@CompanyID " & vbCrLf & _
                            "	AND B.CheckInDate>=@DateFrom AND B.CheckInDate<=@DateTo" & vbCrLf
            ' The flag tests are on the parent B. A history row added later to a receive that has
            ' already been posted is not collected by LocationToHO until the parent's IsPostedHO
            ' is 0 again.
            If enumSyncType = VO.PostData.SyncType.LocationToHO Then
                .CommandText += "	AND B.IsPostedHO=0 " & vbCrLf
            ElseIf enumSyncType = VO.PostData.SyncType.HOToLocation Then
                .CommandText += "	AND B.IsEditHO=1 " & vbCrLf
            End If
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts a history row with the StatusDate carried in clsData instead of the server time
    ''' SaveDataStatus uses, so the stored date is the caller's value.
    ''' </summary>
    Public Shared Sub SaveDataAllStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.ReceiveStatus)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "INSERT INTO traReceiveStatus " & vbCrLf & _
                           "   (ID, ReceiveID, Status, StatusBy, StatusDate, Remarks) " & vbCrLf & _
                           "VALUES " & vbCrLf & _
                           "   (@ID, @ReceiveID, @Status, @StatusBy, @StatusDate, @Remarks) " & vbCrLf

            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@ReceiveID", SqlDbType.VarChar, 100).Value = clsData.ReceiveID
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
    ''' Sets IsPostedHO for a single receive and leaves IsEditHO, LogDate and LogInc untouched. The
    ''' overload below does the same for a whole range.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strID As String, bolValue As Boolean)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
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

    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Int32, intCompanyID As Int32, dtmDateFrom As DateTime, dtmDateTo As DateTime, bolValue As Boolean)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "   IsPostedHO=@Value " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	IsPostedHO<>@Value " & vbCrLf & _
                           "	AND ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            ' The date bounds are built exactly as in CollectDataForPost, so identical arguments
            ' cover the same check-in range that was collected.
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
    ''' Range counterpart for IsEditHO, with the same skip-if-equal test. Setting False makes the
    ''' rows eligible again for DeleteDataAllIsNotEditHO and drops them from HOToLocation
    ''' collections; setting True does the opposite.
    ''' </summary>
    Public Shared Sub SetIsEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Int32, intCompanyID As Int32, dtmDateFrom As DateTime, dtmDateTo As DateTime, bolValue As Boolean)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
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

    ''' <summary>
    ''' Summarizes approved receives not yet posted to GL into one row per CheckIn calendar day and
    ''' item account (MI.CoAIDReceive), for one program and company. Each row sums the price-side
    ''' and fee-side totals and payments. The account name comes through a LEFT JOIN, so an item
    ''' whose account row is missing still produces a row, with an empty CoANameReceive.
    ''' </summary>
    Public Shared Function ListDataOutstandingGenerateJournalVer00(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Int32, intCompanyID As Int32, dtmDateFrom As DateTime, dtmDateTo As DateTime) As DataTable
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' CONVERT(DATE, ...) drops the time, so every receive on the same day with the same
            ' account collapses into one row. Example: two approved receives checked in at 08:00
            ' and 15:30 on one day, with TotalDPP 1,000,000 and 500,000, give a single row with
            ' TotalDPP 1,500,000. A third receive that day with another account gives its own row.
            .CommandText = "SELECT " & vbCrLf & _
                           "	A.ProgramID, MP.Name AS ProgramName, A.CompanyID, MC.Name AS CompanyName, CONVERT(DATE,A.CheckInDate) AS TransactionDate, " & vbCrLf & _
                           "   SUM(A.TotalDPP) AS TotalDPP, SUM(A.TotalPPN) AS TotalPPN, SUM(A.TotalPPH) AS TotalPPH, SUM(A.RoundingManual) AS RoundingManual, " & vbCrLf & _
                           "   SUM(A.TotalDPPFee) AS TotalDPPFee, SUM(A.TotalPPNFee) AS TotalPPNFee, SUM(A.TotalPPHFee) AS TotalPPHFee, SUM(A.RoundingManualFee) AS RoundingManualFee,  " & vbCrLf & _
                           "   SUM(A.TotalDownPayment) AS TotalDownPayment, SUM(A.TotalDownPaymentFee) AS TotalDownPaymentFee, SUM(A.TotalPayment) AS TotalPayment, " & vbCrLf & _
                           "   SUM(A.TotalPaymentFee) AS TotalPaymentFee, MI.CoAIDReceive, ISNULL(COA.Name,'') AS CoANameReceive " & vbCrLf & _
                           "FROM traReceive A" & vbCrLf & _
                           "INNER JOIN mstCompany MC ON " & vbCrLf & _
                           "   A.CompanyID=MC.ID " & vbCrLf & _
                           "INNER JOIN mstProgram MP ON " & vbCrLf & _
                           "   A.ProgramID=MP.ID " & vbCrLf & _
                           "INNER JOIN mstItem MI ON " & vbCrLf & _
                           "   A.ItemID=MI.ID " & vbCrLf & _
                           "LEFT JOIN mstChartOfAccount COA ON " & vbCrLf & _
                           "   MI.CoAIDReceive=COA.ID " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "   A.ProgramID=@ProgramID " & vbCrLf & _
                           "   And A.CompanyID=@CompanyID " & vbCrLf & _
                           "   And A.IsPostedGL=0 " & vbCrLf & _
                           "   And A.ApprovedBy<>'' " & vbCrLf & _
                           "   AND A.CheckInDate>=@DateFrom AND A.CheckInDate<=@DateTo " & vbCrLf & _
                           "GROUP BY " & vbCrLf & _
                           "	A.ProgramID, MP.Name, A.CompanyID, MC.Name, CONVERT(DATE,A.CheckInDate), MI.CoAIDReceive, COA.Name " & vbCrLf

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Sets IsPostedGL, PostedBy and PostedDate over a program, company and day range, touching
    ''' only rows whose IsPostedGL differs from the new value. When posting, only approved rows
    ''' change, the same approval and not-yet-posted filter the journal listing uses. When
    ''' unposting, every posted row in the range is reset, whether or not it is still approved.
    ''' </summary>
    Public Shared Sub SetIsPostedGL(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, _
                                    intProgramID As Int32, intCompanyID As Int32, _
                                    dtmDateFrom As DateTime, dtmDateTo As DateTime, _
                                    bolIsPostedGL As Boolean, strPostedBy As String, dtmPostedDate As DateTime)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "   IsPostedGL=@IsPostedGL, " & vbCrLf & _
                           "   PostedBy=@PostedBy, " & vbCrLf & _
                           "   PostedDate=@PostedDate " & vbCrLf & _
                           "WHERE " & vbCrLf & _
                           "	IsPostedGL<>@IsPostedGL " & vbCrLf & _
                           "	AND ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf

            ' The ApprovedBy clause is appended only for True. Example: a range with one approved
            ' unposted row and one unapproved row marks only the first as posted. A later call
            ' with False resets only rows that are currently posted.
            If bolIsPostedGL = True Then
                .CommandText += "   AND ApprovedBy<>'' "
            End If

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' Unlike the listing methods, DateFrom is cut to midnight here, so a DateFrom carrying
            ' 08:00 still covers the whole first day. The journal listing, given the same 08:00
            ' DateFrom, would leave out receives checked in before 08:00.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            .Parameters.Add("@IsPostedGL", SqlDbType.Bit).Value = bolIsPostedGL
            .Parameters.Add("@PostedBy", SqlDbType.VarChar, 20).Value = strPostedBy
            .Parameters.Add("@PostedDate", SqlDbType.DateTime).Value = dtmPostedDate
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes one JournalID to receives in the program, company and day range, with DateFrom cut to
    ''' midnight as in SetIsPostedGL. Unlike SetIsPostedGL, there is no test on the current value,
    ''' so rows that already hold a JournalID are overwritten.
    ''' </summary>
    Public Shared Sub UpdateJournalID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Int32, intCompanyID As Int32, dtmDateFrom As DateTime, dtmDateTo As DateTime, strJournalID As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "    JournalID=@JournalID " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "	ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf


            ' A non-empty JournalID is written only to approved rows, while an empty or blank one
            ' is written to every row in the range, approved or not. Example: with one approved
            ' and one unapproved receive in range, 'J1' links only the approved one, while ''
            ' clears both.
            If strJournalID.Trim <> "" Then
                .CommandText += "	AND ApprovedBy<>'' " & vbCrLf
            End If

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            .Parameters.Add("@JournalID", SqlDbType.VarChar, 100).Value = strJournalID
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Fee-side range update, but the ApprovedBy condition is always present. Even an empty
    ''' JournalIDFee is written only to approved rows, and unapproved rows in the range keep
    ''' whatever JournalIDFee they had.
    ''' </summary>
    Public Shared Sub UpdateJournalIDFee(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Int32, intCompanyID As Int32, dtmDateFrom As DateTime, dtmDateTo As DateTime, strJournalIDFee As String)
        Dim sqlCmd As New SqlCommand
        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The approved-only filter sits in the fixed text rather than being appended, so no
            ' argument value changes which rows this statement can reach beyond the program,
            ' company and dates.
            .CommandText = "UPDATE traReceive SET " & vbCrLf & _
                           "    JournalIDFee=@JournalIDFee " & vbCrLf & _
                           "WHERE   " & vbCrLf & _
                           "	ApprovedBy<>'' " & vbCrLf & _
                           "	AND ProgramID=@ProgramID " & vbCrLf & _
                           "	AND CompanyID=@CompanyID " & vbCrLf & _
                           "	AND CheckInDate>=@DateFrom AND CheckInDate<=@DateTo " & vbCrLf

            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
            .Parameters.Add("@JournalIDFee", SqlDbType.VarChar, 100).Value = strJournalIDFee
        End With
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
End Namespace
