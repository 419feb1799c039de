' Holds one delivery status entry: the status, who set it, when, and remarks.
Namespace VO
Public Class DeliveryStatus
    Public Property ID As String
    Public Property DeliveryID As String
    Public Property Status As String
    Public Property StatusBy As String
    Public Property StatusDate As Date
    Public Property Remarks As String
End Class
End Namespace
