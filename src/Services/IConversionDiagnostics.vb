Imports System.Collections.Generic

Namespace Services

    ''' <summary>
    ''' Accumulates every conversion alert (warning, error) for the current
    ''' run so that at the end of conversion the UI can show the user a list
    ''' of errors, warnings and informations.
    '''
    ''' </summary>
    Public Interface IConversionDiagnostics

        ''' <summary>
        ''' Each run follows the order BeginRun, then any Record calls, then EndRun, which builds
        ''' the summary from what was recorded since BeginRun.
        ''' </summary>
        Sub BeginRun(logPath As String)

        Sub RecordInfo(message As String)
        Sub RecordWarning(message As String)
        Sub RecordError(message As String)

        ' Returns the finalized summary.
        Function EndRun(processedCommandCount As Integer, elapsedShort As String, completedAt As Date) As ConversionRunSummary

        ReadOnly Property HasWarnings As Boolean
        ReadOnly Property HasErrors As Boolean

    End Interface

End Namespace
