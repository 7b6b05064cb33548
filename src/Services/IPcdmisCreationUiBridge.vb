Namespace Services

    ''' <summary>
    ''' Abstraction for what the <see cref="IPcdmisCreationService"/> needs in
    ''' order to interact with the presentation layer. None of the three
    ''' precondition checks that have dialog prompts: a below-minimum version
    ''' produces a message, and the
    ''' close-program prompt is a yes/no dialog.
    '''
    ''' Implementation: ViewModel/AppWindow.vb.
    ''' </summary>
    Public Interface IPcdmisCreationUiBridge
        Function GetSelectedVersionName() As String
        Function IsVersionSelectorVisible() As Boolean
        ''' <summary>
        ''' HideVersionSelector and ShowVersionSelector switch the state that
        ''' IsVersionSelectorVisible reports.
        ''' </summary>
        Sub HideVersionSelector()
        Sub ShowVersionSelector()
        Sub ShowBelowMinimumVersion()
        ''' <summary>
        ''' This is a blocking yes/no prompt; its answer decides whether creation continues.
        ''' </summary>
        Function PromptCloseAlreadyOpenProgram() As Boolean
    End Interface

End Namespace
