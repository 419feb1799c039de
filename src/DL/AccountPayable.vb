Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' Data access for traAccountPayable, traAccountPayableDet, traAccountPayableStatus and the
''' down payments a payable uses (traARAPDP). Every method runs on the caller's connection and
''' transaction. Date ranges cover whole days: the end date runs to 23:59:59.
''' </summary>
Public Class AccountPayable

    ''' <summary>
    ''' Amount owed on a document aliased A: DPP plus PPN, less PPH, plus manual rounding. E.g. 1000
    ''' + 110 - 20 + 0.5 gives 1090.5. It is spliced into queries as text, so each query using it
    ''' must alias a table with these four columns as A; ListDataDetailReceiveWithOutstanding
    ''' applies it to traReceive.
    ''' </summary>
    Private Const Outstanding As String = "A.TotalDPP+A.TotalPPN-A.TotalPPH+A.RoundingManual"

    ''' <summary>
    ''' Base of the overloads below: a text command bound to the caller's connection and
    ''' transaction, with no parameters yet.
    ''' </summary>
    Private Shared Function NewCommand(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strSQL As String) As SqlCommand
        Dim cmd As New SqlCommand
        With cmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            .CommandText = strSQL
        End With
        Return cmd
    End Function

    Private Shared Function NewCommand(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strSQL As String, ByVal strID As String) As SqlCommand
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, strSQL)
        cmd.Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        Return cmd
    End Function

    Private Shared Function NewCommand(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strSQL As String, ByVal intProgramID As Integer,
                                       ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As SqlCommand
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, strSQL)
        With cmd.Parameters
            .Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            ' The time of dtmDateFrom is dropped and dtmDateTo moves to the last second of its
            ' day: a from value at 09:00 becomes 00:00, and a to value at 14:30 becomes 23:59:59
            ' of the same day.
            .Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            .Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With
        Return cmd
    End Function

    ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
    Private Shared Function ReadFirst(ByRef sqlCon As SqlConnection, ByVal cmd As SqlCommand) As Object
        ' Runs with a 300-second timeout; the Using closes the reader even when the early Return
        ' leaves the block, before the caller sends its next command on the connection.
        Using sdr As SqlDataReader = SQL.ExecuteReader(sqlCon, cmd, 300)
            If sdr.Read() Then Return sdr.Item(0)
        End Using
        ' Reached only when the query gave no row.
        Return Nothing
    End Function

    ''' <summary>
    ''' strColumn goes into the query text, not into a parameter; the callers pass the fixed names
    ''' IsDeleted, IsPostedGL and IsEditHO.
    ''' </summary>
    Private Shared Function ReadFlag(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strColumn As String, ByVal strID As String) As Boolean
        Dim objValue As Object = ReadFirst(sqlCon, NewCommand(sqlCon, sqlTrans, "SELECT TOP 1 " & strColumn & " FROM traAccountPayable WHERE ID=@ID", strID))
        ' No row reads as False, so a missing payable looks not deleted, not posted and not
        ' edited.
        Return objValue IsNot Nothing AndAlso CBool(objValue)
    End Function

    ''' <summary>
    ''' Both INNER JOINs drop a payable whose StatusID or BPID has no master row. GrandTotal is the
    ''' Outstanding expression, and rows come ordered by APDate, then ID.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                    ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal intStatusID As Integer, ByVal strModules As String) As DataTable
        ' A status of 0 lists every status; the module always filters.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "SELECT " & vbCrLf &
            "    A.ID, A.ProgramID, A.CompanyID, A.APNumber, A.APDate, A.BPID, C.Code AS BPCode, C.Name AS BPName, A.CoAIDOfOutgoingPayment, A.Modules, " & vbCrLf &
            "    A.ReferencesNumber, A.TotalDPP, A.TotalPPN, A.TotalPPH, A.RoundingManual, " & Outstanding & " AS GrandTotal, A.IsDP, A.DPAmount, A.TotalAmountUsed, " & vbCrLf &
            "    A.TaxInvoiceNumber, A.PaymentDate, A.Remarks, A.StatusID, B.Name AS StatusInfo, A.SubmitBy, A.ApprovedBy, A.JournalID, A.IsPostedGL, A.IsDeleted, " & vbCrLf &
            "    A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc " & vbCrLf &
            "FROM traAccountPayable A " & vbCrLf &
            "INNER JOIN mstStatus B ON A.StatusID=B.ID " & vbCrLf &
            "INNER JOIN mstBusinessPartner C ON A.BPID=C.ID " & vbCrLf &
            "WHERE A.ProgramID=@ProgramID AND A.CompanyID=@CompanyID AND A.APDate>=@DateFrom AND A.APDate<=@DateTo " & vbCrLf &
            "    AND A.Modules=@Modules AND (@StatusID=0 OR A.StatusID=@StatusID) " & vbCrLf &
            "ORDER BY A.APDate, A.ID ", intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        ' Added after the range overload because the query names @Modules and @StatusID beyond the
        ' four range parameters.
        cmd.Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = strModules
        cmd.Parameters.Add("@StatusID", SqlDbType.Int).Value = intStatusID
        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>The highest four-digit sequence under the prefix, 0 when there is none.</summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strPrefix As String) As Integer
        ' LEFT(ID,@Length)=@ID matches IDs that start with the prefix, here carried in @ID; the
        ' highest such ID by text order gives its last four characters. E.g. IDs under the prefix
        ' ending 0007 and 0012 return 12.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, "SELECT TOP 1 RIGHT(ID,4) AS ID FROM traAccountPayable WHERE LEFT(ID,@Length)=@ID ORDER BY ID DESC", strPrefix)
        ' The prefix length is bound as a parameter, so LEFT cuts exactly that many characters.
        cmd.Parameters.Add("@Length", SqlDbType.Int).Value = strPrefix.Length
        ' A missing row becomes 0 through If; CInt turns text such as 0012 into 12.
        Return CInt(If(ReadFirst(sqlCon, cmd), 0))
    End Function

    ''' <summary>The highest three-digit status sequence of the payable, 0 when there is none.</summary>
    Public Shared Function GetMaxIDStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strAPID As String) As Integer
        ' Status row IDs end in a three-digit sequence per payable; e.g. rows ending 001 and 002
        ' return 2, and no rows return 0.
        Return CInt(If(ReadFirst(sqlCon, NewCommand(sqlCon, sqlTrans, "SELECT TOP 1 RIGHT(ID,3) AS ID FROM traAccountPayableStatus WHERE APID=@ID ORDER BY ID DESC", strAPID)), 0))
    End Function

    ''' <summary>0 for an ID that has no row, as for a new payable.</summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Integer
        ' Deleted payables keep their row, so they return their stored status rather than 0.
        Return CInt(If(ReadFirst(sqlCon, NewCommand(sqlCon, sqlTrans, "SELECT TOP 1 StatusID FROM traAccountPayable WHERE ID=@ID", strID)), 0))
    End Function

    Public Shared Function IsDeleted(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Return ReadFlag(sqlCon, sqlTrans, "IsDeleted", strID)
    End Function

    Public Shared Function IsPostedGL(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Return ReadFlag(sqlCon, sqlTrans, "IsPostedGL", strID)
    End Function

    Public Shared Function IsEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As Boolean
        Return ReadFlag(sqlCon, sqlTrans, "IsEditHO", strID)
    End Function

    ''' <summary>Whether another payable (not strID) has the number.</summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strAPNumber As String, ByVal strID As String) As Boolean
        ' ID<>@ID lets a payable keep its own number when edited; deleted payables are not
        ' filtered out, so their numbers still count as taken.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, "SELECT TOP 1 ID FROM traAccountPayable WHERE APNumber=@APNumber AND ID<>@ID", strID)
        cmd.Parameters.Add("@APNumber", SqlDbType.VarChar, 100).Value = strAPNumber
        Return ReadFirst(sqlCon, cmd) IsNot Nothing
    End Function

    ''' <summary>The header with its detail and down payments; an empty VO when no row has the ID.</summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String) As VO.AccountPayable
        Dim clsData As New VO.AccountPayable
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "SELECT TOP 1 A.ID, A.ProgramID, A.CompanyID, A.APNumber, A.APDate, A.BPID, A.CoAIDOfOutgoingPayment, A.Modules, A.ReferencesNumber, A.TotalDPP, A.TotalPPN, " &
            "A.TotalPPH, A.RoundingManual, A.IsDP, A.DPAmount, A.TaxInvoiceNumber, A.PaymentDate, A.Remarks, A.StatusID, A.SubmitBy, A.SubmitDate, A.ApprovedBy, " &
            "A.ApprovedDate, A.JournalID, A.IsPostedGL, A.IsDeleted, A.LogBy, A.LogDate FROM traAccountPayable A WHERE A.ID=@ID", strID)
        Using sdr As SqlDataReader = SQL.ExecuteReader(sqlCon, cmd, 300)
            ' Returns before the detail and down-payment queries, so an unknown ID runs one query
            ' only.
            If Not sdr.Read() Then Return clsData
            ' Fields are read by column name, so each name here must stay in the SELECT list
            ' above.
            clsData.ID = sdr.Item("ID")
            clsData.ProgramID = sdr.Item("ProgramID")
            clsData.CompanyID = sdr.Item("CompanyID")
            clsData.APNumber = sdr.Item("APNumber")
            clsData.APDate = sdr.Item("APDate")
            clsData.BPID = sdr.Item("BPID")
            clsData.CoAIDOfOutgoingPayment = sdr.Item("CoAIDOfOutgoingPayment")
            clsData.Modules = sdr.Item("Modules")
            clsData.ReferencesNumber = sdr.Item("ReferencesNumber")
            clsData.TotalDPP = sdr.Item("TotalDPP")
            clsData.TotalPPN = sdr.Item("TotalPPN")
            clsData.TotalPPH = sdr.Item("TotalPPH")
            clsData.RoundingManual = sdr.Item("RoundingManual")
            clsData.IsDP = sdr.Item("IsDP")
            clsData.DPAmount = sdr.Item("DPAmount")
            clsData.TaxInvoiceNumber = sdr.Item("TaxInvoiceNumber")
            clsData.PaymentDate = sdr.Item("PaymentDate")
            clsData.Remarks = sdr.Item("Remarks")
            clsData.StatusID = sdr.Item("StatusID")
            clsData.SubmitBy = sdr.Item("SubmitBy")
            clsData.SubmitDate = sdr.Item("SubmitDate")
            clsData.ApprovedBy = sdr.Item("ApprovedBy")
            clsData.ApprovedDate = sdr.Item("ApprovedDate")
            clsData.JournalID = sdr.Item("JournalID")
            clsData.IsPostedGL = sdr.Item("IsPostedGL")
            clsData.IsDeleted = sdr.Item("IsDeleted")
            clsData.LogBy = sdr.Item("LogBy")
            clsData.LogDate = sdr.Item("LogDate")
        End Using
        ' Runs after the Using has closed the reader, so the connection can take the next query;
        ' the header's Modules decides whether the lines join deliveries or receipts.
        For Each dr As DataRow In ListDataDetail(sqlCon, sqlTrans, strID, clsData.Modules).Rows
            clsData.Detail.Add(New VO.AccountPayableDet With {.ID = dr("ID"), .APID = dr("APID"), .PurchaseID = dr("PurchaseID"), .Amount = dr("Amount"),
                                                              .PPN = dr("PPN"), .PPH = dr("PPH"), .DPAmount = dr("DPAmount"), .Remarks = dr("Remarks")})
        Next
        ' Down-payment lines are read with the payable's own ID as their ParentID.
        For Each dr As DataRow In ListDataDP(sqlCon, sqlTrans, strID).Rows
            clsData.DPItem.Add(New VO.ARAPDP With {.ID = dr("ID"), .ParentID = dr("ParentID"), .DPID = dr("DPID"), .DPAmount = dr("DPAmount")})
        Next
        Return clsData
    End Function

    Private Shared Sub AddHeaderParameters(ByVal cmd As SqlCommand, ByVal clsData As VO.AccountPayable)
        With cmd.Parameters
            .Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Add("@APNumber", SqlDbType.VarChar, 100).Value = clsData.APNumber
            .Add("@APDate", SqlDbType.DateTime).Value = clsData.APDate
            .Add("@BPID", SqlDbType.Int).Value = clsData.BPID
            .Add("@CoAIDOfOutgoingPayment", SqlDbType.Int).Value = clsData.CoAIDOfOutgoingPayment
            .Add("@Modules", SqlDbType.VarChar, 250).Value = clsData.Modules
            .Add("@ReferencesNumber", SqlDbType.VarChar, 100).Value = clsData.ReferencesNumber
            .Add("@TotalDPP", SqlDbType.Decimal).Value = clsData.TotalDPP
            .Add("@TotalPPN", SqlDbType.Decimal).Value = clsData.TotalPPN
            .Add("@TotalPPH", SqlDbType.Decimal).Value = clsData.TotalPPH
            .Add("@RoundingManual", SqlDbType.Decimal).Value = clsData.RoundingManual
            .Add("@IsDP", SqlDbType.Bit).Value = clsData.IsDP
            .Add("@DPAmount", SqlDbType.Decimal).Value = clsData.DPAmount
            .Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            .Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With
    End Sub

    ''' <summary>
    ''' A new row takes @LogBy as CreatedBy and LogBy and starts as a draft; an edit keeps the
    ''' status and counts up LogInc.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.AccountPayable)
        Dim strSQL As String
        If bolNew Then
            ' The literal 3 is the draft status that Unsubmit also returns to, so whatever
            ' StatusID a new payable carries is not stored.
            strSQL = "INSERT INTO traAccountPayable " & vbCrLf &
                "    (ID, ProgramID, CompanyID, APNumber, APDate, BPID, CoAIDOfOutgoingPayment, Modules, ReferencesNumber, TotalDPP, TotalPPN, TotalPPH, " & vbCrLf &
                "     RoundingManual, IsDP, DPAmount, Remarks, StatusID, CreatedBy, CreatedDate, LogBy, LogDate) " & vbCrLf &
                "VALUES " & vbCrLf &
                "    (@ID, @ProgramID, @CompanyID, @APNumber, @APDate, @BPID, @CoAIDOfOutgoingPayment, @Modules, @ReferencesNumber, @TotalDPP, @TotalPPN, @TotalPPH, " & vbCrLf &
                "     @RoundingManual, @IsDP, @DPAmount, @Remarks, 3, @LogBy, GETDATE(), @LogBy, GETDATE()) " & vbCrLf
        Else
            ' ProgramID, CompanyID, StatusID, the creation values and the workflow columns are
            ' left as they are; LogInc counts the edits.
            strSQL = "UPDATE traAccountPayable SET " & vbCrLf &
                "    APNumber=@APNumber, APDate=@APDate, BPID=@BPID, CoAIDOfOutgoingPayment=@CoAIDOfOutgoingPayment, Modules=@Modules, " & vbCrLf &
                "    ReferencesNumber=@ReferencesNumber, TotalDPP=@TotalDPP, TotalPPN=@TotalPPN, TotalPPH=@TotalPPH, RoundingManual=@RoundingManual, " & vbCrLf &
                "    IsDP=@IsDP, DPAmount=@DPAmount, Remarks=@Remarks, LogInc=LogInc+1, LogBy=@LogBy, LogDate=GETDATE() " & vbCrLf &
                "WHERE ID=@ID " & vbCrLf
        End If
        ' One command builder and one parameter set serve both the INSERT and the UPDATE; only the
        ' text differs.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, strSQL)
        AddHeaderParameters(cmd, clsData)
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' Inserts the header as it came from the other server, with its status, dates and audit
    ''' values.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.AccountPayable)
        ' Unlike SaveData, every column, LogInc and CreatedBy included, is taken from clsData, so
        ' the inserted row matches its source.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "INSERT INTO traAccountPayable " & vbCrLf &
            "    (ID, ProgramID, CompanyID, APNumber, APDate, BPID, CoAIDOfOutgoingPayment, Modules, ReferencesNumber, TotalDPP, TotalPPN, TotalPPH, " & vbCrLf &
            "     RoundingManual, IsDP, DPAmount, Remarks, StatusID, TaxInvoiceNumber, PaymentDate, SubmitBy, SubmitDate, ApprovedBy, ApprovedDate, JournalID, " & vbCrLf &
            "     IsPostedGL, IsDeleted, CreatedBy, CreatedDate, LogBy, LogDate, LogInc) " & vbCrLf &
            "VALUES " & vbCrLf &
            "    (@ID, @ProgramID, @CompanyID, @APNumber, @APDate, @BPID, @CoAIDOfOutgoingPayment, @Modules, @ReferencesNumber, @TotalDPP, @TotalPPN, @TotalPPH, " & vbCrLf &
            "     @RoundingManual, @IsDP, @DPAmount, @Remarks, @StatusID, @TaxInvoiceNumber, @PaymentDate, @SubmitBy, @SubmitDate, @ApprovedBy, @ApprovedDate, @JournalID, " & vbCrLf &
            "     @IsPostedGL, @IsDeleted, @CreatedBy, @CreatedDate, @LogBy, @LogDate, @LogInc) " & vbCrLf)
        ' @ID through @LogBy come from the shared helper and the rest are added here; a name added
        ' twice would make the command fail.
        AddHeaderParameters(cmd, clsData)
        With cmd.Parameters
            ' The columns that only a full copy carries: tax invoice, payment, submission,
            ' approval, journal, flags and creation values.
            .Add("@TaxInvoiceNumber", SqlDbType.VarChar, 100).Value = clsData.TaxInvoiceNumber
            .Add("@PaymentDate", SqlDbType.DateTime).Value = clsData.PaymentDate
            .Add("@SubmitBy", SqlDbType.VarChar, 20).Value = clsData.SubmitBy
            .Add("@SubmitDate", SqlDbType.DateTime).Value = clsData.SubmitDate
            .Add("@ApprovedBy", SqlDbType.VarChar, 20).Value = clsData.ApprovedBy
            .Add("@ApprovedDate", SqlDbType.DateTime).Value = clsData.ApprovedDate
            .Add("@JournalID", SqlDbType.VarChar, 100).Value = clsData.JournalID
            .Add("@IsPostedGL", SqlDbType.Bit).Value = clsData.IsPostedGL
            .Add("@IsDeleted", SqlDbType.Bit).Value = clsData.IsDeleted
            .Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    Public Shared Sub SaveDataDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.AccountPayableDet)
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "INSERT INTO traAccountPayableDet (ID, APID, PurchaseID, Amount, PPN, PPH, DPAmount, Remarks) " & vbCrLf &
            "VALUES (@ID, @APID, @PurchaseID, @Amount, @PPN, @PPH, @DPAmount, @Remarks) ", clsData.ID)
        With cmd.Parameters
            .Add("@APID", SqlDbType.VarChar, 100).Value = clsData.APID
            .Add("@PurchaseID", SqlDbType.VarChar, 100).Value = clsData.PurchaseID
            .Add("@Amount", SqlDbType.Decimal).Value = clsData.Amount
            .Add("@PPN", SqlDbType.Decimal).Value = clsData.PPN
            .Add("@PPH", SqlDbType.Decimal).Value = clsData.PPH
            .Add("@DPAmount", SqlDbType.Decimal).Value = clsData.DPAmount
            .Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>The history row is dated by the server clock.</summary>
    Public Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.AccountPayableStatus)
        SaveStatusRow(sqlCon, sqlTrans, clsData, "GETDATE()")
    End Sub

    ''' <summary>The history row keeps the StatusDate it came with from the other server.</summary>
    Public Shared Sub SaveDataAllStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.AccountPayableStatus)
        SaveStatusRow(sqlCon, sqlTrans, clsData, "@StatusDate")
    End Sub

    ''' <summary>
    ''' strStatusDate is query text, either the server date function or the parameter name, so the
    ''' two public methods differ only in where the date comes from.
    ''' </summary>
    Private Shared Sub SaveStatusRow(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.AccountPayableStatus, ByVal strStatusDate As String)
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "INSERT INTO traAccountPayableStatus (ID, APID, Status, StatusBy, StatusDate, Remarks) " & vbCrLf &
            "VALUES (@ID, @APID, @Status, @StatusBy, " & strStatusDate & ", @Remarks) ", clsData.ID)
        ' @ID, the history row's own key, is already bound by the overload.
        With cmd.Parameters
            .Add("@APID", SqlDbType.VarChar, 100).Value = clsData.APID
            .Add("@Status", SqlDbType.VarChar, 100).Value = clsData.Status
            .Add("@StatusBy", SqlDbType.VarChar, 20).Value = clsData.StatusBy
            .Add("@StatusDate", SqlDbType.DateTime).Value = clsData.StatusDate
            .Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    Private Shared Sub Execute(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strSQL As String, ByVal strID As String)
        SQL.ExecuteNonQuery(NewCommand(sqlCon, sqlTrans, strSQL, strID), sqlTrans)
    End Sub

    ''' <summary>Soft delete: the row stays, marked deleted.</summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        ' Detail, history and down-payment lines stay; DL.ARAP.CalculateAPTotalAmountUsed leaves
        ' out the lines of payables marked here whenever it next runs.
        Execute(sqlCon, sqlTrans, "UPDATE traAccountPayable SET IsDeleted=1, LogDate=GETDATE() WHERE ID=@ID", strID)
    End Sub

    Public Shared Sub DeleteDataPure(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        ' Removes the header row alone; the detail, history and down-payment lines go through
        ' their own methods.
        Execute(sqlCon, sqlTrans, "DELETE FROM traAccountPayable WHERE ID=@ID", strID)
    End Sub

    Public Shared Sub DeleteDataDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strAPID As String)
        Execute(sqlCon, sqlTrans, "DELETE FROM traAccountPayableDet WHERE APID=@ID", strAPID)
    End Sub

    Public Shared Sub DeleteDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strAPID As String)
        ' With the whole history gone, GetMaxIDStatus returns 0 and the status numbering starts
        ' again at 001.
        Execute(sqlCon, sqlTrans, "DELETE FROM traAccountPayableStatus WHERE APID=@ID", strAPID)
    End Sub

    ''' <summary>
    ''' Removes the range's payables that head office has not edited, with their detail and history,
    ''' before they are copied in again.
    ''' </summary>
    Public Shared Sub DeleteDataAllIsNotEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                               ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date)
        ' Each statement runs this subquery again, so the children must go first: once the headers
        ' are gone it would match nothing and their lines would stay.
        Const strHeaders As String = "SELECT ID FROM traAccountPayable WHERE IsEditHO=0 AND ProgramID=@ProgramID AND CompanyID=@CompanyID AND APDate>=@DateFrom AND APDate<=@DateTo"
        For Each strSQL In {"DELETE FROM traAccountPayableDet WHERE APID IN (" & strHeaders & ")",
                            "DELETE FROM traAccountPayableStatus WHERE APID IN (" & strHeaders & ")",
                            "DELETE FROM traAccountPayable WHERE ID IN (" & strHeaders & ")"}
            ' Every statement gets a fresh command with the same range parameters.
            SQL.ExecuteNonQuery(NewCommand(sqlCon, sqlTrans, strSQL, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo), sqlTrans)
        Next
    End Sub

    Public Shared Sub Submit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        ' 4 is the submitted status that Unapprove returns to and ListDataOutstandingApprove looks
        ' for; SetStatus supplies @LogBy from the current user.
        SetStatus(sqlCon, sqlTrans, strID, "StatusID=4, SubmitBy=@LogBy, SubmitDate=GETDATE()")
    End Sub

    ''' <summary>Back to draft.</summary>
    Public Shared Sub Unsubmit(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        ' SubmitDate is kept; only SubmitBy is cleared.
        SetStatus(sqlCon, sqlTrans, strID, "StatusID=3, SubmitBy=''")
    End Sub

    Public Shared Sub Approve(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        ' 5 is the approved status; ListDataDPWithOutstanding offers down payments that are 5 or
        ' 6.
        SetStatus(sqlCon, sqlTrans, strID, "StatusID=5, ApprovedBy=@LogBy, ApprovedDate=GETDATE()")
    End Sub

    ''' <summary>Back to submitted.</summary>
    Public Shared Sub Unapprove(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        ' ApprovedDate is kept; only ApprovedBy is cleared.
        SetStatus(sqlCon, sqlTrans, strID, "StatusID=4, ApprovedBy=''")
    End Sub

    ''' <summary>Paid on dtmPaymentDate, the date its payment journal takes.</summary>
    Public Shared Sub SetupPayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal dtmPaymentDate As Date)
        ' 6 marks the payable paid; the journal queries below select status 6 by PaymentDate, not
        ' APDate, so a payable dated one day and paid on a later one goes into the later day's
        ' journal.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, "UPDATE traAccountPayable SET StatusID=6, PaymentDate=@PaymentDate, LogBy=@LogBy, LogDate=GETDATE() WHERE ID=@ID", strID)
        cmd.Parameters.Add("@PaymentDate", SqlDbType.DateTime).Value = dtmPaymentDate
        ' The user comes from UI.usUserApp at the time of the call.
        cmd.Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>Back to approved.</summary>
    Public Shared Sub SetupCancelPayment(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        ' PaymentDate stays as it was, but status 5 takes the payable out of the journal queries,
        ' which select status 6 only.
        SetStatus(sqlCon, sqlTrans, strID, "StatusID=5")
    End Sub

    Public Shared Sub UpdateTaxInvoiceNumber(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal strTaxInvoiceNumber As String)
        ' Changes the tax invoice number at any status and logs the user who did it.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, "UPDATE traAccountPayable SET TaxInvoiceNumber=@TaxInvoiceNumber, LogBy=@LogBy, LogDate=GETDATE() WHERE ID=@ID", strID)
        cmd.Parameters.Add("@TaxInvoiceNumber", SqlDbType.VarChar, 100).Value = strTaxInvoiceNumber
        cmd.Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    Private Shared Sub SetStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal strSet As String)
        ' strSet goes into the query text ahead of LogDate; @LogBy is bound on every call because
        ' some strSet values use it, and the LogBy column itself is not changed here.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, "UPDATE traAccountPayable SET " & strSet & ", LogDate=GETDATE() WHERE ID=@ID", strID)
        cmd.Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = UI.usUserApp.UserID
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' The detail lines with the number and date of the document each pays: a delivery for the
    ''' transporter modules (TI, TDP), a receipt for the others.
    ''' </summary>
    Public Shared Function ListDataDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strAPID As String, ByVal strModules As String) As DataTable
        ' The module is trimmed, so a padded TI still matches; TI and TDP join deliveries, and
        ' every other module joins receipts.
        Dim strDocument As String = If(strModules.Trim = "TI" OrElse strModules.Trim = "TDP",
                                       "LEFT JOIN traDelivery P ON A.PurchaseID=P.ID", "LEFT JOIN traReceive P ON A.PurchaseID=P.ID")
        Dim strNumber As String = If(strDocument.Contains("traDelivery"), "P.DeliveryNumber", "P.ReceiveNumber")
        ' LEFT JOIN keeps a line whose document row is missing: its number becomes blank through
        ' ISNULL, and its date stays NULL.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans,
            "SELECT A.ID, A.APID, A.PurchaseID, ISNULL(" & strNumber & ",'') AS InvoiceNumber, P.CheckInDate AS InvoiceDate, A.Amount, A.PPN, A.PPH, A.DPAmount, A.Remarks " & vbCrLf &
            "FROM traAccountPayableDet A " & strDocument & vbCrLf &
            "WHERE A.APID=@ID ORDER BY A.ID ", strAPID), sqlTrans, 300)
    End Function

    ''' <summary>The detail lines of a partner opening-balance payable (PB).</summary>
    Public Shared Function ListDataDetailForSetupBalance(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strAPID As String) As DataTable
        ' No document join, so these rows carry no invoice number or date.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans,
            "SELECT A.ID, A.APID, A.PurchaseID, A.Amount, A.PPN, A.PPH, A.DPAmount, A.Remarks FROM traAccountPayableDet A WHERE A.APID=@ID ORDER BY A.ID", strAPID), sqlTrans, 300)
    End Function

    ''' <summary>The down payments that the payable uses.</summary>
    Public Shared Function ListDataDP(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strParentID As String) As DataTable
        ' The down payment is a payable row, joined for its number and date; a DPID with no such
        ' row still lists, with NULLs.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans,
            "SELECT A.ID, A.ParentID, A.DPID, B.APNumber, B.APDate, A.DPAmount FROM traARAPDP A LEFT JOIN traAccountPayable B ON A.DPID=B.ID WHERE A.ParentID=@ID ORDER BY A.ID", strParentID), sqlTrans, 300)
    End Function

    Public Shared Function ListDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strAPID As String) As DataTable
        ' ID order follows the three-digit status sequence.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans,
            "SELECT ID, APID, Status, StatusBy, StatusDate, Remarks FROM traAccountPayableStatus WHERE APID=@ID ORDER BY ID", strAPID), sqlTrans, 300)
    End Function

    ''' <summary>
    ''' The partner's approved or paid down payments (IsDP) that still have an amount left,
    ''' counting what strARID itself uses as left.
    ''' </summary>
    Public Shared Function ListDataDPWithOutstanding(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                                     ByVal intBPID As Integer, ByVal strARID As String) As DataTable
        ' What strARID already takes from down payment A counts as free, so an edited payable can
        ' keep its share. E.g. DPAmount 1000 with 700 used, 200 of it by this payable, gives
        ' Amount 200 and MaxAmount 1000 - 700 + 200 = 500; a payable with no lines would see 300.
        Const strOwn As String = "ISNULL((SELECT SUM(D.DPAmount) FROM traARAPDP D WHERE D.DPID=A.ID AND D.ParentID=@ID),0)"
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "SELECT CAST(0 AS BIT) AS Pick, A.ID AS DPID, A.APNumber, A.APDate, A.DPAmount, A.TotalAmountUsed, " & strOwn & " AS Amount, " & vbCrLf &
            "    A.DPAmount-A.TotalAmountUsed+" & strOwn & " AS MaxAmount " & vbCrLf &
            "FROM traAccountPayable A " & vbCrLf &
            "WHERE A.CompanyID=@CompanyID AND A.ProgramID=@ProgramID AND A.BPID=@BPID AND A.IsDP=1 AND A.IsDeleted=0 AND A.StatusID IN (5,6) " & vbCrLf &
            "    AND A.DPAmount-A.TotalAmountUsed+" & strOwn & ">0 " & vbCrLf &
            "ORDER BY A.APDate, A.ID ", strARID)
        ' strARID is already bound as @ID by the overload; these add the partner and scope.
        With cmd.Parameters
            .Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Add("@BPID", SqlDbType.Int).Value = intBPID
        End With
        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' The documents that a payable of the partner can pay and that are not paid in full, with
    ''' what strAPID already pays of each counted as unpaid. strDocument names the document table,
    ''' strAmount the amount owed on it and strPaid what other payables already paid.
    ''' </summary>
    Private Shared Function ListOutstanding(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                            ByVal intBPID As Integer, ByVal strAPID As String, ByVal strSelect As String, ByVal strFrom As String,
                                            ByVal strPartner As String, ByVal strAmount As String, ByVal strPaid As String) As DataTable
        ' The same add-back as for down payments: what strAPID's own lines pay on document A.
        Const strOwn As String = "ISNULL((SELECT SUM(D.Amount) FROM traAccountPayableDet D WHERE D.PurchaseID=A.ID AND D.APID=@ID),0)"
        ' The five text arguments are spliced in and must refer to alias A, and strFrom needs
        ' CheckInDate for the ordering. E.g. strAmount 500, strPaid 300 and own lines of 100 give
        ' MaxPaymentAmount 500 - 300 + 100 = 300, and the row is listed because 300 > 0.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "SELECT CAST(0 AS BIT) AS Pick, A.ID AS PurchaseID, " & strSelect & ", " & strAmount & " AS PurchaseAmount, " & strOwn & " AS Amount, " & vbCrLf &
            "    " & strAmount & "-" & strPaid & "+" & strOwn & " AS MaxPaymentAmount, CAST('' AS VARCHAR(500)) AS Remarks " & vbCrLf &
            "FROM " & strFrom & " A " & vbCrLf &
            "WHERE A.CompanyID=@CompanyID AND A.ProgramID=@ProgramID AND " & strPartner & "=@BPID AND A.ApprovedBy<>'' AND A.IsDeleted=0 " & vbCrLf &
            "    AND " & strAmount & "-" & strPaid & "+" & strOwn & ">0 " & vbCrLf &
            "ORDER BY A.CheckInDate, A.ID ", strAPID)
        With cmd.Parameters
            .Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Add("@BPID", SqlDbType.Int).Value = intBPID
        End With
        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' The partner's receipts that a payable can pay: the price for PI and PDP, the fee for FI
    ''' and FDP.
    ''' </summary>
    Public Shared Function ListDataDetailWithOutstanding(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                                         ByVal intBPID As Integer, ByVal strAPID As String, ByVal strModules As String) As DataTable
        ' FI and FDP, after trimming, take the fee columns; every other module, not only PI and
        ' PDP, falls through to the price.
        If strModules.Trim = "FI" OrElse strModules.Trim = "FDP" Then
            Return ListOutstanding(sqlCon, sqlTrans, intCompanyID, intProgramID, intBPID, strAPID, "A.ReceiveNumber AS InvoiceNumber, A.CheckInDate AS InvoiceDate", "traReceive",
                                   "A.BPID", "A.TotalDPPFee+A.TotalPPNFee-A.TotalPPHFee+A.RoundingManualFee", "A.TotalDownPaymentFee-A.TotalPaymentFee")
        End If
        Return ListDataDetailReceiveWithOutstanding(sqlCon, sqlTrans, intCompanyID, intProgramID, intBPID, strAPID, strModules)
    End Function

    ''' <summary>The partner's receipts whose price is not paid in full.</summary>
    Public Shared Function ListDataDetailReceiveWithOutstanding(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                                                ByVal intBPID As Integer, ByVal strARID As String, ByVal strModules As String) As DataTable
        ' Outstanding here reads traReceive's own DPP, PPN, PPH and rounding columns under alias
        ' A.
        Return ListOutstanding(sqlCon, sqlTrans, intCompanyID, intProgramID, intBPID, strARID, "A.ReceiveNumber AS InvoiceNumber, A.CheckInDate AS InvoiceDate", "traReceive",
                               "A.BPID", Outstanding, "A.TotalDownPayment-A.TotalPayment")
    End Function

    ''' <summary>The deliveries whose transport (transporter strBPID) is not paid in full.</summary>
    Public Shared Function ListDataDetailWithOutstandingTransporter(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                                                    ByVal intBPID As Integer, ByVal strAPID As String, ByVal strModules As String) As DataTable
        ' The transporter is matched through TransporterID, and the amounts are the delivery's
        ' transporter columns.
        Return ListOutstanding(sqlCon, sqlTrans, intCompanyID, intProgramID, intBPID, strAPID, "A.DeliveryNumber AS InvoiceNumber, A.CheckInDate AS InvoiceDate", "traDelivery",
                               "A.TransporterID", "A.TotalDPPTransporter+A.TotalPPNTransporter-A.TotalPPHTransporter+A.RoundingManualTransporter",
                               "A.TotalDownPaymentTransporter-A.TotalPaymentTransporter")
    End Function

    ''' <summary>The partner's opening balances (PB) not paid in full.</summary>
    Public Shared Function ListDataDetailForSetupBalanceWithOutstanding(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                                                        ByVal intBPID As Integer, ByVal strAPID As String) As DataTable
        ' This filter has no approval or deletion test, unlike ListOutstanding. E.g. TotalAmount
        ' 800, 500 used and own lines of 100 give MaxPaymentAmount 400.
        Const strOwn As String = "ISNULL((SELECT SUM(D.Amount) FROM traAccountPayableDet D WHERE D.PurchaseID=A.ID AND D.APID=@ID),0)"
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "SELECT CAST(0 AS BIT) AS Pick, A.ID AS PurchaseID, A.BalanceDate AS InvoiceDate, A.TotalAmount AS PurchaseAmount, " & strOwn & " AS Amount, " & vbCrLf &
            "    A.TotalAmount-A.TotalAmountUsed+" & strOwn & " AS MaxPaymentAmount, A.Remarks " & vbCrLf &
            "FROM mstBusinessPartnerAPBalance A " & vbCrLf &
            "WHERE A.CompanyID=@CompanyID AND A.ProgramID=@ProgramID AND A.BPID=@BPID AND A.TotalAmount-A.TotalAmountUsed+" & strOwn & ">0 " & vbCrLf &
            "ORDER BY A.BalanceDate, A.ID ", strAPID)
        With cmd.Parameters
            .Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Add("@BPID", SqlDbType.Int).Value = intBPID
        End With
        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' LocationToHO takes the range's payables not yet posted to head office, HOToLocation those
    ''' head office has edited.
    ''' </summary>
    Private Shared Function PostFilter(ByVal enumSyncType As VO.PostData.SyncType) As String
        ' Any other sync type adds nothing, so the whole range is taken.
        If enumSyncType = VO.PostData.SyncType.LocationToHO Then Return " AND A.IsPostedHO=0"
        If enumSyncType = VO.PostData.SyncType.HOToLocation Then Return " AND A.IsEditHO=1"
        Return ""
    End Function

    ''' <summary>
    ''' Needs alias A and the range overload's parameters; the detail and status queries join their
    ''' header as A, so the same filter applies to them.
    ''' </summary>
    Private Const PostRange As String = "A.ProgramID=@ProgramID AND A.CompanyID=@CompanyID AND A.APDate>=@DateFrom AND A.APDate<=@DateTo"

    Public Shared Function CollectDataForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                              ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        ' A.* returns every column of each header, flags and audit values included.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans, "SELECT A.* FROM traAccountPayable A WHERE " & PostRange & PostFilter(enumSyncType),
                                             intProgramID, intCompanyID, dtmDateFrom, dtmDateTo), sqlTrans, 300)
    End Function

    Public Shared Function CollectDataDetForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                                 ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        ' Lines are chosen by their header's APDate and flags, so they belong to the headers that
        ' CollectDataForPost returns for the same arguments.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans, "SELECT D.* FROM traAccountPayableDet D INNER JOIN traAccountPayable A ON D.APID=A.ID WHERE " & PostRange & PostFilter(enumSyncType),
                                             intProgramID, intCompanyID, dtmDateFrom, dtmDateTo), sqlTrans, 300)
    End Function

    Public Shared Function CollectDataStatusForPost(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                                    ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal enumSyncType As VO.PostData.SyncType) As DataTable
        ' History rows are chosen the same way, through their header.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans, "SELECT S.* FROM traAccountPayableStatus S INNER JOIN traAccountPayable A ON S.APID=A.ID WHERE " & PostRange & PostFilter(enumSyncType),
                                             intProgramID, intCompanyID, dtmDateFrom, dtmDateTo), sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Marks one payable; the overload below marks a whole APDate range.
    ''' </summary>
    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal bolValue As Boolean)
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, "UPDATE traAccountPayable SET IsPostedHO=@Value WHERE ID=@ID", strID)
        ' @Value is Bit, so True and False are stored as 1 and 0.
        cmd.Parameters.Add("@Value", SqlDbType.Bit).Value = bolValue
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    Public Shared Sub SetIsPostedHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                    ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolValue As Boolean)
        SetInRange(sqlCon, sqlTrans, "IsPostedHO", "APDate", intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, bolValue)
    End Sub

    Public Shared Sub SetIsEditHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                  ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolValue As Boolean)
        ' Sets the flag for the whole APDate range, whatever the status of each payable.
        SetInRange(sqlCon, sqlTrans, "IsEditHO", "APDate", intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, bolValue)
    End Sub

    ''' <summary>
    ''' strColumn, strDate and strWhere are query text; the range parameters come from the overload,
    ''' so strDate must be a date column of traAccountPayable.
    ''' </summary>
    Private Shared Sub SetInRange(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strColumn As String, ByVal strDate As String, ByVal intProgramID As Integer,
                                  ByVal intCompanyID As Integer, ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal objValue As Object, Optional ByVal strWhere As String = "")
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans, "UPDATE traAccountPayable SET " & strColumn & "=@Value WHERE ProgramID=@ProgramID AND CompanyID=@CompanyID AND " &
                                           strDate & ">=@DateFrom AND " & strDate & "<=@DateTo" & strWhere, intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        ' A Boolean goes as Bit and anything else as VarChar(100), which covers both the flag
        ' callers and the JournalID caller here.
        cmd.Parameters.Add("@Value", If(TypeOf objValue Is Boolean, SqlDbType.Bit, SqlDbType.VarChar), 100).Value = objValue
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

    ''' <summary>
    ''' The range's payables (by APDate) that are submitted but not yet approved. strModules
    ''' narrows them to one module; blank takes every module.
    ''' </summary>
    Public Shared Function ListDataOutstandingApprove(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer, ByVal intProgramID As Integer,
                                                      ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal strModules As String) As DataTable
        ' Status 4 is submitted; deleted payables never block.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "SELECT A.ID, A.APNumber, A.APDate, A.Modules FROM traAccountPayable A WHERE " & PostRange & " AND A.IsDeleted=0 AND A.StatusID=4 AND (@Modules='' OR A.Modules=@Modules)",
            intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        cmd.Parameters.Add("@Modules", SqlDbType.VarChar, 250).Value = strModules
        Return SQL.QueryDataTable(cmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' The paid payables of the range (by PaymentDate) not yet in a journal, totalled per payment
    ''' day, paying account and module.
    ''' </summary>
    Public Shared Function ListDataOutstandingGenerateJournalVer00(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                                                   ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date) As DataTable
        ' Rows are per payment day, paying account and module, so one day can give several rows
        ' that the journal job groups again by day. TotalDPP here sums the full Outstanding
        ' amount, not DPP alone. IsPostedGL=0 keeps payables already journalled out of a later
        ' run.
        Return SQL.QueryDataTable(NewCommand(sqlCon, sqlTrans,
            "SELECT CONVERT(DATE,A.PaymentDate) AS TransactionDate, A.CoAIDOfOutgoingPayment, A.Modules, SUM(" & Outstanding & ") AS TotalDPP " & vbCrLf &
            "FROM traAccountPayable A " & vbCrLf &
            "WHERE A.ProgramID=@ProgramID AND A.CompanyID=@CompanyID AND A.PaymentDate>=@DateFrom AND A.PaymentDate<=@DateTo " & vbCrLf &
            "    AND A.StatusID=6 AND A.IsDeleted=0 AND A.IsPostedGL=0 " & vbCrLf &
            "GROUP BY CONVERT(DATE,A.PaymentDate), A.CoAIDOfOutgoingPayment, A.Modules " & vbCrLf &
            "ORDER BY CONVERT(DATE,A.PaymentDate) ", intProgramID, intCompanyID, dtmDateFrom, dtmDateTo), sqlTrans, 300)
    End Function

    ''' <summary>The journal of the range's paid payables (by PaymentDate); blank clears it.</summary>
    Public Shared Sub UpdateJournalID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                      ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal strJournalID As String)
        ' strWhere narrows the stamp to paid, undeleted payables of the PaymentDate range, the
        ' same rows SetIsPostedGL marks.
        SetInRange(sqlCon, sqlTrans, "JournalID", "PaymentDate", intProgramID, intCompanyID, dtmDateFrom, dtmDateTo, strJournalID, " AND StatusID=6 AND IsDeleted=0")
    End Sub

    ''' <summary>Marks the range's paid payables (by PaymentDate) posted to the ledger, or not.</summary>
    Public Shared Sub SetIsPostedGL(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                    ByVal dtmDateFrom As Date, ByVal dtmDateTo As Date, ByVal bolIsPostedGL As Boolean, ByVal strPostedBy As String, ByVal dtmPostedDate As Date)
        ' Passing False lets the journal query select those payables again.
        Dim cmd As SqlCommand = NewCommand(sqlCon, sqlTrans,
            "UPDATE traAccountPayable SET IsPostedGL=@IsPostedGL, PostedBy=@PostedBy, PostedDate=@PostedDate " & vbCrLf &
            "WHERE ProgramID=@ProgramID AND CompanyID=@CompanyID AND PaymentDate>=@DateFrom AND PaymentDate<=@DateTo AND StatusID=6 AND IsDeleted=0",
            intProgramID, intCompanyID, dtmDateFrom, dtmDateTo)
        With cmd.Parameters
            ' PostedBy and PostedDate come from the caller rather than from the server clock.
            .Add("@IsPostedGL", SqlDbType.Bit).Value = bolIsPostedGL
            .Add("@PostedBy", SqlDbType.VarChar, 20).Value = strPostedBy
            .Add("@PostedDate", SqlDbType.DateTime).Value = dtmPostedDate
        End With
        SQL.ExecuteNonQuery(cmd, sqlTrans)
    End Sub

End Class
End Namespace
