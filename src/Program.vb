Module Program
    ''' <summary>
    ''' WPF windows and COM automation both need the entry thread to run as a single-threaded
    ''' apartment.
    ''' </summary>
    <STAThread()>
    Friend Sub Main()
        Dim mainApp As New App()
        Dim window = mainApp.CreateMainWindow()
        mainApp.Run(window)
    End Sub
End Module
