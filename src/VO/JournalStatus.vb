' Records one status change of a journal, with who made it, when, and remarks.
Namespace VO
Public Class JournalStatus

    Public Property ID As String
    Public Property JournalID As String
    Public Property Status As String
    Public Property StatusBy As String
    Public Property StatusDate As Date
    Public Property Remarks As String
End Class
End Namespace
