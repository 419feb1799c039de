' Holds one price row for a business partner and item over a DateFrom to DateTo period, with
' separate sales and purchase prices plus PPN and PPH. It matches BusinessPartnerIncentive except
' for the price pair and IsCustomPeriodTo.
Namespace VO
    Public Class BusinessPartnerPrice
        Inherits Common


        ''' <summary>
        ''' ID starts as an empty string, not Nothing.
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
        Public Property SalesPrice As Decimal
        Public Property PurchasePrice As Decimal
        Public Property PPN As Decimal
        Public Property PPH As Decimal
        Public Property Remarks As String
        ''' <summary>
        ''' A plain flag beside DateTo; nothing here ties the two together.
        ''' </summary>
        Public Property IsCustomPeriodTo As Boolean

    End Class
End Namespace
