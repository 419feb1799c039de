' Business-layer wrappers around DL.PostData: each public method calls Server.ServerDefault, opens
' a connection and delegates, and only SaveData uses a transaction, so ID generation and the save
' commit or roll back together.
Imports ERPSLib.VO

Namespace BL
Public Class PostData

#Region "List Data"
    Public Shared Function ListData() As DataTable
        Server.ServerDefault()
        Using cn As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Return DL.PostData.ListData(cn, Nothing)
        End Using
    End Function
#End Region

#Region "Data"
    ''' <summary>
    ''' Builds a prefix of date, two-digit program, two-digit company and three-digit module, e.g.
    ''' 1, 2, 5 gives "yyMMdd-01-02-005-", then appends DL.PostData.GetMaxID for that prefix as
    ''' three digits.
    ''' </summary>
    Private Shared Function GetNewID(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, intProgramID As Integer, intCompanyID As Integer, intModulesID As Integer)
        Dim _id As String = Format(Now, "yyMMdd") & "-" & Format(intProgramID, "00") & "-" & Format(intCompanyID, "00") & "-" & Format(intModulesID, "000") & "-"
        _id &= Format(DL.PostData.GetMaxID(sqlCon, sqlTrans, _id), "000")
        Return _id
    End Function

    Public Shared Function SaveData(bolNew As Boolean, clsData As VO.PostData) As String
        Server.ServerDefault()
        Using cn As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Dim tran As SqlClient.SqlTransaction = cn.BeginTransaction
            Try
                If bolNew = True Then
                    ' Only new records get a generated ID; updates keep the caller's ID.
                    clsData.ID = GetNewID(cn, tran, clsData.ProgramID, clsData.CompanyID, clsData.ModuleID)
                End If
                DL.PostData.SaveData(cn, tran, bolNew, clsData)
                tran.Commit()
            Catch ex As Exception
                tran.Rollback()
                Throw ex
            End Try
        End Using
        ' The ID is returned only after a successful commit.
        Return clsData.ID
    End Function

    Public Shared Function GetDetail(strID As String) As VO.PostData
        Server.ServerDefault()
        Using cn As SqlClient.SqlConnection = DL.SQL.OpenConnection
            Return DL.PostData.GetDetail(cn, Nothing, strID)
        End Using
    End Function
#End Region

End Class
End Namespace
