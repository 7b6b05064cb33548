Namespace ViewModel
''' <summary>
''' DesignData class for the settings at design time
''' </summary>
Public Class SettingsViewDesignData

    ''' <summary>
    ''' Zero-based index 1 and the version string both refer to "PC-DMIS 2024.1" in the design
    ''' PCDVersionsList.
    ''' </summary>
    Public Property SelectedPCDVersionIndex As Integer = 1
    Public Property SelectedPCDVersion As String = "PC-DMIS 2024.1"
    Public Property CanEditComment As Boolean = True

End Class
End Namespace
