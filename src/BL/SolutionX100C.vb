' Pass-through operations for template rows that run on a connection and transaction the caller
' supplies, so that listing, wiping and re-saving templates can all share one transaction.
Imports ERPSLib.DL

Namespace BL
Public Class SolutionX100C

    Public Shared Function CollectDataBioTemplateForPostToHO(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction) As DataTable
        Return DL.SolutionX100C.ListDataBioTemplate(sqlCon, sqlTrans)
    End Function

    Public Shared Sub DeleteDataAllBioTemplate(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction)
        DL.SolutionX100C.DeleteDataAllBioTemplate(sqlCon, sqlTrans)
    End Sub

    Public Shared Sub SaveDataAllBioTemplate(ByRef sqlCon As SqlClient.SqlConnection, ByRef sqlTrans As SqlClient.SqlTransaction, clsData As VO.BioTemplate)
        Dim bolNew As Boolean = True
        ' The save flag sent to SaveDataBioTemplate is False when a row already matches all five
        ' fields (user pin, type, version, template number and template index), and True
        ' otherwise.
        If DL.SolutionX100C.DataExistsBioTemplate(sqlCon, sqlTrans, clsData.UserPin, clsData.BioType, clsData.Version, clsData.TemplateNo, clsData.TemplateNoIndex) = True Then
            bolNew = False
        End If
        DL.SolutionX100C.SaveDataBioTemplate(sqlCon, sqlTrans, bolNew, clsData)
    End Sub

End Class
End Namespace
