' Business-layer entry points for ledger entries, each delegating to DL.BukuBesar. ListData
' selects the default server and opens its own connection. SaveData and DeleteData instead run on
' a connection and transaction supplied by the caller, so committing or rolling back is left to
' the caller. SaveData always replaces the entry's ID with one built by GetNewID before writing.
Imports System.Data.SqlClient
Imports ERPSLib.DL

Namespace BL
    Public Class BukuBesar
        Public Shared Function ListData(intCompanyID As Integer, intProgramID As Integer, dtmDateFrom As DateTime, dtmDateTo As DateTime,
                                        Optional intCOAIDParent As Integer = 0) As DataTable
            Server.ServerDefault()

            Using sqlCon As SqlConnection = SQL.OpenConnection
                Return DL.BukuBesar.ListData(sqlCon, Nothing, intCompanyID, intProgramID, dtmDateFrom, dtmDateTo, intCOAIDParent)
            End Using
        End Function

        Private Shared Function GetNewID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, intCompanyID As Integer,
                                         intProgramID As Integer, dtmDate As Date)
            Dim clsCompany As VO.Company
            Dim strResult As String

            clsCompany = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)
            ' The prefix joins BB, the transaction date as yyMMdd, the company initial and the
            ' program ID padded to two digits, separated by dashes; program 7 gives the segment
            ' 07.
            strResult = "BB" & Format(dtmDate, "yyMMdd") & "-" & clsCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-"
            ' GetMaxID is queried with this prefix, so numbering is per prefix; a returned 12 is
            ' padded and appended as 00012.
            strResult += Format(DL.BukuBesar.GetMaxID(sqlCon, sqlTrans, strResult), "00000")

            Return strResult
        End Function

        Public Shared Function SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.BukuBesar) As String
            clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.CompanyID, clsData.ProgramID, clsData.TransactionDate)
            DL.BukuBesar.SaveData(sqlCon, sqlTrans, clsData)

            Return clsData.ID
        End Function

        Public Shared Sub DeleteData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, clsData As VO.BukuBesar)
            DL.BukuBesar.DeleteData(sqlCon, sqlTrans, clsData.ID)
        End Sub
    End Class
End Namespace
