Imports LaserConverter.ViewModel

Namespace Services

    ''' <summary>
    ''' Moves the user settings between the view-model and the persisted store.
    ''' </summary>
    Public Interface IUserSettingsPersistenceService

        Sub Persist(vm As AppWindowView)
        ''' <summary>
        ''' Returns the snapshot it applied, so callers can reuse its values without loading again.
        ''' </summary>
        Function RestoreToViewModel(vm As AppWindowView) As UserSettingsSnapshot

    End Interface

End Namespace
