Imports LaserConverter.ViewModel

Namespace Services

    ''' <summary>
    ''' Decides whether opening a laser part program is allowed, based on the PC-DMIS
    ''' connection and the probe files selected in the view-model.
    ''' </summary>
    Friend Module OpenLaserGate

        ''' <summary>
        ''' When PC-DMIS is connected and every active arm has a probe file selected, marks
        ''' the probe files as accepted, stops the probe blinking, enables Open Laser,
        ''' disables Open Tactile and stores the selected probe file names.
        ''' </summary>
        Public Sub Refresh(ByVal vm As AppWindowView, ByVal blinker As IProbeStatusBlinker)
            If (vm Is Nothing) Then Throw New ArgumentNullException(NameOf(vm))
            If (blinker Is Nothing) Then Throw New ArgumentNullException(NameOf(blinker))
            ' Without PCDPP1, or with a required probe file missing, the method returns leaving
            ' all flags untouched; it never resets them to False.
            If (PCDPP1 Is Nothing) Then Return

            Dim selectedProbeArm1 As String = If(vm.SelectedProbeArm1, String.Empty)
            Dim selectedProbeArm2 As String = If(vm.SelectedProbeArm2, String.Empty)

            If (String.IsNullOrEmpty(selectedProbeArm1)) Then Return
            If (DualArmMode AndAlso String.IsNullOrEmpty(selectedProbeArm2)) Then Return

            ProbeFilesOK = True
            ProbeFileArm1_OK = True
            blinker.Stop(ProbeBlinkTarget.Arm1)
            ' Arm 2 flags and status are only touched in dual-arm mode.
            If DualArmMode Then
                ProbeFileArm2_OK = True
                blinker.Stop(ProbeBlinkTarget.Arm2)
            End If
            vm.IsOpenLaserEnabled = True
            vm.IsOpenTactileEnabled = False
            vm.ProbeArm1Status = ProbeSelectionStatus.Selected
            If DualArmMode Then
                vm.ProbeArm2Status = ProbeSelectionStatus.Selected
            End If

            ' In single-arm mode the second name is stored as given, possibly empty.
            ProbeFileNameArm1 = selectedProbeArm1
            ProbeFileNameArm2 = selectedProbeArm2
        End Sub

    End Module

End Namespace
