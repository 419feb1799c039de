' Holds one check type with an integer ID, an Initial and Name, and a StatusID.
Namespace VO
    Public Class CheckType
        Inherits Common

        Public Sub New()

        End Sub

        Public Property ID As Integer
        Public Property Initial As String
        Public Property Name As String
        Public Property StatusID As Integer

    End Class
End Namespace
