' Fixed sample values for the main window's bindings, so the designer can render every control
' populated. Bindings resolve by property name, so each name here must match the binding path it
' stands in for. The class has no change notification: values are read as they are and never
' updated. Enabled and visible flags are all True so no part of the layout is hidden or greyed
' out, the lists carry a preselected entry, and progress, path and clipping values are filled with
' plausible numbers.
Namespace ViewModel
''' <summary>
''' DesignData class for scope of Design Time debug and definition
''' 
''' </summary>
''' <remarks>
''' </remarks>
Public Class AppWindowViewDesignData

    ''' <summary>
    ''' Every Is...Enabled and Is...Visible flag is True, so all controls show in their active state
    ''' at design time.
    ''' </summary>
    Public Property IsOpenPCDMISEnabled As Boolean = True
    Public Property IsOpenTactileEnabled As Boolean = True
    Public Property IsOpenLaserEnabled As Boolean = True
    Public Property IsStartConversionEnabled As Boolean = True
    Public Property IsPCDMISVisibleCheckEnabled As Boolean = True
    Public Property IsPartialConversionEnabled As Boolean = True
    Public Property IsProbeArm1Enabled As Boolean = True
    Public Property IsProbeArm2Enabled As Boolean = True
    Public Property IsConversionTypeEnabled As Boolean = True
    Public Property IsCylAdaptEnabled As Boolean = True
    Public Property IsPCDVersionSelectorVisible As Boolean = True
    Public Property IsClippingGroupVisible As Boolean = True
    'PCDVersion
    Public Property PCDVersionsObservableCollection As New ObjectModel.ObservableCollection(Of String) From {
        "PC-DMIS 2023.2",
        "PC-DMIS 2024.1",
        "PC-DMIS 2024.2"
    }
    'SettingsView
    Public Property SettingsView As New SettingsViewDesignData

    ' Property 1
    Public Property ProbeFilesArm1 As New System.Collections.ObjectModel.ObservableCollection(Of String) From {
                    "Laser_ARM1_Generic.prb",
                    "Laser_ARM1_Fine.prb"
    }
    ''' <summary>
    ''' The selected value is one of the list items above, so a combo box bound to both shows it as
    ''' the current choice.
    ''' </summary>
    Public Property SelectedProbeArm1 As String = "Laser_ARM1_Generic.prb"
    ''' <summary>
    ''' Both probe statuses use Selected, the state that matches a chosen probe.
    ''' </summary>
    Public Property ProbeArm1Status As ProbeSelectionStatus = ProbeSelectionStatus.Selected

    ' Property 2
    Public Property ProbeFilesArm2 As New ObjectModel.ObservableCollection(Of String) From {
                    "Tactile_ARM2_Standard.prb",
                    "Tactile_ARM2_Long.prb"
    }
    Public Property SelectedProbeArm2 As String = "Tactile_ARM2_Standard.prb"
    Public Property ProbeArm2Status As ProbeSelectionStatus = ProbeSelectionStatus.Selected

    ' Property 3
    Public Property ScanConversionTypes As New ObjectModel.ObservableCollection(Of String) From {
                    "Scans as Generic features",
                    "Scans as Surface Points",
                    "Scans as Scans + Surface Points"
    }
    ''' <summary>
    ''' The index is zero-based, so 1 picks the second entry, "Scans as Surface Points".
    ''' </summary>
    Public Property ScanConversionTypeIndex As Integer = 1

    ' Unica configurazione Enum
    Public Property ScanConversionTypeStatus As ProbeSelectionStatus = ProbeSelectionStatus.Selected

    ''' <summary>
    ''' The sample paths are only displayed and are never opened.
    ''' </summary>
    Public Property SourcePartprogramPath As String = "C:\PP\Tactile\Part_Tactile.prg"
    Public Property DestinationPartprogramPath As String = "C:\PP\Laser\Part_Laser.prg"
    ''' <summary>
    ''' The two modes form a pair, one True and one False, so exactly one option appears checked.
    ''' </summary>
    Public Property IsConversionMode1 As Boolean = True
    Public Property IsConversionMode2 As Boolean = False
    ''' <summary>
    ''' Automatic clipping is off, so the designer shows that button disabled while the rest are
    ''' enabled.
    ''' </summary>
    Public Property IsClipAutoEnabled As Boolean = False
    Public Property IsPCDMISVisible As Boolean = True
    Public Property IsPartialConversion As Boolean = False
    Public Property IsConvertEdgePoints As Boolean = True
    ''' <summary>
    ''' The percentage matches the text below (42 and "42 % done.") so the bar and its label agree.
    ''' </summary>
    Public Property ConversionProgressPercent As Integer = 42
    Public Property ConversionProgressText As String = "42 % done."
    Public Property ConversionStatusText As String = "Converting surface points..."
    ''' <summary>
    ''' The time strings are fixed text and are not computed from one another or from the clock.
    ''' </summary>
    Public Property ConversionStartTimeText As String = "Start: 14:32:10"
    Public Property ConversionElapsedTimeText As String = "Elapsed: 00:01:23"
    Public Property ConversionEstimatedTimeText As String = "ETA: 00:01:47"
    ''' <summary>
    ''' Each clipping field gets a distinct value so every bound numeric box shows something, and
    ''' the three flags differ (plane and adapt on, stud off) to show both check states.
    ''' </summary>
    Public Property ClippingValues As Models.ClippingValues = New Models.ClippingValues With {
        .ClipSP_H = 2.0,
        .ClipSP_V = 3.0,
        .ClipEP_Indent = 3.5,
        .ClipEP_Spacer = 2.0,
        .ClipEP_H = 1.5,
        .ClipEP_V = 2.5,
        .Clip2D_H = 1.0,
        .Clip2D_V = 1.5,
        .Clip2DInternal = 1.8,
        .Clip2DExternal = 2.3,
        .Clip3D_H = 0.8,
        .Clip3D_V = 1.2,
        .CylInternal = 0.5,
        .CylExternal = 0.3,
        .IsClipPlane = True,
        .IsCylinderStud = False,
        .IsCylAdapt = True
    }

End Class
End Namespace
