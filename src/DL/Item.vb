' Reads and writes item master rows and their dated purchase prices in a SQL Server database.
' Every public member is Shared and takes an open SqlConnection and a SqlTransaction from the
' caller, so one transaction can span several calls here. Each member copies both onto its own
' SqlCommand. Item rows are handled by ListData, SaveData, GetDetail, DeleteData and the ID/code
' helpers, and price rows by the PurchasePrice members. The CollectData, SaveDataAll and
' DeleteDataAll groups move whole tables: they read raw rows, clear a table and insert rows with
' their stored audit values.
#Region "Imports"

Imports System.Data.SqlClient

#End Region

Namespace DL
''' <summary>
''' Holds no state; each method builds its own command, so calls can be made in any order within the
''' caller's transaction. Items use an Integer ID, but price rows use a text ID, bound as
''' VarChar(100) wherever it appears.
''' </summary>
Public Class Item

    ''' <summary>
    ''' Lists every item with its status name, UOM code and both chart-of-account codes and names,
    ''' and returns the table produced by SQL.QueryDataTable. There is no filter, so inactive items
    ''' are included too.
    ''' </summary>
    Public Shared Function ListData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' The INNER JOINs on mstStatus and mstUOM drop any item whose StatusID or UomID has no
            ' matching row. The LEFT JOINs on mstChartOfAccount keep items without an account, and
            ' ISNULL turns the missing code and name into '' rather than DBNull.
            SQLQuery = "SELECT " & vbCrLf &
                "   A.ID, A.Code, A.Name, A.UomID, C.Code AS UOMCode, A.MinQty, A.BalanceQty, A.Tolerance, A.StatusID, B.Name AS StatusInfo, " & vbCrLf &
                "   A.Remarks, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc, A.CoAIDReceive, ISNULL(COAR.Code,'') AS CoACodeReceive, ISNULL(COAR.Name,'') AS CoANameReceive, " & vbCrLf &
                "   A.CoAIDSales, ISNULL(COAS.Code,'') AS CoACodeSales, ISNULL(COAS.Name,'') AS CoANameSales  " & vbCrLf &
                "FROM mstItem A " & vbCrLf &
                "INNER JOIN mstStatus B ON " & vbCrLf &
                "   A.StatusID=B.ID " & vbCrLf &
                "INNER JOIN mstUOM C ON " & vbCrLf &
                "   A.UomID=C.ID " & vbCrLf &
                "LEFT JOIN mstChartOfAccount COAR ON " & vbCrLf &
                "   A.CoAIDReceive=COAR.ID " & vbCrLf &
                "LEFT JOIN mstChartOfAccount COAS ON " & vbCrLf &
                "   A.CoAIDSales=COAS.ID " & vbCrLf
            .CommandText = SQLQuery
        End With

        ' The transaction is passed again here as well as being set on the command. The third
        ' argument, 300, is the same in every call in this class.
        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

    End Function

    ''' <summary>
    ''' Same columns and joins as ListData, limited to items whose CoAIDReceive is 0. Items whose
    ''' CoAIDReceive points at an ID missing from mstChartOfAccount are not returned, because the
    ''' filter tests the stored value and not the join result.
    ''' </summary>
    Public Shared Function ListDataInvalidCoAIDReceive(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Only the trailing WHERE differs from ListData, so a column change must be made in
            ' all three list queries to keep their result tables alike.
            SQLQuery = "SELECT " & vbCrLf &
                "   A.ID, A.Code, A.Name, A.UomID, C.Code AS UOMCode, A.MinQty, A.BalanceQty, A.Tolerance, A.StatusID, B.Name AS StatusInfo, " & vbCrLf &
                "   A.Remarks, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc, A.CoAIDReceive, ISNULL(COAR.Code,'') AS CoACodeReceive, ISNULL(COAR.Name,'') AS CoANameReceive, " & vbCrLf &
                "   A.CoAIDSales, ISNULL(COAS.Code,'') AS CoACodeSales, ISNULL(COAS.Name,'') AS CoANameSales  " & vbCrLf &
                "FROM mstItem A " & vbCrLf &
                "INNER JOIN mstStatus B ON " & vbCrLf &
                "   A.StatusID=B.ID " & vbCrLf &
                "INNER JOIN mstUOM C ON " & vbCrLf &
                "   A.UomID=C.ID " & vbCrLf &
                "LEFT JOIN mstChartOfAccount COAR ON " & vbCrLf &
                "   A.CoAIDReceive=COAR.ID " & vbCrLf &
                "LEFT JOIN mstChartOfAccount COAS ON " & vbCrLf &
                "   A.CoAIDSales=COAS.ID " & vbCrLf &
                "WHERE " & vbCrLf &
                "   A.CoAIDReceive=0 " & vbCrLf
            .CommandText = SQLQuery
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

    End Function

    ''' <summary>
    ''' Mirror of ListDataInvalidCoAIDReceive for the sales account: it returns items whose
    ''' CoAIDSales is 0, with the same columns as ListData.
    ''' </summary>
    Public Shared Function ListDataInvalidCoAIDSales(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Items are not filtered on StatusID here either, so inactive items with a zero sales
            ' account are also listed.
            SQLQuery = "SELECT " & vbCrLf &
                "   A.ID, A.Code, A.Name, A.UomID, C.Code AS UOMCode, A.MinQty, A.BalanceQty, A.Tolerance, A.StatusID, B.Name AS StatusInfo, " & vbCrLf &
                "   A.Remarks, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc, A.CoAIDReceive, ISNULL(COAR.Code,'') AS CoACodeReceive, ISNULL(COAR.Name,'') AS CoANameReceive, " & vbCrLf &
                "   A.CoAIDSales, ISNULL(COAS.Code,'') AS CoACodeSales, ISNULL(COAS.Name,'') AS CoANameSales  " & vbCrLf &
                "FROM mstItem A " & vbCrLf &
                "INNER JOIN mstStatus B ON " & vbCrLf &
                "   A.StatusID=B.ID " & vbCrLf &
                "INNER JOIN mstUOM C ON " & vbCrLf &
                "   A.UomID=C.ID " & vbCrLf &
                "LEFT JOIN mstChartOfAccount COAR ON " & vbCrLf &
                "   A.CoAIDReceive=COAR.ID " & vbCrLf &
                "LEFT JOIN mstChartOfAccount COAS ON " & vbCrLf &
                "   A.CoAIDSales=COAS.ID " & vbCrLf &
                "WHERE " & vbCrLf &
                "   A.CoAIDSales=0 " & vbCrLf
            .CommandText = SQLQuery
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

    End Function

    ''' <summary>
    ''' Inserts a new item when bolNew is True, otherwise updates the row whose ID equals
    ''' clsData.ID. The caller supplies the ID in both cases; nothing here generates it. An update
    ''' whose ID matches no row changes nothing and raises no error in this method.
    ''' </summary>
    Public Shared Sub SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
        ByVal bolNew As Boolean, ByVal clsData As VO.Item)

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Both branches use the same parameter set below, so the parameter names in each SQL
            ' text must stay identical to those added after End With.
            If bolNew Then
                ' On insert, CreatedBy and LogBy both take @LogBy, and CreatedDate and LogDate
                ' both take the server's GETDATE(). The client clock is not used. LogInc is not
                ' listed, so its value on a new row comes from the table itself.
                SQLQuery = "INSERT INTO mstItem" & vbCrLf &
                    "	(ID, Code, Name, UomID, MinQty, BalanceQty, Tolerance, " & vbCrLf &
                    "	 StatusID, Remarks, CreatedBy, CreatedDate, LogBy, LogDate, " & vbCrLf &
                    "    CoAIDReceive, CoAIDSales)" & vbCrLf &
                    "VALUES " & vbCrLf &
                    "	(@ID, @Code, @Name, @UomID, @MinQty, @BalanceQty, @Tolerance, " & vbCrLf &
                    "	 @StatusID, @Remarks, @LogBy, GETDATE(), @LogBy, GETDATE(), " & vbCrLf &
                    "    @CoAIDReceive, @CoAIDSales)" & vbCrLf
            Else
                ' The update leaves CreatedBy and CreatedDate untouched and raises LogInc by one
                ' on each save. For example, a row saved three times after creation goes from its
                ' starting LogInc to that value plus 3.
                SQLQuery = "UPDATE mstItem SET " & vbCrLf &
                    "	Code=@Code, " & vbCrLf &
                    "	Name=@Name, " & vbCrLf &
                    "	UomID=@UomID, " & vbCrLf &
                    "	MinQty=@MinQty, " & vbCrLf &
                    "	BalanceQty=@BalanceQty, " & vbCrLf &
                    "	Tolerance=@Tolerance, " & vbCrLf &
                    "	StatusID=@StatusID, " & vbCrLf &
                    "	Remarks=@Remarks, " & vbCrLf &
                    "	LogBy=@LogBy, " & vbCrLf &
                    "	LogDate=GETDATE(), " & vbCrLf &
                    "	LogInc=LogInc+1, " & vbCrLf &
                    "	CoAIDReceive=@CoAIDReceive, " & vbCrLf &
                    "	CoAIDSales=@CoAIDSales " & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	ID=@ID" & vbCrLf
            End If
            .CommandText = SQLQuery

            ' @ID is bound even for the update, where it appears only in the WHERE clause.
            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Code", SqlDbType.VarChar, 100).Value = clsData.Code
            .Parameters.Add("@Name", SqlDbType.VarChar, 500).Value = clsData.Name
            .Parameters.Add("@UomID", SqlDbType.Int).Value = clsData.UomID
            .Parameters.Add("@MinQty", SqlDbType.Decimal).Value = clsData.MinQty
            .Parameters.Add("@BalanceQty", SqlDbType.Decimal).Value = clsData.BalanceQty
            .Parameters.Add("@Tolerance", SqlDbType.Decimal).Value = clsData.Tolerance
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            ' Remarks is sized 250 here and in SaveDataAll, while the price methods size Remarks
            ' at 500.
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            ' LogBy is limited to 20 characters, and the same value becomes CreatedBy on insert.
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@CoAIDReceive", SqlDbType.Int).Value = clsData.CoAIDReceive
            .Parameters.Add("@CoAIDSales", SqlDbType.Int).Value = clsData.CoAIDSales
        End With

        ' The catch rethrows every exception unchanged, so failures reach the caller, which
        ' decides whether to roll back the shared transaction.
        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Loads one item by ID into a VO.Item. When no row matches, the freshly constructed object is
    ''' returned with its default field values, so callers must look at a field such as ID to tell
    ''' "not found" apart from a real row.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As VO.Item

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        ' Created up front so the method can return it whether or not a row is read.
        Dim clsReturn As VO.Item = New VO.Item

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Unlike ListData, this query does not join mstStatus, so StatusInfo is not
                ' loaded. It still INNER JOINs mstUOM, so an item whose UomID has no UOM row is
                ' reported as not found.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "   A.ID, A.Code, A.Name, A.UomID, C.Code AS UOMCode, A.MinQty, A.BalanceQty, A.Tolerance, A.StatusID, " & vbCrLf &
                    "   A.Remarks, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc, A.CoAIDReceive, ISNULL(COAR.Code,'') AS CoACodeReceive, ISNULL(COAR.Name,'') AS CoANameReceive, " & vbCrLf &
                    "   A.CoAIDSales, ISNULL(COAS.Code,'') AS CoACodeSales, ISNULL(COAS.Name,'') AS CoANameSales " & vbCrLf &
                    "FROM mstItem A " & vbCrLf &
                    "INNER JOIN mstUOM C ON " & vbCrLf &
                    "   A.UomID=C.ID " & vbCrLf &
                    "LEFT JOIN mstChartOfAccount COAR ON " & vbCrLf &
                    "   A.CoAIDReceive=COAR.ID " & vbCrLf &
                    "LEFT JOIN mstChartOfAccount COAS ON " & vbCrLf &
                    "   A.CoAIDSales=COAS.ID " & vbCrLf &
                    "WHERE " & vbCrLf &
                    "   A.ID=@ID " & vbCrLf
                .CommandText = SQLQuery
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            ' Only the connection and the command are passed; the transaction reaches the reader
            ' through the command's Transaction property set above.
            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                ' HasRows followed by a single Read takes the first row only; ID is matched for
                ' equality and TOP 1 caps the result at one row.
                If .HasRows Then
                    .Read()
                    clsReturn.ID = .Item("ID")
                    ' Each value is assigned straight from the reader with no DBNull check, so a
                    ' NULL in any of these non-ISNULL columns raises a conversion error here. The
                    ' account code and name columns cannot be NULL because the query wraps them in
                    ' ISNULL.
                    clsReturn.Code = .Item("Code")
                    clsReturn.Name = .Item("Name")
                    clsReturn.UomID = .Item("UomID")
                    ' The query alias is UOMCode while the property is UomCode; the reader looks
                    ' names up without regard to case, so the lookup succeeds.
                    clsReturn.UomCode = .Item("UOMCode")
                    clsReturn.MinQty = .Item("MinQty")
                    clsReturn.BalanceQty = .Item("BalanceQty")
                    clsReturn.Tolerance = .Item("Tolerance")
                    clsReturn.StatusID = .Item("StatusID")
                    clsReturn.Remarks = .Item("Remarks")
                    clsReturn.CreatedBy = .Item("CreatedBy")
                    clsReturn.CreatedDate = .Item("CreatedDate")
                    clsReturn.LogBy = .Item("LogBy")
                    clsReturn.LogDate = .Item("LogDate")
                    clsReturn.LogInc = .Item("LogInc")
                    clsReturn.CoAIDReceive = .Item("CoAIDReceive")
                    clsReturn.CoACodeReceive = .Item("CoACodeReceive")
                    clsReturn.CoANameReceive = .Item("CoANameReceive")
                    clsReturn.CoAIDSales = .Item("CoAIDSales")
                    clsReturn.CoACodeSales = .Item("CoACodeSales")
                    clsReturn.CoANameSales = .Item("CoANameSales")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally frees the connection for the next command on it even when a read
            ' or a conversion throws.
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return clsReturn
    End Function

    ''' <summary>
    ''' Soft delete: the row stays in mstItem and only its StatusID is set to the inactive value, so
    ''' list queries still return it with that status.
    ''' </summary>
    Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer)

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' Only StatusID changes. LogBy, LogDate and LogInc are not touched, so a delete leaves
            ' no audit trace in those columns.
            SQLQuery = "UPDATE mstItem " & vbCrLf &
                "SET StatusID=@StatusID " & vbCrLf &
                "WHERE " & vbCrLf &
                "   ID=@ID " & vbCrLf
            .CommandText = SQLQuery

            .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            ' The status value comes from VO.Status.Values rather than a literal, so it follows
            ' whatever that enumeration defines.
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.InActive

        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Returns the next free item ID as MAX(ID) plus one. MAX without GROUP BY always yields
    ''' exactly one row, and ISNULL turns the empty-table NULL into 0. So an empty table gives 1,
    ''' and a table whose highest ID is 41 gives 42.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        ' Fallback of 1 applies only if the reader has no row, which the aggregate query above
        ' does not produce.
        Dim intReturn As Integer = 1

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Running this inside the caller's transaction before SaveData lets the read and
                ' the insert share it. The query itself places no lock that reserves the number.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "   ID=ISNULL(MAX(ID),0) " & vbCrLf &
                    "FROM mstItem " & vbCrLf
                .CommandText = SQLQuery
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    ' The reader value is an Object and is added to 1 with late binding; the
                    ' Integer result is the next ID.
                    intReturn = .Item("ID") + 1
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return intReturn
    End Function

    ''' <summary>
    ''' Returns the next numeric suffix for item codes beginning with strNewCode. It takes the last
    ''' seven characters of the highest matching code and adds one. For example, if the highest code
    ''' with that prefix ends in "0000012", the result is 13. With no matching code the reader is
    ''' empty and the result stays at its default of 1.
    ''' </summary>
    Public Shared Function GetMaxCode(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strNewCode As String) As Integer

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim intReturn As Integer = 1

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' ORDER BY Code DESC sorts as text. When the tails are zero-padded to the same
                ' width, text order equals number order. ISNULL supplies '0000000' only when Code
                ' itself is NULL, because RIGHT of a NULL is NULL.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "   ID=ISNULL(RIGHT(Code,7),'0000000') " & vbCrLf &
                    "FROM mstItem " & vbCrLf &
                    "WHERE " & vbCrLf &
                    "   LEFT(Code,@Length)=@Code " & vbCrLf &
                    "ORDER BY " & vbCrLf &
                    "   Code DESC " & vbCrLf
                .CommandText = SQLQuery
                ' The parameter size equals the prefix length, and LEFT(Code,@Length) cuts each
                ' stored code to that length. The comparison is therefore an exact prefix match.
                .Parameters.Add("@Code", SqlDbType.VarChar, strNewCode.Length).Value = strNewCode
                .Parameters.Add("@Length", SqlDbType.Int).Value = strNewCode.Length
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    ' The seven-character text is converted to a number by late binding before
                    ' adding 1. A tail containing non-digits would throw at this line.
                    intReturn = .Item("ID") + 1
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return intReturn
    End Function

    ''' <summary>
    ''' Reports whether another item already has both this Code and this Name. Rows matching only
    ''' one of the two are not counted, and the row whose ID is intID is skipped so an item being
    ''' edited does not match itself.
    ''' </summary>
    Public Shared Function DataExists(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strCode As String,
                                      ByVal strName As String, ByVal intID As Integer) As Boolean

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolReturn As Boolean = False

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' TOP 1 is enough because only the existence of a row matters.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "   ID " & vbCrLf &
                    "FROM mstItem " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   Code=@Code " & vbCrLf &
                    "   AND Name=@Name " & vbCrLf &
                    "   AND ID<>@ID " & vbCrLf
                .CommandText = SQLQuery
                .Parameters.Add("@Code", SqlDbType.VarChar, 100).Value = strCode
                .Parameters.Add("@Name", SqlDbType.VarChar, 500).Value = strName
                ' Passing an ID that exists in no row makes the ID filter exclude nothing, so
                ' every item is checked.
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolReturn = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return bolReturn
    End Function

    ''' <summary>
    ''' Reads one item's StatusID. If no item has this ID, the method returns 1, the initial value
    ''' below, rather than signalling "not found".
    ''' </summary>
    Public Shared Function GetStatusID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Integer

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        ' The default is returned unchanged when the reader is empty.
        Dim intReturn As Integer = 1

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "   StatusID " & vbCrLf &
                    "FROM mstItem " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ID=@ID " & vbCrLf
                .CommandText = SQLQuery
                .Parameters.Add("@ID", SqlDbType.Int).Value = intID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    intReturn = .Item("StatusID")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return intReturn
    End Function

    ''' <summary>
    ''' Lists the price rows for one program, company and item whose whole period lies inside the
    ''' given range. A row counts only when its DateFrom is on or after the start and its DateTo is
    ''' on or before the end. A period that starts before the range or runs past it is left out.
    ''' </summary>
    Public Shared Function ListDataPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                                 ByVal intProgramID As Integer, ByVal intCompanyID As Integer,
                                                 ByVal intItemID As Integer, dtmDateFrom As Date, dtmDateTo As Date) As DataTable
        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' INNER JOINs to program, company, item and UOM mean a price row is listed only if all
            ' four references resolve.
            SQLQuery = "SELECT " & vbCrLf &
                "	A.ID, A.CompanyID, MC.Name AS CompanyName, A.ProgramID, MP.Name AS ProgramName, " & vbCrLf &
                "   A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, UOM.Code AS UOMCode, UOM.Name AS UOMName, A.DateFrom, A.DateTo, " & vbCrLf &
                "	A.Price, A.PPN, A.PPH, A.Remarks, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                "FROM mstItemPurchasePrice A" & vbCrLf &
                "INNER JOIN mstProgram MP ON " & vbCrLf &
                "   A.ProgramID=MP.ID " & vbCrLf &
                "INNER JOIN mstCompany MC ON " & vbCrLf &
                "   A.CompanyID=MC.ID " & vbCrLf &
                "INNER JOIN mstItem MI ON " & vbCrLf &
                "   A.ItemID=MI.ID " & vbCrLf &
                "INNER JOIN mstUOM UOM ON " & vbCrLf &
                "   MI.UomID=UOM.ID " & vbCrLf &
                "WHERE  " & vbCrLf &
                "   A.ProgramID=@ProgramID " & vbCrLf &
                "   AND A.CompanyID=@CompanyID " & vbCrLf &
                "   AND A.ItemID=@ItemID " & vbCrLf &
                "   AND A.DateFrom>=@DateFrom AND A.DateTo<=@DateTo " & vbCrLf
            .CommandText = SQLQuery
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID
            ' .Date drops any time of day, so the range starts at midnight of the start day.
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom.Date
            ' The end is pushed to 23:59:59 of the end day, so a period ending any time that day
            ' before the last second still passes DateTo<=@DateTo. For example, an end day D is
            ' compared as D 23:59:59.
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = dtmDateTo.Date.AddHours(23).AddMinutes(59).AddSeconds(59)
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    Public Shared Sub SaveDataPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                            ByVal bolNew As Boolean, ByVal clsData As VO.ItemPurchasePrice)
        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            If bolNew Then
                ' LogInc is not listed in the insert, so its starting value comes from the table.
                SQLQuery = "INSERT INTO mstItemPurchasePrice " & vbCrLf &
                    "	(ID, CompanyID, ProgramID, ItemID, DateFrom, DateTo, Price, PPN, PPH, " & vbCrLf &
                    "    Remarks, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
                    "VALUES " & vbCrLf &
                    "	(@ID, @CompanyID, @ProgramID, @ItemID, @DateFrom, @DateTo, @Price, @PPN, @PPH, " & vbCrLf &
                    "    @Remarks, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
            Else
                ' The update may change CompanyID, ProgramID and ItemID, moving a price row to
                ' another program, company or item under the same ID.
                SQLQuery = "UPDATE mstItemPurchasePrice SET " & vbCrLf &
                    "	CompanyID=@CompanyID, " & vbCrLf &
                    "	ProgramID=@ProgramID, " & vbCrLf &
                    "	ItemID=@ItemID, " & vbCrLf &
                    "	DateFrom=@DateFrom, " & vbCrLf &
                    "	DateTo=@DateTo, " & vbCrLf &
                    "	Price=@Price, " & vbCrLf &
                    "	PPN=@PPN, " & vbCrLf &
                    "	PPH=@PPH, " & vbCrLf &
                    "	Remarks=@Remarks, " & vbCrLf &
                    "	LogBy=@LogBy, " & vbCrLf &
                    "	LogDate=GETDATE(), " & vbCrLf &
                    "	LogInc=LogInc+1" & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	ID=@ID" & vbCrLf
            End If
            .CommandText = SQLQuery

            ' The ID is text here; it is built by the caller, for example from the numeric tail
            ' returned by GetMaxIDPurchasePrice.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = clsData.ItemID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = clsData.DateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = clsData.DateTo
            .Parameters.Add("@Price", SqlDbType.Decimal).Value = clsData.Price
            .Parameters.Add("@PPN", SqlDbType.Decimal).Value = clsData.PPN
            .Parameters.Add("@PPH", SqlDbType.Decimal).Value = clsData.PPH
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
        End With

        Try
            ' Only SqlException is caught and rethrown; any other exception passes straight
            ' through as well.
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Loads one price row by its text ID together with the item's code, name and UomID. An unknown
    ''' ID returns a new, default VO.ItemPurchasePrice, so callers check a field to detect absence.
    ''' </summary>
    Public Shared Function GetDetailPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                                  ByVal strID As String) As VO.ItemPurchasePrice

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim clsReturn As VO.ItemPurchasePrice = New VO.ItemPurchasePrice

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' CommandType is not set in this method and stays at SqlCommand's default, Text.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "	A.ID, A.CompanyID, A.ProgramID, A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, A.DateFrom, A.DateTo, " & vbCrLf &
                    "	A.Price, A.PPN, A.PPH, A.Remarks, A.CreatedBy, A.CreatedDate, " & vbCrLf &
                    "	A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                    "FROM mstItemPurchasePrice A" & vbCrLf &
                    "INNER JOIN mstItem MI ON " & vbCrLf &
                    "   A.ItemID=MI.ID " & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	A.ID=@ID" & vbCrLf
                .CommandText = SQLQuery
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    ' As in GetDetail, values are assigned without DBNull checks, so any NULL in
                    ' these columns raises a conversion error.
                    clsReturn.ID = .Item("ID")
                    clsReturn.CompanyID = .Item("CompanyID")
                    clsReturn.ProgramID = .Item("ProgramID")
                    clsReturn.ItemID = .Item("ItemID")
                    clsReturn.ItemCode = .Item("ItemCode")
                    clsReturn.ItemName = .Item("ItemName")
                    clsReturn.UomID = .Item("UomID")
                    clsReturn.DateFrom = .Item("DateFrom")
                    clsReturn.DateTo = .Item("DateTo")
                    clsReturn.Price = .Item("Price")
                    clsReturn.PPN = .Item("PPN")
                    clsReturn.PPH = .Item("PPH")
                    clsReturn.Remarks = .Item("Remarks")
                    clsReturn.CreatedBy = .Item("CreatedBy")
                    clsReturn.CreatedDate = .Item("CreatedDate")
                    clsReturn.LogBy = .Item("LogBy")
                    clsReturn.LogDate = .Item("LogDate")
                    clsReturn.LogInc = .Item("LogInc")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return clsReturn
    End Function

    ''' <summary>
    ''' Finds a price row for an item whose period contains dtmDate, inclusive at both ends. Program
    ''' and company are not filtered here, so a row for any program or company can be returned. With
    ''' no covering period, a default object comes back.
    ''' </summary>
    Public Shared Function GetDetailPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                                  ByVal intItemID As Integer, ByVal dtmDate As Date) As VO.ItemPurchasePrice

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim clsReturn As VO.ItemPurchasePrice = New VO.ItemPurchasePrice

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' Both ends are compared with >= and <=, so a date equal to DateFrom or DateTo
                ' counts as inside the period.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "	A.ID, A.CompanyID, A.ProgramID, A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, A.DateFrom, A.DateTo, " & vbCrLf &
                    "	A.Price, A.PPN, A.PPH, A.Remarks, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                    "FROM mstItemPurchasePrice A" & vbCrLf &
                    "INNER JOIN mstItem MI ON " & vbCrLf &
                    "   A.ItemID=MI.ID " & vbCrLf &
                    "WHERE" & vbCrLf &
                    "	A.ItemID=@ItemID " & vbCrLf &
                    "	AND @Date>=A.DateFrom AND @Date<=A.DateTo " & vbCrLf
                .CommandText = SQLQuery
                ' SqlDbType.Date sends only the calendar day. A DateTo stored at 23:59:59 still
                ' covers that whole day, while a DateFrom stored with a time later than midnight
                ' is not matched on its own day.
                .Parameters.Add("@Date", SqlDbType.Date).Value = dtmDate
                .Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    clsReturn.ID = .Item("ID")
                    clsReturn.CompanyID = .Item("CompanyID")
                    clsReturn.ProgramID = .Item("ProgramID")
                    clsReturn.ItemID = .Item("ItemID")
                    clsReturn.ItemCode = .Item("ItemCode")
                    clsReturn.ItemName = .Item("ItemName")
                    clsReturn.UomID = .Item("UomID")
                    clsReturn.DateFrom = .Item("DateFrom")
                    clsReturn.DateTo = .Item("DateTo")
                    clsReturn.Price = .Item("Price")
                    clsReturn.PPN = .Item("PPN")
                    clsReturn.PPH = .Item("PPH")
                    clsReturn.Remarks = .Item("Remarks")
                    clsReturn.CreatedBy = .Item("CreatedBy")
                    clsReturn.CreatedDate = .Item("CreatedDate")
                    clsReturn.LogBy = .Item("LogBy")
                    clsReturn.LogDate = .Item("LogDate")
                    clsReturn.LogInc = .Item("LogInc")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return clsReturn
    End Function

    ''' <summary>
    ''' Returns the price row with the highest text ID for this program, company and item, skipping
    ''' the row whose ID is strID. This lets a row being edited be compared with its predecessor.
    ''' With no other row, a default object is returned.
    ''' </summary>
    Public Shared Function GetDetailLastPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                                      ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal strID As String, ByVal intItemID As Integer) As VO.ItemPurchasePrice
        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim clsReturn As VO.ItemPurchasePrice = New VO.ItemPurchasePrice

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' "Last" here means highest ID in text order, not latest DateFrom; the two agree
                ' only when IDs are issued in date order.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "	A.ID, A.CompanyID, A.ProgramID, A.ItemID, MI.Code AS ItemCode, MI.Name AS ItemName, MI.UomID, A.DateFrom, A.DateTo, " & vbCrLf &
                    "	A.Price, A.PPN, A.PPH, A.Remarks, A.CreatedBy, A.CreatedDate, " & vbCrLf &
                    "	A.LogBy, A.LogDate, A.LogInc" & vbCrLf &
                    "FROM mstItemPurchasePrice A" & vbCrLf &
                    "INNER JOIN mstItem MI ON " & vbCrLf &
                    "   A.ItemID=MI.ID " & vbCrLf &
                    "WHERE" & vbCrLf &
                    "    A.ProgramID=@ProgramID " & vbCrLf &
                    "    AND A.CompanyID=@CompanyID " & vbCrLf &
                    "    AND A.ID<>@ID " & vbCrLf &
                    "    AND A.ItemID=@ItemID " & vbCrLf &
                    "ORDER BY A.ID DESC " & vbCrLf
                .CommandText = SQLQuery
                .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
                .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
                ' Any value that no row has makes the ID filter exclude nothing.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
                .Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    clsReturn.ID = .Item("ID")
                    clsReturn.CompanyID = .Item("CompanyID")
                    clsReturn.ProgramID = .Item("ProgramID")
                    clsReturn.ItemID = .Item("ItemID")
                    clsReturn.ItemCode = .Item("ItemCode")
                    clsReturn.ItemName = .Item("ItemName")
                    clsReturn.UomID = .Item("UomID")
                    clsReturn.DateFrom = .Item("DateFrom")
                    clsReturn.DateTo = .Item("DateTo")
                    clsReturn.Price = .Item("Price")
                    clsReturn.PPN = .Item("PPN")
                    clsReturn.PPH = .Item("PPH")
                    clsReturn.Remarks = .Item("Remarks")
                    clsReturn.CreatedBy = .Item("CreatedBy")
                    clsReturn.CreatedDate = .Item("CreatedDate")
                    clsReturn.LogBy = .Item("LogBy")
                    clsReturn.LogDate = .Item("LogDate")
                    clsReturn.LogInc = .Item("LogInc")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return clsReturn
    End Function

    ''' <summary>
    ''' Hard delete: unlike DeleteData for items, the price row is removed from the table.
    ''' </summary>
    Public Shared Sub DeleteDataPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String)
        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            SQLQuery = "DELETE FROM mstItemPurchasePrice " & vbCrLf &
                "WHERE " & vbCrLf &
                "   ID=@ID " & vbCrLf
            .CommandText = SQLQuery

            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the numeric tail of the highest existing ID, not the next free number as GetMaxID
    ''' does, so the caller has to add one itself. For example, if the highest ID
    ''' starting with strNewID ends in "0012", the result is 12. When no ID starts with strNewID,
    ''' the result is 0.
    ''' </summary>
    Public Shared Function GetMaxIDPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, strNewID As String) As Integer
        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim intReturn As Integer = 0

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' RIGHT(ID, 4) keeps the last four characters. With TOP 1 and ORDER BY ID DESC in
                ' text order, these come from the highest ID sharing the prefix. This is reliable
                ' when all such IDs have the same length.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "   ISNULL(RIGHT(ID, 4),'0000') AS ID " & vbCrLf &
                    "FROM mstItemPurchasePrice " & vbCrLf &
                    "WHERE " & vbCrLf &
                    "   LEFT(ID,@Length)=@ID " & vbCrLf &
                    "ORDER BY ID DESC " & vbCrLf
                .CommandText = SQLQuery
                ' Sizing the parameter to the prefix length makes LEFT(ID,@Length)=@ID an exact
                ' prefix test, as in GetMaxCode.
                .Parameters.Add("@ID", SqlDbType.VarChar, strNewID.Length).Value = strNewID
                .Parameters.Add("@Length", SqlDbType.Int).Value = strNewID.Length
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    ' The four-character text is converted to Integer by late binding, so "0012"
                    ' becomes 12; non-digit characters would throw here.
                    intReturn = .Item("ID")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return intReturn
    End Function

    ''' <summary>
    ''' True when any price row has this ID. The ID arrives as an Integer and is compared as
    ''' text, as the other purchase-price methods pass it.
    ''' </summary>
    Public Shared Function DataExistsPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intID As Integer) As Boolean
        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolReturn As Boolean = False

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "   ID " & vbCrLf &
                    "FROM mstItemPurchasePrice " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ID=@ID " & vbCrLf
                .CommandText = SQLQuery
                ' ToString gives the plain decimal form, so only IDs stored as digits with no
                ' prefix or padding can match.
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = intID.ToString()
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolReturn = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return bolReturn
    End Function

    ''' <summary>
    ''' True when another price row for the same program, company and item starts on exactly this
    ''' DateFrom. The row with ID strID is skipped so saving an existing row does not clash with
    ''' itself.
    ''' </summary>
    Public Shared Function IsExistPurchasePriceDateFrom(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                                  ByVal intProgramID As Integer, ByVal intCompanyID As Integer, ByVal strID As String, ByVal dtmDateFrom As Date, ByVal intItemID As Integer) As Boolean
        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        Dim bolReturn As Boolean = False

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' DateFrom is tested for equality, not overlap; two periods with different start
                ' dates pass even if they overlap.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "   ID " & vbCrLf &
                    "FROM mstItemPurchasePrice " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ProgramID=@ProgramID " & vbCrLf &
                    "   AND CompanyID=@CompanyID " & vbCrLf &
                    "   AND ID<>@ID " & vbCrLf &
                    "   AND ItemID=@ItemID " & vbCrLf &
                    "   AND DateFrom=@DateFrom " & vbCrLf
                .CommandText = SQLQuery
                .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
                .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
                ' Sent as DateTime, including any time of day, so a value carrying a time only
                ' matches a stored DateFrom with that same time.
                .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = dtmDateFrom
                .Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    bolReturn = True
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return bolReturn
    End Function

    ''' <summary>
    ''' Returns the highest text ID among price rows for this program, company and item, or an empty
    ''' string when there are none.
    ''' </summary>
    Public Shared Function GetIDLastPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intProgramID As Integer, intCompanyID As Integer, intItemID As Integer) As String
        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand
        Dim sqlDR As SqlDataReader = Nothing
        ' The empty string is what callers get when no price row exists for the combination.
        Dim strReturn As String = ""

        Try
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text
                ' Same ordering as GetDetailLastPurchasePrice but with no exclusion and only the
                ' ID column.
                SQLQuery = "SELECT TOP 1 " & vbCrLf &
                    "   ID " & vbCrLf &
                    "FROM mstItemPurchasePrice " & vbCrLf &
                    "WHERE  " & vbCrLf &
                    "   ProgramID=@ProgramID " & vbCrLf &
                    "   AND CompanyID=@CompanyID " & vbCrLf &
                    "   AND ItemID=@ItemID " & vbCrLf &
                    "ORDER BY " & vbCrLf &
                    "   ID DESC " & vbCrLf
                .CommandText = SQLQuery
                .Parameters.Add("@ProgramID", SqlDbType.Int).Value = intProgramID
                .Parameters.Add("@CompanyID", SqlDbType.Int).Value = intCompanyID
                .Parameters.Add("@ItemID", SqlDbType.Int).Value = intItemID
            End With

            sqlDR = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
            With sqlDR
                If .HasRows Then
                    .Read()
                    strReturn = .Item("ID")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            If Not sqlDR Is Nothing Then sqlDR.Close()
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Reads every mstItem row with its raw columns and no joins or filter. The column list matches
    ''' the parameters of SaveDataAll, so a row read here can be written back there with its IDs and
    ''' audit fields unchanged.
    ''' </summary>
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' A multi-line string literal is used here instead of vbCrLf concatenation; the line
            ' breaks inside it are part of the SQL text and harmless to the server.
            SQLQuery = "SELECT [ID]
      ,[Code]
      ,[Name]
      ,[UomID]
      ,[MinQty]
      ,[BalanceQty]
      ,[Tolerance]
      ,[StatusID]
      ,[Remarks]
      ,[CreatedBy]
      ,[CreatedDate]
      ,[LogBy]
      ,[LogDate]
      ,[LogInc]
      ,[CoAIDReceive]
      ,[CoAIDSales]
  FROM [dbo].[mstItem]
"
            .CommandText = SQLQuery
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts one item with every column taken from clsData, including CreatedBy, CreatedDate,
    ''' LogDate and LogInc. Unlike SaveData, no value comes from GETDATE(), so copied rows keep
    ''' their original audit history.
    ''' </summary>
    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal clsData As VO.Item)

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            ' There is no update branch; an ID already in mstItem is inserted again, so the table
            ' is normally cleared first with DeleteDataAll.
            SQLQuery = "INSERT INTO [dbo].[mstItem]
           ([ID]
           ,[Code]
           ,[Name]
           ,[UomID]
           ,[MinQty]
           ,[BalanceQty]
           ,[Tolerance]
           ,[StatusID]
           ,[Remarks]
           ,[CreatedBy]
           ,[CreatedDate]
           ,[LogBy]
           ,[LogDate]
           ,[LogInc]
           ,[CoAIDReceive]
           ,[CoAIDSales])
     VALUES
           (@ID
           ,@Code
           ,@Name
           ,@UomID
           ,@MinQty
           ,@BalanceQty
           ,@Tolerance
           ,@StatusID
           ,@Remarks
           ,@CreatedBy
           ,@CreatedDate
           ,@LogBy
           ,@LogDate
           ,@LogInc
           ,@CoAIDReceive
           ,@CoAIDSales)
