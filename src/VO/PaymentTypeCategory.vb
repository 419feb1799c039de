' Describes a payment type category by id, code, name and status, inheriting from Common.
Namespace VO
Public Class PaymentTypeCategory
        Inherits Common
        ''' <summary>
        ''' Values names fixed category numbers, with All as 0.
        ''' </summary>
        Public Enum Values
            All = 0
            DP = 1
            Receive = 2
            Retention = 3
        End Enum

        Public Property ID As Integer
        Public Property Code As String
        Public Property Name As String
        Public Property StatusID As Integer

    End Class
End Namespace
