Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports LaserConverter.Models

Namespace ViewModel
    ''' <summary>
    ''' View model shared by the WinForms main form and the WPF main window. Both hosts build it
    ''' last, after every service its commands use, and listen to PropertyChanged.
    ''' </summary>
    ''' <remarks>
    ''' The WinForms host runs under Mono, where a class with a field of a WPF type cannot be
    ''' loaded, so no field here has such a type; the one WPF-typed member
    ''' (<see cref="ClippingPropertyGridNameColumnWidth"/>) keeps a Double.
    ''' </remarks>
    Public Class AppWindowView
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Raised changes from another thread (the conversion thread writes the progress texts)
        ''' are passed to this dispatcher, so listeners always hear them on the UI thread.
        ''' </summary>
        Private ReadOnly _uiDispatcher As Services.IUiDispatcher

        Private ReadOnly _clippingValues As New ClippingValues()
        Private ReadOnly _settingsView As SettingsView
        Private ReadOnly _installedPCDVersionList As List(Of clsPCDVersion)
        Private ReadOnly _pcdVersionsObservableCollection As New ObservableCollection(Of String)
        Private ReadOnly _probeFilesArm1 As New ObservableCollection(Of String)
        Private ReadOnly _probeFilesArm2 As New ObservableCollection(Of String)
        ''' <summary>
        ''' The texts of the scan conversion type selector, in the order of ScanConversionType
        ''' (0, 1, 2), as Form1 fills ComboBox3.
        ''' </summary>
        Private ReadOnly _scanConversionTypes As New ObservableCollection(Of String) From {
            "Scans as Generic features",
            "Scans as Surface Points",
            "Scans as Scans + Surface Points"
        }

        Private ReadOnly _openPcdmisCommand As RelayCommand
        Private ReadOnly _openTactilePartProgramCommand As RelayCommand
        Private ReadOnly _openLaserPartProgramCommand As RelayCommand
        Private ReadOnly _startConversionCommand As RelayCommand
        Private ReadOnly _exitCommand As RelayCommand
        Private ReadOnly _resetProbeSelectionCommand As RelayCommand

        ' Start state: only Open PC-DMIS and the conversion type choice are available.
        Private _isOpenPCDMISEnabled As Boolean = True
        Private _isOpenTactileEnabled As Boolean
        Private _isOpenLaserEnabled As Boolean
        Private _isStartConversionEnabled As Boolean
        Private _isPCDMISVisibleCheckEnabled As Boolean
        Private _isPartialConversionEnabled As Boolean
        Private _isCylAdaptEnabled As Boolean
        Private _isProbeArm1Enabled As Boolean
        Private _isProbeArm2Enabled As Boolean
        Private _isConversionTypeEnabled As Boolean = True
        Private _isPCDVersionSelectorVisible As Boolean
        ' Automatic clipping hides the manual clipping group.
        Private _isClipAutoEnabled As Boolean = True
        Private _isClippingGroupVisible As Boolean

        Private _isConversionMode1 As Boolean = True
        Private _isConversionMode2 As Boolean
        Private _isConvertEdgePoints As Boolean
        Private _isPartialConversion As Boolean
        Private _isPCDMISVisible As Boolean

        Private _selectedProbeArm1 As String = String.Empty
        Private _selectedProbeArm2 As String = String.Empty
        Private _probeArm1Status As ProbeSelectionStatus = ProbeSelectionStatus.PendingSelection
        Private _probeArm2Status As ProbeSelectionStatus = ProbeSelectionStatus.PendingSelection
        ' -1: no scan conversion type chosen yet.
        Private _scanConversionTypeIndex As Integer = -1
        Private _scanConversionTypeStatus As ProbeSelectionStatus = ProbeSelectionStatus.PendingSelection

        ' The same placeholders the open service shows after a reset.
        Private _sourcePartprogramPath As String = "Origin Tactile partprogram"
        Private _destinationPartprogramPath As String = "Destination laser partprogram"

        Private _conversionProgressPercent As Integer
        Private _conversionProgressText As String = String.Empty
        Private _conversionStatusText As String = String.Empty
        Private _conversionStartTimeText As String = String.Empty
        Private _conversionElapsedTimeText As String = String.Empty
        Private _conversionEstimatedTimeText As String = String.Empty

        ''' <summary>Pixel width of the clipping grid's name column; NaN stands for Auto.</summary>
        Private _clippingPropertyGridNameColumnWidth As Double = Double.NaN

        ''' <summary>
        ''' The settings file of <see cref="SettingsView"/>: an XML file in the user's roaming
        ''' application data, beside the per-user folder the WPF window keeps its layout in.
        ''' </summary>
        Private Shared ReadOnly SettingsFilePath As String =
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                         "Fabrikam", "TactileToLaser", "Settings.xml")

        ''' <summary>
        ''' Reads the installed PC-DMIS versions, fills the version names the selector shows and
        ''' builds the commands over <paramref name="commands"/>.
        ''' </summary>
        Public Sub New(dialogService As Services.IDialogService,
                       uiDispatcher As Services.IUiDispatcher,
                       commands As Services.IAppCommands)
            ArgumentNullException.ThrowIfNull(commands, NameOf(commands))
            _uiDispatcher = uiDispatcher

            _settingsView = New SettingsView(SettingsFilePath, dialogService)

            _installedPCDVersionList = ReadInstalledVersions()
            ' Filled here, before any host uses the list: a WinForms combo does not follow later
            ' changes of a DataSource that is not a binding list.
            For Each ver In _installedPCDVersionList
                _pcdVersionsObservableCollection.Add(VersionName(ver))
            Next
            _isPCDVersionSelectorVisible = _installedPCDVersionList.Count > 0
            ' The selector's index is bound to the stored index, which must point into this list.
            Try
                If _settingsView.SelectedPCDVersionIndex >= _pcdVersionsObservableCollection.Count Then
                    _settingsView.SelectedPCDVersionIndex = -1
                End If
            Catch
            End Try

            AddHandler _clippingValues.PropertyChanged, AddressOf OnClippingValuesPropertyChanged

            _openPcdmisCommand = New RelayCommand(Sub(p) commands.OpenPcdmis(), Function(p) IsOpenPCDMISEnabled)
            _openTactilePartProgramCommand = New RelayCommand(Sub(p) commands.OpenTactilePartProgram(), Function(p) IsOpenTactileEnabled)
            _openLaserPartProgramCommand = New RelayCommand(Sub(p) commands.OpenLaserPartProgram(), Function(p) IsOpenLaserEnabled)
            _startConversionCommand = New RelayCommand(Sub(p) commands.StartConversion(), Function(p) IsStartConversionEnabled)
            _exitCommand = New RelayCommand(Sub(p) commands.Exit())
            _resetProbeSelectionCommand = New RelayCommand(Sub(p) ResetProbeSelection())
        End Sub

        ''' <summary>
        ''' An unreadable version store gives an empty list, so the selector stays hidden and the
        ''' newest version is used.
        ''' </summary>
        Private Shared Function ReadInstalledVersions() As List(Of clsPCDVersion)
            Try
                Return If(PC_DMIS_InstalledVersions.GetInstalledVersions(), New List(Of clsPCDVersion))
            Catch
                Return New List(Of clsPCDVersion)
            End Try
        End Function

        ''' <summary>
        ''' The install folder name, derived as PcdmisVersionMirrorService derives
        ''' PCDMIS_Version(i).strVersionName, which PcdmisVersionResolver compares the selected
        ''' name with. Example: "C:\Apps\V1\PCDLRN.exe" gives "V1".
        ''' </summary>
        Private Shared Function VersionName(ver As clsPCDVersion) As String
            Dim installPath As String = If(ver.VersionFullPath, String.Empty).Replace("\PCDLRN.exe", String.Empty)
            Dim folders As String() = installPath.Split("\"c)
            Return folders(folders.Length - 1)
        End Function

#Region "Log file"

        ''' <summary>Full path of the application log file; set by the start-up code.</summary>
        Public Shared Property CurrentLogFile As String

