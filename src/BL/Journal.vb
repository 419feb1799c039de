Imports System.Data.SqlClient

Namespace BL
''' <summary>
''' Journals written by the generate-journal jobs. Both calls run on the caller's connection and
''' transaction.
''' </summary>
Public Class Journal

    ''' <summary>
    ''' JR + yyyyMMdd + "-" + company initial + "-" + two-digit program + "-" + four-digit sequence.
    ''' </summary>
    Private Shared Function GetNewID(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal dtmTransDate As Date,
                                     ByVal intCompanyID As Integer, ByVal intProgramID As Integer) As String
        Dim clsCompany As VO.Company = DL.Company.GetDetail(sqlCon, sqlTrans, intCompanyID)
        Dim strID As String = "JR" & Format(dtmTransDate, "yyyyMMdd") & "-" & clsCompany.CompanyInitial & "-" & Format(intProgramID, "00") & "-"
        Return strID & Format(DL.Journal.GetMaxID(sqlCon, sqlTrans, strID) + 1, "0000")
    End Function

    ''' <summary>
    ''' A new journal with a blank ID takes a new one, and a blank JournalNo takes the ID. The
    ''' details are numbered ID-001, ID-002, ... on every save. SaveAndSubmit submits it in the same
    ''' transaction. Returns the journal's ID.
    ''' </summary>
    Public Shared Function SaveData(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal bolNew As Boolean, ByVal clsData As VO.Journal) As String
        If bolNew Then
            If clsData.ID.Trim = "" Then clsData.ID = GetNewID(sqlCon, sqlTrans, clsData.JournalDate, clsData.CompanyID, clsData.ProgramID)
            If clsData.JournalNo.Trim = "" Then clsData.JournalNo = clsData.ID
        Else
            DL.Journal.DeleteDataDetail(sqlCon, sqlTrans, clsData.ID)
        End If
        DL.Journal.SaveData(sqlCon, sqlTrans, bolNew, clsData)

        Dim intNo As Integer = 1
        For Each clsDetail As VO.JournalDet In clsData.Detail
            clsDetail.ID = clsData.ID & "-" & Format(intNo, "000")
            clsDetail.JournalID = clsData.ID
            DL.Journal.SaveDataDetail(sqlCon, sqlTrans, clsDetail)
            intNo += 1
        Next

        SaveDataStatus(sqlCon, sqlTrans, clsData.ID, IIf(bolNew, "BARU", "EDIT"), UI.usUserApp.UserID, clsData.Remarks)
        If clsData.Save = VO.Save.Action.SaveAndSubmit Then
            DL.Journal.Submit(sqlCon, sqlTrans, clsData.ID)
            SaveDataStatus(sqlCon, sqlTrans, clsData.ID, "SUBMIT", UI.usUserApp.UserID, clsData.Remarks)
        End If
        Return clsData.ID
    End Function

    ''' <summary>
    ''' Approving writes each line of the journal to the ledger, with the journal's ID as its reference.
    ''' </summary>
    Public Shared Sub Approve(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strID As String, ByVal strRemarks As String)
        DL.Journal.Approve(sqlCon, sqlTrans, strID)
        SaveDataStatus(sqlCon, sqlTrans, strID, "APPROVE", UI.usUserApp.UserID, strRemarks)
        For Each drwRow As DataRow In DL.Journal.ListDataDetail(sqlCon, sqlTrans, strID).Rows
            BukuBesar.SaveData(sqlCon, sqlTrans, New VO.BukuBesar With {.CompanyID = drwRow("CompanyID"), .ProgramID = drwRow("ProgramID"),
                .TransactionDate = drwRow("JournalDate"), .CoAID = drwRow("CoAID"), .DebitAmount = drwRow("DebitAmount"),
                .CreditAmount = drwRow("CreditAmount"), .Remarks = drwRow("Remarks"), .ReferencesID = strID, .LogBy = UI.usUserApp.UserID})
        Next
    End Sub

    Private Shared Sub SaveDataStatus(ByRef sqlCon As SqlConnection, ByRef sqlTrans As SqlTransaction, ByVal strJournalID As String,
                                      ByVal strStatus As String, ByVal strStatusBy As String, ByVal strRemarks As String)
        Dim clsData As New VO.JournalStatus With {
            .ID = strJournalID & "-" & Format(DL.Journal.GetMaxIDStatus(sqlCon, sqlTrans, strJournalID) + 1, "000"),
            .JournalID = strJournalID,
            .Status = strStatus,
            .StatusBy = strStatusBy,
            .StatusDate = Now,
            .Remarks = strRemarks
        }
        DL.Journal.SaveDataStatus(sqlCon, sqlTrans, clsData)
    End Sub

End Class
End Namespace
