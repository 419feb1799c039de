Namespace VO
Public Class AppVersion
    Inherits Common
    'Devart setting, if related table exists, search for field name_ID,relate field
    Public Property ID As Integer
    ''' <summary>
    ''' Kept as text, so ordering by it is alphabetical, not numeric.
    ''' </summary>
    Public Property Version As String
End Class
End Namespace
