Namespace Services

    ''' <summary>
    ''' Orchestrates the Read-part-program or Open Laser-PC.DMIS instance pipeline.
    ''' </summary>
    Public Interface IPcdmisOpenService

        ''' <summary>
        ''' Open runs the whole pipeline, and its UI effects go through IPcdmisOpenUiBridge.
        ''' </summary>
        Sub Open()

    End Interface

End Namespace
