' Reads and rewrites the mstCheckType table through the shared SQL helper, always on the
' connection and transaction the caller passes in. ListDataForCombo returns only active rows with
' their status name. CollectDataForPostToHO returns every row with exactly the columns that
' SaveDataAll inserts. SaveDataAll writes one row with its ID and audit values kept as given, and
' DeleteDataAll empties the table. Clearing with DeleteDataAll before calling SaveDataAll for each
' row lets a set of rows replace the table's contents within one transaction.
Imports System.Data.SqlClient
Imports ERPSLib.VO

Namespace DL
    ''' <summary>
    ''' All members are Shared and keep no state; each one builds its own SqlCommand bound to the
    ''' connection and transaction that were passed in.
    ''' </summary>
    Public Class CheckType

#Region " Data Access Layer "

#Region " List "

        ''' <summary>
        ''' Returns only rows whose StatusID equals the active status value, with the status name
        ''' joined in as StatusInfo. Because the join is an inner join, a row whose StatusID has no
        ''' match in mstStatus is also left out.
        ''' </summary>
        Public Shared Function ListDataForCombo(ByRef sqlCon As SqlConnection, _
                                       ByRef sqlTrans As SqlTransaction) As DataTable

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                .CommandText = "SELECT " & vbCrLf & _
                "	A.ID, A.Initial, A.Name, A.StatusID, " & _
                "MS.Name AS StatusInfo, " & _
                "A.CreatedBy, A.CreatedDate, A.LogBy, A.LogDate, " & _
                "A.LogInc" & vbCrLf & _
                "FROM mstCheckType A" & vbCrLf & _
                "INNER JOIN mstStatus MS ON  	" & vbCrLf & _
                "    A.StatusID=MS.ID 	" & vbCrLf & _
                "WHERE " & vbCrLf & _
                "   A.StatusID=@StatusID " & vbCrLf

                .Parameters.Add("@StatusID", SqlDbType.Int).Value = VO.Status.Values.Active

                Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

            End With

        End Function
        ''' <summary>
        ''' Reads every row, whatever its status, with no join. It returns the same nine columns, in
        ''' the same order, that SaveDataAll inserts, so each returned row maps directly onto a
        ''' VO.CheckType for that insert.
        ''' </summary>
        Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, _
                              ByRef sqlTrans As SqlTransaction) As DataTable

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans

                .CommandType = CommandType.Text
                .CommandText = "SELECT [ID]" & vbCrLf & _
                "      ,[Initial]" & vbCrLf & _
                "      ,[Name]" & vbCrLf & _
                "      ,[StatusID]" & vbCrLf & _
                "      ,[CreatedBy]" & vbCrLf & _
                "      ,[CreatedDate]" & vbCrLf & _
                "      ,[LogBy]" & vbCrLf & _
                "      ,[LogDate]" & vbCrLf & _
                "      ,[LogInc]" & vbCrLf & _
                "  FROM [dbo].[mstCheckType]" & vbCrLf

                Return SQL.QueryDataTable(sqlCmd, sqlTrans, 300)

            End With

        End Function

#End Region

        ''' <summary>
        ''' Inserts one row with the ID and every audit field taken exactly from clsData. Nothing is
        ''' filled from the server clock, so copied CreatedDate and LogDate values are kept as they
        ''' are. A SqlException from the insert is thrown back to the caller.
        ''' </summary>
        Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection,
                             ByRef sqlTrans As SqlTransaction,
                             ByVal clsData As VO.CheckType)

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "INSERT INTO [dbo].[mstCheckType]" & vbCrLf & _
                "           ([ID]" & vbCrLf & _
                "           ,[Initial]" & vbCrLf & _
                "           ,[Name]" & vbCrLf & _
                "           ,[StatusID]" & vbCrLf & _
                "           ,[CreatedBy]" & vbCrLf & _
                "           ,[CreatedDate]" & vbCrLf & _
                "           ,[LogBy]" & vbCrLf & _
                "           ,[LogDate]" & vbCrLf & _
                "           ,[LogInc])" & vbCrLf & _
                "     VALUES" & vbCrLf & _
                "           (@ID " & vbCrLf & _
                "           ,@Initial " & vbCrLf & _
                "           ,@Name " & vbCrLf & _
                "           ,@StatusID " & vbCrLf & _
                "           ,@CreatedBy " & vbCrLf & _
                "           ,@CreatedDate " & vbCrLf & _
                "           ,@LogBy " & vbCrLf & _
                "           ,@LogDate " & vbCrLf & _
                "           ,@LogInc )" & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                ' The parameter sizes cap what is sent: a string longer than 100 characters for
                ' Initial, or 500 for Name, is cut to that size by the parameter.
                .Parameters.Add("@Initial", SqlDbType.VarChar, 100).Value = clsData.Initial
                .Parameters.Add("@Name", SqlDbType.VarChar, 500).Value = clsData.Name
                .Parameters.Add("@StatusID", SqlDbType.Int).Value = clsData.StatusID
                .Parameters.Add("@CreatedBy", SqlDbType.VarChar, 20).Value = clsData.CreatedBy
                .Parameters.Add("@CreatedDate", SqlDbType.DateTime).Value = clsData.CreatedDate
                .Parameters.Add("@LogBy", SqlDbType.VarChar, 20).Value = clsData.LogBy
                .Parameters.Add("@LogDate", SqlDbType.DateTime).Value = clsData.LogDate
                .Parameters.Add("@LogInc", SqlDbType.Int).Value = clsData.LogInc

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch e As SqlException
                Throw e
            End Try

        End Sub
        ''' <summary>
        ''' Removes every row in mstCheckType, because there is no WHERE clause. Since it runs
        ''' inside the caller's transaction, the removal stands or falls with the rest of that
        ''' transaction.
        ''' </summary>
        Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection,
                             ByRef sqlTrans As SqlTransaction)

            Dim sqlCmd As New SqlCommand
            With sqlCmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "DELETE mstCheckType " & vbCrLf

            End With

            Try
                SQL.ExecuteNonQuery(sqlCmd, sqlTrans)
            Catch e As SqlException
                Throw e
            End Try

        End Sub

#End Region

    End Class

End Namespace
