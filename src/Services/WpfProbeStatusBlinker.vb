' Makes three probe status indicators blink by giving each target (arm 1, arm 2 and scan
' conversion) its own DispatcherTimer. Start and Stop pick the timer through TimerFor. On each
' tick, the timer's handler flips a private Boolean and writes Green or Yellow to the matching
' view-model property. Because the three timers are independent, any combination can blink at
' once. Dispose stops all three timers and detaches their handlers.
Imports System.Windows.Threading
Imports LaserConverter.ViewModel

Namespace Services

    ''' <summary>
    ''' WPF implementation of <see cref="IProbeStatusBlinker"/>: drives one
    ''' <see cref="DispatcherTimer"/> per probe target, toggling the view-model
    ''' status between <c>Green</c> and <c>Yellow</c>.
    ''' </summary>
    Public NotInheritable Class WpfProbeStatusBlinker
        Implements IProbeStatusBlinker
        Implements IDisposable

        Private ReadOnly _vm As AppWindowView
        Private ReadOnly _arm1Timer As DispatcherTimer
        Private ReadOnly _arm2Timer As DispatcherTimer
        Private ReadOnly _scanTimer As DispatcherTimer
        ''' <summary>
        ''' The toggles begin at True, so the first tick after Start writes Yellow. They are not
        ''' reset on Stop, and Stop leaves the last colour that was written in place.
        ''' </summary>
        Private _arm1Toggle As Boolean = True
        Private _arm2Toggle As Boolean = True
        Private _scanToggle As Boolean = True
        Private _disposed As Boolean

        ''' <summary>
        ''' With one second per tick, a full Green, Yellow, Green cycle takes two seconds.
        ''' </summary>
        Private Shared ReadOnly DefaultInterval As TimeSpan = TimeSpan.FromMilliseconds(1000)

        Public Sub New(ByVal vm As AppWindowView)
            MyClass.New(vm, DefaultInterval)
        End Sub

        Public Sub New(ByVal vm As AppWindowView, ByVal interval As TimeSpan)
            ArgumentNullException.ThrowIfNull(vm, NameOf(vm))
            _vm = vm
            ' A DispatcherTimer built without a dispatcher binds to the current thread's
            ' dispatcher, so ticks, and therefore view-model writes, run on the thread that
            ' constructed this object.
            _arm1Timer = New DispatcherTimer() With {.Interval = interval}
            _arm2Timer = New DispatcherTimer() With {.Interval = interval}
            _scanTimer = New DispatcherTimer() With {.Interval = interval}
            AddHandler _arm1Timer.Tick, AddressOf OnArm1Tick
            AddHandler _arm2Timer.Tick, AddressOf OnArm2Tick
            AddHandler _scanTimer.Tick, AddressOf OnScanTick
        End Sub

        Public Sub Start(ByVal target As ProbeBlinkTarget) Implements IProbeStatusBlinker.Start
            TimerFor(target).Start()
        End Sub

        Public Sub [Stop](ByVal target As ProbeBlinkTarget) Implements IProbeStatusBlinker.Stop
            TimerFor(target).Stop()
        End Sub

        Private Function TimerFor(ByVal target As ProbeBlinkTarget) As DispatcherTimer
            Select Case target
                Case ProbeBlinkTarget.Arm1 : Return _arm1Timer
                Case ProbeBlinkTarget.Arm2 : Return _arm2Timer
                ' Any value other than Arm1 or Arm2 falls through to the scan timer.
                Case Else : Return _scanTimer
            End Select
        End Function

        Private Sub OnArm1Tick(ByVal sender As Object, ByVal e As EventArgs)
            ' Trace from the start: True flips to False and writes Yellow, then the next tick
            ' flips back to True and writes Green.
            _arm1Toggle = Not _arm1Toggle
            _vm.ProbeArm1Status = If(_arm1Toggle, ProbeSelectionStatus.Green, ProbeSelectionStatus.Yellow)
        End Sub

        Private Sub OnArm2Tick(ByVal sender As Object, ByVal e As EventArgs)
            _arm2Toggle = Not _arm2Toggle
            _vm.ProbeArm2Status = If(_arm2Toggle, ProbeSelectionStatus.Green, ProbeSelectionStatus.Yellow)
        End Sub

        Private Sub OnScanTick(ByVal sender As Object, ByVal e As EventArgs)
            _scanToggle = Not _scanToggle
            _vm.ScanConversionTypeStatus = If(_scanToggle, ProbeSelectionStatus.Green, ProbeSelectionStatus.Yellow)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The flag makes repeated Dispose calls do nothing. After disposal a Start still runs
            ' the timer, but with no handler attached no status changes.
            If _disposed Then Return
            _disposed = True
            _arm1Timer.Stop()
            _arm2Timer.Stop()
            _scanTimer.Stop()
            RemoveHandler _arm1Timer.Tick, AddressOf OnArm1Tick
            RemoveHandler _arm2Timer.Tick, AddressOf OnArm2Tick
            RemoveHandler _scanTimer.Tick, AddressOf OnScanTick
        End Sub

    End Class

End Namespace
