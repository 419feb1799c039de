Namespace VO
Public Class BloodType
    Inherits Common
    'Devart setting, if related table exists, search for field name_ID,relate field
    Public Property ID As Integer
    Public Property Name As String
    ''' <summary>
    ''' Status is a bare integer, with no enum limiting its values.
    ''' </summary>
    Public Property StatusID As Integer
End Class
End Namespace
