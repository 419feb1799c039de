' Holds a schedule transaction as a header with per-employee detail rows, plus a separate
' status-entry type; the classes carry data only and link to the header through EmployeeScheduleID
' fields.
Namespace VO
Public Class EmployeeSchedule
    Inherits Common

    Public Property ID As String
    Public Property TransactionNumber As String
    Public Property TransactionDate As Date
    Public Property TimeIn As Date
    Public Property TimeOut As Date
    Public Property WorkHours As Decimal
    Public Property BreakHours As Decimal
    Public Property SubmitBy As String
    Public Property SubmitDate As Date
    Public Property Remarks As String
    Public Property StatusID As Integer
    ''' <summary>
    ''' Starts as an empty list on each new instance, so rows can be added without a null check.
    ''' </summary>
    Public Property Detail As New List(Of EmployeeScheduleDet)
    Public Property Save As Save.Action
    Public Property Tolerances As Decimal

End Class

Public Class EmployeeScheduleDet
    Public Property ID As String
    Public Property EmployeeScheduleID As String
    Public Property EmployeeID As String
    Public Property EmployeeName As String
    Public Property Remarks As String
    Public Property TransactionDate As Date

    ''' <summary>
    ''' Each detail row carries its own period range, apart from the header's transaction date.
    ''' </summary>
    Public Property PeriodFrom As Date
    Public Property PeriodTo As Date

End Class

Public Class EmployeeScheduleStatus
    Public Property ID As String
    Public Property EmployeeScheduleID As String
    Public Property Status As String
    Public Property StatusBy As String
    Public Property StatusDate As Date
    Public Property Remarks As String
End Class
End Namespace
