' Blinks three status indicators by flipping view-model properties on timer ticks. The constructor
' attaches one handler to each host timer. Start and Stop only enable or disable the timer chosen
' for a target. Each handler keeps its own Boolean, so successive ticks alternate its property,
' and the blink rate is whatever interval the host set on the timer.
Namespace Services
''' <summary>
''' WinForms implementation of <see cref="IProbeStatusBlinker"/>. Holds
''' three <see cref="System.Windows.Forms.Timer"/> instances supplied by the
''' hosting form. Every tick handler simply toggles the corresponding status
''' property on a <see cref="LaserConverter.ViewModel.AppWindowView"/> between
''' <see cref="LaserConverter.ViewModel.ProbeSelectionStatus.Default"/> and
''' <see cref="LaserConverter.ViewModel.ProbeSelectionStatus.Warning"/>.
''' </summary>
Public NotInheritable Class WinFormsProbeStatusBlinker
    Implements IProbeStatusBlinker

    Private ReadOnly _vm As LaserConverter.ViewModel.AppWindowView
    Private ReadOnly _arm1Timer As System.Windows.Forms.Timer
    Private ReadOnly _arm2Timer As System.Windows.Forms.Timer
    Private ReadOnly _scanTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Each toggle starts True, so the first tick flips it to False and shows Warning, and the
    ''' second tick shows Default again.
    ''' </summary>
    Private _arm1Toggle As Boolean = True
    Private _arm2Toggle As Boolean = True
    Private _scanToggle As Boolean = True

    Public Sub New(vm As LaserConverter.ViewModel.AppWindowView,
                   arm1Timer As System.Windows.Forms.Timer,
                   arm2Timer As System.Windows.Forms.Timer,
                   scanTimer As System.Windows.Forms.Timer)
        ArgumentNullException.ThrowIfNull(vm, NameOf(vm))
        ArgumentNullException.ThrowIfNull(arm1Timer, NameOf(arm1Timer))
        ArgumentNullException.ThrowIfNull(arm2Timer, NameOf(arm2Timer))
        ArgumentNullException.ThrowIfNull(scanTimer, NameOf(scanTimer))
        _vm = vm
        _arm1Timer = arm1Timer
        _arm2Timer = arm2Timer
        _scanTimer = scanTimer

        ' Handlers are attached once here and never removed, so each timer keeps a reference to
        ' this instance for as long as it lives.
        AddHandler _arm1Timer.Tick, AddressOf OnArm1Tick
        AddHandler _arm2Timer.Tick, AddressOf OnArm2Tick
        AddHandler _scanTimer.Tick, AddressOf OnScanTick
    End Sub

    Public Sub Start(target As ProbeBlinkTarget) Implements IProbeStatusBlinker.Start
        TimerFor(target).Enabled = True
    End Sub

    Public Sub [Stop](target As ProbeBlinkTarget) Implements IProbeStatusBlinker.Stop
        ' Stopping only disables the timer. The toggle and the view-model property keep their last
        ' values, so a blinker stopped after an odd number of ticks leaves Warning showing and
        ' resumes from that state.
        TimerFor(target).Enabled = False
    End Sub

    Private Function TimerFor(target As ProbeBlinkTarget) As System.Windows.Forms.Timer
        Select Case target
            Case ProbeBlinkTarget.Arm1 : Return _arm1Timer
            Case ProbeBlinkTarget.Arm2 : Return _arm2Timer
            ' Any value other than Arm1 or Arm2 maps to the scan timer, including values outside
            ' the enum's named members.
            Case Else : Return _scanTimer
        End Select
    End Function

    Private Sub OnArm1Tick(sender As Object, e As EventArgs)
        ' The toggle flips first and is then mapped: True gives Default and False gives Warning.
        _arm1Toggle = Not _arm1Toggle
        _vm.ProbeArm1Status = If(_arm1Toggle,
                                 LaserConverter.ViewModel.ProbeSelectionStatus.Default,
                                 LaserConverter.ViewModel.ProbeSelectionStatus.Warning)
    End Sub

    Private Sub OnArm2Tick(sender As Object, e As EventArgs)
        _arm2Toggle = Not _arm2Toggle
        _vm.ProbeArm2Status = If(_arm2Toggle,
                                 LaserConverter.ViewModel.ProbeSelectionStatus.Default,
                                 LaserConverter.ViewModel.ProbeSelectionStatus.Warning)
    End Sub

    Private Sub OnScanTick(sender As Object, e As EventArgs)
        _scanToggle = Not _scanToggle
        _vm.ScanConversionTypeStatus = If(_scanToggle,
                                          LaserConverter.ViewModel.ProbeSelectionStatus.Default,
                                          LaserConverter.ViewModel.ProbeSelectionStatus.Warning)
    End Sub

End Class
End Namespace
