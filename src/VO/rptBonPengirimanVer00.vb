' Holds one record's values in public auto-properties that callers fill and read, with no logic,
' validation or computation of its own.
Namespace VO


Public Class rptBonPengirimanVer00

    Public Property CompanyName As String
    Public Property CompanyAddress As String

    Public Property ID As String
    ''' <summary>
    ''' An unset Date property keeps the Date type's default value rather than Nothing, so a missing
    ''' check-in or check-out time cannot be told apart from that default.
    ''' </summary>
    Public Property CheckInDate As Date
    Public Property CheckOutDate As Date

    Public Property BPName As String
    Public Property BPAddress As String

    Public Property TransporterName As String

    Public Property ReferencesID As String
    Public Property SCNumber As String
    Public Property DONumber As String
    Public Property SPBNumber As String

    ''' <summary>
    ''' None of these weights is derived from another here. Each is stored exactly as assigned, so
    ''' keeping them consistent is up to the code that fills the object, and any left unset reads as
    ''' zero.
    ''' </summary>
    Public Property Brutto As Decimal
    Public Property Tarra As Decimal
    Public Property NettoBefore As Decimal
    Public Property Deduction As Decimal
    Public Property NettoAfter As Decimal
    Public Property DeductionOthers As Decimal
    Public Property FinalWeight As Decimal
    Public Property FFALevel As Decimal
    Public Property WaterLevel As Decimal
    Public Property DirtLevel As Decimal

    Public Property Remarks As String

    Public Property ItemName As String
    Public Property SegelNumber As String
    Public Property DriverName As String
    Public Property PlatNumber As String
    Public Property Specification As String
    ''' <summary>
    ''' TotalPrice is not calculated from Price or any weight. The caller sets each one separately.
    ''' </summary>
    Public Property Price As Decimal
    Public Property TotalPrice As Decimal
    Public Property CreatedBy As String
    Public Property ApprovedBy As String

End Class

End Namespace
