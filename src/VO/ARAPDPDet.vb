Namespace VO
Public Class ARAPDPDet
    Public Property ID As String 'format C-0001/VP/17/07/00001
    Public Property ParentDetID As String 'Format ID Invoice ARAPDetID
    Public Property DPID As String
    ''' <summary>
    ''' Decimal keeps amounts exact; sign and upper bound are not checked here.
    ''' </summary>
    Public Property DPAmount As Decimal
End Class
End Namespace
