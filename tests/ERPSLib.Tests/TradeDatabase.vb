''' <summary>
''' A database with the reference rows that receipts, deliveries and their journals read: the
''' company, program, a partner, a transporter, an item with its accounts, and the posting accounts
''' of UI.usUserApp.JournalPost.
''' </summary>
Public Class TradeDatabase
    Inherits Database

    Public Const ReferenceRows As String = "INSERT INTO mstCompany (ID, Name, CompanyInitial) VALUES (2, 'PT SAWIT JAYA', 'SJ')
INSERT INTO mstProgram (ID, Name) VALUES (1, 'SAWIT')
INSERT INTO mstBusinessPartner (ID, Code, Name) VALUES (1, 'BP01', 'KUD MAKMUR')
INSERT INTO mstBusinessPartner (ID, Code, Name) VALUES (2, 'TR01', 'ANGKUTAN CEPAT')
INSERT INTO mstUOM (ID, Code, Name, StatusID) VALUES (1, 'KG', 'KILOGRAM', 1)
INSERT INTO mstPaymentTerm (ID, Name, StatusID) VALUES (1, '30 HARI', 1)
INSERT INTO mstItem (ID, Code, Name, UomID, CoAIDReceive, CoAIDSales, StatusID) VALUES (1, 'TBS', 'TANDAN BUAH SEGAR', 1, 10, 20, 1)
INSERT INTO mstChartOfAccount (ID, Code, Name) VALUES (10, '5100', 'PEMBELIAN TBS')
INSERT INTO mstChartOfAccount (ID, Code, Name) VALUES (20, '4100', 'PENJUALAN TBS')"

    Public Sub New()
        Execute(ReferenceRows)
        UseJournalPost()
    End Sub

    Public Shared Sub UseJournalPost()
        ERPSLib.UI.usUserApp.JournalPost = New ERPSLib.VO.JournalPost With {.CoAofAccountPayable = 30, .CoAofPurchaseTax = 31, .CoAofPurchaseTaxPPH = 32,
                                                                           .CoAofAccountReceivable = 40, .CoAofSalesTax = 41, .CoAofSalesTaxPPH = 42, .LogBy = "TESTER"}
    End Sub

    ''' <summary>Debit and credit totals of every journal of a generate run.</summary>
    Public Function JournalTotals(strReferencesID As String) As DataTable
        ERPSLib.BL.Server.SetServer(Folder, Name, "", "")
        Using sqlCon As SqlConnection = ERPSLib.DL.SQL.OpenConnection()
            Dim dt As New DataTable
            dt.Load(New SqlCommand("SELECT A.ID, A.JournalDate, A.TotalAmount, A.StatusID, SUM(B.DebitAmount) AS Debit, SUM(B.CreditAmount) AS Credit " &
                                   "FROM traJournal A INNER JOIN traJournalDet B ON A.ID=B.JournalID WHERE A.ReferencesID='" & strReferencesID & "' " &
                                   "GROUP BY A.ID, A.JournalDate, A.TotalAmount, A.StatusID ORDER BY A.JournalDate", sqlCon).ExecuteReader())
            Return dt
        End Using
    End Function
End Class
