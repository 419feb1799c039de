Namespace VO
''' <summary>
''' One general-ledger line: an amount on an account, from the journal in ReferencesID.
''' </summary>
Public Class BukuBesar
    Inherits Common
    Public Property ID As String
    Public Property TransactionDate As Date
    Public Property CoAID As Integer
    Public Property DebitAmount As Decimal
    Public Property CreditAmount As Decimal
    Public Property ReferencesID As String = ""
    Public Property Remarks As String = ""
End Class
End Namespace
