Namespace VO
''' <summary>
''' One item line of a contract, linked by SCID. DeliveryQuantity is stored apart from Quantity and
''' is not checked against it.
''' </summary>
Public Class SalesContractDet
    Public Property ID As String
    Public Property SCID As String
    Public Property ItemID As Integer
    Public Property Quantity As Decimal
    Public Property UnitPrice As Decimal
    Public Property TotalPrice As Decimal
    Public Property DeliveryQuantity As Decimal
    Public Property Remarks As String
End Class
End Namespace
