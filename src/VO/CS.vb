' Pairs a company's ID and name with a program's ID and name.
Namespace VO
Public Class CS
    Public Property CompanyID As Integer
    Public Property CompanyName As String
    Public Property ProgramID As Integer
    Public Property ProgramName As String
End Class
End Namespace
