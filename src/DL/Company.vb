Imports System.Data.SqlClient

Namespace DL
''' <summary>
''' Reads mstCompany on the caller's connection and transaction.
''' </summary>
Public Class Company

    ''' <summary>
    ''' When no row has the ID, an empty VO.Company is returned rather than Nothing.
    ''' </summary>
    Public Shared Function GetDetail(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal intCompanyID As Integer) As VO.Company
        Dim cmd As New SqlCommand
        Dim sdr As SqlDataReader = Nothing
        ' Filled only when a row matches, so an unknown ID yields this object with its default
        ' field values.
        Dim clsData As New VO.Company

        Try
            With cmd
                .Connection = sqlCon
                .Transaction = sqlTrans
                .CommandType = CommandType.Text

                .CommandText = "SELECT TOP 1 " & vbCrLf &
                    "    A.ID, A.Name, A.CompanyInitial, A.Address " & vbCrLf &
                    "FROM mstCompany A " & vbCrLf &
                    "WHERE " & vbCrLf &
                    "    A.ID=@ID " & vbCrLf

                .Parameters.Add("@ID", SqlDbType.Int).Value = intCompanyID
            End With

            ' The reader runs on sqlCon inside the caller's transaction, which cmd carries.
            sdr = SQL.ExecuteReader(sqlCon, cmd, 300)

            With sdr
                ' TOP 1 on the key gives at most one row, read once here.
                If .HasRows = True Then
                    .Read()
                    clsData.ID = .Item("ID")
                    clsData.Name = .Item("Name")
                    clsData.CompanyInitial = .Item("CompanyInitial")
                    clsData.Address = .Item("Address")
                End If
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally frees sqlCon for its next reader even when the query or a field
            ' assignment throws.
            If Not sdr Is Nothing Then
                sdr.Close()
            End If
        End Try

        Return clsData
    End Function

End Class
End Namespace
