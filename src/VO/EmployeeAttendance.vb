' Holds one employee attendance record: date, attendance type, clock times, worked hours, remarks
' and status number.
Namespace VO
Public Class EmployeeAttendance
    Inherits Common
    Public Property ID As String
    Public Property TransactionDate As Date
    ''' <summary>
    ''' Plain string; the nested enum's two names are not enforced here.
    ''' </summary>
    Public Property AttendanceType As String
    Public Enum AttendanceTypeValue
        NORMAL
        LEMBUR
    End Enum

    Public Property EmployeeID As String
    Public Property TimeIn As Date
    Public Property TimeOut As Date
    Public Property WorkHours As Decimal
    Public Property Remarks As String

    Public Property StatusID As Integer
End Class
End Namespace
