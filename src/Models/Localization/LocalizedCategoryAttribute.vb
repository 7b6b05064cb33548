Imports System.ComponentModel
Imports System.Reflection

Namespace Models.Localization
    ''' <summary>
    ''' Category attribute that resolves localized category names through the WPF resource
    ''' dictionaries and can optionally refresh if the language is changed at runtime.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class LocalizedCategoryAttribute
        Inherits CategoryAttribute

        ''' <summary>
        ''' These are private fields of CategoryAttribute found by name (their .NET Framework names).
        ''' If they are not found, both are Nothing and ResetLocalizationCache changes nothing.
        ''' </summary>
        Private Shared ReadOnly LocalizedField As FieldInfo = GetType(CategoryAttribute).GetField("localized", BindingFlags.Instance Or BindingFlags.NonPublic)
        Private Shared ReadOnly CategoryValueField As FieldInfo = GetType(CategoryAttribute).GetField("categoryValue", BindingFlags.Instance Or BindingFlags.NonPublic)

        Private ReadOnly _resourceKey As String

        Public Sub New(resourceKey As String)
            MyBase.New(resourceKey)
            _resourceKey = resourceKey
        End Sub

        Public ReadOnly Property ResourceKey As String
            Get
                Return _resourceKey
            End Get
        End Property

        ''' <summary>
        ''' The base class calls this once and keeps the result, so a later language change needs
        ''' ResetLocalizationCache.
        ''' </summary>
        Protected Overrides Function GetLocalizedString(value As String) As String
            Return LocalizedResource.Lookup(_resourceKey)
        End Function

        Public Sub ResetLocalizationCache()
            Try
                Dim localized As String = LocalizedResource.Lookup(_resourceKey)
                ' Storing fresh text and setting the flag makes the next Category read return the
                ' new language. Any failure keeps the old text.
                If CategoryValueField IsNot Nothing Then CategoryValueField.SetValue(Me, localized)
                If LocalizedField IsNot Nothing Then LocalizedField.SetValue(Me, True)
            Catch
            End Try
        End Sub
    End Class
End Namespace
