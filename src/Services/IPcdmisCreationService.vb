Namespace Services

    ''' <summary>
    ''' Creates the Laser-PCDMIS (destination) instance, opens the corresponding
    ''' language template and surfaces that instance in the user's environment.
    '''
    ''' Responsibility: require a pre-selected version, check if the user set
    ''' data or if data are missing/wrongly configured, prompt for close if
    ''' applicable, create the application, verify the language, open a new
    ''' template, and make the application visible.
    ''' </summary>
    Public Interface IPcdmisCreationService

        ''' <summary>
        ''' The steps run in the listed order, so the language check needs the application created
        ''' by the step before it.
        ''' </summary>
        Function Create() As Boolean

    End Interface

End Namespace
