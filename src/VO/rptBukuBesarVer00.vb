' Plain data holder of auto-implemented properties for one report row of journal amounts and
' balances.
Namespace VO
Public Class rptBukuBesarVer00
	Public Property JournalDate As DateTime
	Public Property JournalNo As String
	Public Property Code As String
	Public Property Name As String
	Public Property Remarks As String
	Public Property DebitAmount As Decimal
	Public Property CreditAmount As Decimal
	Public Property GroupCode As String
	Public Property GroupName As String
	Public Property COAType As Integer
	''' <summary>
	''' Balances are stored as given; nothing here computes a running total.
	''' </summary>
	Public Property FirstBalance As Decimal
	Public Property BalanceAmount As Decimal
	Public Property LastBalance As Decimal
End Class
End Namespace
