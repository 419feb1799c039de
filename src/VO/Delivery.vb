' Holds one delivery as a plain set of properties with no logic: partner, transporter and item
' identifiers and names, weighing and deduction figures, tax and total amounts kept separately for
' the partner side and the transporter side, and posting and approval audit fields. No property
' derives its value from another, so weights, deductions and totals keep exactly what is assigned
' to them.
Namespace VO
Public Class Delivery
    Inherits Common
    Public Property ID As String
    Public Property DeliveryNumber As String
    Public Property SCDetailID As String
    Public Property ReferencesID As String
    Public Property BPID As Integer
    Public Property BPCode As String
    Public Property BPName As String
    Public Property TransporterID As Integer
    Public Property TransporterCode As String
    Public Property TransporterName As String
    Public Property SCID As String
    Public Property SCNumber As String
    ''' <summary>
    ''' Date is a value type, so an unset date is Date.MinValue (#1/1/0001#) rather than Nothing,
    ''' and code testing for a missing date has to compare against that value.
    ''' </summary>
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
    Public Property UomID As Integer
    Public Property UomCode As String
    ''' <summary>
    ''' Unset Decimal weights and amounts read as 0, so a weight that was never entered looks the
    ''' same as a real zero.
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
    ''' These flags default to False on a new instance.
    ''' </summary>
    Public Property IsPostedGL As Boolean
    Public Property PostedBy As String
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
    Public Property JournalIDTransport As String
    Public Property IsNeedUpdate As Boolean
    Public Property IsPostedHO As Boolean
    Public Property IsEditHO As Boolean
    Public Property TotalPriceDeduction As Decimal
    ''' <summary>
    ''' A new instance starts as SaveAsDraft. The default is written with the full ERPSLib.VO path
    ''' so the name Save is not read as this property itself.
    ''' </summary>
    Public Property Save As Save.Action = ERPSLib.VO.Save.Action.SaveAsDraft
    ''' <summary>
    ''' There is no initializer, so Process holds the default value of its type until it is set.
    ''' </summary>
    Public Property Process As Save.Process
    ''' <summary>
    ''' Each instance gets its own empty list, so items can be added without a null check, though
    ''' the public setter can still replace it with Nothing.
    ''' </summary>
    Public Property StatusHistory As New List(Of DeliveryStatus)

End Class
End Namespace
