' Holds one company bank account's details, extending the inherited Common members with account,
' bank, currency and status fields.
Namespace VO
Public Class CompanyBankAccount
    Inherits Common

    Public Property ID As Integer
    Public Property AccountName As String
    Public Property BankName As String
    Public Property AccountNumber As String
    Public Property Currency As String
    Public Property StatusID As Integer
    Public Property Remarks As String
End Class
End Namespace
