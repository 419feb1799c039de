Namespace BL
''' <summary>
''' The document statuses that BL.Delivery compares and sets, with the numbers of VO.Status.Values.
''' </summary>
Public Class DocStatus
    Public Enum enuStatus
        DRAFT = VO.Status.Values.Draft
        SUBMIT = VO.Status.Values.Submit
        APPROVED = VO.Status.Values.Approved
    End Enum
End Class
End Namespace
