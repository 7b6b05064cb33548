' Forwards each call of the destination loader's UI bridge to one delegate supplied by the host,
' with no branching or state in between. Two members pass arguments to their callback: a string in
' one case and a Boolean in another. A third passes a header and message pair, and the other five
' take nothing. Each member is a direct invoke, so an exception thrown by a host callback reaches
' the loader unchanged. The host's controls also change in exactly the order the loader calls
' these members.
Namespace Services
''' <summary>
''' WinForms implementation of <see cref="IPartProgramDestinationLoaderUiBridge"/>.
''' It keeps the presentation mutations of the detect-destination path
''' centralized so the loader can run through one UI-agnostic orchestration body.
''' </summary>
Public NotInheritable Class WinFormsPartProgramDestinationLoaderUiBridge
    Implements IPartProgramDestinationLoaderUiBridge

    ''' <summary>
    ''' There are eight read-only delegates, one per interface member, fixed at construction. The
    ''' bridge cannot be rewired afterwards, so different behaviour needs a new instance.
    ''' </summary>
    Private ReadOnly _disablePartialConversion As Action
    Private ReadOnly _showPartProgramAlreadyExists As Action(Of String)
    Private ReadOnly _markPcdmisVisibleCheck As Action(Of Boolean)
    Private ReadOnly _appendGlobalConversionType1Comments As Action
    Private ReadOnly _appendGlobalConversionType2Comments As Action
    Private ReadOnly _enableScanAutoSaveTimer As Action
    Private ReadOnly _showLoaderError As Action(Of String, String)
    Private ReadOnly _showPartialConversionLabelMissing As Action

    Public Sub New(disablePartialConversion As Action,
                   showPartProgramAlreadyExists As Action(Of String),
                   markPcdmisVisibleCheck As Action(Of Boolean),
                   appendGlobalConversionType1Comments As Action,
                   appendGlobalConversionType2Comments As Action,
                   enableScanAutoSaveTimer As Action,
                   showLoaderError As Action(Of String, String),
                   showPartialConversionLabelMissing As Action)
        ' All eight callbacks are checked up front, so a null one fails here with
        ' ArgumentNullException naming that parameter, not later during a load.
        ArgumentNullException.ThrowIfNull(disablePartialConversion, NameOf(disablePartialConversion))
        ArgumentNullException.ThrowIfNull(showPartProgramAlreadyExists, NameOf(showPartProgramAlreadyExists))
        ArgumentNullException.ThrowIfNull(markPcdmisVisibleCheck, NameOf(markPcdmisVisibleCheck))
        ArgumentNullException.ThrowIfNull(appendGlobalConversionType1Comments, NameOf(appendGlobalConversionType1Comments))
        ArgumentNullException.ThrowIfNull(appendGlobalConversionType2Comments, NameOf(appendGlobalConversionType2Comments))
        ArgumentNullException.ThrowIfNull(enableScanAutoSaveTimer, NameOf(enableScanAutoSaveTimer))
        ArgumentNullException.ThrowIfNull(showLoaderError, NameOf(showLoaderError))
        ArgumentNullException.ThrowIfNull(showPartialConversionLabelMissing, NameOf(showPartialConversionLabelMissing))
        _disablePartialConversion = disablePartialConversion
        _showPartProgramAlreadyExists = showPartProgramAlreadyExists
        _markPcdmisVisibleCheck = markPcdmisVisibleCheck
        _appendGlobalConversionType1Comments = appendGlobalConversionType1Comments
        _appendGlobalConversionType2Comments = appendGlobalConversionType2Comments
        _enableScanAutoSaveTimer = enableScanAutoSaveTimer
        _showLoaderError = showLoaderError
        _showPartialConversionLabelMissing = showPartialConversionLabelMissing
    End Sub

    Public Sub DisablePartialConversion() Implements IPartProgramDestinationLoaderUiBridge.DisablePartialConversion
        _disablePartialConversion.Invoke()
    End Sub

    Public Sub ShowPartProgramAlreadyExists(fileName As String) Implements IPartProgramDestinationLoaderUiBridge.ShowPartProgramAlreadyExists
        ' fileName is passed through untouched; any formatting or path handling belongs to the
        ' host callback.
        _showPartProgramAlreadyExists.Invoke(fileName)
    End Sub

    Public Sub MarkPcdmisVisibleCheck(checked As Boolean) Implements IPartProgramDestinationLoaderUiBridge.MarkPcdmisVisibleCheck
        ' checked is forwarded as given, so the host callback alone decides what True and False do
        ' to its control.
        _markPcdmisVisibleCheck.Invoke(checked)
    End Sub

    Public Sub AppendGlobalConversionType1Comments() Implements IPartProgramDestinationLoaderUiBridge.AppendGlobalConversionType1Comments
        ' Type 1 and type 2 comments go through separate callbacks, and nothing here stops both
        ' from being invoked in one run.
        _appendGlobalConversionType1Comments.Invoke()
    End Sub

    Public Sub AppendGlobalConversionType2Comments() Implements IPartProgramDestinationLoaderUiBridge.AppendGlobalConversionType2Comments
        _appendGlobalConversionType2Comments.Invoke()
    End Sub

    Public Sub EnableScanAutoSaveTimer() Implements IPartProgramDestinationLoaderUiBridge.EnableScanAutoSaveTimer
        ' The bridge can only ask for the timer to be enabled; no member here disables it.
        _enableScanAutoSaveTimer.Invoke()
    End Sub

    Public Sub ShowLoaderError(header As String, message As String) Implements IPartProgramDestinationLoaderUiBridge.ShowLoaderError
        ' Header and message keep their order when forwarded, so the host's Action(Of String,
        ' String) must take the header first.
        _showLoaderError.Invoke(header, message)
    End Sub

    Public Sub ShowPartialConversionLabelMissing() Implements IPartProgramDestinationLoaderUiBridge.ShowPartialConversionLabelMissing
        _showPartialConversionLabelMissing.Invoke()
    End Sub

End Class
End Namespace
