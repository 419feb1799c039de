' Pairs an account reference, COAID, with a first balance and its date, and inherits Common.
Namespace VO
Public Class ChartOfAccountAssign
    Inherits Common
    Public Property ID As Integer
    Public Property COAID As Integer
    Public Property FirstBalance As Decimal
    Public Property FirstBalanceDate As Date

End Class
End Namespace
