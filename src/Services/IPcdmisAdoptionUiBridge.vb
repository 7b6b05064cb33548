Namespace Services

    ''' <summary>
    ''' Mirrors the IProbeStatusBlinker concept for the UI since they cannot transit by a directly accessible service 
    ''' </summary>
    Public Interface IPcdmisAdoptionUiBridge

        ' Display the source part program path
        Sub ShowSourcePath(path As String)

        ' Display the destination part program path
        Sub ShowDestinationPath(path As String)

        ' Set the module global to True
        Sub MarkPcdmisVisibleChecked()

        ' Trigger the XAML binding
        Sub LoadProbeFilesIntoUi(probesPath As String)

        ' Programs are open in multiple-mode, cannot proceed -> In TryClosePcdmis : Ask the user to close 1 program and handle the exit on return
        Sub PromptMultipleProgramsOpenAndExit()

    End Interface

End Namespace
