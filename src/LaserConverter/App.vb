Imports System.Windows
Imports LaserConverter.LaserConverter
Imports LaserConverter.Services

Namespace LaserConverter

    Partial Public Class App
        Inherits Application

        ''' <summary>
        ''' InitializeComponent loads the markup in app.xaml for this class, including its
        ''' resources.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

    End Class

End Namespace
