' Plain data holder made only of auto-implemented properties for one report record, carrying
' company, partner, document, weight, price, tax and signatory values; it holds no logic.
Namespace VO
Public Class rptBonTimbangVer00
	Public Property CompanyName As String
	Public Property CompanyAddress As String
	Public Property ID As String
	''' <summary>
	''' Both dates are non-nullable DateTime, so an unset value reads as DateTime.MinValue, not
	''' Nothing.
	''' </summary>
	Public Property CheckInDate As DateTime
	Public Property CheckOutDate As DateTime
	Public Property BPName As String
	Public Property BPAddress As String
	Public Property ReferencesID As String
	Public Property DONumber As String
	Public Property SPBNumber As String
	''' <summary>
	''' Brutto through GrandTotal are stored independently; nothing here derives or checks one from
	''' another.
	''' </summary>
	Public Property Brutto As Decimal
	Public Property Tarra As Decimal
	Public Property NettoBefore As Decimal
	Public Property Deduction As Decimal
	Public Property NettoAfter As Decimal
	Public Property DeductionOthers As Decimal
	Public Property FinalWeight As Decimal
	Public Property Remarks As String
	Public Property ItemName As String
	Public Property SegelNumber As String
	Public Property DriverName As String
	Public Property PlatNumber As String
	Public Property Specification As String
	Public Property Price As Decimal
	Public Property PPN As Decimal
	Public Property PPH As Decimal
	Public Property TotalPrice As Decimal
	Public Property TotalPPN As Decimal
	Public Property TotalPPH As Decimal
	Public Property GrandTotal As Decimal
	Public Property CreatedBy As String
	Public Property ApprovedBy As String
End Class
End Namespace
