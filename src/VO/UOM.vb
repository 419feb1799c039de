Namespace VO
''' <summary>
''' A unit of measure with a code, a name and an integer StatusID.
''' </summary>
Public Class UOM
    Inherits Common
    Public Property ID As Integer
    Public Property Code As String
    Public Property Name As String
    Public Property StatusID As Integer
End Class
End Namespace