#End Region

#Region "Enable and visibility flags"

        Public Property IsOpenPCDMISEnabled As Boolean
            Get
                Return _isOpenPCDMISEnabled
            End Get
            Set(value As Boolean)
                SetField(_isOpenPCDMISEnabled, value, NameOf(IsOpenPCDMISEnabled))
            End Set
        End Property

        Public Property IsOpenTactileEnabled As Boolean
            Get
                Return _isOpenTactileEnabled
            End Get
            Set(value As Boolean)
                SetField(_isOpenTactileEnabled, value, NameOf(IsOpenTactileEnabled))
            End Set
        End Property

        Public Property IsOpenLaserEnabled As Boolean
            Get
                Return _isOpenLaserEnabled
            End Get
            Set(value As Boolean)
                SetField(_isOpenLaserEnabled, value, NameOf(IsOpenLaserEnabled))
            End Set
        End Property

        Public Property IsStartConversionEnabled As Boolean
            Get
                Return _isStartConversionEnabled
            End Get
            Set(value As Boolean)
                SetField(_isStartConversionEnabled, value, NameOf(IsStartConversionEnabled))
            End Set
        End Property

        Public Property IsPCDMISVisibleCheckEnabled As Boolean
            Get
                Return _isPCDMISVisibleCheckEnabled
            End Get
            Set(value As Boolean)
                SetField(_isPCDMISVisibleCheckEnabled, value, NameOf(IsPCDMISVisibleCheckEnabled))
            End Set
        End Property

        Public Property IsPartialConversionEnabled As Boolean
            Get
                Return _isPartialConversionEnabled
            End Get
            Set(value As Boolean)
                SetField(_isPartialConversionEnabled, value, NameOf(IsPartialConversionEnabled))
            End Set
        End Property

        Public Property IsCylAdaptEnabled As Boolean
            Get
                Return _isCylAdaptEnabled
            End Get
            Set(value As Boolean)
                SetField(_isCylAdaptEnabled, value, NameOf(IsCylAdaptEnabled))
            End Set
        End Property

        Public Property IsProbeArm1Enabled As Boolean
            Get
                Return _isProbeArm1Enabled
            End Get
            Set(value As Boolean)
                SetField(_isProbeArm1Enabled, value, NameOf(IsProbeArm1Enabled))
            End Set
        End Property

        Public Property IsProbeArm2Enabled As Boolean
            Get
                Return _isProbeArm2Enabled
            End Get
            Set(value As Boolean)
                SetField(_isProbeArm2Enabled, value, NameOf(IsProbeArm2Enabled))
            End Set
        End Property

        Public Property IsConversionTypeEnabled As Boolean
            Get
                Return _isConversionTypeEnabled
            End Get
            Set(value As Boolean)
                SetField(_isConversionTypeEnabled, value, NameOf(IsConversionTypeEnabled))
            End Set
        End Property

        Public Property IsPCDVersionSelectorVisible As Boolean
            Get
                Return _isPCDVersionSelectorVisible
            End Get
            Set(value As Boolean)
                SetField(_isPCDVersionSelectorVisible, value, NameOf(IsPCDVersionSelectorVisible))
            End Set
        End Property

        Public Property IsClippingGroupVisible As Boolean
            Get
                Return _isClippingGroupVisible
            End Get
            Set(value As Boolean)
                SetField(_isClippingGroupVisible, value, NameOf(IsClippingGroupVisible))
            End Set
        End Property

