Namespace VO
Public Class Status
    Inherits Common
    Public Property ID As Integer
    Public Property Name As String
    ''' <summary>
    ''' The rows of mstStatus. Submit and Submitted are one status; 8 and 11 are the check-in
    ''' weighings that BL.Receive and BL.TemporaryDelivery set by number.
    ''' </summary>
    Public Enum Values
        Active = 1
        InActive = 2
        Draft = 3
        Submit = 4
        Submitted = 4
        Approved = 5
        Paid = 6
        Deleted = 7
        WBTarra = 9
        WBCheckOut = 12
        Done = 13
    End Enum
End Class
End Namespace
