' Business-layer access to chart-of-account-type records, where each method passes its work to the
' matching DL.ChartOfAccountType call. The basic operations first call Server.ServerDefault. They
' then open their own connection in a Using block, so it is disposed on return or on an exception,
' and they pass Nothing as the transaction. The post-to-HO and post-to-branch methods skip
' ServerDefault and use the connection and transaction supplied by the caller, so the caller owns
' commit, rollback and call order.
#Region "Imports"
Imports VO = ERPSLib.VO
Imports DL = ERPSLib.DL
Imports System.Data.SqlClient
#End Region

Namespace BL
Public Class ChartOfAccountType

#Region "Basic Operation Functions"
    Public Shared Function ListData() As DataTable
        Server.ServerDefault()
        Using SQLCon As SqlConnection = DL.SQL.OpenConnection()
            Return DL.ChartOfAccountType.ListData(SQLCon, Nothing)
        End Using
    End Function

    Public Shared Function ListDataForCombo() As DataTable
        Server.ServerDefault()
        Using SQLCon As SqlConnection = DL.SQL.OpenConnection()
            Return DL.ChartOfAccountType.ListDataForCombo(SQLCon, Nothing)
        End Using
    End Function


    ''' <summary>
    ''' For a new record, the ID comes from DL GetMaxID on the same connection before the save. The
    ''' method returns clsData.ID, which is that assigned ID for inserts and the caller's ID for
    ''' updates.
    ''' </summary>
    Public Shared Function SaveData(bolNew As Boolean, clsData As VO.ChartOfAccountType) As Integer
        Server.ServerDefault()

        Try
            Using SQLCon As SqlConnection = DL.SQL.OpenConnection()
                If bolNew Then
                    clsData.ID = DL.ChartOfAccountType.GetMaxID(SQLCon, Nothing)
                End If
                DL.ChartOfAccountType.SaveData(SQLCon, Nothing, bolNew, clsData)
            End Using
        Catch ex As Exception
            Throw ex
        End Try

        Return clsData.ID
    End Function

    Public Shared Function GetDetail(intID As Integer) As VO.ChartOfAccountType
        Server.ServerDefault()
        Using SQLCon As SqlConnection = DL.SQL.OpenConnection()
            Return DL.ChartOfAccountType.GetDetail(SQLCon, Nothing, intID)
        End Using
    End Function

    Public Shared Sub DeleteData(intID As Integer)
        Server.ServerDefault()
        Using SQLCon As SqlConnection = DL.SQL.OpenConnection()
            DL.ChartOfAccountType.DeleteData(SQLCon, Nothing, intID)
        End Using
    End Sub

#End Region

#Region "Post To HO"
    Public Shared Function CollectDataForPostToHO(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction) As DataTable
        Return DL.ChartOfAccountType.CollectDataForPostToHO(sqlCon, sqlTrans)
    End Function
#End Region

#Region "Post To Branch - by Pass"
    ''' <summary>
    ''' DeleteDataAll and SaveDataAll share the caller's transaction, so a full delete followed by
    ''' saves can be committed or rolled back as one unit.
    ''' </summary>
    Public Shared Sub DeleteDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction)
        DL.ChartOfAccountType.DeleteDataAll(sqlCon, sqlTrans)
    End Sub

    Public Shared Sub SaveDataAll(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.ChartOfAccountType)
        DL.ChartOfAccountType.SaveDataAll(sqlCon, sqlTrans, clsData)
    End Sub
#End Region

End Class
End Namespace
