Namespace VO
Public Class Company
    Inherits Common
    Public Property ID As Integer
    Public Property Name As String
    ''' <summary>
    ''' The short code that document numbers carry.
    ''' </summary>
    Public Property CompanyInitial As String
    Public Property Address As String
End Class
End Namespace
