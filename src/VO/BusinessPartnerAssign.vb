' Holds an ID, a BPID, a first balance amount and the date of that first balance, as plain
' settable properties.
Namespace VO
''' <summary>
''' Adds these four properties to whatever it inherits from Common.
''' </summary>
Public Class BusinessPartnerAssign
    Inherits Common

    ''' <summary>
    ''' 1
    ''' </summary>
    Public Property ID() As Integer
    ''' <summary>
    ''' 2
    ''' </summary>
    Public Property BPID() As Integer
    ''' <summary>
    ''' 3
    ''' </summary>
    Public Property FirstBalance() As Decimal
    ''' <summary>
    ''' 4
    ''' </summary>
    Public Property FirstBalanceDate() As DateTime


End Class
End Namespace
