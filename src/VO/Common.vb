Namespace VO
''' <summary>
''' The audit, program and company fields that every record shares.
''' </summary>
Public Class Common
    Public Property CreatedBy As String
    Public Property CreatedDate As DateTime
    Public Property LogBy As String
    Public Property LogDate As DateTime
    Public Property LogInc As Integer
    Public Property IsDeleted As Boolean
    Public Property CompanyID As Integer
    Public Property CompanyName As String
    Public Property ProgramID As Integer
    Public Property ProgramName As String
End Class
End Namespace
