Imports System.Threading.Tasks

Namespace Services

    ''' <summary>
    ''' Thread-affine hop into the UI (WPF) thread.
    '''
    ''' </summary>
    Public Interface IUiDispatcher

        ' True when the current thread is the UI thread
        ReadOnly Property IsOnUiThread As Boolean

        ' Run on UI thread and wait for completion
        Sub Invoke(action As Action)

        ' Queue on UI thread and return
        Sub BeginInvoke(action As Action)

        ' Same as above but allows awaiting of results without a .Result on the current thread
        Function InvokeAsync(action As Action) As Task

    End Interface

End Namespace
