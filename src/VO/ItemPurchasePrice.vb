' Holds one item's purchase price for a unit over a DateFrom to DateTo range, with PPN, PPH and
' remarks.
Namespace VO
Public Class ItemPurchasePrice
    Inherits Common
    ''' <summary>
    ''' Starts as an empty string instead of Nothing.
    ''' </summary>
    Public Property ID As String = ""
    Public Property ItemID As Integer
    Public Property ItemCode As String
    Public Property ItemName As String
    Public Property UomID As Integer
    Public Property DateFrom As Date
    Public Property DateTo As Date
    Public Property Price As Decimal
    Public Property PPN As Decimal
    Public Property PPH As Decimal
    Public Property Remarks As String

End Class
End Namespace
