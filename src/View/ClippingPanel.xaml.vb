Imports System.Windows.Controls

Namespace View

''' <summary>
''' Interaction logic for ClippingPanel.xaml
''' </summary>
Partial Public Class ClippingPanel
    Inherits UserControl

    ''' <summary>
    ''' Loads the controls declared in XAML. It must run before any of them are used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class

End Namespace
