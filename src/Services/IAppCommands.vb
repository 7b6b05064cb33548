Namespace Services

    ''' <summary>
    ''' Abstraction of the <c>Handles &lt;button&gt;.Click</c> wiring.
    ''' </summary>
    Public Interface IAppCommands

        ' Open the pre-existing tactile source part program
        ' Open the Laser-PC.DMIS instance and open a nominal destination part program
        ' or stop any running conversion and reset to initial state
        Sub OpenPcdmis()


        ' Load the tactile source part program
        Sub OpenTactilePartProgram()

        ' Creates the file, create PC-DMIS listbox items and prompt for partial conversion.
        ' If the part program is already open, sets the line definition controls to let the user drive the destinations programs
        Sub OpenLaserPartProgram()


        ' Start the conversion pipeline
        Sub StartConversion()

        ' Tear down the application
        Sub [Exit]()

    End Interface

End Namespace
