Namespace VO
''' <summary>
''' One entry in a receipt's status history, linked by ReceiveID.
''' </summary>
Public Class ReceiveStatus
    Public Property ID As String
    Public Property ReceiveID As String
    Public Property Status As String
    Public Property StatusBy As String
    Public Property StatusDate As Date
    Public Property Remarks As String
End Class
End Namespace
