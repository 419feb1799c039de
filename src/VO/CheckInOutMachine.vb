' Holds one check-in or check-out record: the employee, CheckTime, CheckType and the machine
' values, plus IsCalculated, CalculatedBy and CalculatedDate for its calculation status.
Namespace VO
    Public Class CheckInOutMachine
        Inherits Common

        ''' <summary>
        ''' With this empty constructor, every property keeps its type default, so ID is Nothing
        ''' rather than an empty string.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Property ID As String
        Public Property EmployeeID As String
        Public Property FullName As String
        Public Property CheckTime As Date
        Public Property CheckType As String
        Public Property VerifyCode As Integer
        Public Property SensorID As String
        Public Property MemoInfo As String
        Public Property WorkCode As String
        Public Property SN As String
        Public Property UserExtFmt As Integer
        Public Property IsCalculated As Boolean
        Public Property CalculatedBy As String
        Public Property CalculatedDate As Date
        Public Property Remarks As String

    End Class
End Namespace
