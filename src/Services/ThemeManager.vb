' Switches the application's look by rearranging the resource dictionaries merged into
' Application.Current.Resources. Apply keeps at most the requested AvalonDock theme and the
' requested application theme, removing the other known ones by comparing each dictionary's Source
' with the cached Uri fields. It then adds whichever of the pair is missing and moves the menu
' styles dictionary to the end of the merged list. Only after that does it record the theme that
' Current returns, and FromInt turns a stored integer into a ThemeId for passing to Apply.
Imports System.Windows

Namespace Services
''' <summary>
''' Manages applying themes to the application by merging the appropriate
''' AvalonDock theme dictionary into Application.Current.Resources and
''' updating the application theme state.
''' </summary>
Public Module ThemeManager

    Private Const DarkUriString As String = "pack://application:,,,/AvalonDock.Themes.VS2013;component/DarkTheme.xaml"
    Private Const LightUriString As String = "pack://application:,,,/AvalonDock.Themes.VS2013;component/LightTheme.xaml"
    Private Const BlueUriString As String = "pack://application:,,,/AvalonDock.Themes.VS2013;component/BlueTheme.xaml"
    Private Const AeroUriString As String = "pack://application:,,,/AvalonDock.Themes.Aero;component/Theme.xaml"

    Private Const AppDarkUriString As String = "pack://application:,,,/LaserConverter;component/Resources/Themes/Dark.xaml"
    Private Const AppLightUriString As String = "pack://application:,,,/LaserConverter;component/Resources/Themes/Light.xaml"
    Private Const AppBlueUriString As String = "pack://application:,,,/LaserConverter;component/Resources/Themes/Blue.xaml"
    Private Const AppAeroUriString As String = "pack://application:,,,/LaserConverter;component/Resources/Themes/Aero.xaml"

    Private Const MenuStylesUriString As String = "pack://application:,,,/LaserConverter;component/View/MenuStyles.xaml"

    ''' <summary>
    ''' Uri objects are built once from the constants; the removal and lookup steps in Apply compare
    ''' dictionary sources against these with Uri.Equals.
    ''' </summary>
    Private ReadOnly DarkUri As New Uri(DarkUriString, UriKind.Absolute)
    Private ReadOnly LightUri As New Uri(LightUriString, UriKind.Absolute)
    Private ReadOnly BlueUri As New Uri(BlueUriString, UriKind.Absolute)
    Private ReadOnly AeroUri As New Uri(AeroUriString, UriKind.Absolute)

    Private ReadOnly AppDarkUri As New Uri(AppDarkUriString, UriKind.Absolute)
    Private ReadOnly AppLightUri As New Uri(AppLightUriString, UriKind.Absolute)
    Private ReadOnly AppBlueUri As New Uri(AppBlueUriString, UriKind.Absolute)
    Private ReadOnly AppAeroUri As New Uri(AppAeroUriString, UriKind.Absolute)

    Private ReadOnly MenuStylesUri As New Uri(MenuStylesUriString, UriKind.Absolute)

    ''' <summary>
    ''' Members take the implicit values Light 0, Dark 1, Blue 2, Aero 3, which FromInt mirrors.
    ''' </summary>
    Public Enum ThemeId
        Light
        Dark
        Blue
        Aero
    End Enum

    ''' <summary>
    ''' Reads Dark until Apply completes; it changes only on the last step of Apply, so an exception
    ''' while loading a dictionary leaves the earlier theme reported.
    ''' </summary>
    Private _current As ThemeId = ThemeId.Dark

    Public ReadOnly Property Current As ThemeId
        Get
            Return _current
        End Get
    End Property

    ''' <summary>
    ''' Applies the theme. Uses Application.Current when running inside WPF.
    ''' If there is no Application.Current (for example in headless environments),
    ''' creates a new Application instance as a fallback.
    ''' </summary>
    Public Sub Apply(theme As ThemeId)
        Dim app = System.Windows.Application.Current
        ' Constructing an Application makes it Application.Current, so later calls take the first
        ' branch.
        If app Is Nothing Then
            ' Fallback mostly for headless / non-UI contexts
            app = New System.Windows.Application()
        End If
        If app Is Nothing OrElse app.Resources Is Nothing Then Return

        Dim themeUri As Uri = ResolveUri(theme)
        Dim appThemeUri As Uri = ResolveAppUri(theme)

        ' Remove other AvalonDock theme resources if present
        Dim existing = app.Resources.MergedDictionaries.Where(Function(d) d.Source IsNot Nothing AndAlso IsThemeUri(d.Source)).ToList()
        ' The ToList snapshots are needed because removing from MergedDictionaries while
        ' enumerating a live Where query over it would break the enumeration.
        For Each dict In existing
            ' The requested dictionary is left in place rather than reloaded, and the Any check
            ' below then finds it and skips the add.
            If Not dict.Source.Equals(themeUri) Then
                app.Resources.MergedDictionaries.Remove(dict)
            End If
        Next

        ' Remove other application theme resources (Dark/Light/Blue/Aero)
        Dim existingAppThemes = app.Resources.MergedDictionaries.Where(Function(d) d.Source IsNot Nothing AndAlso IsAppThemeUri(d.Source)).ToList()
        For Each dict In existingAppThemes
            If Not dict.Source.Equals(appThemeUri) Then
                app.Resources.MergedDictionaries.Remove(dict)
            End If
        Next

        ' Add the theme if it's not present yet
        Dim found = app.Resources.MergedDictionaries.Any(Function(d) d.Source IsNot Nothing AndAlso d.Source.Equals(themeUri))
        ' Applying Blue twice therefore leaves one Blue dictionary, not two.
        If Not found Then
            Dim rd As New ResourceDictionary() With {.Source = themeUri}
            app.Resources.MergedDictionaries.Add(rd)
        End If

        ' Add the application theme dictionary if not present
        Dim appFound = app.Resources.MergedDictionaries.Any(Function(d) d.Source IsNot Nothing AndAlso d.Source.Equals(appThemeUri))
        If Not appFound Then
            Dim rdApp As New ResourceDictionary() With {.Source = appThemeUri}
            app.Resources.MergedDictionaries.Add(rdApp)
        End If

        ' Ensure MenuStyles dictionary is present so MenuItem style is available
        Dim menuStyles = app.Resources.MergedDictionaries.FirstOrDefault(Function(d) d.Source IsNot Nothing AndAlso d.Source.Equals(MenuStylesUri))
        ' Removing and re-adding puts menu styles last on every call; WPF searches merged
        ' dictionaries from last to first, so its MenuItem style wins over any same-keyed style in
        ' the theme dictionaries just added.
        If menuStyles IsNot Nothing Then
            app.Resources.MergedDictionaries.Remove(menuStyles)
        End If
        app.Resources.MergedDictionaries.Add(New ResourceDictionary() With {.Source = MenuStylesUri})

        _current = theme
    End Sub

    ''' <summary>
    ''' Example: 2 gives Blue and 3 gives Aero, while 1 and any out-of-range value such as -1 or 7
    ''' fall to Dark.
    ''' </summary>
    Public Function FromInt(value As Integer) As ThemeId
        Select Case value
            Case 0 : Return ThemeId.Light
            Case 2 : Return ThemeId.Blue
            Case 3 : Return ThemeId.Aero
            Case Else : Return ThemeId.Dark
        End Select
    End Function

    ''' <summary>
    ''' Dark and any value outside the enum map to the Dark dictionary; ResolveAppUri below follows
    ''' the same rule, so both dictionaries of a pair always match.
    ''' </summary>
    Private Function ResolveUri(theme As ThemeId) As Uri
        Select Case theme
            Case ThemeId.Light : Return LightUri
            Case ThemeId.Blue : Return BlueUri
            Case ThemeId.Aero : Return AeroUri
            Case Else : Return DarkUri
        End Select
    End Function

    Private Function IsThemeUri(uri As Uri) As Boolean
        Return uri.Equals(DarkUri) OrElse uri.Equals(LightUri) OrElse uri.Equals(BlueUri) OrElse uri.Equals(AeroUri)
    End Function

    Private Function ResolveAppUri(theme As ThemeId) As Uri
        Select Case theme
            Case ThemeId.Light : Return AppLightUri
            Case ThemeId.Blue : Return AppBlueUri
            Case ThemeId.Aero : Return AppAeroUri
            Case Else : Return AppDarkUri
        End Select
    End Function

    Private Function IsAppThemeUri(uri As Uri) As Boolean
        Return uri.Equals(AppDarkUri) OrElse uri.Equals(AppLightUri) OrElse uri.Equals(AppBlueUri) OrElse uri.Equals(AppAeroUri)
    End Function

End Module
End Namespace
