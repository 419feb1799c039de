Namespace VO
''' <summary>
''' A chart-of-accounts group record; COAType and StatusID are plain integers, not enums or
''' references.
''' </summary>
Public Class ChartOfAccountGroup
    Inherits Common
    Public Property ID As Integer
    Public Property Name As String
    Public Property AliasName As String
    Public Property COAType As Integer
    Public Property StatusID As Integer
End Class
End Namespace
