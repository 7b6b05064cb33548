Imports System.Windows
Imports LaserConverter.Services

Partial Public Class App
    Inherits Application

    ''' <summary>
    ''' InitializeComponent loads the markup in app.xaml for this class, including its
    ''' resources.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Builds the WPF host (services, view model, bridges) and returns its main window. It must run
    ''' on the thread that runs the application, whose dispatcher the host's timers and bridges use.
    ''' </summary>
    Public Function CreateMainWindow() As Window
        Return New AppWpfHostServices().Window
    End Function

    ''' <summary>
    ''' The WPF window over the WinForms form's view model. The form's own blinker drives the probe
    ''' statuses, so the window gets none.
    ''' </summary>
    Public Function CreateSmokeTestWindow(vm As ViewModel.AppWindowView) As View.MainWindow
        Return New View.MainWindow(vm)
    End Function

End Class
