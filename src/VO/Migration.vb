Namespace VO
''' <summary>
''' A named migration whose Scripts text is held as one string.
''' </summary>
Public Class Migration
    Inherits Common
    Public Property ID As Integer
    Public Property Name As String
    Public Property Scripts As String
End Class
End Namespace
