' Holds an ID, name and status code, extending the inherited Common members.
Namespace VO
Public Class EmployeeClass
    Inherits Common
    Public Property ID As Integer
    Public Property Name As String
    Public Property StatusID As Integer

End Class
End Namespace
