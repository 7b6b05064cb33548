Namespace Services

    ''' <summary>
    ''' Initiates an orderly application shutdown.
    ''' </summary>
    Public Interface IExitService

        ''' <summary>
        ''' Exit is bracketed because it is a Visual Basic keyword.
        ''' </summary>
        Sub [Exit]()

    End Interface

End Namespace
