' Describes one posted record by id, module and post date.
Namespace VO
Public Class PostData
        Inherits Common

        ''' <summary>
        ''' Sync direction between location and HO.
        ''' </summary>
        Public Enum SyncType
            LocationToHO = 0
            HOToLocation = 1
        End Enum

        Public Property ID As String

        Public Property ModuleID As Integer

        Public Property PostDate As Date
    End Class
End Namespace
