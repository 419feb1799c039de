Namespace VO
''' <summary>
''' An access entry: an integer ID and a name, plus the Common fields.
''' </summary>
Public Class Access
    Inherits Common
    Public Property ID As Integer
    Public Property Name As String
End Class
End Namespace
