' Reads and writes rows of the USERINFO and Biotemplate tables in the attendance-machine database,
' whose name comes from VO.DefaultServer.DatabaseAttendanceMachine and is joined into each
' statement as a three-part name. Every method takes the caller's open connection and transaction
' and puts both on its command, so all reads and writes take part in that transaction and nothing
' here commits or rolls back. The bolNew flag given to each Save method picks INSERT or UPDATE.
' Each DataExists method matches on the same key columns as the WHERE clause of the matching
' UPDATE, so its result fits that flag. GetMaxIDAttendance supplies the next free USERID, and
' every reader is closed in a Finally block.
#Region "Imports"

Imports System.Data.SqlClient

#End Region


Namespace DL

    Public Class SolutionX100C

        ''' <summary>
        ''' When bolNew is True, inserts one USERINFO row: USERID comes from
        ''' clsData.UserIDAttendanceMachine, BADGENUMBER from clsData.ID and NAME from
        ''' clsData.FullName, and every other column gets a fixed literal. When bolNew is False,
        ''' only NAME is rewritten on the rows whose BADGENUMBER equals clsData.ID. If no row has
        ''' that badge, the update changes nothing.
        ''' </summary>
        Shared Sub SaveDataAttendance(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                    ByVal bolNew As Boolean, ByVal clsData As VO.Employee)
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans

                If bolNew Then
                    ' The database name is joined into the text because an object name cannot be
                    ' passed as a SQL parameter.
                    .CommandText = "INSERT INTO " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.USERINFO " + vbCrLf +
                        vbTab + "(USERID, BADGENUMBER, NAME, DEFAULTDEPTID, ATT, INLATE, OUTEARLY, OVERTIME, SEP, HOLIDAY, LUNCHDURATION, MVerifyPass, privilege, " + vbCrLf +
                        vbTab + " InheritDeptSch, InheritDeptSchClass, AutoSchPlan, MinAutoSchInterval, RegisterOT, InheritDeptRule, EMPRIVILEGE, CardNo, FaceGroup, " + vbCrLf +
                        vbTab + " AccGroup, UseAccGroupTZ, VerifyCode, Expires, ValidCount, TimeZone1, TimeZone2, TimeZone3, FSelected)" + vbCrLf +
                        "VALUES " + vbCrLf +
                        vbTab + "(@USERID, @ID, @FullName, 1, 1, 1, 1, 1, 1, 1, 1, '123456', 0, " + vbCrLf +
                        "    1, 1, 1, 24, 1, 1, 0, '', 0, " + vbCrLf +
                        "    1, 1, 0, 0, 0, 1, 0, 0, 0)" + vbCrLf
                Else
                    .CommandText = "UPDATE " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.USERINFO SET " + vbCrLf +
                        vbTab + "NAME=@FullName " + vbCrLf +
                        "WHERE" + vbCrLf +
                        vbTab + "BADGENUMBER=@ID" + vbCrLf
                End If

                ' All three parameters are added in both branches, but only the INSERT text uses
                ' @USERID. The UPDATE uses only @ID and @FullName.
                .Parameters.Add("@USERID", SqlDbType.Int).Value = clsData.UserIDAttendanceMachine
                .Parameters.Add("@ID", SqlDbType.VarChar, 100).Value = clsData.ID
                .Parameters.Add("@FullName", SqlDbType.VarChar, 100).Value = clsData.FullName

            End With

            Try
                ' The command already carries the caller's connection and transaction. The
                ' transaction is passed on as well, so the write commits or rolls back with the
                ' rest of the caller's work.
                SQL.ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Returns True when at least one USERINFO row has BADGENUMBER equal to strBadgeNumber, and
        ''' False otherwise. An empty string is matched literally against stored badge numbers.
        ''' </summary>
        Shared Function DataExistsAttendance(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                            ByVal strBadgeNumber As String) As Boolean
            Dim sqlComm As New SqlCommand
            Dim sqlDr As SqlDataReader = Nothing
            Dim Result As Boolean = False

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    .CommandText = "SELECT TOP 1" + vbCrLf +
                        vbTab + "USERID" + vbCrLf +
                        "FROM " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.USERINFO " + vbCrLf +
                        "WHERE " + vbCrLf +
                        vbTab + "BADGENUMBER=@ID" + vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 24).Value = strBadgeNumber

                End With

                ' The reader is kept in sqlDr so the Finally block can close it even when reading
                ' throws. An open reader blocks further commands on the same connection unless
                ' multiple active result sets are enabled.
                sqlDr = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlDr
                    ' HasRows alone decides the result. The Read call only moves onto the row, and
                    ' its value is never used.
                    If .HasRows Then
                        .Read()
                        Result = True
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not sqlDr Is Nothing Then sqlDr.Close()
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Looks up the USERID stored for a badge number and returns 0 when no row matches. A
        ''' stored USERID of 0 therefore looks the same as a missing badge. If several rows share
        ''' the badge, TOP 1 with no ORDER BY returns any one of them.
        ''' </summary>
        Shared Function GetIDAttendance(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                            ByVal strBadgeNumber As String) As Integer
            Dim sqlComm As New SqlCommand
            Dim sqlDr As SqlDataReader = Nothing
            Dim Result As Integer = 0

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    .CommandText = "SELECT TOP 1" + vbCrLf +
                        vbTab + "USERID" + vbCrLf +
                        "FROM " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.USERINFO " + vbCrLf +
                        "WHERE " + vbCrLf +
                        vbTab + "BADGENUMBER=@ID" + vbCrLf

                    .Parameters.Add("@ID", SqlDbType.VarChar, 24).Value = strBadgeNumber

                End With

                sqlDr = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlDr
                    If .HasRows Then
                        .Read()
                        ' USERID is read by column name, so this depends on the SELECT list above
                        ' still naming that column.
                        Result = CInt(.Item("USERID"))
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not sqlDr Is Nothing Then sqlDr.Close()
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Returns one more than the highest USERID in USERINFO, or 1 when the table is empty. For
        ''' example, if the highest USERID is 57, the result is 58. The read runs inside the
        ''' caller's transaction, so an insert made earlier in that transaction is already counted.
        ''' </summary>
        Shared Function GetMaxIDAttendance(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As Integer
            Dim sqlComm As New SqlCommand
            Dim sqlDr As SqlDataReader = Nothing
            Dim Result As Integer = 1

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    .CommandText = "SELECT TOP 1" + vbCrLf +
                        vbTab + "USERID" + vbCrLf +
                        "FROM " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.USERINFO " + vbCrLf +
                        "ORDER BY USERID DESC " + vbCrLf

                End With

                sqlDr = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlDr
                    If .HasRows Then
                        .Read()
                        ' Item returns an Object. Under late binding, adding 1 gives a number, and
                        ' CInt turns it into the Integer result; for example, 57 becomes 58.
                        Result = CInt(.Item("USERID") + 1)
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                If Not sqlDr Is Nothing Then sqlDr.Close()
            End Try

            Return Result
        End Function

        ''' <summary>
        ''' Returns every Biotemplate row with the fourteen listed columns, with no filter and no
        ''' ORDER BY, so row order is not fixed. The SQL helper fills the DataTable inside the
        ''' caller's transaction.
        ''' </summary>
        Shared Function ListDataBioTemplate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandText = "SELECT [ID]" + vbCrLf +
                    "      ,[user_id]" + vbCrLf +
                    "      ,[user_pin]" + vbCrLf +
                    "      ,[create_operator]" + vbCrLf +
                    "      ,[create_time]" + vbCrLf +
                    "      ,[valid_flag]" + vbCrLf +
                    "      ,[is_duress]" + vbCrLf +
                    "      ,[bio_type]" + vbCrLf +
                    "      ,[version]" + vbCrLf +
                    "      ,[data_format]" + vbCrLf +
                    "      ,[template_no]" + vbCrLf +
                    "      ,[template_no_index]" + vbCrLf +
                    "      ,[Template_Data]" + vbCrLf +
                    "      ,[nOldType]" + vbCrLf +
                    "FROM " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.Biotemplate" + vbCrLf
            End With

            Return SQL.QueryDataTable(sqlComm, sqlTrans, 300)
        End Function

        ''' <summary>
        ''' Removes every row from Biotemplate, since the statement has no WHERE clause. Because it
        ''' runs in the caller's transaction, a rollback by the caller brings the rows back.
        ''' </summary>
        Shared Sub DeleteDataAllBioTemplate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans
                ' In T-SQL, "DELETE table" is accepted as shorthand for "DELETE FROM table".
                .CommandText = "DELETE " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.Biotemplate" + vbCrLf
            End With

            Try
                SQL.ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' On insert, ID is left out of the column list, so its value comes from the table rather
        ''' than from clsData.ID. On update, the row is found by five columns (user_pin, bio_type,
        ''' version, template_no, template_no_index), and those columns are never changed. The other
        ''' eight columns, including user_id, are overwritten.
        ''' </summary>
        Shared Sub SaveDataBioTemplate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                    ByVal bolNew As Boolean, ByVal clsData As VO.BioTemplate)
            Dim sqlComm As New SqlCommand
            With sqlComm
                .Connection = sqlCon
                .Transaction = sqlTrans

                If bolNew Then
                    .CommandText = "INSERT INTO " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.Biotemplate" + vbCrLf +
                        vbTab + "(user_id, user_pin, create_operator, create_time, valid_flag, is_duress, " + vbCrLf +
                        vbTab + " bio_type, version, data_format, template_no, template_no_index, Template_Data, " + vbCrLf +
                        vbTab + " nOldType)" + vbCrLf +
                        "VALUES " + vbCrLf +
                        vbTab + "(@user_id, @user_pin, @create_operator, @create_time, @valid_flag, @is_duress, " + vbCrLf +
                        vbTab + " @bio_type, @version, @data_format, @template_no, @template_no_index, @Template_Data, " + vbCrLf +
                        vbTab + " @nOldType)" + vbCrLf
                Else
                    .CommandText = "UPDATE " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.Biotemplate SET " + vbCrLf +
                        vbTab + "user_id=@user_id, " + vbCrLf +
                        vbTab + "create_operator=@create_operator, " + vbCrLf +
                        vbTab + "create_time=@create_time, " + vbCrLf +
                        vbTab + "valid_flag=@valid_flag, " + vbCrLf +
                        vbTab + "is_duress=@is_duress, " + vbCrLf +
                        vbTab + "data_format=@data_format, " + vbCrLf +
                        vbTab + "Template_Data=@Template_Data, " + vbCrLf +
                        vbTab + "nOldType=@nOldType" + vbCrLf +
                        "WHERE" + vbCrLf +
                        vbTab + "user_pin=@user_pin" + vbCrLf +
                        vbTab + "AND bio_type=@bio_type" + vbCrLf +
                        vbTab + "AND version=@version" + vbCrLf +
                        vbTab + "AND template_no=@template_no" + vbCrLf +
                        vbTab + "AND template_no_index=@template_no_index" + vbCrLf
                End If

                .Parameters.Add("@ID", SqlDbType.Int).Value = clsData.ID
                .Parameters.Add("@user_id", SqlDbType.Int).Value = clsData.UserID
                ' The five key values are used by both statements: as column values on insert and
                ' as the row filter on update.
                .Parameters.Add("@user_pin", SqlDbType.VarChar, 64).Value = clsData.UserPin
                .Parameters.Add("@create_operator", SqlDbType.VarChar, 30).Value = clsData.CreateOperator
                .Parameters.Add("@create_time", SqlDbType.DateTime).Value = clsData.CreateTime
                .Parameters.Add("@valid_flag", SqlDbType.Int).Value = clsData.ValidFlag
                .Parameters.Add("@is_duress", SqlDbType.Int).Value = clsData.IsDuress
                .Parameters.Add("@bio_type", SqlDbType.Int).Value = clsData.BioType
                .Parameters.Add("@version", SqlDbType.VarChar, 20).Value = clsData.Version
                .Parameters.Add("@data_format", SqlDbType.Int).Value = clsData.DataFormat
                .Parameters.Add("@template_no", SqlDbType.Int).Value = clsData.TemplateNo
                .Parameters.Add("@template_no_index", SqlDbType.Int).Value = clsData.TemplateNoIndex
                .Parameters.Add("@Template_Data", SqlDbType.VarChar, 3000).Value = clsData.TemplateData
                .Parameters.Add("@nOldType", SqlDbType.Int).Value = clsData.nOldType

            End With

            Try
                SQL.ExecuteNonQuery(sqlComm, sqlTrans)
            Catch ex As SqlException
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Returns True when a Biotemplate row matches all five key values, the same columns the
        ''' update in SaveDataBioTemplate filters on. True therefore means that update would find at
        ''' least that row, and False means an insert is needed.
        ''' </summary>
        Shared Function DataExistsBioTemplate(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction,
                                            ByVal strUserPin As String, ByVal intBioType As Integer, ByVal strVersion As String,
                                            ByVal intTemplateNo As Integer, ByVal intTemplateNoIndex As Integer) As Boolean
            Dim sqlComm As New SqlCommand
            Dim sqlDr As SqlDataReader = Nothing
            Dim Result As Boolean = False

            Try
                With sqlComm
                    .Connection = sqlCon
                    .Transaction = sqlTrans

                    ' The parameter names here (@UserPin and the others) are separate from the
                    ' ones in SaveDataBioTemplate, since each method builds its own command. The
                    ' text after @Version has no trailing space, but the line break that follows
                    ' still separates it from AND.
                    .CommandText = "SELECT TOP 1" + vbCrLf +
                        vbTab + "ID" + vbCrLf +
                        "FROM " + VO.DefaultServer.DatabaseAttendanceMachine + ".dbo.Biotemplate " + vbCrLf +
                        "WHERE " + vbCrLf +
                        vbTab + "user_pin=@UserPin " + vbCrLf +
                        vbTab + "AND bio_type=@BioType " + vbCrLf +
                        vbTab + "AND version=@Version" + vbCrLf +
                        vbTab + "AND template_no=@TemplateNo " + vbCrLf +
                        vbTab + "AND template_no_index=@TemplateNoIndex " + vbCrLf

                    .Parameters.Add("@UserPin", SqlDbType.VarChar, 64).Value = strUserPin
                    .Parameters.Add("@BioType", SqlDbType.Int).Value = intBioType
                    .Parameters.Add("@Version", SqlDbType.VarChar, 20).Value = strVersion
                    .Parameters.Add("@TemplateNo", SqlDbType.Int).Value = intTemplateNo
                    .Parameters.Add("@TemplateNoIndex", SqlDbType.Int).Value = intTemplateNoIndex

                End With

                sqlDr = SQL.ExecuteReader(sqlCon, sqlComm, 300)
                With sqlDr
                    If .HasRows Then
                        .Read()
                        Result = True
                    End If
                End With
            Catch ex As Exception
                Throw ex
            Finally
                ' Closing the reader frees the shared connection for the caller's next command in
                ' the same transaction.
                If Not sqlDr Is Nothing Then sqlDr.Close()
            End Try

            Return Result
        End Function

    End Class

End Namespace
