Namespace VO
Public Class GenerateType
    Inherits Common
    ''' <summary>
    ''' Holds the same seven members and values as GenerateGL.TypeValue, 0 through 6, with All as 0.
    ''' </summary>
    Public Enum Values
        All = 0
        Receive = 1
        Sales = 2
        AccountPayable = 3
        AccountReceivable = 4
        Cost = 5
        Journal = 6
    End Enum
    Public Property ID As Integer
    Public Property Name As String
    Public Property StatusID As Integer
    Public Property Remarks As String
End Class
End Namespace
