' UI hooks a conversion run calls for its dialogs, PC-DMIS visibility, elapsed-time display and
' host state.
Namespace Services

    Public Interface IConversionUiBridge

        ReadOnly Property ApplicationTitle As String

        Sub ShowPreflightError(message As String)
        Sub RestoreUiAfterPreflightFailure()

        ''' <summary>
        ''' The icon is a VB MsgBoxStyle value chosen by the caller.
        ''' </summary>
        Sub ShowCompletion(message As String, icon As MsgBoxStyle)
        Sub ShowConversionError(caption As String, message As String)

        Sub SetPcdmisVisibleCheck(wantVisible As Boolean)
        Sub TickElapsedDisplay()

        Sub MarkConversionStarting()
        Sub FinalizeConversionHost()

    End Interface

End Namespace
