Namespace Services

    ''' <summary>
    ''' Owns the post-run cleanup, archive, completion dialog and (optional) exit.
    ''' Composes <see cref="IConversionLogWriter"/>, <see cref="IConversionUiBridge"/>
    ''' and <see cref="IPartProgramAlreadyOpenGuard"/>; depends on the latter
    ''' to drive the user-asked close of the destination PC-DMIS tab at the
    ''' end of a successful run.
    ''' </summary>
    Public Interface IConversionFinalizer

        ' Perform the full post-run cleanup: archive, close PC-DMIS, complete dialog, optional exit.
        ' logPath : the path of the log file.
        Sub Complete(logPath As String)

    End Interface

End Namespace
