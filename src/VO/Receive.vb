' Holds one receive record as plain properties on top of ERPSLib.VO.Common, with no checks or
' calculations of its own, so every weight, tax, total and status value is whatever the caller
' assigns. The constructor gives just two members starting values: Save and StatusHistory. Every
' other Date property starts at Date.MinValue, every number at zero, every Boolean at False and
' every String at Nothing until it is set.
Namespace VO
Public Class Receive
    Inherits ERPSLib.VO.Common

    Public Property ID As String
    Public Property ReceiveNumber As String
    Public Property ReferencesID As String
    Public Property BPID As Integer
    Public Property BPCode As String
    Public Property BPName As String
    Public Property CheckInDate As Date
    Public Property CheckOutDate As Date
    Public Property PaymentTerm As Integer
    Public Property PaymentTermName As String
    Public Property DueDate As Date
    Public Property DONumber As String
    Public Property SPBNumber As String
    Public Property DriverName As String
    Public Property PlatNumber As String
    Public Property SegelNumber As String
    Public Property ItemID As Integer
    Public Property ItemCode As String
    Public Property ItemName As String
    Public Property CoAIDReceive As Integer
    Public Property UomID As Integer
    Public Property UomCode As String
    ''' <summary>
    ''' The arrival weight, deduction and percentage fields are separate stored values, and nothing
    ''' here keeps them consistent with one another, so any derived weight must be filled in by the
    ''' code that builds the object.
    ''' </summary>
    Public Property ArrivalBrutto As Decimal
    Public Property ArrivalTarra As Decimal
    Public Property ArrivalNettoBefore As Decimal
    Public Property ArrivalDeduction As Decimal
    Public Property PercentageArrivalDeduction As Decimal
    Public Property ArrivalNettoAfter As Decimal
    Public Property ArrivalDeductionOthers As Decimal
    Public Property PercentageArrivalDeductionOthers As Decimal
    Public Property ArrivalFinalWeight As Decimal
    Public Property Specification As String
    ''' <summary>
    ''' Tax rates and their fee counterparts are stored as given, and the totals below are not
    ''' computed from them inside this class.
    ''' </summary>
    Public Property PPN As Decimal
    Public Property PPH As Decimal
    Public Property PPNFee As Decimal
    Public Property PPHFee As Decimal

    Public Property Price As Decimal
    Public Property Fee As Decimal
    Public Property TotalDPP As Decimal
    Public Property TotalPPN As Decimal
    Public Property TotalPPH As Decimal
    Public Property RoundingManual As Decimal
    Public Property GrandTotal As Decimal
    Public Property TotalDPPFee As Decimal
    Public Property TotalPPNFee As Decimal
    Public Property TotalPPHFee As Decimal
    Public Property RoundingManualFee As Decimal
    Public Property GrandTotalFee As Decimal
    Public Property TotalDownPayment As Decimal
    Public Property TotalDownPaymentFee As Decimal
    Public Property ArrivalReturn As Decimal
    Public Property TotalPayment As Decimal
    Public Property TotalPaymentFee As Decimal
    Public Property TotalReturn As Decimal
    Public Property Tolerance As Decimal
    Public Property IsPostedGL As Boolean
    Public Property PostedBy As String
    ''' <summary>
    ''' PostedDate, like the other Date fields, holds Date.MinValue until assigned, because Date is
    ''' a value type and cannot be Nothing.
    ''' </summary>
    Public Property PostedDate As Date
    Public Property Remarks As String
    Public Property StatusID As Integer
    Public Property SubmitBy As String
    Public Property SubmitDate As Date
    Public Property ApproveL1 As String
    Public Property ApproveL1Date As Date
    Public Property ApprovedBy As String
    Public Property ApprovedDate As Date
    Public Property JournalID As String
    Public Property JournalIDFee As String
    Public Property IsNeedUpdate As Boolean
    Public Property IsPostedHO As Boolean
    Public Property IsEditHO As Boolean

    Public Sub New()
        ' New instances default to the save-as-draft action, so any other action has to be set
        ' explicitly.
        Save = ERPSLib.VO.Save.Action.SaveAsDraft
        ' Starting with an empty list rather than Nothing lets callers add status entries without
        ' first creating the list.
        StatusHistory = New List(Of ReceiveStatus)
    End Sub

    Public Property Save As ERPSLib.VO.Save.Action
    ''' <summary>
    ''' Process gets no value in the constructor, so it holds its type's default until assigned.
    ''' </summary>
    Public Property Process As ERPSLib.VO.Save.Process

    Public Property StatusHistory As List(Of ReceiveStatus)

End Class
End Namespace
