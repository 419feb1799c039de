Namespace VO
''' <summary>
''' One purchase (receipt, delivery or partner balance, by PurchaseID) that a payable pays.
''' </summary>
Public Class AccountPayableDet
    Public Property ID As String
    Public Property APID As String
    Public Property PurchaseID As String
    Public Property Amount As Decimal
    Public Property PPN As Decimal
    Public Property PPH As Decimal
    Public Property DPAmount As Decimal
    Public Property Remarks As String = ""
End Class
End Namespace
