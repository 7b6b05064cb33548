Imports LaserConverter.Models
Imports LaserConverter.ViewModel

Namespace Services

    ''' <summary>
    ''' Does the actual work of moving view-state between <see cref="AppWindowView"/> and
    ''' <see cref="IUserSettingsService"/>.
    ''' </summary>
    Public NotInheritable Class UserSettingsPersistenceService
        Implements IUserSettingsPersistenceService

        Private ReadOnly _settings As IUserSettingsService

        Public Sub New(ByVal settings As IUserSettingsService)
            If (settings Is Nothing) Then Throw New ArgumentNullException(NameOf(settings))
            _settings = settings
        End Sub

        ''' <summary>
        ''' Snapshots the mutable state of <paramref name="vm"/> and writes it through
        ''' <see cref="IUserSettingsService"/>. Values of the <see cref="ClippingValues"/>
        ''' data class are flattened into the snapshot.
        ''' </summary>
        Public Sub Persist(ByVal vm As AppWindowView) Implements IUserSettingsPersistenceService.Persist
            If (vm Is Nothing) Then Throw New ArgumentNullException(NameOf(vm))

            Dim c As ClippingValues = vm.ClippingValues
            ' Null probe selections are stored as empty strings, which restore skips, so a missing
            ' selection never adds an entry to the probe list.
            Dim snapshot As New UserSettingsSnapshot With {
                .LastProbeArm1 = If(vm.SelectedProbeArm1, String.Empty),
                .LastProbeArm2 = If(vm.SelectedProbeArm2, String.Empty),
                .IsPCDMISVisible = vm.IsPCDMISVisible,
                .IsConvertEdgePoints = vm.IsConvertEdgePoints,
                .IsClipAuto = vm.IsClipAutoEnabled,
                .IsConversionMode1 = vm.IsConversionMode1,
                .IsPartialConversion = vm.IsPartialConversion,
                .ScanConversionTypeIndex = vm.ScanConversionTypeIndex,
                .ClipSP_H = c.ClipSP_H,
                .ClipSP_V = c.ClipSP_V,
                .ClipEP_Indent = c.ClipEP_Indent,
                .ClipEP_Spacer = c.ClipEP_Spacer,
                .ClipEP_H = c.ClipEP_H,
                .ClipEP_V = c.ClipEP_V,
                .Clip2D_H = c.Clip2D_H,
                .Clip2D_V = c.Clip2D_V,
                .Clip2DInternal = c.Clip2DInternal,
                .Clip2DExternal = c.Clip2DExternal,
                .Clip3D_H = c.Clip3D_H,
                .Clip3D_V = c.Clip3D_V,
                .CylInternal = c.CylInternal,
                .CylExternal = c.CylExternal,
                .IsClipPlane = c.IsClipPlane,
                .IsCylinderStud = c.IsCylinderStud,
                .IsCylAdapt = c.IsCylAdapt
            }

            _settings.Save(snapshot)
        End Sub

        ''' <summary>
        ''' Loads the latest snapshot and reflects it onto <paramref name="vm"/>. The persisted
        ''' probe files are added to the probe lists when missing and selected. Everything else
        ''' is applied only when the snapshot holds saved settings.
        ''' </summary>
        Public Function RestoreToViewModel(ByVal vm As AppWindowView) As UserSettingsSnapshot Implements IUserSettingsPersistenceService.RestoreToViewModel
            If (vm Is Nothing) Then Throw New ArgumentNullException(NameOf(vm))

            ' Probe files are adopted before the saved-settings check, so a stored probe is
            ' selected even when the snapshot reports no saved settings.
            Dim s As UserSettingsSnapshot = _settings.Load()
            AdoptPersistedProbe(vm.ProbeFilesArm1, s.LastProbeArm1, Sub(v) vm.SelectedProbeArm1 = v)
            AdoptPersistedProbe(vm.ProbeFilesArm2, s.LastProbeArm2, Sub(v) vm.SelectedProbeArm2 = v)

            ' The snapshot is returned in both cases so the caller can read HasSavedSettings
            ' itself.
            If Not s.HasSavedSettings Then Return s

            vm.IsPCDMISVisible = s.IsPCDMISVisible
            vm.IsConvertEdgePoints = s.IsConvertEdgePoints
            vm.IsClipAutoEnabled = s.IsClipAuto
            ' A False flag selects mode 2 explicitly instead of clearing mode 1.
            If s.IsConversionMode1 Then
                vm.IsConversionMode1 = True
            Else
                vm.IsConversionMode2 = True
            End If
            vm.IsPartialConversion = s.IsPartialConversion

            Dim scanIdx As Integer = s.ScanConversionTypeIndex
            ' An index outside the current list keeps the existing selection; for example a saved
            ' 5 with three scan types is ignored.
            If (scanIdx >= 0 AndAlso vm.ScanConversionTypes IsNot Nothing AndAlso scanIdx < vm.ScanConversionTypes.Count) Then
                vm.ScanConversionTypeIndex = scanIdx
            End If

            ' Values are copied into the view model's existing ClippingValues instance rather than
            ' replacing it, so anything holding that instance sees the restored values.
            Dim srcClip As ClippingValues = s.ClippingValues
            Dim dstClip As ClippingValues = vm.ClippingValues
            dstClip.ClipSP_H = srcClip.ClipSP_H
            dstClip.ClipSP_V = srcClip.ClipSP_V
            dstClip.ClipEP_Indent = srcClip.ClipEP_Indent
            dstClip.ClipEP_Spacer = srcClip.ClipEP_Spacer
            dstClip.ClipEP_H = srcClip.ClipEP_H
            dstClip.ClipEP_V = srcClip.ClipEP_V
            dstClip.Clip2D_H = srcClip.Clip2D_H
            dstClip.Clip2D_V = srcClip.Clip2D_V
            dstClip.Clip2DInternal = srcClip.Clip2DInternal
            dstClip.Clip2DExternal = srcClip.Clip2DExternal
            dstClip.Clip3D_H = srcClip.Clip3D_H
            dstClip.Clip3D_V = srcClip.Clip3D_V
            dstClip.CylInternal = srcClip.CylInternal
            dstClip.CylExternal = srcClip.CylExternal
            dstClip.IsClipPlane = srcClip.IsClipPlane
            dstClip.IsCylinderStud = srcClip.IsCylinderStud
            dstClip.IsCylAdapt = srcClip.IsCylAdapt

            Return s
        End Function

        ''' <summary>
        ''' Splices a persisted probe string into the user's dropdown list without
        ''' clobbering the existing list. When the persisted value already exists in the
        ''' collection it is simply selected; otherwise it is appended and selected.
        ''' </summary>
        Private Shared Sub AdoptPersistedProbe(ByVal items As System.Collections.ObjectModel.ObservableCollection(Of String),
                                               ByVal persistedValue As String,
                                               ByVal setSelected As Action(Of String))
            ' Null or empty values and a missing list leave both the list and the selection
            ' unchanged.
            If String.IsNullOrEmpty(persistedValue) OrElse items Is Nothing Then Return

            ' The value is always upper-cased; the case-insensitive check means "probe1" is not
            ' added when "PROBE1" is already listed.
            Dim upper As String = persistedValue.ToUpperInvariant()
            If Not items.Any(Function(s) String.Equals(s, upper, StringComparison.OrdinalIgnoreCase)) Then
                items.Add(upper)
            End If
            If (setSelected IsNot Nothing) Then setSelected(upper)
        End Sub

    End Class

End Namespace
