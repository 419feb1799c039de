Namespace VO
Public Class SalaryType
    Inherits Common
    Public Property ID As Integer
    Public Property Name As String
    Public Property StatusID As Integer
    ''' <summary>
    ''' The salary type that BL.Employee.CalculateSalaryPerHour treats apart; every other type is
    ''' paid by the month.
    ''' </summary>
    Public Enum Values
        Daily = 1
    End Enum
End Class
End Namespace
