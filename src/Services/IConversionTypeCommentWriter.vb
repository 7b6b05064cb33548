Imports System.Threading.Tasks

Namespace Services

    ''' <summary>
    ''' Lets the conversion service add Type1/Type2 comments back into conversion envelope
    ''' (before "DIMSP/TYPE1COMMENT,OFF") after a conversion has been accepted (or when
    ''' unwinding a preflight failure).
    '''
    ''' Only the logic is isolated here; persistence/UI (logging, title-bar, included in
    ''' GUI/ViewModel layers) stays in AppWindow.
    ''' </summary>
    Public Interface IConversionTypeCommentWriter

        ''' <summary>
        ''' Type1 and Type2 are separate calls so each comment set can be written back on its own.
        ''' </summary>
        Function WriteType1Async() As Task
        Function WriteType2Async() As Task

    End Interface

End Namespace
