' Carries one employee's record, extending the inherited Common members with personal, pay,
' schedule and assignment fields. Several lookups are stored as a numeric ID beside a display
' name, such as GenderID with GenderName, so whoever fills them must keep each pair consistent.
Namespace VO
Public Class Employee
    Inherits Common
    ''' <summary>
    ''' ID is a String here, unlike the Integer IDs of the other records in this namespace.
    ''' </summary>
    Public Property ID As String
    Public Property UserID As String
    Public Property StaffID As String
    Public Property UserIDAttendanceMachine As Integer
    Public Property IdentityCardNumber As String
    Public Property FullName As String
    Public Property PlaceOfBirth As String
    Public Property BirthDate As Date
    Public Property GenderID As Integer
    Public Property GenderName As String
    Public Property BloodTypeID As Integer
    Public Property BloodTypeName As String
    Public Property Address As String
    Public Property ReligionID As Integer
    Public Property ReligionName As String
    Public Property MaritalStatusID As Integer
    Public Property MaritalStatusName As String
    Public Property NationalityID As Integer
    Public Property NationalityName As String
    Public Property SalaryTypeID As Integer
    Public Property SalaryTypeName As String
    Public Property Salary As Decimal
    Public Property SalaryPerHour As Decimal
    Public Property NumberOfLeaves As Integer
    Public Property JoinDate As Date
    Public Property Remarks As String
    Public Property PhoneNumber As String
    Public Property TimeIn As Date
    Public Property TimeOut As Date
    Public Property WorkHours As Decimal
    Public Property BreakHours As Decimal
    Public Property StatusID As Integer
    Public Property NumberOfDependents As Integer
    Public Property Position As String
    Public Property Department As String
    ''' <summary>
    ''' Starts as a new empty list for each instance, so it is not Nothing unless reassigned.
    ''' </summary>
    Public Property EmployeeStatus As New List(Of EmployeeStatus)
    Public Property ClassID As Integer
    Public Property ClassName As String
    Public Property OtherAllowances As Decimal
End Class
End Namespace
