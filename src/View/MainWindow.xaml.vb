' Handles the main window's startup, persistence and menu commands. It restores and saves the
' window bounds, the name-column width of the clipping property grid, and the AvalonDock layout
' (an XML file plus a version sidecar). It also drives the pane-toggle, reset, theme and language
' commands. The constructor applies the theme, builds the XAML and restores the bounds. Loaded
' applies the theme and language, then applies pane defaults, snapshots the code-default layout
' and finally loads the persisted layout. Closing saves everything, and OnClosed unsubscribes and
' may relaunch the process. Panes are found by the ContentId strings "conversion", "log",
' "clipping" and "clippingProperties", which ResolveLayoutContent, ResolveLayoutIcon and
' ResolveLayoutTitleKey map to panels, icons and title keys.
Imports System.Diagnostics
Imports System.Reflection
Imports System.IO
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports LaserConverter.ViewModel
Imports LaserConverter.Services
Imports LaserConverter.Models
Imports AvalonDock
Imports AvalonDock.Layout
Imports AvalonDock.Layout.Serialization

Namespace View
Partial Public Class MainWindow
    ''' <summary>
    ''' Set once in the constructor and also used as DataContext. Its PropertyChanged event is
    ''' subscribed in the constructor and unsubscribed in OnClosed, so the window stops reacting to
    ''' it once closed.
    ''' </summary>
    Private ReadOnly _vm As AppWindowView
    ''' <summary>
    ''' May be Nothing when the one-argument constructor is used. ExecuteResetSettings then starts
    ''' no blinking, and OnClosed disposes it only if it implements IDisposable.
    ''' </summary>
    Private ReadOnly _probeStatusBlinker As IProbeStatusBlinker
    ''' <summary>
    ''' Only the restart fallback of ExecuteResetLayout sets this. OnWindowClosing then skips
    ''' TrySaveLayout, so the live layout does not overwrite the layout file that was just deleted.
    ''' </summary>
    Private _suppressSaveLayout As Boolean
    ''' <summary>
    ''' Set together with _suppressSaveLayout. OnClosed reads it to relaunch, and both reset
    ''' commands report CanExecute False while it is True, so a second reset cannot start during a
    ''' pending restart.
    ''' </summary>
    Private _restartAfterClose As Boolean

    ''' <summary>
    ''' Gives other code in the assembly read-only access to the _suppressPersistSettings flag.
    ''' </summary>
    Friend ReadOnly Property SuppressPersistSettings As Boolean
        Get
            Return _suppressPersistSettings
        End Get
    End Property

    Private _suppressPersistSettings As Boolean
    ''' <summary>
    ''' The layout file sits in the per-user local application data folder. TrySaveLayout creates
    ''' the folder on demand, and TryLoadLayout treats a missing file as "use the code default".
    ''' </summary>
    Private ReadOnly _layoutFile As String =
        IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "Fabrikam", "TactileToLaser", "dockLayout.xml")

    ''' <summary>Versions-Sidecar für dockLayout.xml.</summary>
    Private ReadOnly _layoutVersionFile As String =
        IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "Fabrikam", "TactileToLaser", "dockLayout.version")

    ''' <summary>Aktuelle Schema-Version des verwendeten <see cref="XmlLayoutSerializer"/>-Formats.</summary>
    Private Const LayoutSchemaVersion As Integer = 5

    ''' <summary>
    ''' Höhen-Zugabe für die clipping-Pane, wenn sie ein- oder ausgeblendet wird und das Fenster
    ''' in natürlicher Höhe sitzt.
    ''' </summary>
    Private Const ClippingPaneHeight As Double = 180.0

    ''' <summary>
    ''' Byte-Snapshot des Default-Layouts, das beim ersten Laden der MainWindow (vor irgendeinem
    ''' persistierten dockLayout.xml-Load) erstellt wird. RESET-Aktion spielt diese Bytes zurück,
    ''' um den Code-Default wiederherzustellen.
    ''' </summary>
    Private _defaultLayoutSnapshot As Byte()

    ''' <summary>
    ''' Kommando zum Ein-/Ausblenden einer verankerbaren Pane anhand ihrer ContentId.
    ''' </summary>
    Private _TogglePaneCommand As ICommand
    ''' <summary>
    ''' Each command field is created lazily by its property getter on first access and then reused,
    ''' so every binding gets the same command instance.
    ''' </summary>
    Private _ResetLayoutCommand As ICommand
    Private _ResetSettingsCommand As ICommand
    Private _SetThemeCommand As ICommand
    Private _SetLanguageCommand As ICommand

    ''' <summary>
    ''' Passes Nothing as the blinker. Resetting settings then skips all blink starts, and the
    ''' dispose in OnClosed does nothing.
    ''' </summary>
    Public Sub New(vm As AppWindowView)
        Me.New(vm, Nothing)
    End Sub

    Public Sub New(vm As AppWindowView, probeStatusBlinker As IProbeStatusBlinker)
        ' The current theme is applied before InitializeComponent, so it is already in effect when
        ' the XAML content, including dockManager, is constructed.
        EnsureAvalonDockTheme()
        InitializeComponent()
        _vm = vm
        _probeStatusBlinker = probeStatusBlinker
        ' Bindings in the XAML resolve against the AppWindowView instance, including the menu
        ' states and the property-grid column width restored below.
        DataContext = _vm

        ' Sets the title now with whatever resources exist at construction. OnWindowLoaded and
        ' ExecuteSetLanguage set it again after the language resources change.
        ApplyLocalizedTitle()

        ' Für Debugging-Zwecke: Zurücksetzen der PCDLRN-Auswahl immer sichtbar machen
        If miResetProbeSelection IsNot Nothing Then
            miResetProbeSelection.Visibility = Visibility.Visible
        End If

        ' Layout work is deferred to Loaded because it needs dockManager.Layout with its
        ' anchorables already built. Closing saves state while the window and its layout are still
        ' intact.
        AddHandler Loaded, AddressOf OnWindowLoaded
        AddHandler Closing, AddressOf OnWindowClosing

        ' Live-Folgen von clipping-Visibility- und clipAuto-Toggles, um das Layout
        ' auch bei späteren Änderungen (nicht nur beim Start) konsistent zu halten.
        AddHandler _vm.PropertyChanged, AddressOf OnViewModelPropertyChanged

        ' Runs in the constructor, before the window is shown. Setting WindowStartupLocation to
        ' Manual only takes effect before first display.
        RestoreWindowBounds()
        ' Only updates the AppWindowView property, so it can run before Loaded. The grid picks up
        ' the width through its binding.
        RestoreClippingPropertyGridLayout()
    End Sub

    ''' <summary>Stellt Fensterposition, -größe und -zustand aus <see cref="My.Settings"/> wieder her.</summary>
    ''' <remarks>
    ''' Monitor-Validierung: Wenn der gespeicherte Fenster-Rahmen komplett außerhalb des aktuell
    ''' zugänglichen <see cref="SystemParameters.VirtualScreen"/> liegt (monitor abgezogen etc.),
    ''' wird die Position ignoriert und stattdessen der WPF-Default <see cref="WindowStartupLocation.CenterScreen"/> genutzt.
    ''' </remarks>
    Private Sub RestoreWindowBounds()
        Try
            ' HasSavedWindowBounds is only set by SaveWindowBounds. On the very first start
            ' nothing is touched, and the XAML size with CenterScreen applies.
            If Not My.Settings.HasSavedWindowBounds Then Return

            Dim savedWidth As Double = My.Settings.MainWindowWidth
            Dim savedHeight As Double = My.Settings.MainWindowHeight
            Dim savedLeft As Double = My.Settings.MainWindowLeft
            Dim savedTop As Double = My.Settings.MainWindowTop
            Dim savedState As Integer = My.Settings.MainWindowState

            ' Größe (min respektieren)
            If Not Double.IsNaN(savedWidth) AndAlso savedWidth > 0 Then
                ' A saved size below the minimum is raised to it. For example, with MinWidth 800 a
                ' saved width of 600 gives 800. NaN or non-positive values keep the XAML size.
                Width = Math.Max(MinWidth, savedWidth)
            End If
            If Not Double.IsNaN(savedHeight) AndAlso savedHeight > 0 Then
                Height = Math.Max(MinHeight, savedHeight)
            End If

            ' Position — nur setzen, wenn (Left,Top) innerhalb aller verbundenen Monitore liegt.
            ' Fallback: WPF-Default (CenterScreen) greift automatisch, weil WindowStartupLocation unverändert bleibt.
            If Not Double.IsNaN(savedLeft) AndAlso Not Double.IsNaN(savedTop) Then
                ' The virtual screen is the bounding box of all monitors, so the check accepts
                ' positions on any monitor. It can also accept a gap between monitors of different
                ' sizes.
                Dim screenLeft As Double = SystemParameters.VirtualScreenLeft
                Dim screenTop As Double = SystemParameters.VirtualScreenTop
                Dim screenRight As Double = screenLeft + SystemParameters.VirtualScreenWidth
                Dim screenBottom As Double = screenTop + SystemParameters.VirtualScreenHeight
                ' Großzügiger Rand: linke obere Ecke muss mind. 16 px im sichtbaren Bereich liegen
                ' und Titelleiste (gewählte Position + 32 px Puffer) auch.
                Dim leftOk As Boolean = savedLeft + Width > screenLeft + 16 AndAlso savedLeft < screenRight - 16
                ' Worked example with a virtual screen 0..1920 x 0..1080 and a width of 1000: Left
                ' -950 passes, because the right edge is at 50 > 16. Left 1910 fails, because 1910
                ' is not below 1904. Top -20 fails, because it is below -16. Top 1060 fails,
                ' because 1092 is not below 1080.
                Dim topOk As Boolean = savedTop + 32 < screenBottom AndAlso savedTop >= screenTop - 16
                If leftOk AndAlso topOk Then
                    ' Without Manual, CenterScreen would override the Left and Top assigned on the
                    ' next lines.
                    WindowStartupLocation = WindowStartupLocation.Manual
                    Left = savedLeft
                    Top = savedTop
                End If
            End If

            ' Zustand (nur Normal/Maximized zurücksetzen — Minimized wird beim Start nie wiederholt).
            If savedState = CInt(WindowState.Maximized) Then
                ' Only the value of Maximized restores as maximized. Any other stored integer,
                ' including a stale Minimized, opens the window as Normal.
                WindowState = WindowState.Maximized
            Else
                WindowState = WindowState.Normal
            End If
        Catch ex As Exception
            ' A failure part-way leaves whatever was already assigned. The remaining properties
            ' keep their XAML values.
            Trace.WriteLine($"MainWindow: RestoreWindowBounds fehlgeschlagen: {ex}")
        End Try
    End Sub

    ''' <summary>Speichert Fensterposition, -größe und -zustand in <see cref="My.Settings"/>.</summary>
    Private Sub SaveWindowBounds()
        Try
            ' Bei Maximized/Minimized die Normal-Bounds aus RestoreBounds verwenden,
            ' damit beim nächsten Start das Fenster wieder auf die restored-Größe kommt.
            Dim bounds As Rect
            ' In Normal state the live Left, Top and actual size are used. Otherwise RestoreBounds
            ' supplies the un-maximized rectangle, so a maximized window still reopens at its last
            ' normal size.
            If WindowState = WindowState.Normal Then
                bounds = New Rect(Left, Top, ActualWidth, ActualHeight)
            Else
                bounds = RestoreBounds
            End If
            ' RestoreBounds is Rect.Empty for a window that was never shown. In that case the
            ' previously stored size and position are kept, and only the state and the flag are
            ' written.
            If Not bounds.IsEmpty Then
                My.Settings.MainWindowWidth = bounds.Width
                My.Settings.MainWindowHeight = bounds.Height
                My.Settings.MainWindowLeft = bounds.Left
                My.Settings.MainWindowTop = bounds.Top
            End If
            ' Zustand niemals "Minimized" persistieren — ein minimiertes Fenster würde beim Start
            ' unsichtbar starten. Minimized ⇒ als Normal speichern.
            Dim stateToSave As WindowState = If(WindowState = WindowState.Maximized, WindowState.Maximized, WindowState.Normal)
            My.Settings.MainWindowState = CInt(stateToSave)
            ' Setting the flag lets RestoreWindowBounds act on the next start. Save writes all
            ' values in one call.
            My.Settings.HasSavedWindowBounds = True
            My.Settings.Save()
        Catch ex As Exception
            Trace.WriteLine($"MainWindow: SaveWindowBounds fehlgeschlagen: {ex}")
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to only two property names and compares them ordinally with NameOf, so a renamed
    ''' property must still match exactly. All other notifications are ignored.
    ''' </summary>
    Private Sub OnViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If String.Equals(e.PropertyName, NameOf(AppWindowView.IsClippingGroupVisible), StringComparison.Ordinal) Then
            ApplyClippingVisibility(_vm.IsClippingGroupVisible)
            Return
        End If

        ' clipAuto ist jederzeit umschaltbar. Sobald Auto deaktiviert wird, muss die
        ' clippingProperties-Pane sichtbar sein.
        If String.Equals(e.PropertyName, NameOf(AppWindowView.IsClipAutoEnabled), StringComparison.Ordinal) Then
            ' Only switching auto off forces the pane visible. Switching auto back on leaves the
            ' pane wherever the user put it.
            If _vm IsNot Nothing AndAlso Not _vm.IsClipAutoEnabled Then
                EnsurePaneVisible("clippingProperties")
            End If
            Return
        End If
    End Sub

    ''' <summary>
    ''' Stellt einen Anchorable anhand seiner ContentId auf sichtbar und aktiviert ihn.
    ''' </summary>
    Private Sub EnsurePaneVisible(contentId As String)
        If dockManager Is Nothing OrElse dockManager.Layout Is Nothing Then Return
        ' Takes the first anchorable whose ContentId matches case-sensitively. If no pane with
        ' that id exists, the method does nothing.
        Dim anchorable = dockManager.Layout.Descendents() _
            .OfType(Of LayoutAnchorable)() _
            .FirstOrDefault(Function(a) String.Equals(a.ContentId, contentId, StringComparison.Ordinal))
        If anchorable Is Nothing Then Return
        ' An auto-hidden pane is docked back with ToggleAutoHide, and a hidden one is shown. Only
        ' one of the two is applied, and the pane is then activated.
        If anchorable.IsAutoHidden Then
            anchorable.ToggleAutoHide()
        ElseIf anchorable.IsHidden Then
            anchorable.Show()
        End If
        anchorable.IsActive = True
    End Sub

    ''' <summary>Setzt die clipping-Pane sichtbar bzw. unsichtbar.</summary>
    Private Sub ApplyClippingVisibility(visible As Boolean)
        If dockManager Is Nothing OrElse dockManager.Layout Is Nothing Then Return

        ' Same case-sensitive ContentId lookup as EnsurePaneVisible. If no "clipping" pane exists,
        ' neither visibility nor height changes.
        Dim clippingAnchor = dockManager.Layout.Descendents() _
            .OfType(Of LayoutAnchorable)() _
            .FirstOrDefault(Function(a) String.Equals(a.ContentId, "clipping", StringComparison.Ordinal))

        If clippingAnchor IsNot Nothing Then
            ' The height is only adjusted when the window is neither maximized nor
            ' size-to-content. A maximized window or content-driven sizing keeps its height.
            Dim inNaturalHeight = WindowState = WindowState.Normal AndAlso SizeToContent = SizeToContent.Manual
            ' Captured before Show. The window therefore grows only on a real hidden-to-visible
            ' transition, not when an already visible or only auto-hidden pane is shown again.
            Dim wasClippingVisible = Not clippingAnchor.IsHidden
            If visible Then
                If clippingAnchor.IsHidden Then clippingAnchor.Show()
                If clippingAnchor.IsAutoHidden Then clippingAnchor.ToggleAutoHide()
                If inNaturalHeight AndAlso Not wasClippingVisible Then
                    ' Example with MinHeight 400 and a work area of 1040: height 600 becomes 780.
                    ' Height 900 would become 1080 and is capped at 1040.
                    Height = Math.Min(Math.Max(MinHeight, Height + ClippingPaneHeight), SystemParameters.WorkArea.Height)
                End If
            ElseIf Not clippingAnchor.IsHidden Then
                ' Hide is reached only if the pane was visible, so a repeated False does not
                ' shrink the window twice.
                clippingAnchor.Hide()
                If inNaturalHeight Then
                    ' Shrinking has no work-area cap, only the minimum. Example: 700 becomes 520,
                    ' and 500 with MinHeight 400 becomes 400. Growing and then shrinking near the
                    ' cap can therefore leave the window smaller than before.
                    Height = Math.Max(MinHeight, Height - ClippingPaneHeight)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wendet das aktuelle Theme des <c>ThemeManager</c> auf AvalonDock an.
    ''' </summary>
    Private Shared Sub EnsureAvalonDockTheme()
        ' Re-applies whatever ThemeManager currently holds. ApplyPersistedTheme later replaces it
        ' with the stored theme.
        ThemeManager.Apply(ThemeManager.Current)
    End Sub

    Private Shared Function GetAssemblyVersionString() As String
        Dim entryAssembly = Reflection.Assembly.GetEntryAssembly()
        If entryAssembly Is Nothing Then
            entryAssembly = Reflection.Assembly.GetExecutingAssembly()
        End If
        Dim assemblyVersion = entryAssembly.GetName().Version
        If assemblyVersion Is Nothing Then Return String.Empty
        Return $"{assemblyVersion.Major}.{assemblyVersion.Minor}.{assemblyVersion.Build}"
    End Function

    ''' <summary>
    ''' Runs after Closing has already saved state. The handler is removed so the AppWindowView
    ''' instance no longer references this window. The restart is attempted last, after cleanup.
    ''' </summary>
    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        If _vm IsNot Nothing Then
            RemoveHandler _vm.PropertyChanged, AddressOf OnViewModelPropertyChanged
        End If
        TryCast(_probeStatusBlinker, IDisposable)?.Dispose()
        If _restartAfterClose Then
            TryRestartApplication()
        End If
    End Sub

    ''' <summary>Startet die Anwendung nach dem Schließen des Hauptfensters neu.</summary>
    Private Shared Sub TryRestartApplication()
        ' Relaunches the current executable. It takes the main module path first and falls back to
        ' the entry assembly location, then starts the file only if it exists, with its own folder
        ' as working directory. Shutdown is called in any case, even if starting failed.
        Try
            ' Ziel-Process ermitteln. Unter dotnet-Hosting ist ProcessPath auf die dotnet.exe gesetzt,
            ' weshalb das korrekte App-Executable primär aus MainModule.FileName bzw.
            ' dem Entry-Assembly-Pfad stammen muss.
            Dim processPath = Process.GetCurrentProcess().MainModule?.FileName
            If String.IsNullOrEmpty(processPath) OrElse processPath.EndsWith("dotnet.exe", StringComparison.OrdinalIgnoreCase) Then
                Try
                    processPath = Process.GetCurrentProcess().MainModule?.FileName
                Catch
                    ' Fallback unten
                End Try
            End If
            ' When the main module path is unavailable, the entry assembly location is used
            ' instead.
            If String.IsNullOrEmpty(processPath) Then
                processPath = Assembly.GetEntryAssembly()?.Location
            End If
            If Not String.IsNullOrEmpty(processPath) AndAlso File.Exists(processPath) Then
                Dim startInfo = New ProcessStartInfo() With {
                    .FileName = processPath,
                    .UseShellExecute = True,
                    .WorkingDirectory = Path.GetDirectoryName(processPath)
                }
                Process.Start(startInfo)
            End If
        Catch
            ' Selbst wenn der Restart scheitert, soll das eigentliche Shutdown ausgeführt werden.
        End Try

        Try
            ' Shutdown runs in a separate Try, so a failed relaunch does not keep the old instance
            ' alive.
            Application.Current?.Shutdown()
        Catch
            ' Fehler beim Shutdown werden ignoriert.
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. Theme and language go first because the title, icons and pane titles read
    ''' resources. The pane defaults come next and are then captured in the snapshot. The persisted
    ''' layout loads last and, if it loads, gets the defaults applied again with restored True.
    ''' </summary>
    Private Sub OnWindowLoaded(sender As Object, e As RoutedEventArgs)
        ApplyPersistedTheme()
        ApplyPersistedLanguage()
        ApplyLocalizedTitle()
        ReapplyLayoutIcons()
        ApplyPostLoadPaneDefaults(restored:=False)
        ' Must run before TryLoadLayout, so the snapshot holds the code default plus its pane
        ' defaults, such as the auto-hidden log pane, not the user's saved layout.
        CaptureDefaultLayoutSnapshot()
        If TryLoadLayout() Then
            ApplyPostLoadPaneDefaults(restored:=True)
        End If
        ' Attached only after the layout is final, so the pin visibility adjustment also covers
        ' panes created by deserialization.
        AddHandler LayoutUpdated, AddressOf OnMainWindowLayoutUpdated
    End Sub

    ''' <summary>
    ''' Runs on every LayoutUpdated and walks the whole visual tree under dockManager. Each
    ''' auto-hide pin button named PART_AutoHidePin is collapsed when its owning anchorable has
    ''' CanAutoHide False, and shown otherwise.
    ''' </summary>
    Private Sub OnMainWindowLayoutUpdated(sender As Object, e As EventArgs)
        If dockManager Is Nothing Then Return
        For Each pinElement In FindVisualDescendants(Of FrameworkElement)(dockManager)
            If String.Equals(pinElement.Name, "PART_AutoHidePin", StringComparison.Ordinal) Then
                Dim ownerAnchorable = TryFindAncestorAnchorable(pinElement)
                If ownerAnchorable IsNot Nothing Then
                    Dim desiredVisibility As Visibility = If(ownerAnchorable.CanAutoHide, Visibility.Visible, Visibility.Collapsed)
                    ' Assigning only on change means an unchanged pass sets nothing. Otherwise
                    ' each assignment would cause another layout pass and so another call to this
                    ' handler.
                    If pinElement.Visibility <> desiredVisibility Then pinElement.Visibility = desiredVisibility
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sucht den nächsten AvalonDock-Anchorable-Vorfahren eines Elements über den DataContext
    ''' der visuellen Vorfahren.
    ''' </summary>
    Private Shared Function TryFindAncestorAnchorable(element As FrameworkElement) As LayoutAnchorable
        ' Starts at the element itself and climbs the visual parents. It returns the first
        ' DataContext that is a LayoutAnchorable, or Nothing once the root is passed.
        Dim node = CType(element, DependencyObject)
        While node IsNot Nothing
            Dim fe = TryCast(node, FrameworkElement)
            If fe IsNot Nothing Then
                Dim anchorable = TryCast(fe.DataContext, LayoutAnchorable)
                If anchorable IsNot Nothing Then Return anchorable
            End If
            node = VisualTreeHelper.GetParent(node)
        End While
        Return Nothing
    End Function


    Private Sub ApplyPersistedTheme()
        Try
            Dim settings = _vm?.SettingsView
            If settings Is Nothing Then Return
            ' The setting stores the theme as an integer, and FromInt maps it back to a ThemeId.
            ' Failures are only traced, so the constructor's theme stays in effect.
            Dim theme = ThemeManager.FromInt(settings.ThemeId)
            ThemeManager.Apply(theme)
        Catch ex As Exception
            Trace.WriteLine($"AvalonDock: ApplyPersistedTheme fehlgeschlagen: {ex}")
        End Try
    End Sub

    ''' <summary>
    ''' Post-Load Default-Korrekturen für Panes. Wird im OnWindowLoaded vor
    ''' CaptureDefaultLayoutSnapshot und nach erfolgreichem TryLoadLayout aufgerufen.
    ''' </summary>
    Private Sub ApplyPostLoadPaneDefaults(restored As Boolean)
        ' Hides the pane directly instead of calling ApplyClippingVisibility, so applying the
        ' defaults never changes the window height.
        If _vm IsNot Nothing AndAlso Not _vm.IsClippingGroupVisible Then
            Dim clippingAnchor = dockManager?.Layout?.Descendents() _
                .OfType(Of LayoutAnchorable)() _
                .FirstOrDefault(Function(a) String.Equals(a.ContentId, "clipping", StringComparison.Ordinal))
            If clippingAnchor IsNot Nothing AndAlso Not clippingAnchor.IsHidden Then
                clippingAnchor.Hide()
            End If
        End If

        ' Manual clipping needs the properties pane, so it is forced visible even when a restored
        ' layout had it hidden.
        If _vm IsNot Nothing AndAlso Not _vm.IsClipAutoEnabled Then
            EnsurePaneVisible("clippingProperties")
        End If

        ' Only the code default gets the log pane auto-hidden. A restored layout keeps the log
        ' state the user saved.
        If Not restored Then
            Dim logAnchor = dockManager?.Layout?.Descendents() _
                .OfType(Of LayoutAnchorable)() _
                .FirstOrDefault(Function(a) String.Equals(a.ContentId, "log", StringComparison.Ordinal))
            If logAnchor IsNot Nothing AndAlso Not logAnchor.IsAutoHidden AndAlso Not logAnchor.IsHidden Then
                logAnchor.ToggleAutoHide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Erstellt einen Byte-Snapshot des Default-Layouts. Wird im OnWindowLoaded
    ''' VOR <see cref="TryLoadLayout"/> aufgerufen, sodass das Snapshot den Code-Default
    ''' enthält, nicht ein geladenes XML. Fehlschläge nicht-fatal.
    ''' </summary>
    Private Sub CaptureDefaultLayoutSnapshot()
        If dockManager Is Nothing OrElse dockManager.Layout Is Nothing Then Return
        Try
            Using ms As New MemoryStream()
                Dim serializer = New XmlLayoutSerializer(dockManager)
                serializer.Serialize(ms)
                ' The bytes are kept in memory only for the lifetime of this window.
                ' TryRestoreDefaultLayout replays them.
                _defaultLayoutSnapshot = ms.ToArray()
            End Using
        Catch ex As Exception
            Trace.WriteLine($"AvalonDock: CaptureDefaultLayoutSnapshot fehlgeschlagen: {ex}")
            ' Nothing here makes TryRestoreDefaultLayout return False. A layout reset then falls
            ' back to closing and restarting.
            _defaultLayoutSnapshot = Nothing
        End Try
    End Sub

    Private Sub OnWindowClosing(sender As Object, e As CancelEventArgs)
        ' Bounds and column width are saved on every close, including the restart path. Only the
        ' dock layout is skipped after a reset.
        SaveWindowBounds()
        SaveClippingPropertyGridLayout()
        ' Nach einem Layout-Reset mit Neustart kein Layout mehr speichern.
        If Not _suppressSaveLayout Then
            TrySaveLayout()
        End If
    End Sub

    ''' <summary>Spaltenbreite des clipping-Property-Grids aus MySettings wiederherstellen.</summary>
    Private Sub RestoreClippingPropertyGridLayout()
        Try
            Dim savedWidth As Double = My.Settings.ClippingPropertyGridNameColumnWidth
            ' NaN or a non-positive stored width means nothing usable was saved, so the
            ' AppWindowView default width stays.
            If Double.IsNaN(savedWidth) OrElse savedWidth <= 0 Then Return
            _vm.ClippingPropertyGridNameColumnWidth = New GridLength(savedWidth)
        Catch ex As Exception
            Trace.WriteLine($"MainWindow: RestoreClippingPropertyGridLayout fehlgeschlagen: {ex}")
        End Try
    End Sub

    ''' <summary>Namensspalten-Breite des clipping-Property-Grids in MySettings persistieren.</summary>
    Private Sub SaveClippingPropertyGridLayout()
        Try
            Dim columnWidth As GridLength = _vm.ClippingPropertyGridNameColumnWidth
            ' Only pixel widths are stored. An Auto or star width leaves the previously saved
            ' value unchanged.
            If columnWidth.IsAbsolute AndAlso columnWidth.Value > 0 Then
                My.Settings.ClippingPropertyGridNameColumnWidth = columnWidth.Value
                My.Settings.Save()
            End If
        Catch ex As Exception
            Trace.WriteLine($"MainWindow: SaveClippingPropertyGridLayout fehlgeschlagen: {ex}")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only after a successful deserialize. A missing file returns False without side
    ''' effects. An incompatible version or any exception deletes both the XML and the version file,
    ''' so the same file is not retried on the next start.
    ''' </summary>
    Private Function TryLoadLayout() As Boolean
        Try
            If Not IO.File.Exists(_layoutFile) Then Return False
            If Not DockLayoutVersionStore.IsCompatible(_layoutVersionFile, LayoutSchemaVersion) Then
                Trace.WriteLine($"AvalonDock: dockLayout.xml verworfen (Schema-Version != {LayoutSchemaVersion}).")
                Try : IO.File.Delete(_layoutFile) : Catch : End Try
                DockLayoutVersionStore.Delete(_layoutVersionFile)
                Return False
            End If
            Dim serializer = New XmlLayoutSerializer(dockManager)
            ' Each saved pane gets a freshly created panel from its ContentId. Unknown ids cancel
            ' that element, so an obsolete pane in the file is dropped instead of appearing empty.
            AddHandler serializer.LayoutSerializationCallback,
                Sub(s, args)
                    Dim resolved = ResolveLayoutContent(args.Model.ContentId)
                    If resolved IsNot Nothing Then
                        args.Content = resolved
                    Else
                        args.Cancel = True
                    End If
                End Sub
            Using fs As IO.FileStream = File.OpenRead(_layoutFile)
                serializer.Deserialize(fs)
            End Using
            ' The deserialized contents get their icons and localized titles set again from the
            ' current resources.
            ReapplyLayoutIcons()
            Return True
        Catch ex As Exception
            Trace.WriteLine($"AvalonDock: TryLoadLayout fehlgeschlagen: {ex}")
            Try : IO.File.Delete(_layoutFile) : Catch : End Try
            DockLayoutVersionStore.Delete(_layoutVersionFile)
            Return False
        End Try
    End Function

    Private Sub TrySaveLayout()
        Try
            ' Creates the per-user folder if needed. File.Create truncates any existing layout
            ' file.
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_layoutFile))
            Dim serializer = New XmlLayoutSerializer(dockManager)
            Using fs As IO.FileStream = File.Create(_layoutFile)
                serializer.Serialize(fs)
            End Using
            ' The version is written only after the XML stream closes without an exception. It
            ' pairs the file with LayoutSchemaVersion, so TryLoadLayout accepts it on the next
            ' start.
            DockLayoutVersionStore.WriteVersion(_layoutVersionFile, LayoutSchemaVersion)
        Catch ex As Exception
            Trace.WriteLine($"AvalonDock: TrySaveLayout fehlgeschlagen: {ex}")
        End Try
    End Sub

    Public ReadOnly Property TogglePaneCommand As ICommand
        Get
            ' CanExecute accepts only a non-empty String parameter, so a menu item without a
            ' CommandParameter stays disabled.
            If _TogglePaneCommand Is Nothing Then
                _TogglePaneCommand = New RelayCommand(
                Sub(parameter)
                    Dim contentId = TryCast(parameter, String)
                    If Not String.IsNullOrEmpty(contentId) Then ExecuteTogglePane(contentId)
                End Sub,
                Function(parameter) TypeOf parameter Is String AndAlso Not String.IsNullOrEmpty(CStr(parameter)))
            End If
            Return _TogglePaneCommand
        End Get
    End Property

    Private Sub ExecuteTogglePane(contentId As String)
        ' Die clipping-Pane folgt IsClippingGroupVisible; daher nur das ViewModel-Flag umschalten.
        If String.Equals(contentId, "clipping", StringComparison.Ordinal) AndAlso _vm IsNot Nothing Then
            ' The clipping pane is toggled through the AppWindowView flag.
            ' OnViewModelPropertyChanged then calls ApplyClippingVisibility, which keeps the flag,
            ' the pane and the window height in step.
            _vm.IsClippingGroupVisible = Not _vm.IsClippingGroupVisible
            Return
        End If

        If dockManager Is Nothing OrElse dockManager.Layout Is Nothing Then Return
        Dim anchorable = dockManager.Layout.Descendents() _
            .OfType(Of LayoutAnchorable)() _
            .FirstOrDefault(Function(a) String.Equals(a.ContentId, contentId, StringComparison.Ordinal))
        If anchorable Is Nothing Then Return

        ' A docked, visible pane is hidden. An auto-hidden pane is docked and activated. A hidden
        ' pane is shown and activated. A menu click on an unchecked auto-hidden pane therefore
        ' docks it rather than hiding it.
        If Not anchorable.IsHidden AndAlso Not anchorable.IsAutoHidden Then
            anchorable.Hide()
        ElseIf anchorable.IsAutoHidden Then
            anchorable.ToggleAutoHide()
            anchorable.IsActive = True
        ElseIf anchorable.IsHidden Then
            anchorable.Show()
            anchorable.IsActive = True
        Else
            anchorable.IsActive = True
        End If
    End Sub

    ''' <summary>
    ''' Check marks are refreshed each time the menu opens, because panes can also be closed, pinned
    ''' or unpinned directly in the dock UI without going through any command.
    ''' </summary>
    Private Sub OnViewMenuOpened(sender As Object, e As RoutedEventArgs)
        UpdatePaneMenuItem(miClippingPane, "clipping")
        UpdatePaneMenuItem(miClippingPropertiesPane, "clippingProperties")
        UpdatePaneMenuItem(miLogPane, "log")
        UpdateThemeMenuItems()
        UpdateLanguageMenuItems()
    End Sub

    Private Sub UpdatePaneMenuItem(item As MenuItem, contentId As String)
        If item Is Nothing OrElse dockManager Is Nothing OrElse dockManager.Layout Is Nothing Then Return
        Dim anchorable = dockManager.Layout.Descendents() _
            .OfType(Of LayoutAnchorable)() _
            .FirstOrDefault(Function(a) String.Equals(a.ContentId, contentId, StringComparison.Ordinal))
        If anchorable Is Nothing Then
            item.IsChecked = False
            Return
        End If
        ' Checked means visible and docked. An auto-hidden pane shows unchecked, which matches
        ' ExecuteTogglePane docking it on the next click. A missing pane is also unchecked.
        item.IsChecked = Not anchorable.IsHidden AndAlso Not anchorable.IsAutoHidden
    End Sub

    Public ReadOnly Property ResetLayoutCommand As ICommand
        Get
            If _ResetLayoutCommand Is Nothing Then
                _ResetLayoutCommand = New RelayCommand(
                Sub(parameter) ExecuteResetLayout(),
                Function(parameter) Not _restartAfterClose)
            End If
            Return _ResetLayoutCommand
        End Get
    End Property

    ''' <summary>
    ''' Deletes the persisted layout first, so the next start uses the code default no matter which
    ''' branch follows. After a successful in-memory restore, a normal close saves the restored
    ''' default again.
    ''' </summary>
    Private Sub ExecuteResetLayout()
        ' 1) Delete the persisted layout file...
        Try
            If IO.File.Exists(_layoutFile) Then IO.File.Delete(_layoutFile)
        Catch
        End Try
        ' Removes the version sidecar together with the layout file, matching what TryLoadLayout
        ' does for a rejected file.
        DockLayoutVersionStore.Delete(_layoutVersionFile)

        ' 2) Try to restore the default in-memory layout without restarting.
        If TryRestoreDefaultLayout() Then
            ' restored is True because the snapshot already contains the code-default log state.
            ' Only the clipping and clippingProperties rules are enforced again.
            ApplyPostLoadPaneDefaults(restored:=True)
            Return
        End If

        ' Fallback: the in-memory restore failed – tell the user the reset takes effect on restart, then close and restart.
        System.Windows.MessageBox.Show(Me,
                           TryCast(Application.Current?.TryFindResource("ResetLayout_MessageBox_Text_AfterRestart"), String),
                           TryCast(Application.Current?.TryFindResource("ResetLayout_MessageBox_Title"), String),
                           MessageBoxButton.OK,
                           MessageBoxImage.Information)

        ' Both flags are set before Close. OnWindowClosing then skips TrySaveLayout, and OnClosed
        ' starts the relaunch.
        _suppressSaveLayout = True
        _restartAfterClose = True
        ' Makes WPF re-query CanExecute right away, so both reset commands show as disabled before
        ' the window closes.
        CommandManager.InvalidateRequerySuggested()
        Close()
    End Sub

    Private Function TryRestoreDefaultLayout() As Boolean
        ' No usable snapshot means the in-memory restore is impossible. The caller then falls back
        ' to a restart.
        If _defaultLayoutSnapshot Is Nothing OrElse _defaultLayoutSnapshot.Length = 0 Then Return False
        Try
            Dim serializer = New XmlLayoutSerializer(dockManager)
            AddHandler serializer.LayoutSerializationCallback,
                Sub(s, args)
                    Dim resolved = ResolveLayoutContent(args.Model.ContentId)
                    If resolved IsNot Nothing Then
                        args.Content = resolved
                    Else
                        args.Cancel = True
                    End If
                End Sub
            ' The snapshot stream is opened read-only. The same content callback as in
            ' TryLoadLayout builds new panel instances, so none of the current panel controls are
            ' reused.
            Using ms As New MemoryStream(_defaultLayoutSnapshot, writable:=False)
                serializer.Deserialize(ms)
            End Using
            ReapplyLayoutIcons()
            Return True
        Catch ex As Exception
            Trace.WriteLine($"AvalonDock: TryRestoreDefaultLayout fehlgeschlagen: {ex}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The menu click goes through ResetLayoutCommand, so it and any command binding share one code
    ''' path.
    ''' </summary>
    Private Sub OnResetLayout(sender As Object, e As RoutedEventArgs)
        ResetLayoutCommand.Execute(Nothing)
    End Sub

    ''' <summary>
    ''' Zeigt eine Rückfrage an und setzt dann die Einstellungen der AppWindowView
    ''' auf ihre Vorgabewerte zurück.
    ''' </summary>
    Public ReadOnly Property ResetSettingsCommand As ICommand
        Get
            ' Disabled while a restart is pending, in the same way as ResetLayoutCommand.
            If _ResetSettingsCommand Is Nothing Then
                _ResetSettingsCommand = New RelayCommand(
                    Sub(parameter) ExecuteResetSettings(),
                    Function(parameter) Not _restartAfterClose)
            End If
            Return _ResetSettingsCommand
        End Get
    End Property

    Private Sub ExecuteResetSettings()
        Dim confirm As String =
            TryCast(Application.Current?.TryFindResource("ResetSettings_MessageBox_Confirm"), String)
        Dim caption As String =
            TryCast(Application.Current?.TryFindResource("ResetSettings_MessageBox_Title"), String)
        ' Built-in English fallbacks keep the confirmation readable when the resources are
        ' missing. Any answer other than OK cancels the reset.
        If String.IsNullOrEmpty(confirm) Then confirm = "Reset all user settings to their defaults?"
        If String.IsNullOrEmpty(caption) Then caption = "Reset all settings"

        If System.Windows.MessageBox.Show(Me, confirm, caption,
                                           MessageBoxButton.OKCancel,
                                           MessageBoxImage.Question) <> MessageBoxResult.OK Then
            Return
        End If

        If _vm IsNot Nothing Then
            ' Clears the probe selections. The second arm is cleared only when it is enabled, and
            ' an index of -1 leaves the scan conversion type unselected.
            _vm.SelectedProbeArm1 = String.Empty
            If _vm.IsProbeArm2Enabled Then _vm.SelectedProbeArm2 = String.Empty
            _vm.ScanConversionTypeIndex = -1

            _vm.IsConversionMode1 = True
            _vm.IsConvertEdgePoints = False
            _vm.IsPartialConversion = False
            _vm.IsPCDMISVisible = False
            ' Setting auto back to True does not hide the clippingProperties pane.
            ' OnViewModelPropertyChanged only reacts when auto is switched off.
            _vm.IsClipAutoEnabled = True

            Try
                ' Copies a new default ClippingValues into the existing instance instead of
                ' replacing the object, so holders of that instance see the reset values.
                _vm.ClippingValues.CopyFrom(New ClippingValues())
            Catch ex As Exception
                Trace.WriteLine($"MainWindow.ExecuteResetSettings: ClippingValues-Reset fehlgeschlagen: {ex}")
            End Try

            ' Starts blinking for each selection that was just cleared. Each Start has its own
            ' Try, so one failure does not prevent the others.
            If _probeStatusBlinker IsNot Nothing Then
                Try
                    _probeStatusBlinker.Start(ProbeBlinkTarget.Arm1)
                Catch
                End Try
                If _vm.IsProbeArm2Enabled Then
                    Try
                        _probeStatusBlinker.Start(ProbeBlinkTarget.Arm2)
                    Catch
                    End Try
                End If
                If _vm.IsConversionTypeEnabled Then
                    Try
                        _probeStatusBlinker.Start(ProbeBlinkTarget.ScanConversionType)
                    Catch
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a new panel on every call, both for loading from file and for the snapshot. An
    ''' unknown id returns Nothing, which the serializer callbacks turn into a cancelled element.
    ''' </summary>
    Private Shared Function ResolveLayoutContent(contentId As String) As Object
        If String.IsNullOrEmpty(contentId) Then Return Nothing
        Select Case contentId
            Case "conversion"
                Return New ConversionPanel()
            Case "log"
                Return New LogPanel()
            Case "clipping"
                Return New ClippingPanel()
            Case "clippingProperties"
                Return New ClippingPropertyGridPanel()
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Returns an icon for each known pane. Both clipping panes share one image. A failure to build
    ''' the bitmap returns Nothing, and ReapplyLayoutIcons then keeps the existing icon.
    ''' </summary>
    Private Shared Function ResolveLayoutIcon(contentId As String) As ImageSource
        If String.IsNullOrEmpty(contentId) Then Return Nothing
        Dim packUri As String
        Select Case contentId
            Case "conversion"
                packUri = "pack://application:,,,/Resources/TactileToLaser.png"
            Case "log"
                packUri = "pack://application:,,,/Resources/Logfile.png"
            Case "clipping"
                packUri = "pack://application:,,,/Images/Clipping.png"
            Case "clippingProperties"
                packUri = "pack://application:,,,/Images/Clipping.png"
            Case Else
                Return Nothing
        End Select
        Try
            Return New System.Windows.Media.Imaging.BitmapImage(
                New Uri(packUri, UriKind.Absolute))
        Catch ex As Exception
            Trace.WriteLine($"AvalonDock: ResolveLayoutIcon('{contentId}') fehlgeschlagen: {ex}")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps a ContentId to an application resource key. The clippingProperties pane uses the manual
    ''' clipping group box key, so it shares that string.
    ''' </summary>
    Private Shared Function ResolveLayoutTitleKey(contentId As String) As String
        If String.IsNullOrEmpty(contentId) Then Return Nothing
        Select Case contentId
            Case "conversion" : Return "Pane_Conversion"
            Case "log" : Return "Pane_Logfile"
            Case "clipping" : Return "Pane_Clipping"
            Case "clippingProperties" : Return "GroupBox_ManualClipping"
            Case Else : Return Nothing
        End Select
    End Function

    Private Sub ApplyLocalizedTitle()
        Dim localizedTitle = TryCast(Application.Current?.TryFindResource("MainWindow_Title"), String)
        If String.IsNullOrEmpty(localizedTitle) Then localizedTitle = "Tactile To Laser Converter"
        ' For example, a resource "Converter" with version 2.3.1 gives "Converter   v2.3.1" with
        ' three spaces. An empty version string leaves a trailing "v".
        Me.Title = $"{localizedTitle}   v{GetAssemblyVersionString()}"
    End Sub

    Private Sub ReapplyLayoutIcons()
        If dockManager Is Nothing OrElse dockManager.Layout Is Nothing Then Return
        ' Covers every LayoutContent in the layout, not only anchorables. An id without an icon or
        ' without a resource keeps its current icon or title.
        For Each layoutContent In dockManager.Layout.Descendents().OfType(Of LayoutContent)()
            Dim paneIcon = ResolveLayoutIcon(layoutContent.ContentId)
            If paneIcon IsNot Nothing Then
                layoutContent.IconSource = paneIcon
            End If
            ' Lokalisierten Pane-Titel aus den Application-Resources setzen.
            Dim titleKey = ResolveLayoutTitleKey(layoutContent.ContentId)
            If Not String.IsNullOrEmpty(titleKey) Then
                Dim paneTitle = TryCast(Application.Current?.TryFindResource(titleKey), String)
                If Not String.IsNullOrEmpty(paneTitle) Then
                    layoutContent.Title = paneTitle
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike EnsurePaneVisible, both states are checked one after another, so a pane that is
    ''' hidden and also auto-hidden ends up shown and docked.
    ''' </summary>
    Private Sub ShowAnchorable(contentId As String)
        If dockManager Is Nothing OrElse dockManager.Layout Is Nothing Then Return
        Dim anchor = dockManager.Layout.Descendents() _
            .OfType(Of LayoutAnchorable)() _
            .FirstOrDefault(Function(a) String.Equals(a.ContentId, contentId, StringComparison.Ordinal))
        If anchor Is Nothing Then Return
        If anchor.IsHidden Then anchor.Show()
        If anchor.IsAutoHidden Then anchor.ToggleAutoHide()
        anchor.IsActive = True
    End Sub

#Region "Theme"
    Public ReadOnly Property SetThemeCommand As ICommand
        Get
            If _SetThemeCommand Is Nothing Then
                ' CanExecute runs the same parser and discards the result, so only parameters the
                ' Execute lambda would accept enable the theme menu items.
                _SetThemeCommand = New RelayCommand(
                Sub(parameter)
                    Dim theme As ThemeManager.ThemeId
                    If TryParseThemeParameter(parameter, theme) Then ExecuteSetTheme(theme)
                End Sub,
                Function(parameter) TryParseThemeParameter(parameter, Nothing))
            End If
            Return _SetThemeCommand
        End Get
    End Property

    Private Shared Function TryParseThemeParameter(parameter As Object, ByRef result As ThemeManager.ThemeId) As Boolean
        ' When parsing fails, result is Dark, so callers must rely on the return value and not on
        ' result.
        result = ThemeManager.ThemeId.Dark
        If parameter Is Nothing Then Return False
        If TypeOf parameter Is ThemeManager.ThemeId Then
            result = CType(parameter, ThemeManager.ThemeId)
            Return True
        End If
        Dim text = TryCast(parameter, String)
        If Not String.IsNullOrEmpty(text) Then
            ' A String is parsed by enum name, ignoring case, so "light" and "Light" both give
            ' ThemeId.Light.
            Return [Enum].TryParse(Of ThemeManager.ThemeId)(text, ignoreCase:=True, result)
        End If
        ' An Integer always succeeds, because FromInt decides which ThemeId it becomes.
        If TypeOf parameter Is Integer Then
            result = ThemeManager.FromInt(CInt(parameter))
            Return True
        End If
        Return False
    End Function

    Private Sub ExecuteSetTheme(theme As ThemeManager.ThemeId)
        ' The theme is applied before it is persisted. If persisting fails, the new theme stays
        ' active for this session only.
        ThemeManager.Apply(theme)
        ' Sofort persistieren.
        Try
            Dim settings = _vm?.SettingsView
            ' The theme is stored as an integer, which ApplyPersistedTheme turns back into a
            ' ThemeId on the next load.
            If settings IsNot Nothing Then
                settings.ThemeId = CInt(theme)
            End If
        Catch ex As Exception
            Trace.WriteLine($"AvalonDock: ExecuteSetTheme persist fehlgeschlagen: {ex}")
        End Try
        UpdateThemeMenuItems()
    End Sub

    Private Sub UpdateThemeMenuItems()
        Dim current = ThemeManager.Current
        ' Exactly one of the four items is checked, the one equal to ThemeManager.Current.
        SetThemeMenuItemChecked(miThemeDark, current = ThemeManager.ThemeId.Dark)
        SetThemeMenuItemChecked(miThemeLight, current = ThemeManager.ThemeId.Light)
        SetThemeMenuItemChecked(miThemeBlue, current = ThemeManager.ThemeId.Blue)
        SetThemeMenuItemChecked(miThemeAero, current = ThemeManager.ThemeId.Aero)
    End Sub

    Private Shared Sub SetThemeMenuItemChecked(item As MenuItem, value As Boolean)
        If item IsNot Nothing Then item.IsChecked = value
    End Sub
#End Region

#Region "Language"
    Public ReadOnly Property SetLanguageCommand As ICommand
        Get
            ' Like SetThemeCommand, CanExecute reuses the parser, so only the three supported
            ' language codes enable a menu item.
            If _SetLanguageCommand Is Nothing Then
                _SetLanguageCommand = New RelayCommand(
                Sub(parameter)
                    Dim shortName As String = Nothing
                    If TryParseLanguageParameter(parameter, shortName) Then ExecuteSetLanguage(shortName)
                End Sub,
                Function(parameter)
                    Dim dummy As String = Nothing
                    Return TryParseLanguageParameter(parameter, dummy)
                End Function)
            End If
            Return _SetLanguageCommand
        End Get
    End Property

    Private Shared Function TryParseLanguageParameter(parameter As Object, ByRef result As String) As Boolean
        result = Nothing
        Dim text = TryCast(parameter, String)
        If String.IsNullOrWhiteSpace(text) Then Return False
        ' Normalizes the input, so " DE " becomes "de" and is accepted. "fr" returns False, even
        ' though result then holds "fr".
        result = text.Trim().ToLowerInvariant()
        Return result = "de" OrElse result = "cs" OrElse result = "en"
    End Function

    Private Sub ApplyPersistedLanguage()
        Try
            Dim settings = _vm?.SettingsView
            ' The stored language may be Nothing, for example when there is no settings object.
            ' ResolveInitial decides which language to apply.
            Dim resolved = LanguageManager.ResolveInitial(settings?.Language)
            LanguageManager.Apply(resolved)
            ' Apply gives this thread the language's number format (de, cs: decimal comma); the
            ' conversion's numbers keep the decimal point, as at start.
            ChangeRegionalSettings()
        Catch ex As Exception
            Trace.WriteLine($"LanguageManager: ApplyPersistedLanguage fehlgeschlagen: {ex}")
        End Try
    End Sub

    Private Sub ExecuteSetLanguage(shortName As String)
        LanguageManager.Apply(shortName)
        ' The decimal point stays, as in ApplyPersistedLanguage.
        ChangeRegionalSettings()
        ' Persistieren sofort; siehe ApplyPersistedLanguage.
        Try
            Dim settings = _vm?.SettingsView
            If settings IsNot Nothing Then
                ' Stores LanguageManager.Current after Apply rather than the requested short name,
                ' so the saved value is the language that is actually active.
                settings.Language = LanguageManager.Current
            End If
        Catch ex As Exception
            Trace.WriteLine($"LanguageManager: ExecuteSetLanguage persist fehlgeschlagen: {ex}")
        End Try
        ' Pane-Titel und Fenstertitel werden direkt neu gesetzt, sodass bereits offene
        ' Panes den neuen String übernehmen.
        ReapplyLayoutIcons()
        ' Pane titles are refreshed first, then the window title, then the check marks.
        ApplyLocalizedTitle()
        UpdateLanguageMenuItems()
    End Sub

    Private Sub UpdateLanguageMenuItems()
        Dim current = LanguageManager.Current
        ' Reuses SetThemeMenuItemChecked for its null check on the menu item. Exactly one of the
        ' three language items is checked, the one equal to LanguageManager.Current.
        SetThemeMenuItemChecked(miLanguageGerman, current = "de")
        SetThemeMenuItemChecked(miLanguageCzech, current = "cs")
        SetThemeMenuItemChecked(miLanguageEnglish, current = "en")
    End Sub
#End Region

    ''' <summary>
    ''' A depth-first, pre-order recursive iterator. Every matching child at any depth is yielded,
    ''' and the search continues into the children of matches. The root itself is never yielded, and
    ''' a Nothing root yields nothing.
    ''' </summary>
    Private Shared Iterator Function FindVisualDescendants(Of T As DependencyObject)(root As DependencyObject) As IEnumerable(Of T)
        If root Is Nothing Then Return
        Dim count = VisualTreeHelper.GetChildrenCount(root)
        For index = 0 To count - 1
            Dim child = VisualTreeHelper.GetChild(root, index)
            Dim typed = TryCast(child, T)
            If typed IsNot Nothing Then
                Yield typed
            End If
            ' Each nested level wraps another iterator, so deep trees cost one enumerator per
            ' level for every yielded element.
            For Each nested In FindVisualDescendants(Of T)(child)
                Yield nested
            Next
        Next
    End Function
End Class
End Namespace