#End Region

#Region "Conversion options"

        Public Property IsClipAutoEnabled As Boolean
            Get
                Return _isClipAutoEnabled
            End Get
            Set(value As Boolean)
                SetField(_isClipAutoEnabled, value, NameOf(IsClipAutoEnabled))
            End Set
        End Property

        ''' <summary>
        ''' The two conversion modes exclude each other: choosing one clears the other.
        ''' </summary>
        Public Property IsConversionMode1 As Boolean
            Get
                Return _isConversionMode1
            End Get
            Set(value As Boolean)
                If SetField(_isConversionMode1, value, NameOf(IsConversionMode1)) AndAlso value Then
                    IsConversionMode2 = False
                End If
            End Set
        End Property

        Public Property IsConversionMode2 As Boolean
            Get
                Return _isConversionMode2
            End Get
            Set(value As Boolean)
                If SetField(_isConversionMode2, value, NameOf(IsConversionMode2)) AndAlso value Then
                    IsConversionMode1 = False
                End If
            End Set
        End Property

        Public Property IsConvertEdgePoints As Boolean
            Get
                Return _isConvertEdgePoints
            End Get
            Set(value As Boolean)
                SetField(_isConvertEdgePoints, value, NameOf(IsConvertEdgePoints))
            End Set
        End Property

        Public Property IsPartialConversion As Boolean
            Get
                Return _isPartialConversion
            End Get
            Set(value As Boolean)
                SetField(_isPartialConversion, value, NameOf(IsPartialConversion))
            End Set
        End Property

        Public Property IsPCDMISVisible As Boolean
            Get
                Return _isPCDMISVisible
            End Get
            Set(value As Boolean)
                SetField(_isPCDMISVisible, value, NameOf(IsPCDMISVisible))
            End Set
        End Property

        ''' <summary>
        ''' One instance for the view model's lifetime: restores copy into it. Its changes are
        ''' raised again on this view model under their own names (ClipSP_H, IsCylAdapt, ...).
        ''' </summary>
        Public ReadOnly Property ClippingValues As ClippingValues
            Get
                Return _clippingValues
            End Get
        End Property

        Private Sub OnClippingValuesPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            OnPropertyChanged(e.PropertyName)
        End Sub

        ''' <summary>
        ''' WPF type on purpose, for the WPF window only; Friend, because the WinForms data binding
        ''' reads the type of every public property, and under Mono, which has no WPF, a public
        ''' property of a WPF type makes every binding to this view model fail.
        ''' </summary>
        Friend Property ClippingPropertyGridNameColumnWidth As System.Windows.GridLength
            Get
                If Double.IsNaN(_clippingPropertyGridNameColumnWidth) Then Return System.Windows.GridLength.Auto
                Return New System.Windows.GridLength(_clippingPropertyGridNameColumnWidth)
            End Get
            Set(value As System.Windows.GridLength)
                ' Only a pixel width is kept; Auto and star widths fall back to Auto.
                SetField(_clippingPropertyGridNameColumnWidth,
                         If(value.IsAbsolute, value.Value, Double.NaN),
                         NameOf(ClippingPropertyGridNameColumnWidth))
            End Set
        End Property

