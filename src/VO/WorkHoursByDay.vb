Namespace VO
''' <summary>
''' WorkHours is an Integer, so only whole hours can be stored. Numeric fields left unset stay 0.
''' </summary>
Public Class WorkHoursByDay
    Inherits Common

    ''' <summary>
    ''' 1
    ''' </summary>
    Public Property ID() As Integer
    ''' <summary>
    ''' 2
    ''' </summary>
    Public Property Name() As String
    ''' <summary>
    ''' 3
    ''' </summary>
    Public Property WorkDay() As Integer
    ''' <summary>
    ''' 4
    ''' </summary>
    Public Property WorkHours() As Integer
    ''' <summary>
    ''' 5
    ''' </summary>
    Public Property StatusID() As Integer
    ''' <summary>
    ''' 6
    ''' </summary>
    Public Property SalaryTypeID() As Integer

    ''' <summary>
    ''' Nothing here keeps this name in step with SalaryTypeID.
    ''' </summary>
    Public Property SalaryTypeName() As String

    ''' <summary>
    ''' 8
    ''' </summary>
    Public Property Remarks() As String


End Class
End Namespace
