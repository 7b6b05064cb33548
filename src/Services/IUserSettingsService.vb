' Settings storage contract; Load and Save exchange whole UserSettingsSnapshot objects rather than
' single values.
Namespace Services

    ''' <summary>
    ''' Persists user-tunable settings.
    ''' </summary>
    Public Interface IUserSettingsService

        Sub UpgradeIfNeeded()

        Function Load() As UserSettingsSnapshot
        Sub Save(snapshot As UserSettingsSnapshot)

    End Interface

End Namespace
