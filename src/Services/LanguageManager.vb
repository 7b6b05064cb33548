' Switches the WPF UI language at runtime by swapping merged ResourceDictionaries in the
' application resources. Apply normalizes the short name and removes every other culture
' dictionary. It then makes sure the base dictionary is present, adds the requested culture
' dictionary, sets the thread cultures and raises LanguageChanged. ResolveInitial picks the
' startup language from a persisted value or the system UI culture. Both methods go through
' NormalizeShortName, so anything outside de, cs and en becomes English.
Imports System.Globalization
Imports System.Threading
Imports System.Windows
Imports Serilog

Namespace Services

    ''' <summary>
    ''' Manages runtime language switching without restarting the application.
    ''' It swaps WPF ResourceDictionaries and notifies listeners via events.
    ''' </summary>
    Public Module LanguageManager

        ''' <summary>
        ''' These short names are the only values NormalizeShortName returns, and they also form the
        ''' culture segment of the dictionary file names.
        ''' </summary>
        Public Const German As String = "de"
        Public Const Czech As String = "cs"
        Public Const English As String = "en"

        ''' <summary>
        ''' The base dictionary is never removed and holds the English texts; English has no culture
        ''' dictionary of its own.
        ''' </summary>
        Private Const BaseUriString As String = "pack://application:,,,/Resources/Strings/Localization/TactileToLaser_Dyna.xaml"
        Private ReadOnly BaseUri As New Uri(BaseUriString, UriKind.Absolute)

        Private ReadOnly SupportedShortNames As String() = {German, Czech, English}
        ''' <summary>
        ''' Stays English until Apply runs; it is set even when the culture dictionary failed to
        ''' load.
        ''' </summary>
        Private _current As String = English

        Public ReadOnly Property Current As String
            Get
                Return _current
            End Get
        End Property

        ''' <summary>
        ''' Raised with a Nothing sender, because a module has no instance; the argument is the
        ''' normalized short name.
        ''' </summary>
        Public Event LanguageChanged As EventHandler(Of String)

        ''' <summary>
        ''' Applies the requested language by short name: de, cs, en.
        ''' </summary>
        Public Sub Apply(ByVal shortName As String)
            Dim app As System.Windows.Application = If(System.Windows.Application.Current, New System.Windows.Application())
            If app Is Nothing OrElse app.Resources Is Nothing Then Return

            Dim normalized As String = NormalizeShortName(shortName)

            ' Remove culture-specific dictionaries other than the requested one (keep base en)
            Dim toRemove As New List(Of ResourceDictionary)
            ' With cs loaded, Apply("de") removes the cs dictionary, and Apply("en") removes every
            ' culture dictionary, leaving only the base one.
            For Each dictionary In app.Resources.MergedDictionaries
                If dictionary.Source IsNot Nothing AndAlso IsCultureDictionaryUri(dictionary.Source) Then
                    Dim sn As String = GetShortNameFromUri(dictionary.Source)
                    If Not String.Equals(sn, normalized, StringComparison.OrdinalIgnoreCase) Then
                        toRemove.Add(dictionary)
                    End If
                End If
            Next

            ' Removal happens in a second loop because changing MergedDictionaries while
            ' enumerating it would throw.
            For Each rd In toRemove
                app.Resources.MergedDictionaries.Remove(rd)
            Next

            ' Ensure base dictionary (en) is present
            EnsureLoaded(app, BaseUri)

            ' Load requested culture dictionary (if not default en)
            If Not String.Equals(normalized, English, StringComparison.OrdinalIgnoreCase) Then
                ' The culture dictionary is added after the base one, so WPF, which searches later
                ' merged dictionaries first, uses its entries and falls back to the base for
                ' missing keys.
                Dim cultureUri = BuildCultureUri(normalized)
                Try
                    EnsureLoaded(app, cultureUri)
                Catch ex As Exception
                    ' Keep base texts if the specific culture dictionary is missing.
                    Try
                        ' Logging is wrapped separately so a failing logger cannot break the
                        ' language switch.
                        Log.Warning(ex, "LanguageManager: konnte Dictionary {Uri} nicht laden", cultureUri)
                    Catch
                    End Try
                End Try
            End If

            _current = normalized

            ' Thread culture (helpful for any culture-dependent formatting)
            Try
                ' Failures are ignored; this affects only the calling thread's culture.
                Dim ci As New CultureInfo(normalized)
                Thread.CurrentThread.CurrentCulture = ci
                Thread.CurrentThread.CurrentUICulture = ci
            Catch
            End Try

            Try
                ' If a handler throws, handlers after it in the invocation list do not run; the
                ' exception is only logged.
                RaiseEvent LanguageChanged(Nothing, normalized)
            Catch ex As Exception
                Try
                    Log.Warning(ex, "LanguageManager: LanguageChanged-Handler hat geworfen")
                Catch
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Picks the initial language by priority: persisted value, then system
        ''' culture, then English.
        ''' </summary>
        Public Function ResolveInitial(ByVal persisted As String) As String
            ' A persisted value wins even when unsupported: "fr" yields English, not the system
            ' culture.
            If Not String.IsNullOrWhiteSpace(persisted) Then
                Return NormalizeShortName(persisted)
            End If

            Try
                Dim sysCulture As CultureInfo = CultureInfo.CurrentUICulture
                ' A de-AT system culture gives "de", while an unsupported language such as the
                ' invariant culture's "iv" normalizes to English.
                Dim shortName As String = If(sysCulture IsNot Nothing, sysCulture.TwoLetterISOLanguageName, Nothing)
                If shortName IsNot Nothing Then Return NormalizeShortName(shortName)
            Catch
            End Try

            Return English
        End Function

        Private Function NormalizeShortName(ByVal value As String) As String
            If String.IsNullOrWhiteSpace(value) Then Return English
            ' Only exact matches count: " DE " becomes "de", but "de-DE" becomes English.
            Dim key = value.Trim().ToLowerInvariant()
            For Each candidate In SupportedShortNames
                If String.Equals(key, candidate, StringComparison.Ordinal) Then
                    Return candidate
                End If
            Next
            Return English
        End Function

        Private Function BuildCultureUri(ByVal shortName As String) As Uri
            Return New Uri($"pack://application:,,,/Resources/Strings/Localization/TactileToLaser_Dyna.{shortName}.xaml", UriKind.Absolute)
        End Function

        Private Function IsCultureDictionaryUri(ByVal uri As Uri) As Boolean
            If uri Is Nothing Then Return False
            Dim uriText As String = uri.ToString()
            ' The base URI also contains the marker, so it is excluded explicitly and is never
            ' removed by Apply.
            Return uriText.IndexOf("/Resources/Strings/Localization/TactileToLaser_Dyna.", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso Not uri.Equals(BaseUri)
        End Function

        Private Function GetShortNameFromUri(ByVal uri As Uri) As String
            Dim uriText As String = uri.ToString()
            Dim marker As String = "TactileToLaser_Dyna."
            Dim idx = uriText.IndexOf(marker, StringComparison.OrdinalIgnoreCase)
            If idx < 0 Then Return String.Empty
            Dim start = idx + marker.Length
            ' For a URI ending "Dyna.cs.xaml", rest is "cs.xaml", dot is 2 and "cs" is returned;
            ' the base URI leaves "xaml" with no dot, which yields an empty string.
            Dim rest = uriText.Substring(start)
            Dim dot = rest.IndexOf("."c)
            If dot <= 0 Then Return String.Empty
            Return rest.Substring(0, dot).ToLowerInvariant()
        End Function

        ''' <summary>
        ''' Safe load, which checks whether the dictionary has already been linked before.
        ''' </summary>
        Private Sub EnsureLoaded(ByVal app As System.Windows.Application, ByVal uri As Uri)
            ' Uri equality prevents adding the same dictionary twice when Apply is repeated with
            ' the same language.
            For Each rd In app.Resources.MergedDictionaries
                If rd.Source IsNot Nothing AndAlso rd.Source.Equals(uri) Then
                    Return
                End If
            Next

            ' Setting Source loads the dictionary immediately, so a missing resource throws here
            ' and reaches Apply's handler.
            app.Resources.MergedDictionaries.Add(New ResourceDictionary() With {.Source = uri})
        End Sub

    End Module

End Namespace
