' Builds each shared service once in a single constructor and exposes it as a read-only field,
' wiring dependencies by passing instances already built: the process guard, probe catalog and
' adoption service share the one PCDMISService, the already-open guard and adoption service share
' the lifecycle service, and diagnostics write through the conversion log writer. The exit service
' is handed a callback that calls RestoreInteractive on the lifecycle service.
Namespace Services
''' <summary>
''' Application-level singleton services shared for the lifetime of the app.
''' Holds PCDMIS automation, user settings, version resolution, file detection,
''' tip detection, lifecycle, conversion log, probe catalog, etc.
''' </summary>
Public NotInheritable Class AppCoreServices
    Public ReadOnly PcdmisService As PCDMISService
    Public ReadOnly UserSettings As IUserSettingsService
    Public ReadOnly PartProgramPathService As IPartProgramPathService
    Public ReadOnly PcdmisProcessGuard As IPcdmisProcessGuard
    Public ReadOnly PcdmisVersionResolver As IPcdmisVersionResolver
    Public ReadOnly ProbeFileDetector As IProbeFileDetector
    Public ReadOnly TipDetector As IPartProgramTipDetector
    Public ReadOnly PcdmisLifecycleService As IPcdmisLifecycleService
    Public ReadOnly PartProgramAlreadyOpenGuard As IPartProgramAlreadyOpenGuard
    Public ReadOnly ConversionLogWriter As IConversionLogWriter
    Public ReadOnly ConversionDiagnostics As IConversionDiagnostics
    Public ReadOnly ConversionClock As IConversionClock
    Public ReadOnly ConversionPreflight As IConversionPreflight
    Public ReadOnly ExitService As IExitService
    Public ReadOnly ProbeCatalog As IProbeCatalogService
    Public ReadOnly ConversionTypeCommentWriter As IConversionTypeCommentWriter
    Public ReadOnly UserSettingsPersistence As IUserSettingsPersistenceService
    Public ReadOnly PcdmisVersionMirror As IPcdmisVersionMirrorService
    Public ReadOnly DefaultsBootstrapper As IDefaultsBootstrapper
    Public ReadOnly PcdmisAdoption As IPcdmisAdoptionService

    ''' <summary>
    ''' Order matters: each field is assigned before any constructor that takes it, for example
    ''' PcdmisService at the top before PcdmisProcessGuard, ProbeCatalog and PcdmisAdoption; moving
    ''' a line above its dependency would pass Nothing instead.
    ''' </summary>
    Public Sub New()
        PcdmisService = New PCDMISService()
        UserSettings = New UserSettingsService()
        PartProgramPathService = New PartProgramPathService()
        PcdmisProcessGuard = New PcdmisProcessGuard(PcdmisService)
        PcdmisVersionResolver = New PcdmisVersionResolver()
        ProbeFileDetector = New ProbeFileDetector()
        TipDetector = New PartProgramTipDetector()
        PcdmisLifecycleService = New PcdmisLifecycleService()
        PartProgramAlreadyOpenGuard = New PartProgramAlreadyOpenGuard(PcdmisLifecycleService)
        ConversionLogWriter = New ConversionLogWriter()
        ConversionDiagnostics = New ConversionDiagnostics(ConversionLogWriter)
        ConversionClock = New ConversionClock()
        ConversionPreflight = New ConversionPreflight()
        ' The lambda captures Me and reads PcdmisLifecycleService only when invoked, so it sees
        ' the instance assigned above.
        ExitService = New WpfExitService(Sub() PcdmisLifecycleService.RestoreInteractive())
        ProbeCatalog = New ProbeCatalogService(PcdmisService, UserSettings)
        ConversionTypeCommentWriter = New ConversionTypeCommentWriter()
        UserSettingsPersistence = New UserSettingsPersistenceService(UserSettings)
        PcdmisVersionMirror = New PcdmisVersionMirrorService()
        DefaultsBootstrapper = New DefaultsBootstrapper()
        ' Adoption takes four of the services built above, so it is created last.
        PcdmisAdoption = New PcdmisAdoptionService(
            PcdmisService,
            PcdmisLifecycleService,
            PartProgramPathService,
            ProbeFileDetector)
    End Sub
End Class
End Namespace
