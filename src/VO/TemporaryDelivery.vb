' Holds the data for one temporary delivery: the business partner, transporter, item, arrival
' weighing, quality levels, prices, taxes and totals, and the posting and approval trail. It has
' no methods. Every property stores whatever the caller assigns, and no property derives its value
' from another. The only initializer in the class is on Save.
Namespace VO
Public Class TemporaryDelivery
    Inherits Common

    Public Property ID As String
    Public Property DeliveryNumber As String
    Public Property ReferencesID As String
    Public Property BPID As Integer
    Public Property BPCode As String
    Public Property BPName As String
    Public Property TransporterID As Integer
    Public Property TransporterCode As String
    Public Property TransporterName As String
    Public Property SCNumber As String
    Public Property CheckInDate As DateTime
    Public Property CheckOutDate As DateTime
    Public Property PaymentTerm As Integer
    Public Property PaymentTermName As String
    Public Property DueDate As DateTime
    Public Property DONumber As String
    Public Property SPBNumber As String
    Public Property DriverName As String
    Public Property PlatNumber As String
    Public Property SegelNumber As String
    Public Property ItemID As Integer
    Public Property ItemCode As String
    Public Property ItemName As String
    Public Property UomID As Integer
    Public Property UomCode As String
    ''' <summary>
    ''' No property computes the weight fields from one another. Code that changes the brutto, tarra
    ''' or deduction values must also update the netto and final weights itself.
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
    Public Property FFALevel As Decimal
    Public Property WaterLevel As Decimal
    Public Property DirtLevel As Decimal
    Public Property Specification As String
    ''' <summary>
    ''' The tax, price, total, rounding, down payment and payment fields come in two sets. One set
    ''' is for the business partner and the matching set, with the Transporter suffix, is for the
    ''' transporter. Each set is assigned separately.
    ''' </summary>
    Public Property PPN As Decimal
    Public Property PPH As Decimal
    Public Property PPNTransporter As Decimal
    Public Property PPHTransporter As Decimal
    Public Property Price As Decimal
    Public Property TransporterPrice As Decimal
    Public Property TotalDPP As Decimal
    Public Property TotalPPN As Decimal
    Public Property TotalPPH As Decimal
    Public Property RoundingManual As Decimal
    Public Property GrandTotal As Decimal
    Public Property TotalDPPTransporter As Decimal
    Public Property TotalPPNTransporter As Decimal
    Public Property TotalPPHTransporter As Decimal
    Public Property RoundingManualTransporter As Decimal
    Public Property GrandTotalTransporter As Decimal
    Public Property TotalDownPayment As Decimal
    Public Property TotalDownPaymentTransporter As Decimal
    Public Property ArrivalReturn As Decimal
    Public Property TotalPayment As Decimal
    Public Property TotalPaymentTransporter As Decimal
    Public Property TotalReturn As Decimal
    Public Property Tolerance As Decimal
    ''' <summary>
    ''' IsPostedGL starts as False. The DateTime fields have no initializer, so an unset date holds
    ''' DateTime.MinValue rather than Nothing.
    ''' </summary>
    Public Property IsPostedGL As Boolean
    Public Property PostedBy As String
    Public Property PostedDate As DateTime
    Public Property Remarks As String
    Public Property StatusID As Integer
    Public Property SubmitBy As String
    Public Property SubmitDate As DateTime
    Public Property ApproveL1 As String
    Public Property ApproveL1Date As DateTime
    Public Property ApprovedBy As String
    Public Property ApprovedDate As DateTime
    Public Property JournalID As String
    Public Property JournalIDTransport As String
    ''' <summary>
    ''' A new instance is marked SaveAsDraft unless the caller sets Save. Process has no
    ''' initializer, so it keeps its type's default value until it is assigned.
    ''' </summary>
    Public Property Save As Global.ERPSLib.VO.Save.Action = Global.ERPSLib.VO.Save.Action.SaveAsDraft
    Public Property Process As Global.ERPSLib.VO.Save.Process

End Class
End Namespace
