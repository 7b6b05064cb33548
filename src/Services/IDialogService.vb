Imports System.Collections.Generic

Namespace Services

    ''' <summary>
    ''' Abstracts user-facing dialogs (message boxes and file pickers).
    ''' Implementation lives in the UI layer.
    ''' </summary>
    Public Interface IDialogService

        ' --- Message boxes ------------------------------------------------
        Sub ShowInformation(message As String, Optional caption As String = "")
        ''' <summary>
        ''' The empty-caption default is compiled into each call site, so changing it needs callers
        ''' rebuilt.
        ''' </summary>
        Sub ShowWarning(message As String, Optional caption As String = "")
        Sub ShowError(message As String, Optional caption As String = "")
        ''' <summary>
        ''' Confirm gives only True or False, so any dialog answer other than acceptance must reach
        ''' the caller as False.
        ''' </summary>
        Function Confirm(message As String, Optional caption As String = "") As Boolean

        ' --- File pickers -------------------------------------------------
        ' Returns an empty array when the user cancels
        Function OpenFiles(title As String,
                           initialDirectory As String,
                           filters As IEnumerable(Of FileFilter),
                           Optional multiSelect As Boolean = False) As String()

        ' Returns an empty string when the user cancels
        Function SaveFile(title As String,
                          initialDirectory As String,
                          filters As IEnumerable(Of FileFilter),
                          Optional defaultFileName As String = "") As String

    End Interface

End Namespace
