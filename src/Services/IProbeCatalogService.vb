Namespace Services

    ''' <summary>
    ''' Discovers the per-version probe catalog on disk and pushes its contents
    ''' into the view-model's probe-file list.
    ''' Should never touch <see cref="Global.UserConfig.Settings.Probes"/>:
    ''' persisting the catalog is the responsibility of
    ''' <see cref="IUserSettingsService"/>.
    ''' </summary>
    Public Interface IProbeCatalogService

        ''' <summary>
        ''' Resolve the path for the version first, then pass it to LoadInto.
        ''' </summary>
        Function GetProbefilesPath(pcdmisVersion As String) As String
        Sub LoadInto(vm As ViewModel.AppWindowView, probefilesPath As String)

    End Interface

End Namespace
