' Plain data holder with public read-write properties; it has no validation or behavior.
Namespace VO
Public Class TemporaryDeliveryStatus
    Public Property ID As String
    Public Property DeliveryID As String
    Public Property Status As String
    Public Property StatusBy As String
    ''' <summary>
    ''' Date is a value type, so an unset StatusDate holds Date.MinValue rather than Nothing.
    ''' </summary>
    Public Property StatusDate As Date
    Public Property Remarks As String
End Class
End Namespace
