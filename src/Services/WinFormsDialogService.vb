' Shows modal WinForms message boxes and file dialogs and returns plain values, so callers never
' handle DialogResult. The three notice methods differ only in their icon, and Confirm turns the
' answer into a Boolean. OpenFiles and SaveFile share one setup: they apply the initial directory
' only if it exists and join the filters from FileFilter entries. A cancelled file dialog yields
' an empty array or an empty string rather than Nothing.
Namespace Services
''' <summary>
''' WinForms-specific implementation of <see cref="IDialogService"/>. This is
''' the only place in the Services layer that is allowed to reference
''' <see cref="System.Windows.Forms.MessageBox"/> / <c>MessageBoxButtons</c> /
''' <c>MessageBoxIcon</c>.
''' </summary>
Public Class WinFormsDialogService
    Implements IDialogService

    ' region Informational dialogs

    Public Sub ShowInformation(message As String, Optional caption As String = "") Implements IDialogService.ShowInformation
        ' The caption defaults to an empty string, so a caller that omits it gets an empty title
        ' bar.
        MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Sub ShowWarning(message As String, Optional caption As String = "") Implements IDialogService.ShowWarning
        MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Sub ShowError(message As String, Optional caption As String = "") Implements IDialogService.ShowError
        MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ' region Confirmation dialogs

    Public Function Confirm(message As String, Optional caption As String = "") As Boolean Implements IDialogService.Confirm
        Dim result As DialogResult = MessageBox.Show(message,
                                                     caption,
                                                     MessageBoxButtons.YesNo,
                                                     MessageBoxIcon.Question)
        ' Only Yes gives True; No gives False.
        Return result = DialogResult.Yes
    End Function

    ' region File dialogs

    Public Function OpenFiles(title As String,
                              initialDirectory As String,
                              filters As IEnumerable(Of FileFilter),
                              Optional multiSelect As Boolean = False) As String() Implements IDialogService.OpenFiles
        ' Using disposes the dialog on every return path, including the cancelled one. With
        ' RestoreDirectory set to False, the process's current directory may follow the folder the
        ' user browsed to.
        Using dialog As New OpenFileDialog() With {
            .Title = title,
            .Multiselect = multiSelect,
            .CheckFileExists = True,
            .CheckPathExists = True,
            .ValidateNames = True,
            .RestoreDirectory = False
        }

            ' A null, empty or nonexistent folder is ignored without error, and the dialog opens
            ' in its default location.
            If Not String.IsNullOrEmpty(initialDirectory) AndAlso
               System.IO.Directory.Exists(initialDirectory) Then
                dialog.InitialDirectory = initialDirectory
            End If

            If filters IsNot Nothing Then
                ' The entries are joined with "|", the separator that the Filter property uses.
                ' When filters is Nothing, Filter is left unset.
                dialog.Filter = String.Join("|", filters.Select(Function(f) f.ToWinFormsFilter()))
            End If

            If dialog.ShowDialog() = DialogResult.OK Then
                ' FileNames holds every selected path when multiSelect is True and one path
                ' otherwise.
                Return dialog.FileNames
            End If
            ' Cancel returns an empty array, never Nothing, so callers can test Length.
            Return Array.Empty(Of String)()
        End Using
    End Function

    Public Function SaveFile(title As String,
                             initialDirectory As String,
                             filters As IEnumerable(Of FileFilter),
                             Optional defaultFileName As String = "") As String Implements IDialogService.SaveFile
        ' OverwritePrompt asks before an existing file is accepted, and defaultFileName pre-fills
        ' the name box.
        Using dialog As New SaveFileDialog() With {
            .Title = title,
            .CheckPathExists = True,
            .ValidateNames = True,
            .RestoreDirectory = False,
            .OverwritePrompt = True,
            .FileName = defaultFileName
        }

            If Not String.IsNullOrEmpty(initialDirectory) AndAlso
               System.IO.Directory.Exists(initialDirectory) Then
                dialog.InitialDirectory = initialDirectory
            End If

            If filters IsNot Nothing Then
                dialog.Filter = String.Join("|", filters.Select(Function(f) f.ToWinFormsFilter()))
            End If

            If dialog.ShowDialog() = DialogResult.OK Then
                Return dialog.FileName
            End If
            ' Cancel returns String.Empty, so callers should test for an empty string, not
            ' Nothing.
            Return String.Empty
        End Using
    End Function

End Class
End Namespace
