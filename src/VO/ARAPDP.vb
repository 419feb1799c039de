Namespace VO
''' <summary>
''' A down payment (the payable DPID) used by the payable ParentID.
''' </summary>
Public Class ARAPDP
    Public Property ID As String
    Public Property ParentID As String
    Public Property DPID As String
    Public Property DPAmount As Decimal
End Class
End Namespace
