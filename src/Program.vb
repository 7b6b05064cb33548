Imports Serilog

Module Program
    ''' <summary>
    ''' WPF windows and COM automation both need the entry thread to run as a single-threaded
    ''' apartment.
    ''' </summary>
    <STAThread()>
    Friend Sub Main()
        StartApplicationLog()
        ' /winforms starts the WinForms form as its default instance, which the conversion code
        ' writes to (Form1.Label2, Form1.ProgressBar1).
        If Environment.GetCommandLineArgs().Skip(1).Contains("/winforms", StringComparer.OrdinalIgnoreCase) Then
            System.Windows.Forms.Application.Run(Form1)
        Else
            RunWpf()
        End If
        Log.CloseAndFlush()
    End Sub

    ''' <summary>Kept apart: where WPF is missing, a method that names its types fails as a whole.</summary>
    Private Sub RunWpf()
        Dim mainApp As New App()
        Dim window = mainApp.CreateMainWindow()
        mainApp.Run(window)
    End Sub

    ''' <summary>
    ''' The application log lies beside the dock layout, in the user's local application data.
    ''' </summary>
    Private Sub StartApplicationLog()
        Dim logFile = IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "Fabrikam", "TactileToLaser", "TactileToLaser.log")
        Log.Logger = New LoggerConfiguration().MinimumLevel.Debug().WriteTo.File(logFile, shared:=True).CreateLogger()
        ViewModel.AppWindowView.CurrentLogFile = logFile
        Log.Information("Application started")
    End Sub
End Module
