Imports LaserConverter.ViewModel

Namespace Services

    ''' <summary>
    ''' Mirrors the per-language PC-DMIS textual identifiers that match
    ''' the resolved version into the corresponding globals.
    '''
    ''' Caller is therefore responsible for having called
    ''' <see cref="IPcdmisVersionResolver"/> first.
    ''' </summary>
    Public Interface IPcdmisVersionMirrorService

        ''' <summary>
        ''' Call this after IPcdmisVersionResolver, because it depends on the version that resolver
        ''' produced.
        ''' </summary>
        Sub PopulateGlobals(vm As AppWindowView)

    End Interface

End Namespace
