Namespace VO
''' <summary>
''' AccountNumber and Currency are plain strings, so leading zeros survive and no format or currency
''' code is checked here. Unset IDs stay 0.
''' </summary>
Public Class BusinessPartnerBankAccount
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
    Public Property AccountName() As String
    ''' <summary>
    ''' 4
    ''' </summary>
    Public Property BankName() As String
    ''' <summary>
    ''' 5
    ''' </summary>
    Public Property AccountNumber() As String
    ''' <summary>
    ''' 6
    ''' </summary>
    Public Property Currency() As String
    ''' <summary>
    ''' 7
    ''' </summary>
    Public Property StatusID() As Integer
    ''' <summary>
    ''' 8
    ''' </summary>
    Public Property Remarks() As String


End Class
End Namespace
