Namespace VO
''' <summary>
''' One entry in a payable's status history, linked by APID.
''' </summary>
Public Class AccountPayableStatus
    Public Property ID As String
    Public Property APID As String
    Public Property Status As String
    Public Property StatusBy As String
    Public Property StatusDate As Date
    Public Property Remarks As String
End Class
End Namespace
