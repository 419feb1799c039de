' Holds one incentive row for a business partner and item. The item and unit are kept both as IDs
' and as code and name, with a DateFrom to DateTo period, an Incentive amount, PPN and PPH.
Namespace VO
    Public Class BusinessPartnerIncentive
        Inherits Common


        ''' <summary>
        ''' ID starts as an empty string rather than Nothing.
        ''' </summary>
        Public Property ID As String = ""
        Public Property BPID As Integer
        Public Property ItemID As Integer
        Public Property ItemCode As String
        Public Property ItemName As String
        Public Property UomID As Integer
        Public Property UOMCode As String
        Public Property UOMName As String
        Public Property DateFrom As Date
        Public Property DateTo As Date
        Public Property Incentive As Decimal
        Public Property PPN As Decimal
        Public Property PPH As Decimal
        Public Property Remarks As String

    End Class
End Namespace
