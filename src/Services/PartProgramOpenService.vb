Imports System.IO

Namespace Services
''' <summary>
''' Orchestrates opening the tactile source part program and the converted
''' laser part program, including derivation of the laser mode 1/2 and
''' conversion log paths, conversion type handling, the partial-conversion
''' toggle and the final visibility bring-up.
'''
''' This service carries no UI widgets of its own.  Every widget mutation
''' is delegated to <see cref="IPartProgramOpenUiBridge"/>; the conversion
''' entry points, the tactile source loader and the cloud-label guard are
''' delegated through constructor-injected callbacks.
''' </summary>
Public NotInheritable Class PartProgramOpenService
    Implements IPartProgramOpenService

    ''' <summary>
    ''' _openTactileSource, _openLaserFull and _openLaserPartial return True on failure and False on
    ''' success. The branches in OpenTactile and OpenLaser depend on that inverted convention.
    ''' </summary>
    Private ReadOnly _ui As IPartProgramOpenUiBridge
    Private ReadOnly _pathService As IPartProgramPathService
    Private ReadOnly _lifecycle As IPcdmisLifecycleService
    Private ReadOnly _openTactileSource As Func(Of String, Boolean)
    Private ReadOnly _isPartialConversionSupported As Func(Of Boolean)
    Private ReadOnly _openLaserFull As Func(Of String, Boolean)
    Private ReadOnly _openLaserPartial As Func(Of String, Boolean)
    Private ReadOnly _verifyCloudLabel As Func(Of Boolean)
    Private ReadOnly _activateSourcePartProgram As Action

    ''' <summary>
    ''' Initializes a new <see cref="PartProgramOpenService"/> with its
    ''' widget bridge, path service, lifecycle service, source-loader
    ''' callback, partial-conversion support probe, the two conversion
    ''' entry points (full and partial), the cloud-label guard, and the
    ''' source-part-program activation callback.
    ''' </summary>
    Public Sub New(ui As IPartProgramOpenUiBridge,
                   pathService As IPartProgramPathService,
                   lifecycle As IPcdmisLifecycleService,
                   openTactileSource As Func(Of String, Boolean),
                   isPartialConversionSupported As Func(Of Boolean),
                   openLaserFull As Func(Of String, Boolean),
                   openLaserPartial As Func(Of String, Boolean),
                   verifyCloudLabel As Func(Of Boolean),
                   activateSourcePartProgram As Action)
        ArgumentNullException.ThrowIfNull(ui)
        ArgumentNullException.ThrowIfNull(pathService)
        ArgumentNullException.ThrowIfNull(lifecycle)
        ArgumentNullException.ThrowIfNull(openTactileSource)
        ArgumentNullException.ThrowIfNull(isPartialConversionSupported)
        ArgumentNullException.ThrowIfNull(openLaserFull)
        ArgumentNullException.ThrowIfNull(openLaserPartial)
        ArgumentNullException.ThrowIfNull(verifyCloudLabel)
        ArgumentNullException.ThrowIfNull(activateSourcePartProgram)

        _ui = ui
        _pathService = pathService
        _lifecycle = lifecycle
        _openTactileSource = openTactileSource
        _isPartialConversionSupported = isPartialConversionSupported
        _openLaserFull = openLaserFull
        _openLaserPartial = openLaserPartial
        _verifyCloudLabel = verifyCloudLabel
        _activateSourcePartProgram = activateSourcePartProgram
    End Sub

    ''' <inheritdoc />
    Public Sub OpenTactile() Implements IPartProgramOpenService.OpenTactile
        _ui.MarkTactileOpenStarting()

        ' An empty or Nothing selection resets the open state. The laser paths and the destination
        ' display are left as they were.
        Dim tactile As String = _ui.PromptForTactilePartProgram()
        If String.IsNullOrEmpty(tactile) Then
            _ui.ResetTactileOpenAfterError()
            Return
        End If

        _ui.ShowSourcePartProgram(tactile)

        ' True means the load failed. In that case no paths are derived, so the previous Mode 1,
        ' Mode 2 and log names stay in Procedures.
        If _openTactileSource.Invoke(tactile) Then
            _ui.ResetTactileOpenAfterError()
            Return
        End If

        ' Derive throws ArgumentException on an empty path, which the check above rules out. The
        ' paths go into the Procedures globals because OpenLaser reads them from there.
        Dim derived As PartProgramPaths = _pathService.Derive(tactile)
        Procedures.LaserPPNameMode1 = derived.LaserMode1Path
        Procedures.LaserPPNameMode2 = derived.LaserMode2Path
        Procedures.ConversionLogFileName = derived.ConversionLogPath

        ' Any conversion type other than 1 or 2 leaves the destination display unchanged.
        If Procedures.GlobalConversionType = 1 Then
            _ui.ShowDestinationPartProgram(derived.LaserMode1Path)
        ElseIf Procedures.GlobalConversionType = 2 Then
            _ui.ShowDestinationPartProgram(derived.LaserMode2Path)
        End If

        ' The toggle is only ever enabled here, never disabled.
        If _isPartialConversionSupported.Invoke() Then
            _ui.EnablePartialConversionToggle()
        End If
    End Sub

    ''' <inheritdoc />
    Public Sub OpenLaser() Implements IPartProgramOpenService.OpenLaser
        _ui.MarkLaserOpenStarting()

        Try
            ' Delete the previously converted laser part program on disk
            ' so the new conversion can be loaded cleanly.
            If Not String.IsNullOrEmpty(Procedures.LaserPPNameMode1) Then
                Dim fi1 As New FileInfo(Procedures.LaserPPNameMode1)
                If (fi1.Exists) Then
                    fi1.Delete()
                End If
            End If

            ' Stays True (failure) when the conversion type is neither 1 nor 2, so neither
            ' conversion callback runs.
            Dim result As Boolean = True

            ' LASER CONVERSION MODES 1 AND 2 FULL CONVERSION
            If (Procedures.GlobalConversionType = 1) AndAlso (Not Procedures.PartialConversion) Then
                result = _openLaserFull.Invoke(Procedures.LaserPPNameMode1)
            ElseIf (Procedures.GlobalConversionType = 2) AndAlso (Not Procedures.PartialConversion) Then
                result = _openLaserFull.Invoke(Procedures.LaserPPNameMode2)
            ElseIf (Procedures.GlobalConversionType = 1) AndAlso (Procedures.PartialConversion) Then
                ' PARTIAL CONVERSION
                result = _openLaserPartial.Invoke(Procedures.LaserPPNameMode1)
            ElseIf (Procedures.GlobalConversionType = 2) AndAlso (Procedures.PartialConversion) Then
                result = _openLaserPartial.Invoke(Procedures.LaserPPNameMode2)
            End If

            ' False from a conversion callback means success. The success state is told whether a
            ' scan conversion type was chosen, meaning ScanConversionType is above -1.
            If Not result Then
                _ui.ApplyLaserOpenSuccessUiState(Procedures.ScanConversionType > -1)
            Else
                _ui.ResetLaserOpenAfterError()
            End If

            ' This runs whatever the conversion result was. A missing cloud label first makes
            ' PCDMIS visible and re-activates the source program, then shows the notice.
            If _verifyCloudLabel.Invoke() Then
                _lifecycle.SetVisible(True)
                _activateSourcePartProgram.Invoke()
                _ui.ShowMissingCloudLabel()
            End If
        Catch ex As Exception
            ' Any exception is reported and swallowed, including one from deleting a file in use.
            ' ResetLaserOpenAfterError does not run on this path.
            _ui.ShowLaserOpenError("PartProgramOpenService.OpenLaser", ex.Message)
        End Try
    End Sub
End Class
End Namespace
