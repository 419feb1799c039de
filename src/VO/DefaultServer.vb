' Holds process-wide settings in Shared fields, so all code shares one copy without creating an
' instance; nothing here assigns them, so each starts at its type's default.
Namespace VO
Public Class DefaultServer
    Public Shared Server As String
    Public Shared Database As String
    Public Shared UserID As String
    Public Shared Password As String
    Public Shared CompID As String
    Public Shared CompanyID As String
    Public Shared LocationID As String
    Public Shared DatabaseAttendanceMachine As String
    Public Shared Use2FA As Boolean
    Public Shared ReportingServer As Integer
    Public Shared DSPath As String
    Public Shared DSTempPath As String
    Public Shared ComputerName As String
    Public Shared InitialID As String
    Public Shared StartFrom As Date
    Public Shared VPS As String
    Public Shared PortName As String
    ''' <summary>
    ''' Parity and StopBits are kept as text, while BaudRate and DataBits are integers that start at
    ''' zero.
    ''' </summary>
    Public Shared Parity As String
    Public Shared StopBits As String
    Public Shared BaudRate As Integer
    Public Shared DataBits As Integer
End Class
End Namespace
