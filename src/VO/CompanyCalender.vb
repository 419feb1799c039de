' Models a company calendar for one Period. The header owns a list of CompanyCalenderDet day rows,
' each pointing back through CompanyCalenderID, and CompanyCalenderStatus rows record each status
' with who set it and when.
Namespace VO
    Public Class CompanyCalender
        Inherits Common

        Public Sub New()

        End Sub

        Public Property ID As String
        Public Property Period As Date
        Public Property StatusID As Integer
        Public Property Remarks As String
        ''' <summary>
        ''' Detail starts as an empty list rather than Nothing, so rows can be added at once.
        ''' </summary>
        Public Property Detail As New List(Of CompanyCalenderDet)
        Public Property Save As Save.Action

    End Class

    Public Class CompanyCalenderDet

        Public Sub New()

        End Sub

        Public Property ID As String
        Public Property CompanyCalenderID As String
        Public Property OperationalDate As Date
        Public Property DayIndex As Integer
        Public Property WorkingHours As Decimal
        Public Property IsHoliday As Boolean
        Public Property Remarks As String

    End Class

    ''' <summary>
    ''' These status rows are separate from the header's StatusID; nothing here keeps the two in
    ''' step.
    ''' </summary>
    Public Class CompanyCalenderStatus

        Public Sub New()

        End Sub

        Public Property ID As String
        Public Property CompanyCalenderID As String
        Public Property Status As String
        Public Property StatusBy As String
        Public Property StatusDate As Date
        Public Property Remarks As String

    End Class
End Namespace
