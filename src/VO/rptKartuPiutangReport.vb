' Plain data holder for one report row; FirstBalance and BalanceAmount are stored as given, not
' computed from DebitAmount or CreditAmount.
Namespace VO
Public Class rptKartuPiutangReport
	Public Property Code As String
	Public Property Name As String
	Public Property TransactionDate As DateTime
	Public Property RemarksInfo As String
	Public Property FirstBalance As Decimal
	Public Property DebitAmount As Decimal
	Public Property CreditAmount As Decimal
	Public Property BalanceAmount As Decimal
End Class
End Namespace
