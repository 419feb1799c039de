' Holds one biometric template record as plain settable properties with no logic or checks of its
' own; the template content is kept as a String, and flags such as ValidFlag and IsDuress are
' stored as Integer values.
Namespace VO
Public Class BioTemplate
    Public Property ID As Integer
    Public Property UserID As Integer
    Public Property UserPin As String
    Public Property CreateOperator As String
    Public Property CreateTime As DateTime
    Public Property ValidFlag As Integer
    Public Property IsDuress As Integer
    Public Property BioType As Integer
    Public Property Version As String
    Public Property DataFormat As Integer
    Public Property TemplateNo As Integer
    Public Property TemplateNoIndex As Integer
    Public Property TemplateData As String
    Public Property nOldType As Integer
End Class
End Namespace
