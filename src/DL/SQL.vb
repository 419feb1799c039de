Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' The connection and command helpers of every DL class. BL.Server sets where they connect.
''' </summary>
Public Class SQL
    Public Shared strServer As String
    Public Shared strDatabase As String
    Public Shared strUserID As String
    Public Shared strPassword As String
    ''' <summary>
    ''' When bolUseTrans is True, a DL method that checks it runs under sqlTrans.
    ''' </summary>
    Public Shared bolUseTrans As Boolean
    Public Shared sqlTrans As SqlTransaction

    Public Shared Function OpenConnection() As SqlConnection
        Dim sqlCon As New SqlConnection("Data Source=" & strServer & ";Initial Catalog=" & strDatabase & ";User ID=" & strUserID & ";Password=" & strPassword)
        sqlCon.Open()
        Return sqlCon
    End Function

    Public Shared Function QueryDataTable(ByVal sqlCmd As SqlCommand, ByRef sqlTrans As SqlTransaction, ByVal intTimeout As Integer) As DataTable
        Dim dtData As New DataTable
        sqlCmd.CommandTimeout = intTimeout
        Using sdr As SqlDataReader = sqlCmd.ExecuteReader()
            dtData.Load(sdr)
        End Using
        Return dtData
    End Function

    Public Shared Function ExecuteReader(ByRef sqlCon As SqlConnection, ByVal sqlCmd As SqlCommand, ByVal intTimeout As Integer) As SqlDataReader
        sqlCmd.CommandTimeout = intTimeout
        Return sqlCmd.ExecuteReader()
    End Function

    Public Shared Sub ExecuteNonQuery(ByVal sqlCmd As SqlCommand, ByRef sqlTrans As SqlTransaction)
        sqlCmd.ExecuteNonQuery()
    End Sub
End Class
End Namespace
