Namespace VO
''' <summary>
''' A sales contract header for the partner BPID, with the partner's code and name carried
''' alongside.
''' </summary>
Public Class SalesContract
    Inherits Common
    Public Property ID As String
    Public Property SCNumber As String
    Public Property SCDate As Date
    Public Property BPID As Integer
    Public Property BPCode As String
    Public Property BPName As String
    ''' <summary>
    ''' Unlike AccountPayable, the string properties here have no default, so they hold Nothing
    ''' until they are set.
    ''' </summary>
    Public Property ReferencesNumber As String
    ''' <summary>
    ''' PPN and PPH sit beside TotalPPN and TotalPPH, and nothing in this class derives one from the
    ''' other.
    ''' </summary>
    Public Property PPN As Decimal
    Public Property PPH As Decimal
    Public Property TotalDPP As Decimal
    Public Property TotalPPN As Decimal
    Public Property TotalPPH As Decimal
    Public Property RoundingManual As Decimal
    Public Property GrandTotal As Decimal
    ''' <summary>
    ''' The down-payment and received amounts are each split into a base, a PPN part and a PPH part,
    ''' stored as plain values that nothing here keeps in step.
    ''' </summary>
    Public Property DPAmount As Decimal
    Public Property DPAmountPPN As Decimal
    Public Property DPAmountPPH As Decimal
    Public Property ReceiveAmount As Decimal
    Public Property ReceiveAmountPPN As Decimal
    Public Property ReceiveAmountPPH As Decimal
    Public Property AllocateDPAmount As Decimal
    Public Property Remarks As String
    Public Property StatusID As Integer
    Public Property SubmitBy As String
    Public Property SubmitDate As Date
    ''' <summary>
    ''' Two approval levels are recorded, ApproveL1 and ApprovedBy, each with its own date, plus who
    ''' marked the contract done and when.
    ''' </summary>
    Public Property ApproveL1 As String
    Public Property ApproveL1Date As Date
    Public Property ApprovedBy As String
    Public Property ApprovedDate As Date
    Public Property DoneBy As String
    Public Property DoneDate As Date
End Class
End Namespace
