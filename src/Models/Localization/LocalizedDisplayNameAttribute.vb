Imports System.ComponentModel

Namespace Models.Localization
    ''' <summary>
    ''' Display name attribute that resolves localized text every time the property grid
    ''' queries it, allowing language changes to be reflected immediately.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False)>
    Public NotInheritable Class LocalizedDisplayNameAttribute
        Inherits DisplayNameAttribute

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
        ''' Looked up on every read with no caching, so a language change shows at the next query.
        ''' The base still holds the raw key.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return LocalizedResource.Lookup(_resourceKey)
            End Get
        End Property
    End Class
End Namespace
