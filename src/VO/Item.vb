Namespace VO
''' <summary>
''' An item with its unit and two accounts, one for receipts and one for sales. Each is held as an
''' ID beside its code, and for accounts also its name, and plain properties do not check these
''' against each other.
''' </summary>
Public Class Item
    Inherits Common
    Public Property ID As Integer
    Public Property Code As String
    Public Property Name As String
    Public Property UomID As Integer
    Public Property UomCode As String
    Public Property MinQty As Decimal
    Public Property BalanceQty As Decimal
    Public Property Tolerance As Decimal
    Public Property CoAIDReceive As Integer
    Public Property CoACodeReceive As String
    Public Property CoANameReceive As String
    Public Property CoAIDSales As Integer
    Public Property CoACodeSales As String
    Public Property CoANameSales As String
    Public Property StatusID As Integer
    Public Property Remarks As String
End Class
End Namespace
