' Reads and writes rows of the sysPostData table. Each method builds a SqlCommand on the
' connection and transaction the caller passes in, then hands it to the SQL helper. Each
' single-row lookup opens a reader, copies at most one row into a VO.PostData or a scalar, and
' closes the reader in a Finally block. GetMaxID works out the next three-digit suffix for an ID
' prefix, and DataExists checks whether an ID is already stored. Both read the same ID column that
' SaveData writes.
Namespace DL
Public Class PostData
#Region "Constructor"
	Public Sub New()
	End Sub
#End Region

#Region "$Views"
	'************************************************************
	' Gets Query of Summary Table 
	' Created Date : 2010-03-05
	'************************************************************
	Public Shared Function ListData(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
		Dim sqlCmd As New SqlClient.SqlCommand()
		With sqlCmd
			.Connection = sqlCon
			.Transaction = sqlTrans
			' The always-true 1=1 condition leaves the filter open, so this query returns every
			' row of the table.
			.CommandText = "SELECT " & vbCrLf &
						   vbTab & "A.ID, A.ModuleID, A.PostDate, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
						   vbTab & "A.LogInc" & vbCrLf &
						   "FROM sysPostData A" & vbCrLf &
						   "WHERE " & vbCrLf &
						   vbTab & "1=1" & vbCrLf

		End With

		Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)
	End Function
#End Region

#Region "$Save"
	'*****************************************************************
	' Insert Data
	' Date : 2010-03-05
	'*****************************************************************
	Public Shared Sub SaveData(ByRef sqlCon As SqlClient.SqlConnection,
							   ByRef sqlTrans As SqlClient.SqlTransaction,
							   ByVal bolNew As Boolean,
							   ByVal clsData As VO.PostData)
		Dim sqlCmd As New SqlClient.SqlCommand

		With sqlCmd
			.Connection = sqlCon
			.Transaction = sqlTrans
			' CreatedBy and LogBy both take @LogBy, and CreatedDate and LogDate both take the
			' server clock through GETDATE(). LogInc is not in the column list, so the table
			' supplies its value.
			.CommandText = "INSERT INTO sysPostData" & vbCrLf &
						   vbTab & "(ID, ModuleID, PostDate, CreatedBy, CreatedDate, LogBy, LogDate)" & vbCrLf &
						   "VALUES " & vbCrLf &
						   vbTab & "(@ID, @ModuleID, @PostDate, @LogBy, GETDATE(), @LogBy, GETDATE())" & vbCrLf
			.Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
			.Parameters.Add("@ModuleID", SqlDbType.Int).Value = clsData.ModuleID
			.Parameters.Add("@PostDate", SqlDbType.DateTime).Value = clsData.PostDate
			.Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy

		End With

		' A SqlException, such as a duplicate ID, is passed on to the caller, who decides whether
		' to roll back the shared transaction.
		Try
			SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
		Catch exSQL As SqlClient.SqlException
			Throw exSQL
		End Try
	End Sub

#End Region

