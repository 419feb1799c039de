Namespace VO
''' <summary>
''' A payable document. Modules tells what it pays: PI receipts, PDP down payments on receipts, FI
''' and FDP the receipt fees, TI and TDP the transporters of deliveries, PB the partner's opening
''' balance.
''' </summary>
Public Class AccountPayable
    Inherits Common
    Public Property ID As String
    Public Property APNumber As String
    Public Property APDate As Date
    Public Property BPID As Integer
    Public Property CoAIDOfOutgoingPayment As Integer
    Public Property Modules As String
    Public Property ReferencesNumber As String = ""
    Public Property TotalDPP As Decimal
    Public Property TotalPPN As Decimal
    Public Property TotalPPH As Decimal
    Public Property RoundingManual As Decimal
    Public Property IsDP As Boolean
    Public Property DPAmount As Decimal
    Public Property TaxInvoiceNumber As String = ""
    Public Property PaymentDate As Date
    Public Property Remarks As String
    Public Property StatusID As Integer
    Public Property SubmitBy As String = ""
    Public Property SubmitDate As Date
    Public Property ApprovedBy As String = ""
    Public Property ApprovedDate As Date
    Public Property JournalID As String = ""
    Public Property IsPostedGL As Boolean
    Public Property Detail As New List(Of AccountPayableDet)
    Public Property DPItem As New List(Of ARAPDP)
    Public Property StatusHistory As New List(Of AccountPayableStatus)
    Public Property Save As Save.Action
End Class
End Namespace
