Namespace Services
''' <summary>
''' Pure scanner that walks the supplied command collection once, picking
''' up the masterarm and slavearm probe file of the source program.
'''
''' Unlike <see cref="PartProgramTipDetector.Detect(PCDLRN.Commands)"/>,
''' this implementation stops at the first matching command(s).
''' </summary>
Public NotInheritable Class ProbeFileDetector
    Implements IProbeFileDetector

    ''' <inheritdoc />
    Public Function Detect(commands As PCDLRN.Commands, dualArmMode As Boolean) As ProbeFileDetectionResult Implements IProbeFileDetector.Detect
        Dim result As New ProbeFileDetectionResult()

        If commands Is Nothing Then
            Return result
        End If

        For index As Integer = 1 To commands.Count
            Dim commandCurrent As PCDLRN.Command = commands.Item(index)
            If commandCurrent Is Nothing Then
                Continue For
            End If

            ' In single-arm mode the scan stops at the first master-arm load probe. In dual-arm
            ' mode, a later master probe overwrites an earlier one until a slave probe is also
            ' found.
            If commandCurrent.IsLoadProbe AndAlso commandCurrent.MasterArm Then
                result.MasterArmProbeFile = commandCurrent.LoadProbeCommand.FileName
                If Not dualArmMode Then
                    Exit For
                End If
            End If

            If commandCurrent.IsLoadProbe AndAlso commandCurrent.SlaveArm Then
                result.SlaveArmProbeFile = commandCurrent.LoadProbeCommand.FileName
            End If

            ' In VB, comparing Nothing with "" treats Nothing as empty, so an unset property
            ' counts as not found.
            If (result.MasterArmProbeFile <> "" AndAlso Not dualArmMode) OrElse (result.MasterArmProbeFile <> "" AndAlso result.SlaveArmProbeFile <> "" AndAlso dualArmMode) Then
                Exit For
            End If
        Next

        Return result
    End Function
End Class
End Namespace
