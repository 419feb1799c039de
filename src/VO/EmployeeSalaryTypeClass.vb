' Carries one salary type assigned to an employee class, keeping each ID beside its display name,
' with a flat salary and an hourly rate.
Namespace VO
Public Class EmployeeSalaryTypeClass
    Inherits Common
    Public Property ID As Integer
    Public Property SalaryTypeID As Integer
    Public Property SalaryTypeName As String
    Public Property EmployeeClassID As Integer
    Public Property EmployeeClassName As String
    Public Property Salary As Decimal
    Public Property SalaryPerHour As Decimal
    Public Property StatusID As Integer
End Class
End Namespace
