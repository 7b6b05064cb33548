' Resolves resource keys to display text from the running WPF application's resources, falling
' back to the key itself, and builds formatted strings that use a caller-supplied fallback
' template.
Imports System.Windows

Namespace Models.Localization
    Friend Module LocalizedResource
        ''' <summary>
        ''' An empty or Nothing key gives an empty string. A missing resource, a missing Application
        ''' or any exception yields the key, and a resource that is found is converted with
        ''' Convert.ToString.
        ''' </summary>
        Public Function Lookup(key As String) As String
            If String.IsNullOrEmpty(key) Then Return String.Empty

            Try
                Dim res As Object = FindApplicationResource(key)
                If res IsNot Nothing Then
                    Return Convert.ToString(res)
                End If
            Catch
            End Try

            Return key
        End Function

        ''' <summary>
        ''' Kept apart from Lookup: where WPF is missing, a method that names its types fails as a
        ''' whole, and Lookup's catch then returns the key.
        ''' </summary>
        Private Function FindApplicationResource(key As String) As Object
            'Copied from https://learn.microsoft.com/en-us/dotnet/framework/wpf/app-development/how-to-find-a-resource-in-a-xaml-file
            Dim app As System.Windows.Application = System.Windows.Application.Current
            If app IsNot Nothing Then
                If app.Resources IsNot Nothing Then
                    Return app.TryFindResource(key)
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Uses fallbackFormat when the key is unresolved or resolves to text equal to the key. If
        ''' formatting throws, as with "{0} of {1}" given one argument, fallbackFormat is returned
        ''' unformatted.
        ''' </summary>
        Public Function LookupFormat(key As String, fallbackFormat As String, ParamArray args() As Object) As String
            Dim template As String = Lookup(key)
            If String.IsNullOrEmpty(template) OrElse String.Equals(template, key, StringComparison.Ordinal) Then
                template = fallbackFormat
            End If

            Try
                Return String.Format(template, args)
            Catch
                Return fallbackFormat
            End Try
        End Function
    End Module
End Namespace
