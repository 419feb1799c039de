Namespace UI
''' <summary>
''' Who is logged in and the journal-posting setup. The desktop program fills these before any
''' call; the library only reads them.
''' </summary>
Public Module usUserApp
    Public UserID As String
    Public CompanyID As Integer
    Public ProgramID As Integer
    Public JournalPost As New VO.JournalPost
End Module
End Namespace
