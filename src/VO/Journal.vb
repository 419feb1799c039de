Namespace VO
''' <summary>
''' A journal header whose lines are held in Detail, a list that starts empty. Save tells whether it
''' is kept as a draft or submitted.
''' </summary>
Public Class Journal
    Inherits Common
    Public Property ID As String
    Public Property JournalNo As String
    Public Property JournalDate As Date
    Public Property ReferencesID As String
    Public Property TotalAmount As Decimal
    Public Property IsAutoGenerate As Boolean
    Public Property Initial As String
    Public Property StatusID As Integer
    Public Property Remarks As String
    Public Property Detail As New List(Of JournalDet)
    Public Property Save As Save.Action
End Class
End Namespace
