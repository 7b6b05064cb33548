Namespace Services

    ''' <summary>
    ''' Guards against launching a second PC-DMIS instance. Implementation lives in the UI layer.
    ''' </summary>
    Public Interface IPcdmisProcessGuard

        Enum GuardResult
            Clear = 0           ' No Laser-PC.DMIS process detected
            ClearedOrphan = 1   ' Process was killed
            Blocked = 2         ' Another, live instance is running
            NotRunning = Clear
            AlreadyRunning = 3  ' A live instance with a main window: the caller goes on
        End Enum

        ''' <summary>
        ''' Only Blocked leaves a live instance in place; Clear and ClearedOrphan both let the
        ''' caller continue.
        ''' </summary>
        Function EnsureNotRunning() As GuardResult

    End Interface

End Namespace
