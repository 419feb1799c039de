' Lookup entry pairing an integer gender ID and name with a status.
Namespace VO
Public Class Gender
    Inherits Common
    Public Property ID As Integer
    Public Property Name As String
    Public Property StatusID As Integer
End Class
End Namespace
