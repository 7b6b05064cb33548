' Keeps application settings in a Settings object mirrored to an XML file. The file constructor
' creates the file from defaults, making its folder first if needed, when the file is absent, or
' loads it when present. Each property setter then writes the whole object back to the file.
' Setters raise PropertyChanged, and the index and comment setters also raise their own named
' events. Because setters write through FISettings, they need an instance built by a file
' constructor. The parameterless constructor only copies design data into fields for the designer.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports LaserConverter.Services
Imports Serilog

Namespace ViewModel
''' <summary>
''' Class that manages general App Settings info , Language and Theme
''' and store them in an external xml file on each User Roaming directory
''' 
''' </summary>
''' <remarks>
''' </remarks>
Public Class SettingsView
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Nothing when built through the one-argument constructor, in which case ReportError only
    ''' logs.
    ''' </summary>
    Private ReadOnly _dialogService As IDialogService

    ''' <summary>
    ''' A failure while logging is swallowed so that the dialog is still shown.
    ''' </summary>
    Private Sub ReportError(ex As Exception, header As String)
        Try
            Log.Error(ex, "{Header}: {Message}", header, ex.Message)
        Catch
        End Try
        _dialogService?.ShowError(ex.Message, header)
    End Sub

    ' Xml file that contains settings items
    Public Property FISettings As FileInfo

    ' store settings data here (serialized)
    Public ReadOnly Property Settings As Settings
        Get
            Return _Settings
        End Get
    End Property

    <Browsable(False)>
    Protected _Settings As New Settings

    ' PC-DMIS version
    Private _SelectedPCDVersionIndex As Integer = -1
    Protected _SelectedPCDVersion As String

    Public Sub New()
        Try
            ' A fresh DependencyObject is enough to ask whether the designer is running. At run
            ' time this constructor leaves _Settings at its defaults.
            If DesignerProperties.GetIsInDesignMode(New DependencyObject) Then
                ' Grab the design data defaults
                Dim designData As New SettingsViewDesignData()

                ' Map the design values to the live properties
                Me._SelectedPCDVersionIndex = designData.SelectedPCDVersionIndex
                Me._SelectedPCDVersion = designData.SelectedPCDVersion
                ' Written into _Settings rather than a field because the CanEditComment getter
                ' reads Settings directly.
                Me._Settings.CanEditComment = designData.CanEditComment

            End If
        Catch ex As Exception
            ReportError(ex, "SettingsView - Sub New()")
        End Try
    End Sub

    Public Sub New(_SettingsFile As String)
        Me.New(_SettingsFile, Nothing)
    End Sub

    Public Sub New(_SettingsFile As String, dialogService As IDialogService)
        _dialogService = dialogService
        Try
            ' Start from defaults; when the file is missing, these defaults become its first
            ' content.
            _Settings = New Settings()
            Me.FISettings = New FileInfo(_SettingsFile)
            If (Not FISettings.Exists) Then
                If (Not FISettings.Directory.Exists) Then
                    FISettings.Directory.Create()
                End If
                _Settings.XMLSerialize(FISettings.FullName)
            Else
                ' The loaded object replaces the defaults entirely.
                _Settings = Global.LaserConverter.Settings.XmlDeserialize(FISettings.FullName)
            End If

            ' PC-DMIS Version
            Me.SelectedPCDVersionIndex = Settings.SelectedPCDVersionIndex
            ' An empty or missing version name is not applied, leaving the field Nothing, while
            ' the index above is applied unconditionally.
            If Not String.IsNullOrEmpty(Settings.SelectedPCDVersion) Then
                Me.SelectedPCDVersion = Settings.SelectedPCDVersion
            End If

        Catch ex As Exception
            ' Any IO or deserialization failure is reported, and construction still completes with
            ' whatever had been assigned so far.
            ReportError(ex, "SettingsView - Sub New()")
        End Try
    End Sub

    ' PCD version selection
    Public Property SelectedPCDVersionIndex As Integer
        Get
            Return _SelectedPCDVersionIndex
        End Get
        Set(value As Integer)
            ' The value is kept both in the field and in Settings. Unlike ThemeId and Language,
            ' the file is rewritten even when the value is unchanged.
            _SelectedPCDVersionIndex = value
            _Settings.SelectedPCDVersionIndex = value
            ' No Try here, so a write failure propagates to whoever set the property.
            _Settings.XMLSerialize(FISettings.FullName)
            OnPropertyChanged("SelectedPCDVersionIndex")
            RaiseEvent SelectedPCDVersionIndexChanged(Me, EventArgs.Empty)
        End Set

    End Property

    Public Property SelectedPCDVersion As String
        Get
            Return _SelectedPCDVersion
        End Get
        Set(value As String)
            _SelectedPCDVersion = value
            _Settings.SelectedPCDVersion = value
            _Settings.XMLSerialize(FISettings.FullName)
            OnPropertyChanged("SelectedPCDVersion")
        End Set

    End Property

    ' Can I edit the Comment (design-time add something to suppport debug)
    Public Property CanEditComment As Boolean
        Get
            ' There is no backing field; the value lives only in Settings.
            Return _Settings.CanEditComment
        End Get
        Set(value As Boolean)
            _Settings.CanEditComment = value
            _Settings.XMLSerialize(FISettings.FullName)
            Me.OnPropertyChanged("CanEditComment")
            RaiseEvent CanEditCommentChanged(Me, EventArgs.Empty)
        End Set
    End Property


    ' Theme
    Public Property ThemeId As Integer
        Get
            Return _Settings.Theme
        End Get
        Set(value As Integer)
            ' The file is written and notified only on a real change: setting 2 when the theme is
            ' already 2 does nothing.
            If _Settings.Theme <> value Then
                _Settings.Theme = value
                Try
                    _Settings.XMLSerialize(FISettings.FullName)
                Catch ex As Exception
                    ' On a save failure the new value stays in memory and PropertyChanged is still
                    ' raised.
                    ReportError(ex, "SettingsView - ThemeId")
                End Try
                OnPropertyChanged("ThemeId")
            End If
        End Set
    End Property

    ' Language
    Public Property Language As String
        Get
            Return _Settings.Language
        End Get
        Set
            ' Nothing is normalized to an empty string, so assigning Nothing when "" is stored
            ' counts as no change.
            Dim lang = If(Value, String.Empty)
            ' Ordinal comparison is case-sensitive, so changing "en" to "EN" counts as a change
            ' and is saved.
            If Not String.Equals(_Settings.Language, lang, StringComparison.Ordinal) Then
                _Settings.Language = lang
                Try
                    _Settings.XMLSerialize(FISettings.FullName)
                Catch ex As Exception
                    ReportError(ex, "SettingsView - Language")
                End Try
                OnPropertyChanged("Language")
            End If
        End Set
    End Property


    ' NotifyPropertyChanged Implementation

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ' The WinForms data binding of Mono follows a property through its <name>Changed event only,
    ' not through PropertyChanged: one for each property Form1 binds a control to.
    Public Event SelectedPCDVersionIndexChanged As EventHandler
    Public Event CanEditCommentChanged As EventHandler
    ''' <summary>
    ''' Overridable so a derived class can hook into every notification these setters raise.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
End Namespace
