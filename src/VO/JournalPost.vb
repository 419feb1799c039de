Namespace VO
''' <summary>
''' The accounts that generated journals post to (the sysJournalPost setup), filled by the desktop
''' program.
''' </summary>
Public Class JournalPost
    Inherits Common
    Public Property CoAofAccountPayable As Integer
    Public Property CoAofAccountReceivable As Integer
    Public Property CoAofPurchaseTax As Integer
    Public Property CoAofPurchaseTaxPPH As Integer
    Public Property CoAofSalesTax As Integer
    Public Property CoAofSalesTaxPPH As Integer
End Class
End Namespace
