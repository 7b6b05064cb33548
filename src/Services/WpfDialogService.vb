' Wraps WPF message boxes and the Win32 open/save file dialogs so callers get back plain booleans,
' strings or string arrays instead of dialog objects and nullable results. Every method looks up
' its owner window through GetActiveOwner at the moment it is called, so the dialog attaches to
' whichever window is active right then. The two file methods configure the dialog the same way:
' an optional starting folder and an optional filter string built from FileFilter values. When the
' user cancels, they return an empty result rather than Nothing.
Imports System.IO
Imports System.Windows
Imports Microsoft.Win32

Namespace Services
    Public Class WpfDialogService
        Implements IDialogService

        ' Resolves the WPF window that should own the dialog: the active WPF
        ' window, falling back to the application's main window. Passing owned
        ' dialogs keeps them centred/raised above the main window and prevents
        ' them ending up behind it.

        Private Shared Function GetActiveOwner() As Window
            ' With no running WPF Application there is no window to own the dialog, so Nothing is
            ' returned.
            Dim app = System.Windows.Application.Current
            If app Is Nothing Then
                Return Nothing
            End If
            ' The first window reporting IsActive wins; if none is active, MainWindow is used, and
            ' that can itself be Nothing.
            Return If(app.Windows.OfType(Of Window)().FirstOrDefault(Function(w) w.IsActive),
                      app.MainWindow)
        End Function

        Public Sub ShowInformation(message As String, Optional caption As String = "") Implements IDialogService.ShowInformation
            System.Windows.MessageBox.Show(GetActiveOwner(), message, caption, MessageBoxButton.OK, MessageBoxImage.Information)
        End Sub

        Public Sub ShowWarning(message As String, Optional caption As String = "") Implements IDialogService.ShowWarning
            System.Windows.MessageBox.Show(GetActiveOwner(), message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Sub

        Public Sub ShowError(message As String, Optional caption As String = "") Implements IDialogService.ShowError
            System.Windows.MessageBox.Show(GetActiveOwner(), message, caption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Sub

        Public Function Confirm(message As String, Optional caption As String = "") As Boolean Implements IDialogService.Confirm
            ' Only a Yes click yields True; every other result counts as a refusal.
            Return System.Windows.MessageBox.Show(GetActiveOwner(), message, caption, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes
        End Function

        Public Function OpenFiles(title As String, initialDirectory As String, filters As IEnumerable(Of FileFilter), Optional multiSelect As Boolean = False) As String() Implements IDialogService.OpenFiles
            Dim dialog As New Microsoft.Win32.OpenFileDialog()
            dialog.Title = title
            dialog.Multiselect = multiSelect
            dialog.CheckFileExists = True
            dialog.CheckPathExists = True
            dialog.ValidateNames = True
            dialog.RestoreDirectory = False
            ' An empty or nonexistent folder is skipped, so the dialog falls back to its own
            ' default start location instead of being pointed at a bad path.
            If Not String.IsNullOrEmpty(initialDirectory) AndAlso Directory.Exists(initialDirectory) Then
                dialog.InitialDirectory = initialDirectory
            End If
            If filters IsNot Nothing Then
                ' Each filter's ToWinFormsFilter text is joined with a pipe, so "Text|*.txt" and
                ' "All|*.*" become "Text|*.txt|All|*.*".
                dialog.Filter = String.Join("|", filters.Select(Function(f) f.ToWinFormsFilter()))
            End If
            Dim owner = GetActiveOwner()
            ' ShowDialog returns a Nullable(Of Boolean), and GetValueOrDefault turns Nothing into
            ' False, so only a confirmed selection passes.
            If If(owner IsNot Nothing, dialog.ShowDialog(owner), dialog.ShowDialog()).GetValueOrDefault() Then
                Return dialog.FileNames
            End If
            ' On cancel the result is an empty array, not Nothing, so callers can simply check its
            ' length.
            Return Array.Empty(Of String)()
        End Function

        Public Function SaveFile(title As String, initialDirectory As String, filters As IEnumerable(Of FileFilter), Optional defaultFileName As String = "") As String Implements IDialogService.SaveFile
            Dim dialog As New Microsoft.Win32.SaveFileDialog()
            dialog.Title = title
            dialog.CheckPathExists = True
            dialog.ValidateNames = True
            dialog.RestoreDirectory = False
            dialog.OverwritePrompt = True
            dialog.FileName = defaultFileName
            If Not String.IsNullOrEmpty(initialDirectory) AndAlso Directory.Exists(initialDirectory) Then
                dialog.InitialDirectory = initialDirectory
            End If
            If filters IsNot Nothing Then
                dialog.Filter = String.Join("|", filters.Select(Function(f) f.ToWinFormsFilter()))
            End If
            Dim owner = GetActiveOwner()
            If If(owner IsNot Nothing, dialog.ShowDialog(owner), dialog.ShowDialog()).GetValueOrDefault() Then
                Return dialog.FileName
            End If
            ' On cancel the result is String.Empty, so callers test for an empty string rather
            ' than for Nothing.
            Return String.Empty
        End Function

    End Class

End Namespace