"
            .CommandText = SQLQuery

            .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
            .Parameters.Add("@Code", SqlDbType.VarChar, 100).Value = clsData.Code
            .Parameters.Add("@Name", SqlDbType.VarChar, 500).Value = clsData.Name
            .Parameters.Add("@UomID", SqlDbType.Int).Value = clsData.UomID
            .Parameters.Add("@MinQty", SqlDbType.Decimal).Value = clsData.MinQty
            .Parameters.Add("@BalanceQty", SqlDbType.Decimal).Value = clsData.BalanceQty
            .Parameters.Add("@Tolerance", SqlDbType.Decimal).Value = clsData.Tolerance
            .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 250).Value = clsData.Remarks
            ' CreatedBy is bound separately here, whereas SaveData copies LogBy into it.
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
            .Parameters.Add("@CoAIDReceive", SqlDbType.Int).Value = clsData.CoAIDReceive
            .Parameters.Add("@CoAIDSales", SqlDbType.Int).Value = clsData.CoAIDSales
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Removes every row from mstItem in the caller's transaction. Rolling that transaction back
    ''' restores the rows, which makes clear-then-reload with SaveDataAll all-or-nothing.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            SQLQuery = "DELETE mstItem " & vbCrLf
            .CommandText = SQLQuery
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Raw read of every mstItemPurchasePrice row. The columns line up with
    ''' SaveDataAllPurchasePrice, the price-table counterpart of CollectDataForPostToHO.
    ''' </summary>
    Public Shared Function CollectDataPurchasePriceForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            SQLQuery = "SELECT [ID]
      ,[CompanyID]
      ,[ProgramID]
      ,[ItemID]
      ,[DateFrom]
      ,[DateTo]
      ,[Price]
      ,[PPN]
      ,[PPH]
      ,[Remarks]
      ,[CreatedBy]
      ,[CreatedDate]
      ,[LogBy]
      ,[LogDate]
      ,[LogInc]
  FROM [dbo].[mstItemPurchasePrice]
"
            .CommandText = SQLQuery
        End With

        Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
    End Function

    ''' <summary>
    ''' Inserts one price row with all stored values, audit fields included, taken from clsData. It
    ''' pairs with DeleteDataAllPurchasePrice the same way SaveDataAll pairs with DeleteDataAll.
    ''' </summary>
    Public Shared Sub SaveDataAllPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.ItemPurchasePrice)

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            SQLQuery = "INSERT INTO [dbo].[mstItemPurchasePrice]
           ([ID]
           ,[CompanyID]
           ,[ProgramID]
           ,[ItemID]
           ,[DateFrom]
           ,[DateTo]
           ,[Price]
           ,[PPN]
           ,[PPH]
           ,[Remarks]
           ,[CreatedBy]
           ,[CreatedDate]
           ,[LogBy]
           ,[LogDate]
           ,[LogInc])
     VALUES
           (@ID
           ,@CompanyID
           ,@ProgramID
           ,@ItemID
           ,@DateFrom
           ,@DateTo
           ,@Price
           ,@PPN
           ,@PPH
           ,@Remarks
           ,@CreatedBy
           ,@CreatedDate
           ,@LogBy
           ,@LogDate
           ,@LogInc)
"
            .CommandText = SQLQuery

            ' The ID stays text here as in every other price method, so copied IDs keep their
            ' exact characters, including any padding.
            .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
            .Parameters.Add("@CompanyID", SqlDbType.Int).Value = clsData.CompanyID
            .Parameters.Add("@ProgramID", SqlDbType.Int).Value = clsData.ProgramID
            .Parameters.Add("@ItemID", SqlDbType.Int).Value = clsData.ItemID
            .Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = clsData.DateFrom
            .Parameters.Add("@DateTo", SqlDbType.DateTime).Value = clsData.DateTo
            .Parameters.Add("@Price", SqlDbType.Decimal).Value = clsData.Price
            .Parameters.Add("@PPN", SqlDbType.Decimal).Value = clsData.PPN
            .Parameters.Add("@PPH", SqlDbType.Decimal).Value = clsData.PPH
            .Parameters.Add("@Remarks", SqlDbType.VarChar, 500).Value = clsData.Remarks
            .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
            .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
            .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
            .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
            .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Removes every price row inside the caller's transaction. A rollback restores them if the
    ''' reload that follows fails.
    ''' </summary>
    Public Shared Sub DeleteDataAllPurchasePrice(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)

        Dim SQLQuery As String
        Dim sqlCmd As SqlCommand = New SqlCommand

        With sqlCmd
            .Connection = sqlCon
            .Transaction = sqlTrans
            .CommandType = CommandType.Text
            SQLQuery = "DELETE mstItemPurchasePrice " & vbCrLf
            .CommandText = SQLQuery
        End With

        Try
            SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
        Catch ex As SqlException
            Throw ex
        End Try

    End Sub
End Class
End Namespace