#End Region

#Region "PC-DMIS versions and settings"

        ''' <summary>The installed PC-DMIS versions, as the version store lists them.</summary>
        Public ReadOnly Property InstalledPCDVersionList As List(Of clsPCDVersion)
            Get
                Return _installedPCDVersionList
            End Get
        End Property

        ''' <summary>
        ''' The names the version selector shows, one for each entry of
        ''' <see cref="InstalledPCDVersionList"/> at the same index.
        ''' </summary>
        Public ReadOnly Property PCDVersionsObservableCollection As ObservableCollection(Of String)
            Get
                Return _pcdVersionsObservableCollection
            End Get
        End Property

        Public ReadOnly Property SettingsView As SettingsView
            Get
                Return _settingsView
            End Get
        End Property

#End Region

#Region "Part programs"

        Public Property SourcePartprogramPath As String
            Get
                Return _sourcePartprogramPath
            End Get
            Set(value As String)
                SetField(_sourcePartprogramPath, value, NameOf(SourcePartprogramPath))
            End Set
        End Property

        Public Property DestinationPartprogramPath As String
            Get
                Return _destinationPartprogramPath
            End Get
            Set(value As String)
                SetField(_destinationPartprogramPath, value, NameOf(DestinationPartprogramPath))
            End Set
        End Property

#End Region

#Region "Probes and scan conversion type"

        Public ReadOnly Property ProbeFilesArm1 As ObservableCollection(Of String)
            Get
                Return _probeFilesArm1
            End Get
        End Property

        Public ReadOnly Property ProbeFilesArm2 As ObservableCollection(Of String)
            Get
                Return _probeFilesArm2
            End Get
        End Property

        Public Property SelectedProbeArm1 As String
            Get
                Return _selectedProbeArm1
            End Get
            Set(value As String)
                SetField(_selectedProbeArm1, value, NameOf(SelectedProbeArm1))
            End Set
        End Property

        Public Property SelectedProbeArm2 As String
            Get
                Return _selectedProbeArm2
            End Get
            Set(value As String)
                SetField(_selectedProbeArm2, value, NameOf(SelectedProbeArm2))
            End Set
        End Property

        Public Property ProbeArm1Status As ProbeSelectionStatus
            Get
                Return _probeArm1Status
            End Get
            Set(value As ProbeSelectionStatus)
                SetField(_probeArm1Status, value, NameOf(ProbeArm1Status))
            End Set
        End Property

        Public Property ProbeArm2Status As ProbeSelectionStatus
            Get
                Return _probeArm2Status
            End Get
            Set(value As ProbeSelectionStatus)
                SetField(_probeArm2Status, value, NameOf(ProbeArm2Status))
            End Set
        End Property

        Public ReadOnly Property ScanConversionTypes As ObservableCollection(Of String)
            Get
                Return _scanConversionTypes
            End Get
        End Property

        Public Property ScanConversionTypeIndex As Integer
            Get
                Return _scanConversionTypeIndex
            End Get
            Set(value As Integer)
                SetField(_scanConversionTypeIndex, value, NameOf(ScanConversionTypeIndex))
            End Set
        End Property

        Public Property ScanConversionTypeStatus As ProbeSelectionStatus
            Get
                Return _scanConversionTypeStatus
            End Get
            Set(value As ProbeSelectionStatus)
                SetField(_scanConversionTypeStatus, value, NameOf(ScanConversionTypeStatus))
            End Set
        End Property

        ''' <summary>
        ''' Clears the probe choice so the probes are chosen again: arm 1 always, arm 2 only while
        ''' the program has a second arm (as the WPF window's settings reset does). Each cleared arm
        ''' is pending again; the hosts' blinkers take over from there.
        ''' </summary>
        Private Sub ResetProbeSelection()
            SelectedProbeArm1 = String.Empty
            ProbeArm1Status = ProbeSelectionStatus.PendingSelection
            If IsProbeArm2Enabled Then
                SelectedProbeArm2 = String.Empty
                ProbeArm2Status = ProbeSelectionStatus.PendingSelection
            End If
        End Sub

#End Region

#Region "Conversion progress"

        ''' <summary>Written from the conversion thread as well.</summary>
        Public Property ConversionProgressPercent As Integer
            Get
                Return _conversionProgressPercent
            End Get
            Set(value As Integer)
                SetField(_conversionProgressPercent, value, NameOf(ConversionProgressPercent))
            End Set
        End Property

        Public Property ConversionProgressText As String
            Get
                Return _conversionProgressText
            End Get
            Set(value As String)
                SetField(_conversionProgressText, value, NameOf(ConversionProgressText))
            End Set
        End Property

        ''' <summary>Written from the conversion thread as well.</summary>
        Public Property ConversionStatusText As String
            Get
                Return _conversionStatusText
            End Get
            Set(value As String)
                SetField(_conversionStatusText, value, NameOf(ConversionStatusText))
            End Set
        End Property

        Public Property ConversionStartTimeText As String
            Get
                Return _conversionStartTimeText
            End Get
            Set(value As String)
                SetField(_conversionStartTimeText, value, NameOf(ConversionStartTimeText))
            End Set
        End Property

        Public Property ConversionElapsedTimeText As String
            Get
                Return _conversionElapsedTimeText
            End Get
            Set(value As String)
                SetField(_conversionElapsedTimeText, value, NameOf(ConversionElapsedTimeText))
            End Set
        End Property

        Public Property ConversionEstimatedTimeText As String
            Get
                Return _conversionEstimatedTimeText
            End Get
            Set(value As String)
                SetField(_conversionEstimatedTimeText, value, NameOf(ConversionEstimatedTimeText))
            End Set
        End Property

#End Region

#Region "Commands"

        ''' <summary>Runs <see cref="Services.IAppCommands.OpenPcdmis"/> while Open PC-DMIS is enabled.</summary>
        Public ReadOnly Property OpenPcdmisCommand As RelayCommand
            Get
                Return _openPcdmisCommand
            End Get
        End Property

        Public ReadOnly Property OpenTactilePartProgramCommand As RelayCommand
            Get
                Return _openTactilePartProgramCommand
            End Get
        End Property

        Public ReadOnly Property OpenLaserPartProgramCommand As RelayCommand
            Get
                Return _openLaserPartProgramCommand
            End Get
        End Property

        Public ReadOnly Property StartConversionCommand As RelayCommand
            Get
                Return _startConversionCommand
            End Get
        End Property

        Public ReadOnly Property ExitCommand As RelayCommand
            Get
                Return _exitCommand
            End Get
        End Property

        Public ReadOnly Property ResetProbeSelectionCommand As RelayCommand
            Get
                Return _resetProbeSelectionCommand
            End Get
        End Property

#End Region

#Region "Change notification"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ' The WinForms data binding of Mono follows a property through its <name>Changed event
        ' only, not through PropertyChanged: one for each flag Form1 binds a control's Enabled to.
        Public Event IsOpenPCDMISEnabledChanged As EventHandler
        Public Event IsOpenTactileEnabledChanged As EventHandler
        Public Event IsOpenLaserEnabledChanged As EventHandler
        Public Event IsStartConversionEnabledChanged As EventHandler
        Public Event IsPCDMISVisibleCheckEnabledChanged As EventHandler
        Public Event IsPartialConversionEnabledChanged As EventHandler
        Public Event IsCylAdaptEnabledChanged As EventHandler
        Public Event IsProbeArm1EnabledChanged As EventHandler
        Public Event IsProbeArm2EnabledChanged As EventHandler
        Public Event IsConversionTypeEnabledChanged As EventHandler

        ''' <summary>Stores a changed value and raises its change; False when it was equal.</summary>
        Private Function SetField(Of T)(ByRef field As T, value As T, propertyName As String) As Boolean
            If EqualityComparer(Of T).Default.Equals(field, value) Then Return False
            field = value
            OnPropertyChanged(propertyName)
            Return True
        End Function

        ''' <summary>
        ''' Raised at once on the UI thread (AppWpfHostServices relies on that), queued to it from
        ''' any other thread. A UI that is already gone drops the change.
        ''' </summary>
        Protected Sub OnPropertyChanged(propertyName As String)
            If _uiDispatcher IsNot Nothing AndAlso Not _uiDispatcher.IsOnUiThread Then
                Try
                    _uiDispatcher.BeginInvoke(Sub() RaisePropertyChanged(propertyName))
                Catch
                End Try
                Return
            End If
            RaisePropertyChanged(propertyName)
        End Sub

        Private Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            Select Case propertyName
                Case NameOf(IsOpenPCDMISEnabled) : RaiseEvent IsOpenPCDMISEnabledChanged(Me, EventArgs.Empty)
                Case NameOf(IsOpenTactileEnabled) : RaiseEvent IsOpenTactileEnabledChanged(Me, EventArgs.Empty)
                Case NameOf(IsOpenLaserEnabled) : RaiseEvent IsOpenLaserEnabledChanged(Me, EventArgs.Empty)
                Case NameOf(IsStartConversionEnabled) : RaiseEvent IsStartConversionEnabledChanged(Me, EventArgs.Empty)
                Case NameOf(IsPCDMISVisibleCheckEnabled) : RaiseEvent IsPCDMISVisibleCheckEnabledChanged(Me, EventArgs.Empty)
                Case NameOf(IsPartialConversionEnabled) : RaiseEvent IsPartialConversionEnabledChanged(Me, EventArgs.Empty)
                Case NameOf(IsCylAdaptEnabled) : RaiseEvent IsCylAdaptEnabledChanged(Me, EventArgs.Empty)
                Case NameOf(IsProbeArm1Enabled) : RaiseEvent IsProbeArm1EnabledChanged(Me, EventArgs.Empty)
                Case NameOf(IsProbeArm2Enabled) : RaiseEvent IsProbeArm2EnabledChanged(Me, EventArgs.Empty)
                Case NameOf(IsConversionTypeEnabled) : RaiseEvent IsConversionTypeEnabledChanged(Me, EventArgs.Empty)
            End Select
        End Sub

#End Region

    End Class
End Namespace
