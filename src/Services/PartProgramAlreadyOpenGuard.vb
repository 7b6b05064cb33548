Namespace Services

    ''' <summary>
    ''' Default <see cref="IPartProgramAlreadyOpenGuard"/> - wiederholt die Abfrage, solange
    ''' ein Part-Program geöffnet ist, bis es geschlossen ist oder
    ''' <c>promptUserToClose</c> "Abbrechen" (False) liefert.
    ''' </summary>
    Public NotInheritable Class PartProgramAlreadyOpenGuard
        Implements IPartProgramAlreadyOpenGuard

        Private ReadOnly _lifecycle As IPcdmisLifecycleService

        Public Sub New(ByVal lifecycle As IPcdmisLifecycleService)
            If (lifecycle Is Nothing) Then Throw New ArgumentNullException(NameOf(lifecycle))
            _lifecycle = lifecycle
        End Sub

        ''' <inheritdoc/>
        Public Function EnsureNoPartProgramOpen(ByVal promptUserToClose As Func(Of Boolean)) As Boolean _
            Implements IPartProgramAlreadyOpenGuard.EnsureNoPartProgramOpen
            If (promptUserToClose Is Nothing) Then Throw New ArgumentNullException(NameOf(promptUserToClose))
            ' The open state is re-checked after each prompt, so the user is asked again until the
            ' program is closed. Returns True only when the user declines; False once nothing is
            ' open, with no prompt if none was open at the start.
            Do While _lifecycle.IsPartProgramOpen()
                If Not promptUserToClose() Then Return True
            Loop
            Return False
        End Function

    End Class

End Namespace
