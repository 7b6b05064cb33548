Imports LaserConverter.ViewModel

Namespace Services

    ''' <summary>
    ''' Seeds the view-model write-once defaults from the persisted settings
    ''' once (defaults are then kept in sync via bindings / save-time push-down)
    ''' </summary>
    Public Interface IDefaultsBootstrapper

        ''' <summary>
        ''' Call this once at startup; later changes reach the defaults through bindings.
        ''' </summary>
        Sub BootstrapHostNeutral(vm As AppWindowView)

    End Interface

End Namespace
