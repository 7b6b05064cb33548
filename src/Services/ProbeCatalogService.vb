' Fills both arms' probe lists in the window from the probe file folder and restores a probe
' selection for each arm. LoadInto snapshots the current selections before clearing the lists. It
' then prefers the last probes saved in user settings and falls back to those snapshots.
Namespace Services

    ''' <summary> Implementation of <see cref="IProbeCatalogService"/>. </summary>
    Friend NotInheritable Class ProbeCatalogService
        Implements IProbeCatalogService

        Private ReadOnly _pcdmis As PCDMISService
        Private ReadOnly _userSettings As IUserSettingsService

        Public Sub New(pcdmis As PCDMISService, userSettings As IUserSettingsService)
            ArgumentNullException.ThrowIfNull(pcdmis, NameOf(pcdmis))
            ArgumentNullException.ThrowIfNull(userSettings, NameOf(userSettings))
            _pcdmis = pcdmis
            _userSettings = userSettings
        End Sub

        ''' <summary> Delegates to <see cref="PCDMISService.GetProbefilesPath(String)"/>. </summary>
        Public Function GetProbefilesPath(pcdmisVersion As String) As String Implements IProbeCatalogService.GetProbefilesPath
            Return _pcdmis.GetProbefilesPath(pcdmisVersion)
        End Function

        Public Sub LoadInto(vm As LaserConverter.ViewModel.AppWindowView,
                            probefilesPath As String) Implements IProbeCatalogService.LoadInto
            ArgumentNullException.ThrowIfNull(vm, NameOf(vm))
            Dim selectionArm1 As String = If(vm.SelectedProbeArm1, String.Empty)
            Dim selectionArm2 As String = If(vm.SelectedProbeArm2, String.Empty)
            vm.ProbeFilesArm1.Clear()
            vm.ProbeFilesArm2.Clear()
            For Each fileName In _pcdmis.GetProbeFileNames(probefilesPath)
                ' Names are upper-cased invariantly and both arms get the same list; a null name
                ' becomes an empty entry.
                Dim normalized As String = If(fileName, String.Empty).ToUpperInvariant()
                vm.ProbeFilesArm1.Add(normalized)
                vm.ProbeFilesArm2.Add(normalized)
            Next

            Dim snapshot = _userSettings.Load()
            RestoreSelection(vm.ProbeFilesArm1, FirstNonEmpty(snapshot.LastProbeArm1, selectionArm1), Sub(v) vm.SelectedProbeArm1 = v)
            RestoreSelection(vm.ProbeFilesArm2, FirstNonEmpty(snapshot.LastProbeArm2, selectionArm2), Sub(v) vm.SelectedProbeArm2 = v)
        End Sub

        ''' <summary>
        ''' A saved value wins; an empty saved value falls back to the captured selection.
        ''' </summary>
        Private Shared Function FirstNonEmpty(primary As String, fallback As String) As String
            If Not String.IsNullOrEmpty(primary) Then Return primary
            Return If(fallback, String.Empty)
        End Function

        ''' <summary>
        ''' Sets the value only when it appears in the list, compared case-insensitively, and passes
        ''' the upper-cased form. Saved probe_a with list entry PROBE_A selects PROBE_A, while a
        ''' name absent from the list leaves the view model's selection untouched.
        ''' </summary>
        Private Shared Sub RestoreSelection(items As IEnumerable(Of String),
                             lastValue As String,
                             setVm As Action(Of String))
            If String.IsNullOrEmpty(lastValue) OrElse items Is Nothing Then Exit Sub
            Dim normalized = lastValue.ToUpperInvariant()
            If items.Any(Function(s) String.Equals(s, normalized, StringComparison.OrdinalIgnoreCase)) Then
                If setVm IsNot Nothing Then setVm(normalized)
            End If
        End Sub

    End Class

End Namespace
