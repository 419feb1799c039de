' Holds one journal line: an account with debit and credit amounts, keyed to its journal by
' JournalID.
Option Strict On

Namespace VO
    Public Class JournalDet

        Public Property ID As String
        Public Property JournalID As String
        Public Property CoAID As Integer
        Public Property CoAName As String
        Public Property DebitAmount As Decimal
        Public Property CreditAmount As Decimal
        Public Property GroupID As String
        ''' <summary>
        ''' Starts empty, not Nothing.
        ''' </summary>
        Public Property Remarks As String = ""

    End Class
End Namespace
