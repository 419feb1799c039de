Namespace VO
''' <summary>
''' One entry in a sales contract's status history, linked by SCID.
''' </summary>
Public Class SalesContractStatus
    Public Property ID As String
    Public Property SCID As String
    Public Property Status As String
    Public Property StatusBy As String
    Public Property StatusDate As Date
    Public Property Remarks As String
End Class
End Namespace
