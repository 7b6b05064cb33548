' .NET Framework 4.8 lacks these members of later .NET versions. Code in the root namespace
' LaserConverter finds these names before System's, so the callers stay as they are.

''' <summary>Adds <c>ThrowIfNull</c> (.NET 6) to the framework's exception.</summary>
Public Class ArgumentNullException
    Inherits System.ArgumentNullException

    Public Sub New(paramName As String)
        MyBase.New(paramName)
    End Sub

    Public Shared Sub ThrowIfNull(argument As Object, Optional paramName As String = Nothing)
        If argument Is Nothing Then Throw New ArgumentNullException(paramName)
    End Sub
End Class

''' <summary>The non-generic TaskCompletionSource of .NET 5: a completion without a result.</summary>
Public Class TaskCompletionSource
    Inherits System.Threading.Tasks.TaskCompletionSource(Of Object)

    Public Sub New(creationOptions As TaskCreationOptions)
        MyBase.New(creationOptions)
    End Sub

    Public Overloads Function TrySetResult() As Boolean
        Return TrySetResult(Nothing)
    End Function
End Class
