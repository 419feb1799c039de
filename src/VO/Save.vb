Namespace VO
Public Class Save
    ''' <summary>
    ''' How a document is saved: kept as a draft or submitted.
    ''' </summary>
    Public Enum Action
        SaveAsDraft
        SaveAndSubmit
    End Enum
    Public Enum Process
        CheckIn
        CheckOut
        Deduction
    End Enum
End Class
End Namespace
