Imports System

Namespace Services

    ''' <summary>
    ''' Ensures no part-program is currently open in PC-DMIS. If one is open,
    ''' the caller-supplied <paramref name="promptUserToClose"/> callback is invoked
    ''' to drive the user's choice (typically: prompt yes/no, then close PC-DMIS).
    ''' </summary>
    Public Interface IPartProgramAlreadyOpenGuard

        ''' <summary>
        ''' promptUserToClose runs only when a program is open; its answer decides whether the guard
        ''' proceeds.
        ''' </summary>
        Function EnsureNoPartProgramOpen(promptUserToClose As Func(Of Boolean)) As Boolean

    End Interface

End Namespace