#Region "$Get"
	'************************************************************************************
	' Get All values and return collection (Class)
	' Date : 2010-03-05
	'************************************************************************************
	Public Shared Function GetDetail(ByRef sqlCon As SqlClient.SqlConnection,
									 ByRef sqlTrans As SqlClient.SqlTransaction,
									 ByVal strID As String) As VO.PostData
		Dim sqlCmd As New SqlClient.SqlCommand
		Dim sdrData As SqlClient.SqlDataReader = Nothing
		' The object is created before the query runs. If no row matches, the method returns an
		' object with default field values instead of Nothing, so DataExists is the way to tell
		' the two cases apart.
		Dim clsData As New VO.PostData

		Try
			With sqlCmd
				.Connection = sqlCon
				.Transaction = sqlTrans
				.CommandText = "SELECT TOP 1 " & vbCrLf &
							   vbTab & "A.ID, A.ModuleID, A.PostDate, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
							   vbTab & "A.LogInc" & vbCrLf &
							   "FROM sysPostData A" & vbCrLf &
							   "WHERE" & vbCrLf &
							   vbTab & "A.ID=@ID" & vbCrLf
				.Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID

			End With

			' The command already carries the transaction, so only the connection is passed here.
			sdrData = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
			With sdrData
				If .HasRows = True Then
					.Read()

					' CStr, CInt and CDate throw on DBNull, so a stored NULL in any of these eight
					' columns makes the whole lookup fail.
					clsData.ID = CStr(sdrData("ID"))
					clsData.ModuleID = CInt(sdrData("ModuleID"))
					clsData.PostDate = CDate(sdrData("PostDate"))
					clsData.CreatedBy = CStr(sdrData("CreatedBy"))
					clsData.CreatedDate = CDate(sdrData("CreatedDate"))
					clsData.LogBy = CStr(sdrData("LogBy"))
					clsData.LogDate = CDate(sdrData("LogDate"))
					clsData.LogInc = CInt(sdrData("LogInc"))
				End If

			End With

		Catch Ex As Exception
			Throw Ex
		Finally
			' The reader is closed even when a read fails. An open reader would block further
			' commands on the same connection.
			If sdrData IsNot Nothing Then sdrData.Close()
		End Try
		Return clsData
	End Function

	'************************************************************************************
	' Get All values and return collection (Class)
	' Date : 2010-03-05
	'************************************************************************************
	Public Shared Function GetDetailByModuleID(ByRef sqlCon As SqlClient.SqlConnection,
											   ByRef sqlTrans As SqlClient.SqlTransaction,
											   ByVal intModuleID As Integer) As VO.PostData
		Dim sqlCmd As New SqlClient.SqlCommand
		Dim sdrData As SqlClient.SqlDataReader = Nothing
		Dim clsData As New VO.PostData

		Try
			With sqlCmd
				.Connection = sqlCon
				.Transaction = sqlTrans
				' With TOP 1 and ORDER BY ID DESC, the row with the highest ID string for the
				' module wins. For example, "AB-12345-010" beats "AB-12345-009".
				.CommandText = "SELECT TOP 1 " & vbCrLf &
							   vbTab & "A.ID, A.ModuleID, A.PostDate, A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & vbCrLf &
							   vbTab & "A.LogInc" & vbCrLf &
							   "FROM sysPostData A" & vbCrLf &
							   "WHERE" & vbCrLf &
							   vbTab & "A.ModuleID=@ModuleID" & vbCrLf &
							   "ORDER BY A.ID DESC " & vbCrLf
				.Parameters.Add("@ModuleID", SqlDbType.Int).Value = intModuleID

			End With

			sdrData = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
			With sdrData
				If .HasRows = True Then
					.Read()

					clsData.ID = CStr(sdrData("ID"))
					clsData.ModuleID = CInt(sdrData("ModuleID"))
					clsData.PostDate = CDate(sdrData("PostDate"))
					clsData.CreatedBy = CStr(sdrData("CreatedBy"))
					clsData.CreatedDate = CDate(sdrData("CreatedDate"))
					clsData.LogBy = CStr(sdrData("LogBy"))
					clsData.LogDate = CDate(sdrData("LogDate"))
					clsData.LogInc = CInt(sdrData("LogInc"))
				End If

			End With

		Catch Ex As Exception
			Throw Ex
		Finally
			If sdrData IsNot Nothing Then sdrData.Close()
		End Try
		Return clsData
	End Function

	'************************************************************************************
	' Get Max ID
	' Format XX-XXXXX-XXX
	' Date : 2010-03-05
	'************************************************************************************
	Public Shared Function GetMaxID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal strID As String) As Integer
		Dim sqlCmd As New SqlClient.SqlCommand
		Dim sdrData As SqlClient.SqlDataReader = Nothing
		' 1 is the result when no stored ID starts with the given prefix.
		Dim intMaxID As Integer = 1

		Try
			With sqlCmd
				.Connection = sqlCon
				.Transaction = sqlTrans
				' LEFT(ID,@Length) matches IDs by prefix and RIGHT(ID,3) takes their last three
				' characters. Because the sort is on the whole ID string, the highest suffix comes
				' first only when the matching IDs all have the same length.
				.CommandText = "SELECT TOP 1 " & vbCrLf &
							   "   ID=ISNULL(RIGHT(ID,3),0) " & vbCrLf &
							   "FROM sysPostData " & vbCrLf &
							   "WHERE  " & vbCrLf &
							   "   LEFT(ID,@Length)=@ID " & vbCrLf &
							   "ORDER BY ID DESC " & vbCrLf
				.Parameters.Add("@Length", SqlDbType.Int).Value = Len(strID)
				.Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
			End With
			sdrData = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
			With sdrData
				If .HasRows = True Then
					.Read()
					' The three-character string is added to 1 as a number. For prefix "AB-12345-"
					' with a highest stored ID of "AB-12345-007", the result is 8. A non-numeric
					' tail makes this conversion throw, and a tail of "999" gives 1000.
					intMaxID = CInt(sdrData("ID") + 1)
				End If

			End With

		Catch Ex As Exception
			Throw Ex
		Finally
			If sdrData IsNot Nothing Then sdrData.Close()
		End Try
		Return intMaxID
	End Function

	'************************************************************************************
	' Check whether Data exists
	' Date : 2010-03-05
	'************************************************************************************
	Public Shared Function DataExists(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, ByVal strID As String) As Boolean
		Dim sqlCmd As New SqlClient.SqlCommand
		Dim sdrData As SqlClient.SqlDataReader = Nothing
		Dim bolData As Boolean = False

		Try
			With sqlCmd
				.Connection = sqlCon
				.Transaction = sqlTrans
				' Only the existence of a row matters here, so a single ID column is enough.
				.CommandText = "SELECT TOP 1" & vbCrLf &
							   vbTab & "ID" & vbCrLf &
							   "FROM sysPostData" & vbCrLf &
							   "WHERE " & vbCrLf &
							   vbTab & "ID=@ID" & vbCrLf
				.Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = strID
			End With
			sdrData = SQL.ExecuteReader(sqlCon, sqlCmd, 300)
			With sdrData
				' HasRows alone decides the result, and the row's value is never read.
				If .HasRows = True Then
					.Read()
					bolData = True
				End If

			End With

		Catch Ex As Exception
			Throw Ex
		Finally
			If sdrData IsNot Nothing Then sdrData.Close()
		End Try
		Return bolData
	End Function
#End Region

End Class
End Namespace
