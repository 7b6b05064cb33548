Namespace Services

    ''' <summary>
    ''' Drives the source/destination "Open* part program" workflow.
    ''' Owns the orchestration (validation, path derivation, tip-file detection,
    ''' prompts).
    ''' </summary>
    Public Interface IPartProgramOpenService

        ' Open the tactile source part program.
        ' Validate the language, prompt for the source file and set progress
        ' message and tactile source/destination program paths
        Sub OpenTactile()

        ' Open the destination laser part program.
        ' Require a tactile source to be already opened and require UI language to be selected.
        ' Check for already-open program, create new destination instance, lookup template and open a copy of the source program
        Sub OpenLaser()

    End Interface

End Namespace
