Namespace VO
''' <summary>
''' A religion lookup entry with a name and an integer StatusID.
''' </summary>
Public Class Religion
    Inherits Common
    Public Property ID As Integer
    Public Property Name As String
    Public Property StatusID As Integer
End Class
End Namespace
