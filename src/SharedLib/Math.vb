Namespace SharedLib
''' <summary>
''' Money rounding: a half goes away from zero, so 0.125 to two places gives 0.13.
''' </summary>
Public Class Math
    Public Shared Function Round(ByVal decValue As Decimal, ByVal intDecimals As Integer) As Decimal
        Return System.Math.Round(decValue, intDecimals, MidpointRounding.AwayFromZero)
    End Function
End Class
End Namespace
