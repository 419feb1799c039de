' Records one employee status entry with who set it, when, and remarks; all IDs are strings.
Namespace VO
Public Class EmployeeStatus
    Property ID As String
    Property EmployeeID As String
    Property Status As String
    Property StatusBy As String
    Property StatusDate As Date
    Property Remarks As String
End Class
End Namespace
